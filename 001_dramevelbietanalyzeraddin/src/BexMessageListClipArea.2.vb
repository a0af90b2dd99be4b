' Computes the worksheet rectangle a message list item is drawn into, and clips or scrolls it
' vertically according to the Y clip mode. RecalcBuffer derives the item, data and scroll-bar
' ranges from the item's range and from NrMessageListRows, the count of messages that pass the
' display filter. getYBottom and GetClipPart turn the clip mode and the vertical offset pOffsetY
' into a 1-based window of message rows. Scroll commands reach OnScroll, change pOffsetY between
' BeforeScroll and AfterScroll, and AfterScroll rebuilds the ranges and re-renders the item.
' SetAttributes resets the offset whenever the Y clip mode changes.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.resources.BExAddInTexts


<CLSCompliant(False)> _
Public Class BExMessageListClipArea : Inherits BExClipAreaAbstract
    Implements IBExMessageListClipArea


#Region "Member-Variables"

    Friend ReadOnly Property ItemRange() As Object
        Get
            Return pItemRange
        End Get
    End Property

    Friend ReadOnly Property ItemSheet() As Object
        Get
            Return pItemSheet
        End Get
    End Property

    Friend ReadOnly Property DataRange() As Object
        Get
            Return pDataRange
        End Get
    End Property

    Friend Overrides ReadOnly Property ScrollRange() As Object
        Get
            Return pScrollRange
        End Get
    End Property


    ''' <summary>
    ''' Mirrors pScrollY, which RecalcBuffer sets only in Scroll mode when the messages run past the
    ''' item's bottom row.
    ''' </summary>
    Friend Overrides ReadOnly Property isScrollBarVisible() As Boolean
        Get
            Return pScrollY
        End Get
    End Property

    Friend ReadOnly Property X1() As Integer
        Get
            Return pItemRange.column
        End Get
    End Property

    Friend ReadOnly Property Y1() As Integer
        Get
            Return pItemRange.row
        End Get
    End Property

    ''' <summary>
    ''' Inclusive right column, e.g. a range starting at column 3 with 4 columns gives 3 + 4 - 1 =
    ''' 6.
    ''' </summary>
    Friend ReadOnly Property X2() As Integer
        Get
            Return X1 + pItemRange.Columns.Count - 1
        End Get
    End Property

    Friend ReadOnly Property Y2() As Integer
        Get
            Return Y1 + pItemRange.Rows.Count - 1
        End Get
    End Property

    Private ReadOnly Property Item() As BExItemMessageList
        Get
            Return oItem
        End Get
    End Property

    Private ReadOnly Property Result() As BExResult
        Get
            Return oItem.DataProvider.Result
        End Get
    End Property

#End Region


#Region "public methods"

#Region "Some Property-Gets"


    ''' <summary>
    ''' Recomputed on every read by walking all application messages, so RecalcBuffer and getYBottom
    ''' pay for the loop each time they use it. Unknown and error messages are always counted;
    ''' warnings, successes and information messages count only when the item's matching display
    ''' flag is set.
    ''' </summary>
    Friend ReadOnly Property NrMessageListRows() As Integer
        Get

            Dim Count As Integer = 0
            With CType(oItem, BExItemMessageList)

                Dim bem As BExMessage
                For Each bem In oItem.Application.Messages

                    ' Each matching test jumps to dispFound to count the message; a message
                    ' failing the last test jumps to [continue] and skips the increment.
                    If bem.MsgTy = BExMessage.MessageType.meUkn Then GoTo dispFound
                    If bem.MsgTy = BExMessage.MessageType.meErr Then GoTo dispFound

                    If Not (.pDisplayWarning And bem.MsgTy = BExMessage.MessageType.meWrn) Then GoTo C1
                    GoTo dispFound
C1:
                    If Not (.pDisplaySuccess And bem.MsgTy = BExMessage.MessageType.meSuc) Then GoTo C2
                    GoTo dispFound
C2:
                    If Not (.pDisplayInformation And bem.MsgTy = BExMessage.MessageType.meInf) Then GoTo [continue]
                    GoTo dispFound

dispFound:
                    Count = Count + 1
[continue]:
                Next

            End With
            Return Count

        End Get

    End Property


#End Region


#Region "Constructors"


    ''' <summary>
    ''' Recording Full as the previous mode means the first SetAttributes that selects another mode
    ''' resets the offset.
    ''' </summary>
    Public Sub New(ByVal iItem As BExItemMessageList)
        MyBase.New(iItem)
        pOffsetY = 0
        pOldClipModeY = BExClipAreaAbstract.ClipMode.Full
    End Sub

#End Region


    Protected Shared Function Min(ByVal iX As Integer, ByVal iY As Integer) As Integer
        If iX > iY Then Return iY
        Return iX
    End Function


    ''' <summary>
    ''' Returns False without touching the stored ranges when the item signals DeleteMe, when no
    ''' server state exists, when variables are not submitted, or when the item has no range.
    ''' Otherwise it rebuilds pItemRange, pDataRange and pScrollRange and returns True.
    ''' </summary>
    Public Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean

        Dim xMinusPos As Integer = 1
        Dim startColumn, startRow, lastRow, lastColumn As Integer
        Dim bExAPIRange As Object
        Dim countResultCols As Integer

        Try
            pItemRange = oItem.Range
            pItemSheet = oItem.Worksheet
        Catch e As BExItem.DeleteMe
            Return False
        End Try

        pScrollY = False
        If oItem Is Nothing Then
            Return False
        Else
            If Not oItem.Application.ServerStateExists Then
                Return False
            Else
                If Not oItem.Application.VariableContainer.Submitted Then
                    Return False
                End If
            End If
        End If
        bExAPIRange = oItem.Range
        If bExAPIRange Is Nothing Then Return False

        startColumn = bExAPIRange.column
        startRow = bExAPIRange.row
        lastColumn = bExAPIRange.columns.Count + bExAPIRange.column - 1

        countResultCols = 0
        With bExAPIRange
            ' Spare rows when fewer messages than item rows, e.g. a 10-row item with 4 messages
            ' gives 6. Clip and Scroll then use Y2 - 6, so the range shrinks to the messages.
            If Not (NrMessageListRows = 0) And (NrMessageListRows < bExAPIRange.Rows.Count) Then
                countResultCols = bExAPIRange.Rows.Count - NrMessageListRows
            End If
        End With

        pScrollY = False
        Select Case oClipModeY
            Case BExClipAreaAbstract.ClipMode.Full
                ' With startRow 5 and 4 messages, lastRow = 5 + 4 - 1 = 8. With zero messages,
                ' Min(0, 1) = 0 keeps lastRow at startRow, so one row remains. When messages
                ' outnumber the item's rows, the range grows past the item.
                If NrMessageListRows < bExAPIRange.Rows.Count Then
                    lastRow = startRow + NrMessageListRows - Min(NrMessageListRows, 1)
                Else
                    lastRow = startRow + NrMessageListRows - 1
                End If

            Case BExClipAreaAbstract.ClipMode.Clip 'OK
                lastRow = oItem.Y2 - countResultCols

            ' E.g. Y2 = 14, startRow 5 and 12 messages: 5 + 12 = 17 > 14, so the scroll bar is
            ' shown; when everything fits, the offset returns to the top.
            Case BExClipAreaAbstract.ClipMode.Scroll 'OK
                lastRow = oItem.Y2 - countResultCols
                If oItem.Y2 < startRow + NrMessageListRows Then
                    pScrollY = True
                Else
                    pOffsetY = 0
                End If
        End Select

        ' Caps the range at the application's maximum row and optionally records a warning.
        If lastRow > oItem.Application.MaxRow Then
            If iWithMessage Then Item.Application.Messages.AddRenderMessage(ResultSetDoesNotFitTooManyRows, BExMessage.MessageType.meWrn, "BExMessageListClipArea.RecalcBuffer", "", "", False)
            lastRow = oItem.Application.MaxRow
        End If
        ' For BOK/BExMLA - Icon
        ' If ScrollBar is used one more row is needed
        If (isScrollBarVisible AndAlso lastRow - startRow = 0) Then
            lastRow += 1
        End If
        ' Clamps all bounds to 1 so the cells() calls below receive valid indices.
        If startRow < xMinusPos Then startRow = xMinusPos
        If startColumn < xMinusPos Then startColumn = xMinusPos
        If lastRow < xMinusPos Then lastRow = xMinusPos
        If lastColumn < xMinusPos Then lastColumn = xMinusPos

        pItemRange = pItemSheet.range(pItemSheet.cells(startRow, startColumn), pItemSheet.cells(lastRow, lastColumn))
        ' With a scroll bar, DataRange excludes the last row; ScrollRange is always that last row.
        If isScrollBarVisible Then
            pDataRange = pItemSheet.range(pItemSheet.cells(startRow, startColumn), pItemSheet.cells(lastRow - 1, lastColumn))
        Else
            pDataRange = pItemRange
        End If
        pScrollRange = pItemSheet.range(pItemSheet.cells(lastRow, startColumn), pItemSheet.cells(lastRow, lastColumn))

        Return True

    End Function


    ''' <summary>
    ''' The part is relative to the message list, not the sheet: columns 1 to the item's column
    ''' count, rows from getYBottom.
    ''' </summary>
    Friend Function GetClipPart() As BExMessageListClipPart Implements IBExMessageListClipArea.GetClipPart

        Dim p1, p2 As New Point
        Dim part As New BExMessageListClipPart
        p1.X = 1
        p2.X = oItem.Range.columns.Count
        If getYBottom(p1, p2) Then
            part.P1 = p1
            part.P2 = p2
            Return part
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Resets the offset on a clip mode change, so an offset from Scroll mode is not applied in
    ''' another mode.
    ''' </summary>
    Friend Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)
        If Not pOldClipModeY = oClipModeY Then
            pOffsetY = 0
            pOldClipModeY = oClipModeY
        End If
    End Sub


#End Region


#Region "internal methods"

    ''' <summary>
    ''' Drops the held worksheet and range references.
    ''' </summary>
    Friend Sub OnDispose()
        pItemRange = Nothing
        pItemSheet = Nothing
        pDataRange = Nothing
        pScrollRange = Nothing
    End Sub

#End Region


#Region "private methods"

    ''' <summary>
    ''' Scroll example: offset 3, 12 messages, 6 item rows with a scroll bar: yTop = 4 and yBottom =
    ''' 3 + Min(9, 5) = 8, so messages 4 to 8 are shown. Full mode is capped by the rows left down
    ''' to the maximum row.
    ''' </summary>
    Private Function getYBottom(ByRef cP1 As Point, ByRef cP2 As Point) As Boolean

        Dim addHorzScroll As Integer = 0
        Dim addVertScroll As Integer = 0

        If isScrollBarVisible Then
            addHorzScroll = 1
        End If

        Dim yTop As Integer
        Dim yBottom As Integer

        Select Case oClipModeY
            Case BExClipAreaAbstract.ClipMode.Full
                yTop = 1
                yBottom = Min(NrMessageListRows, Item.Application.MaxRow - Y1 + 1)

            Case BExClipAreaAbstract.ClipMode.Clip
                yTop = 1
                yBottom = Min(NrMessageListRows, ItemRange.Rows.Count)
            Case BExClipAreaAbstract.ClipMode.Scroll
                yTop = 1 + pOffsetY
                yBottom = pOffsetY + Min(NrMessageListRows - pOffsetY, ItemRange.Rows.Count - addHorzScroll)
        End Select

        cP1.Y = yTop
        cP2.Y = yBottom

        Return True

    End Function


#End Region


#Region "private methods /internal methods for scrolling"


    ''' <summary>
    ''' Set here and cleared at the end of AfterScroll, bracketing each scroll step.
    ''' </summary>
    Private Sub BeforeScroll()
        pCurrentlyScrolling = True
    End Sub

    Friend Overrides Sub OnScroll(ByVal iShape As BExShape, ByVal iParent As BExItem)
        'Jede Scroll-Funktion muss folgende Bedingungen überprüfen:
        Try
            ' Scroll only when server state exists and the single data provider refresh condition
            ' does not hold. COM failures are traced rather than raised.
            If oItem.Application.ServerStateExists And Not (oItem.Application.Properties.SupportSingleDataProviderRefresh And BExUtil.CheckServerSingleDPRefresh()) Then

                If iShape.Command = cScrollDown Then
                    ScrollDown()
                ElseIf iShape.Command = cScrollUp Then
                    ScrollUp()
                ElseIf iShape.Command = cScrollLeft Then
                    ScrollLeft()
                ElseIf iShape.Command = cScrollRight Then
                    ScrollRight()

                ElseIf iShape.Command = cScrollPageDown Then
                    ScrollPageDown()
                ElseIf iShape.Command = cScrollPageUp Then
                    ScrollPageUp()
                ElseIf iShape.Command = cScrollPageLeft Then
                    ScrollPageLeft()
                ElseIf iShape.Command = cScrollPageRight Then
                    ScrollPageRight()

                ElseIf iShape.Command = cScrollBottom Then
                    ScrollBottom()
                ElseIf iShape.Command = cScrollTop Then
                    ScrollTop()
                ElseIf iShape.Command = cScrollLeftMost Then
                    ScrollLeftMost()
                ElseIf iShape.Command = cScrollRightMost Then
                    ScrollRightMost()
                End If
            End If
        Catch ex As COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: ranges are rebuilt with the new offset before old cells and shapes are
    ''' cleared and the item is re-rendered. Each stage has its own Try, so a COM failure while
    ''' clearing still lets rendering and LocalAfterRender run; only the clearing failure is also
    ''' added as an error message.
    ''' </summary>
    Private Sub AfterScroll()
        RecalcBuffer()
        Item.Application.LocalBeforeRender()
        Try
            ItemRange.Clear()
            Item.RenderRemoveOldShapes()
            RenderNoScrollBar()
        Catch ex As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" & ex.Message)
            Item.Application.Messages.AddRenderMessage(Item.Name & ": " & ex.Message, BExMessage.MessageType.meErr, "ITEM", "", "", False)
        End Try
        Try
            oItem.Render()
        Catch ex As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" & ex.Message)
        End Try
        Try
            Item.Application.LocalAfterRender()
        Catch ex As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" & ex.Message)
        End Try

        pCurrentlyScrolling = False
    End Sub

    Protected Overrides Sub ScrollLeft()
    End Sub

    Protected Overrides Sub ScrollRight()
    End Sub

    ''' <summary>
    ''' The guard only passes in Scroll mode with a positive offset, so the decrement never goes
    ''' below 0.
    ''' </summary>
    Protected Overrides Sub ScrollUp()
        If Not ScrollUpPossible() Then Return
        BeforeScroll()
        pOffsetY = pOffsetY - 1
        AfterScroll()
    End Sub

    ''' <summary>
    ''' The guard only passes while the last visible row is below the message count.
    ''' </summary>
    Protected Overrides Sub ScrollDown()

        If Not ScrollDownPossible() Then Return
        BeforeScroll()
        pOffsetY = pOffsetY + 1
        AfterScroll()
    End Sub

    Protected Overrides Sub ScrollPageLeft()
    End Sub

    Protected Overrides Sub ScrollPageRight()
    End Sub


    ''' <summary>
    ''' A page is the data row count, excluding the scroll-bar row. E.g. offset 3 with 5 data rows
    ''' gives -2, which is clamped to 0.
    ''' </summary>
    Protected Overrides Sub ScrollPageUp()

        Dim pageSize As Integer
        If Not ScrollUpPossible() Then Return
        BeforeScroll()
        If ClipModeY = BExClipAreaAbstract.ClipMode.Scroll Then pageSize = Me.DataRange.Rows.Count
        pOffsetY = pOffsetY - pageSize
        If pOffsetY < 0 Then pOffsetY = 0
        AfterScroll()

    End Sub

    ''' <summary>
    ''' newOffset is the largest offset that still fills the data rows. E.g. 12 messages and 5 data
    ''' rows give 7, so offset 4 + 5 = 9 is clamped to 7.
    ''' </summary>
    Protected Overrides Sub ScrollPageDown()
        Dim newOffset As Integer
        Dim pageSize As Integer
        If Not ScrollDownPossible() Then Return
        BeforeScroll()
        newOffset = NrMessageListRows - DataRange.Rows.Count
        If ClipModeY = BExClipAreaAbstract.ClipMode.Scroll Then pageSize = Me.DataRange.Rows.Count
        pOffsetY = pOffsetY + pageSize
        If pOffsetY < 0 Then pOffsetY = 0
        If pOffsetY > newOffset Then pOffsetY = newOffset
        AfterScroll()
    End Sub

    ''' <summary>
    ''' Jumps straight to the same largest offset as ScrollPageDown, clamped at 0 when all messages
    ''' fit.
    ''' </summary>
    Protected Overrides Sub ScrollBottom()
        Dim addHorzScroll As Integer = 0
        If Not ScrollDownPossible() Then Return
        BeforeScroll()
        If isScrollBarVisible Then
            addHorzScroll = 1
        End If
        If ClipModeY = BExClipAreaAbstract.ClipMode.Scroll Then
            pOffsetY = NrMessageListRows - Me.DataRange.Rows.Count
        End If
        If pOffsetY < 0 Then pOffsetY = 0
        AfterScroll()
    End Sub

    Protected Overrides Sub ScrollTop()
        If Not ScrollUpPossible() Then Return
        BeforeScroll()
        pOffsetY = 0
        AfterScroll()
    End Sub

    Protected Overrides Sub ScrollRightMost()
    End Sub

    Protected Overrides Sub ScrollLeftMost()
    End Sub


    Protected Overrides Function ScrollLeftPossible() As Boolean
    End Function

    Protected Overrides Function ScrollRightPossible() As Boolean
    End Function

    ''' <summary>
    ''' Only Scroll mode can move, and only when not already at the top.
    ''' </summary>
    Protected Overrides Function ScrollUpPossible() As Boolean

        Select Case oClipModeY
            Case BExClipAreaAbstract.ClipMode.Full, BExClipAreaAbstract.ClipMode.Clip
                Return False
            Case BExClipAreaAbstract.ClipMode.Scroll
                If pOffsetY > 0 Then Return True
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Compares the message count with the last visible row of the current clip part; e.g. 12
    ''' messages with rows 4 to 8 shown allows scrolling down.
    ''' </summary>
    Protected Overrides Function ScrollDownPossible() As Boolean

        Select Case oClipModeY
            Case BExClipAreaAbstract.ClipMode.Full, BExClipAreaAbstract.ClipMode.Clip
                Return False
            Case BExClipAreaAbstract.ClipMode.Scroll
                ' Logik nach Offsets
                Dim p1 As BExMessageListClipPart = GetClipPart()
                If p1 Is Nothing Then Return False
                If NrMessageListRows > p1.P2.Y Then Return True
        End Select
        Return False

    End Function

#End Region


    Private Class ChangeLogEntry
    End Class

End Class
