Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

''' <summary>
''' Base of the areas that place an item's result into its sheet range (grid, message list,
''' navigation block). It keeps the clip mode of each axis (attributes CLIPMODEX, CLIPMODEY:
''' FULLSIZE grows the range to the whole result, CLIP cuts it at the item's range, SCROLL and
''' SCROLLKEEPLEAD cut it and scroll, SCROLLKEEPLEAD keeping the lead rows and columns in place),
''' draws the scroll icons into the ScrollRange and hands their clicks to the scroll steps.
''' </summary>
<CLSCompliant(False)>
Public MustInherit Class BExClipAreaAbstract
    Implements IBExClipArea

    Public Enum ClipMode
        Full
        Clip
        Scroll
        ScrollKeepLead
    End Enum

    Protected Const cScrollUp As String = "ScrollUp"
    Protected Const cScrollDown As String = "ScrollDown"
    Protected Const cScrollLeft As String = "ScrollLeft"
    Protected Const cScrollRight As String = "ScrollRight"
    Protected Const cScrollPageUp As String = "ScrollPageUp"
    Protected Const cScrollPageDown As String = "ScrollPageDown"
    Protected Const cScrollPageLeft As String = "ScrollPageLeft"
    Protected Const cScrollPageRight As String = "ScrollPageRight"
    Protected Const cScrollTop As String = "ScrollTop"
    Protected Const cScrollBottom As String = "ScrollBottom"
    Protected Const cScrollLeftMost As String = "ScrollLeftMost"
    Protected Const cScrollRightMost As String = "ScrollRightMost"

    ''' <summary>Horizontal distance between two scroll icons, in points.</summary>
    Private Const cIconDistance As Integer = 15

    Protected ReadOnly oItem As BExExcelItem
    Protected oClipModeX As ClipMode = ClipMode.Full
    Protected oClipModeY As ClipMode = ClipMode.Full
    Protected pCurrentlyScrolling As Boolean
    Private pScrollShapes As New List(Of BExShape)

    Public Sub New(ByVal iItem As BExExcelItem)
        oItem = iItem
    End Sub

    Friend ReadOnly Property ClipModeX() As ClipMode
        Get
            Return oClipModeX
        End Get
    End Property

    Friend ReadOnly Property ClipModeY() As ClipMode
        Get
            Return oClipModeY
        End Get
    End Property

    Friend MustOverride ReadOnly Property ScrollRange() As Object Implements IBExClipArea.ScrollRange
    Friend MustOverride ReadOnly Property isScrollbarVisible() As Boolean Implements IBExClipArea.isScrollbarVisible

    Friend ReadOnly Property isCurrentlyScrolling() As Boolean Implements IBExClipArea.isCurrentlyScrolling
        Get
            Return pCurrentlyScrolling
        End Get
    End Property

#Region "Attributes"
    Private Shared ReadOnly psModeNames As String() = {"FULLSIZE", "CLIP", "SCROLL", "SCROLLKEEPLEAD"}

    Friend Overridable Sub SetAttributes(ByVal iParameter As BExParameter) Implements IBExClipArea.SetAttributes
        If iParameter.Exist("CLIPMODEX") Then oClipModeX = ModeOf(iParameter("CLIPMODEX"))
        If iParameter.Exist("CLIPMODEY") Then oClipModeY = ModeOf(iParameter("CLIPMODEY"))
    End Sub

    ''' <summary>FULLSIZE, and any value that is no clip mode, is Full.</summary>
    Private Shared Function ModeOf(ByVal iName As String) As ClipMode
        Return CType(Math.Max(0, Array.IndexOf(psModeNames, iName)), ClipMode)
    End Function

    Friend Sub GetAttributes(ByRef iPropList As ArrayList) Implements IBExClipArea.GetAttributes
        Dim lProperty As BExDeSer_ItemProp
        lProperty.Name = "CLIPMODEX"
        lProperty.Value = psModeNames(oClipModeX)
        iPropList.Add(lProperty)
        lProperty.Name = "CLIPMODEY"
        lProperty.Value = psModeNames(oClipModeY)
        iPropList.Add(lProperty)
    End Sub
#End Region

#Region "Scroll bar"
    ''' <summary>
    ''' Draws the scroll icons side by side from the left of the ScrollRange: for a scrolling Y
    ''' axis top, page up, up (while up is possible) and down, page down, bottom (while down is
    ''' possible), then the same for a scrolling X axis.
    ''' </summary>
    Friend Sub RenderScrollBar() Implements IBExClipArea.RenderScrollBar
        DeleteShapes()
        If ScrollRange Is Nothing Then Return
        Dim lIcons As New List(Of String)
        If oClipModeY = ClipMode.Scroll OrElse oClipModeY = ClipMode.ScrollKeepLead Then
            If ScrollUpPossible() Then lIcons.AddRange({cScrollTop, cScrollPageUp, cScrollUp})
            If ScrollDownPossible() Then lIcons.AddRange({cScrollDown, cScrollPageDown, cScrollBottom})
        End If
        If oClipModeX = ClipMode.Scroll OrElse oClipModeX = ClipMode.ScrollKeepLead Then
            If ScrollLeftPossible() Then lIcons.AddRange({cScrollLeftMost, cScrollPageLeft, cScrollLeft})
            If ScrollRightPossible() Then lIcons.AddRange({cScrollRight, cScrollPageRight, cScrollRightMost})
        End If
        For i As Integer = 0 To lIcons.Count - 1
            Dim lPoint As New Point(CInt(ScrollRange.Left) + 2 + i * cIconDistance, CInt(ScrollRange.Top) + 2)
            Try
                Dim lShape As BExShape = BExShape.CreateShapeFromFile(lIcons(i), oItem.Worksheet, BExSharedImageList.FileName(IconOf(lIcons(i))), _
                    oItem, "", lIcons(i), False, BExShape.BExShapePlacement.Move, False, ScrollRange, lPoint)
                AddHandler lShape.Clicked, AddressOf OnScroll
                pScrollShapes.Add(lShape)
            Catch ex As BExShape.FailedToAddPicture
                Trace.WriteLine("BExClipAreaAbstract.RenderScrollBar: " & lIcons(i))
            End Try
        Next
    End Sub

    ''' <summary>The picture of a scroll icon: back for the steps up and left, next for the others.</summary>
    Private Shared Function IconOf(ByVal iCommand As String) As BExSharedImageList.BExImage
        Select Case iCommand
            Case cScrollUp, cScrollPageUp, cScrollTop, cScrollLeft, cScrollPageLeft, cScrollLeftMost
                Return BExSharedImageList.BExImage.msappBack
            Case Else
                Return BExSharedImageList.BExImage.msappNext
        End Select
    End Function

    Friend Sub RenderNoScrollBar() Implements IBExClipArea.RenderNoScrollBar
        DeleteShapes()
    End Sub

    ''' <summary>Deletes the scroll icons; an icon already gone from the sheet is skipped.</summary>
    Friend Sub DeleteShapes()
        For Each lShape As BExShape In pScrollShapes
            RemoveHandler lShape.Clicked, AddressOf OnScroll
            Try
                lShape.Delete(oItem.Application)
            Catch ex As COMException
            End Try
        Next
        pScrollShapes.Clear()
    End Sub

    ''' <summary>A scroll icon was clicked: its command picks the scroll step (with a server state only).</summary>
    Friend Overridable Sub OnScroll(ByVal iShape As BExShape, ByVal iParent As BExItem)
        If Not oItem.Application.ServerStateExists Then Return
        Select Case iShape.Command
            Case cScrollUp : ScrollUp()
            Case cScrollDown : ScrollDown()
            Case cScrollLeft : ScrollLeft()
            Case cScrollRight : ScrollRight()
            Case cScrollPageUp : ScrollPageUp()
            Case cScrollPageDown : ScrollPageDown()
            Case cScrollPageLeft : ScrollPageLeft()
            Case cScrollPageRight : ScrollPageRight()
            Case cScrollTop : ScrollTop()
            Case cScrollBottom : ScrollBottom()
            Case cScrollLeftMost : ScrollLeftMost()
            Case cScrollRightMost : ScrollRightMost()
        End Select
    End Sub
#End Region

#Region "Scroll steps"
    Protected MustOverride Sub ScrollUp()
    Protected MustOverride Sub ScrollDown()
    Protected MustOverride Sub ScrollLeft()
    Protected MustOverride Sub ScrollRight()
    Protected MustOverride Sub ScrollPageUp()
    Protected MustOverride Sub ScrollPageDown()
    Protected MustOverride Sub ScrollPageLeft()
    Protected MustOverride Sub ScrollPageRight()
    Protected MustOverride Sub ScrollTop()
    Protected MustOverride Sub ScrollBottom()
    Protected MustOverride Sub ScrollLeftMost()
    Protected MustOverride Sub ScrollRightMost()
    Protected MustOverride Function ScrollUpPossible() As Boolean
    Protected MustOverride Function ScrollDownPossible() As Boolean
    Protected MustOverride Function ScrollLeftPossible() As Boolean
    Protected MustOverride Function ScrollRightPossible() As Boolean
#End Region

End Class
