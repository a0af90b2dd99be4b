Imports System.Runtime.InteropServices

''' <summary>
''' Sheet area of a navigation block. Its width is the block's columns; its height follows the
''' block's rows and the vertical clip mode, and it scrolls vertically only: the last row then
''' holds the scroll icons.
''' </summary>
<CLSCompliant(False)>
Public Class BExNavBlockClipArea
    Inherits BExClipAreaAbstract
    Implements IBExNavBlockClipArea

    Private pItemRange As Object
    Private pItemSheet As Object
    Private pDataRange As Object
    Private pScrollRange As Object
    Private pScrollY As Boolean
    ''' <summary>Number of block rows scrolled past the top.</summary>
    Private pOffsetY As Integer = 0
    Private pOldClipModeY As ClipMode = ClipMode.Full

    Public Sub New(ByVal iItem As BExItemNavBlock)
        MyBase.New(iItem)
    End Sub

    Private ReadOnly Property Item() As BExItemNavBlock
        Get
            Return CType(oItem, BExItemNavBlock)
        End Get
    End Property

    Friend ReadOnly Property ItemRange() As Object Implements IBExNavBlockClipArea.ItemRange
        Get
            Return pItemRange
        End Get
    End Property

    Friend ReadOnly Property ItemSheet() As Object Implements IBExNavBlockClipArea.ItemSheet
        Get
            Return pItemSheet
        End Get
    End Property

    Friend ReadOnly Property DataRange() As Object Implements IBExNavBlockClipArea.DataRange
        Get
            Return pDataRange
        End Get
    End Property

    Friend Overrides ReadOnly Property ScrollRange() As Object
        Get
            Return pScrollRange
        End Get
    End Property

    Friend Overrides ReadOnly Property isScrollbarVisible() As Boolean
        Get
            Return pScrollY
        End Get
    End Property

    Friend ReadOnly Property X1() As Integer Implements IBExNavBlockClipArea.X1
        Get
            Return ItemRange.Column
        End Get
    End Property

    Friend ReadOnly Property Y1() As Integer Implements IBExNavBlockClipArea.Y1
        Get
            Return ItemRange.Row
        End Get
    End Property

    Friend ReadOnly Property X2() As Integer Implements IBExNavBlockClipArea.X2
        Get
            Return X1 + ItemRange.Columns.Count - 1
        End Get
    End Property

    Friend ReadOnly Property Y2() As Integer Implements IBExNavBlockClipArea.Y2
        Get
            Return Y1 + ItemRange.Rows.Count - 1
        End Get
    End Property

    Friend ReadOnly Property NrNavBlockRows() As Integer Implements IBExNavBlockClipArea.NrNavBlockRows
        Get
            Return Item.RecordCount()
        End Get
    End Property

    Friend ReadOnly Property NrNavBlockColumns() As Integer Implements IBExNavBlockClipArea.NrNavBlockColumns
        Get
            Return Math.Max(1, Item.ColumnCount())
        End Get
    End Property

    ''' <summary>
    ''' Recalculates ItemRange, DataRange and ScrollRange for the block's rows and the current
    ''' offset. Full grows the range to every row (up to the sheet's last row), Clip and Scroll keep
    ''' the item's last row; Scroll needs a scroll bar when the rows do not fit.
    ''' </summary>
    Public Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean Implements IBExNavBlockClipArea.RecalcBuffer
        Try
            pItemRange = oItem.Range
            pItemSheet = oItem.Worksheet
        Catch ex As dramevel.bi.et.analyzer.api.BExItem.DeleteMe
            Return False
        End Try
        pScrollY = False
        If pItemRange Is Nothing Then Return False

        Dim lX1 As Integer = pItemRange.Column
        Dim lY1 As Integer = pItemRange.Row
        Dim lX2 As Integer = lX1 + NrNavBlockColumns - 1
        Dim lY2 As Integer
        Select Case oClipModeY
            Case ClipMode.Full
                lY2 = lY1 + Math.Max(1, NrNavBlockRows) - 1
            Case ClipMode.Clip
                lY2 = oItem.Y2
            Case Else
                lY2 = oItem.Y2
                If lY2 < lY1 + NrNavBlockRows - 1 Then
                    pScrollY = True
                Else
                    pOffsetY = 0
                End If
        End Select
        If lY2 > oItem.Application.MaxRow Then
            If iWithMessage Then
                oItem.Application.Messages.AddRenderMessage(BExAddInTexts.ResultSetDoesNotFitTooManyRows, _
                    dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExNavBlockClipArea.RecalcBuffer", "", "", False, "", "", "", "")
            End If
            lY2 = oItem.Application.MaxRow
        End If
        ' An item being created (a 3.x upgrade) has no last row yet: nothing to buffer.
        If lY2 < lY1 Then Return False
        ' The scroll bar takes the last row, so a scrolling area keeps at least one row above it.
        If pScrollY AndAlso lY2 = lY1 Then lY2 += 1

        pItemRange = pItemSheet.Range(pItemSheet.Cells(lY1, lX1), pItemSheet.Cells(lY2, lX2))
        If pScrollY Then
            pDataRange = pItemSheet.Range(pItemSheet.Cells(lY1, lX1), pItemSheet.Cells(lY2 - 1, lX2))
        Else
            pDataRange = pItemRange
        End If
        pScrollRange = pItemSheet.Range(pItemSheet.Cells(lY2, lX1), pItemSheet.Cells(lY2, lX2))
        Return True
    End Function

    ''' <summary>The block rows shown: all (Full), those that fit (Clip), or the scrolled window (Scroll).</summary>
    Friend Function GetClipPart() As BExNavBlockClipPart Implements IBExNavBlockClipArea.GetClipPart
        Dim lPart As New BExNavBlockClipPart
        Dim lRows As Integer = NrNavBlockRows
        Dim lFirst As Integer = 1
        Dim lLast As Integer
        Select Case oClipModeY
            Case ClipMode.Full
                lLast = Math.Min(lRows, oItem.Application.MaxRow - Y1 + 1)
            Case ClipMode.Clip
                lLast = Math.Min(lRows, ItemRange.Rows.Count)
            Case Else
                lFirst = 1 + pOffsetY
                lLast = pOffsetY + Math.Min(lRows - pOffsetY, CInt(ItemRange.Rows.Count) - If(pScrollY, 1, 0))
        End Select
        lPart.P1 = New Point(1, lFirst)
        lPart.P2 = New Point(NrNavBlockColumns, lLast)
        Return lPart
    End Function

    Friend Overrides Sub SetAttributes(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
        MyBase.SetAttributes(iParameter)
        ' An offset of one clip mode does not fit another: a new mode starts at the top.
        If pOldClipModeY <> oClipModeY Then
            pOffsetY = 0
            pOldClipModeY = oClipModeY
        End If
        ' The item's (new) range is the area's from now on: the block's AdjustRange keeps it when clipping.
        RecalcBuffer()
    End Sub

    Friend Sub OnDispose()
        pItemRange = Nothing
        pItemSheet = Nothing
        pDataRange = Nothing
        pScrollRange = Nothing
    End Sub

#Region "Scrolling"
    ''' <summary>Moves the window to iOffset (kept between 0 and the last full window) and draws the block again.</summary>
    Private Sub ScrollTo(ByVal iOffset As Integer)
        pCurrentlyScrolling = True
        pOffsetY = Math.Max(0, Math.Min(iOffset, NrNavBlockRows - DataRange.Rows.Count))
        RecalcBuffer()
        Item.Application.LocalBeforeRender()
        Try
            ItemRange.Clear()
            Item.RemoveOldShapes()
            oItem.Render()
        Catch ex As COMException
            Trace.WriteLine("BExNavBlockClipArea.ScrollTo: " & ex.Message)
        End Try
        Item.Application.LocalAfterRender()
        pCurrentlyScrolling = False
    End Sub

    Protected Overrides Sub ScrollUp()
        If ScrollUpPossible() Then ScrollTo(pOffsetY - 1)
    End Sub

    Protected Overrides Sub ScrollDown()
        If ScrollDownPossible() Then ScrollTo(pOffsetY + 1)
    End Sub

    Protected Overrides Sub ScrollPageUp()
        If ScrollUpPossible() Then ScrollTo(pOffsetY - DataRange.Rows.Count)
    End Sub

    Protected Overrides Sub ScrollPageDown()
        If ScrollDownPossible() Then ScrollTo(pOffsetY + DataRange.Rows.Count)
    End Sub

    Protected Overrides Sub ScrollTop()
        If ScrollUpPossible() Then ScrollTo(0)
    End Sub

    Protected Overrides Sub ScrollBottom()
        If ScrollDownPossible() Then ScrollTo(NrNavBlockRows)
    End Sub

    Protected Overrides Function ScrollUpPossible() As Boolean
        Return pScrollY AndAlso pOffsetY > 0
    End Function

    Protected Overrides Function ScrollDownPossible() As Boolean
        Return pScrollY AndAlso pOffsetY + DataRange.Rows.Count < NrNavBlockRows
    End Function

    ' The block does not scroll horizontally.
    Protected Overrides Sub ScrollLeft()
    End Sub

    Protected Overrides Sub ScrollRight()
    End Sub

    Protected Overrides Sub ScrollPageLeft()
    End Sub

    Protected Overrides Sub ScrollPageRight()
    End Sub

    Protected Overrides Sub ScrollLeftMost()
    End Sub

    Protected Overrides Sub ScrollRightMost()
    End Sub

    Protected Overrides Function ScrollLeftPossible() As Boolean
        Return False
    End Function

    Protected Overrides Function ScrollRightPossible() As Boolean
        Return False
    End Function
#End Region

End Class
