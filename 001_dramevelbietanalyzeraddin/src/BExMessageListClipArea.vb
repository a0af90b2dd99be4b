' Tracks the worksheet block that a message list item occupies and scrolls vertically through the
' messages it shows. RecalcBuffer reads the item's range and counts the messages to display. It
' then sizes the item, data and scroll-bar ranges from the vertical clip mode, and GetClipPart
' turns the current offset into a 1-based window of message rows. Scroll commands arrive through
' OnScroll, which moves pOffsetY; AfterScroll then recomputes the buffer and re-renders the item
' between the application's before- and after-render calls. pOffsetY is shared by all of these, is
' reset when the clip mode changes, and the scroll methods change it only in Scroll mode.
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api

<System.CLSCompliant(False)> _
Public Class BExMessageListClipArea
    Inherits BExClipAreaAbstract
    Implements IBExMessageListClipArea
    Private pItemRange As Object
    Private pItemSheet As Object
    Private pDataRange As Object
    Private pScrollRange As Object
    ''' <summary>
    ''' True when Scroll mode is active and the messages would run past the item's bottom row, so
    ''' the last row of the block becomes a scroll-bar row.
    ''' </summary>
    Private pScrollY As Boolean
    ''' <summary>
    ''' Number of messages skipped at the top of the list in Scroll mode; 0 shows the list from its
    ''' first message.
    ''' </summary>
    Private pOffsetY As Integer = 0
    ''' <summary>
    ''' Last vertical clip mode seen by SetAttributes, kept so that a change of mode can be
    ''' detected.
    ''' </summary>
    Private pOldClipModeY As BExClipAreaAbstract.ClipMode = ClipMode.Full


    Friend ReadOnly Property ItemRange() As Object Implements IBExMessageListClipArea.ItemRange
        Get
            Return Me.pItemRange
        End Get
    End Property
    Friend ReadOnly Property ItemSheet() As Object Implements IBExMessageListClipArea.ItemSheet
        Get
            Return Me.pItemSheet
        End Get
    End Property
    Friend ReadOnly Property DataRange() As Object Implements IBExMessageListClipArea.DataRange
        Get
            Return Me.pDataRange
        End Get
    End Property
    Friend Overrides ReadOnly Property ScrollRange() As Object
        Get
            Return Me.pScrollRange
        End Get
    End Property
    Friend Overrides ReadOnly Property isScrollBarVisible() As Boolean
        Get
            Return Me.pScrollY
        End Get
    End Property
    Friend ReadOnly Property X1() As Integer Implements IBExMessageListClipArea.X1
        Get
            Return Me.ItemRange.column
        End Get
    End Property
    Friend ReadOnly Property Y1() As Integer Implements IBExMessageListClipArea.Y1
        Get
            Return Me.ItemRange.row
        End Get
    End Property
    ''' <summary>
    ''' Last column of the item range, e.g. a range starting at column 3 and four columns wide gives
    ''' 3 + 4 - 1 = 6.
    ''' </summary>
    Friend ReadOnly Property X2() As Integer Implements IBExMessageListClipArea.X2
        Get
            Return Me.X1 + Me.ItemRange.Columns.Count - 1
        End Get
    End Property
    Friend ReadOnly Property Y2() As Integer Implements IBExMessageListClipArea.Y2
        Get
            Return Me.Y1 + Me.ItemRange.Rows.Count - 1
        End Get
    End Property
    Private ReadOnly Property Item() As BExItemMessageList
        Get
            Return CType(Me.oItem, BExItemMessageList)
        End Get
    End Property

    Private ReadOnly Property Result() As dramevel.bi.et.analyzer.api.BExResult
        Get
            Return Me.oItem.DataProvider.Result
        End Get
    End Property
    ''' <summary>
    ''' Counts the messages the list shows by walking every application message on each access.
    ''' Errors and exceptions always count, while warnings, success and info messages count only
    ''' when the matching display flag on the item is set. RecalcBuffer reads it several times, so
    ''' each read repeats the enumeration.
    ''' </summary>
    Friend ReadOnly Property NrMessageListRows() As Integer Implements IBExMessageListClipArea.NrMessageListRows
        Get
            Dim nCount As Integer = 0
            Dim t As BExItemMessageList = CType(Me.oItem, BExItemMessageList)
            Dim iter As System.Collections.IEnumerator
            Try
                iter = Me.oItem.Application.Messages.GetEnumerator()
                While iter.MoveNext
                    Dim msg As BExMessage = CType(iter.Current, BExMessage)
                    If _
                        (msg.MsgTy = BExMessage.MessageType.Error) _
                        Or (msg.MsgTy = BExMessage.MessageType.Exeption) _
                        Or ((t.pDisplayWarning) And (msg.MsgTy = BExMessage.MessageType.Warning)) _
                        Or ((t.pDisplaySuccess) And (msg.MsgTy = BExMessage.MessageType.Success)) _
                        Or ((t.pDisplayInformation) And (msg.MsgTy = BExMessage.MessageType.Info)) _
                    Then
                        nCount += 1
                    End If
                End While
            Finally
                ' If GetEnumerator itself throws, iter stays Nothing and this test is false, so
                ' the Finally block does not raise a second error.
                If TypeOf iter Is IDisposable Then
                    TryCast(iter, IDisposable).Dispose()
                End If
            End Try
            Return nCount
        End Get
    End Property
    Public Sub New(ByVal iItem As BExItemMessageList)
        MyBase.New(iItem)
    End Sub 'New

    Protected Shared Function Min(ByVal iX As Integer, ByVal iY As Integer) As Integer
        If iX > iY Then
            Return iY
        Else
            Return iX
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the item, data and scroll ranges and returns False when there is nothing to lay
    ''' out. The item is deleted, has no server state, has unsubmitted variables or has no range.
    ''' pItemRange and pItemSheet are refreshed before those checks. iWithMessage only decides
    ''' whether overflowing the sheet adds a warning.
    ''' </summary>
    Public Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean Implements IBExMessageListClipArea.RecalcBuffer
        Dim nRc As Integer = 1
        Dim nX1 As Integer
        Dim nY1 As Integer
        Dim nX2 As Integer
        Dim nY2 As Integer
        Dim nNrRows As Integer = 0

        Try
            Me.pItemRange = Me.oItem.Range()
            Me.pItemSheet = Me.oItem.Worksheet()
        Catch d As BExItem.DeleteMe
            Return False
        End Try

        Me.pScrollY = False

        If Me.oItem Is Nothing Then
            Return False
        End If
        If Not Me.oItem.Application.ServerStateExists() Then
            Return False
        End If
        If Not Me.oItem.Application.VariableContainer.Submitted Then
            Return False
        End If
        Dim nItemRange = Me.oItem.Range
        If nItemRange Is Nothing Then
            Return False
        End If
        nX1 = nItemRange.column
        nY1 = nItemRange.row
        nX2 = nItemRange.columns.Count + nItemRange.column - 1
        Dim nOffset = 0
        ' nOffset is the number of item rows left over when fewer messages exist than rows, e.g.
        ' 10 rows and 4 messages give 6, which Clip and Scroll subtract from the item's Y2 to
        ' shrink the block.
        If ((Me.NrMessageListRows <> 0) And (Me.NrMessageListRows < nItemRange.Rows.Count)) Then
            nOffset = nItemRange.Rows.Count - Me.NrMessageListRows
        End If
        Me.pScrollY = False

        Select Case Me.oClipModeY
            Case ClipMode.Full
                ' With fewer messages than rows, Min subtracts 1 only when there is at least one
                ' message, so nY1 = 5 with 3 messages gives 7, and with no messages the block
                ' still keeps the single row 5.
                If Me.NrMessageListRows < nItemRange.Rows.Count Then
                    nY2 = nY1 + Me.NrMessageListRows - Min(1, Me.NrMessageListRows)
                Else
                    nY2 = nY1 + Me.NrMessageListRows - 1
                End If
            Case ClipMode.Clip
                nY2 = Me.oItem.Y2 - nOffset
            Case ClipMode.Scroll
                nY2 = Me.oItem.Y2 - nOffset
                ' The scroll bar is needed when the messages starting at nY1 would pass the item's
                ' Y2; otherwise the list fits and the offset returns to the top.
                If Me.oItem.Y2 < nY1 + Me.NrMessageListRows Then
                    Me.pScrollY = True
                Else
                    Me.pOffsetY = 0
                End If
        End Select
        ' Clamps the bottom row to the application's maximum row, warning only when the caller
        ' asked for messages.
        If nY2 > Me.oItem.Application.MaxRow() Then
            If iWithMessage Then
                Me.Item.Application.Messages.AddRenderMessage( _
                         BExAddInTexts.ResultSetDoesNotFitTooManyRows, _
                             dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExMessageListClipArea.RecalcBuffer", _
                             "", "", False, "", "", "", "")
            End If
            nY2 = Me.oItem.Application.MaxRow()
        End If
        ' With a scroll bar the last row is reserved for it, so a one-row block gets a second row;
        ' otherwise the data range below would end above its own start.
        If Me.isScrollBarVisible AndAlso nY2 - nY1 = 0 Then
            nY2 += 1
        End If

        If nY1 < 1 Then nY1 = 1 'to avoid messagebox "TooBigException 1004 -Range" in render
        If nX1 < 1 Then nX1 = 1 'to avoid messagebox "TooBigException 1004 -Range" in render

        If nY2 < 1 Then nY2 = 1  'to avoid messagebox "TooBigException 1004 -Range" in render 
        If nX2 < 1 Then nX2 = 1  'to avoid messagebox "TooBigException 1004 -Range" in render

        ' When the scroll bar is visible, the data range stops one row above nY2, and pScrollRange
        ' always covers row nY2 across the item's columns, even without a scroll bar.
        Me.pItemRange = Me.pItemSheet.range(Me.pItemSheet.cells(nY1, nX1), Me.pItemSheet.cells(nY2, nX2))
        If Me.isScrollBarVisible Then
            Me.pDataRange = Me.pItemSheet.range(Me.pItemSheet.cells(nY1, nX1), _
             Me.pItemSheet.cells(nY2 - 1, nX2))
        Else
            Me.pDataRange = Me.pItemRange
        End If

        Me.pScrollRange = Me.pItemSheet.range(Me.pItemSheet.cells(nY2, nX1), Me.pItemSheet.cells(nY2, nX2))
        Return True

    End Function

    ''' <summary>
    ''' Builds the visible window in coordinates relative to the list: columns 1 to the item's
    ''' column count, rows as message indices from getYBottom.
    ''' </summary>
    Friend Overloads Function GetClipPart() As BExMessageListClipPart
        Dim cP1 As New System.Drawing.Point
        cP1.X = 1
        Dim cP2 As New System.Drawing.Point
        cP2.X = Me.oItem.Range.columns.count
        Dim bOK As Boolean = Me.getYBottom(cP1, cP2)
        If Not bOK Then
            Return Nothing
        End If
        Dim t As New BExMessageListClipPart
        t.P1 = cP1
        t.P2 = cP2
        Return t
    End Function

    ''' <summary>
    ''' Exposes GetClipPart through the interface.
    ''' </summary>
    Function IBExMessageListClipArea_GetClipPart() As BExMessageListClipPart Implements IBExMessageListClipArea.GetClipPart
        Return GetClipPart()
    End Function

    ''' <summary>
    ''' After the base class applies the parameters, a changed vertical clip mode resets the offset
    ''' so the new mode starts at the first message.
    ''' </summary>
    Friend Overrides Sub SetAttributes(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
        MyBase.SetAttributes(iParameter)
        If Not Me.pOldClipModeY = Me.oClipModeY Then
            Me.pOffsetY = 0
            Me.pOldClipModeY = Me.oClipModeY
        End If
    End Sub
    ''' <summary>
    ''' Drops the held worksheet ranges; RecalcBuffer must run again before ItemRange, DataRange or
    ''' ScrollRange are used.
    ''' </summary>
    Friend Sub OnDispose()
        Me.pItemRange = Nothing
        Me.pItemSheet = Nothing
        Me.pDataRange = Nothing
        Me.pScrollRange = Nothing
    End Sub
    ''' <summary>
    ''' Sets the first and last 1-based message indices to show. In Scroll mode with offset 3, 20
    ''' messages and 6 item rows plus a visible scroll bar, nY1 = 4 and nY2 = 3 + Min(17, 5) = 8, so
    ''' messages 4 to 8 fill the 5 data rows. Full mode is limited by the rows left before the
    ''' sheet's maximum row.
    ''' </summary>
    Private Function getYBottom(ByRef cP1 As System.Drawing.Point, ByRef cP2 As System.Drawing.Point) As Boolean
        Dim nY1 As Integer, nY2 As Integer
        Dim nScrollYAdditionalRow As Integer = 0
        Dim nRowAdd As Integer = 0
        If Me.isScrollBarVisible Then nScrollYAdditionalRow = 1

        Select Case Me.oClipModeY
            Case ClipMode.Full
                nY1 = 1
                nY2 = Min(Me.NrMessageListRows, Me.Item.Application.MaxRow - Me.Y1 + 1)
            Case ClipMode.Clip
                nY1 = 1
                nY2 = Min(Me.NrMessageListRows, Me.ItemRange.Rows.Count)
            Case ClipMode.Scroll
                nY1 = 1 + Me.pOffsetY
                nY2 = Me.pOffsetY + Min(Me.NrMessageListRows - Me.pOffsetY, Me.ItemRange.Rows.Count - nScrollYAdditionalRow)
        End Select
        cP1.Y = nY1
        cP2.Y = nY2
        Return True
    End Function
    ''' <summary>
    ''' Marks a scroll in progress; AfterScroll clears the flag as its last step.
    ''' </summary>
    Private Sub BeforeScroll()
        Me.pCurrentlyScrolling = True
    End Sub
    ''' <summary>
    ''' Dispatches a scroll-shape command to the matching handler. The left and right commands reach
    ''' the empty handlers of this class, and COM failures are only written to the trace.
    ''' </summary>
    Friend Overrides Sub OnScroll(ByVal iShape As BExShape, ByVal iParent As dramevel.bi.et.analyzer.api.BExItem)
        Try
            ' Scrolling runs only with server state, and not when single-data-provider refresh is
            ' both enabled in the properties and confirmed by the server check. And is used rather
            ' than AndAlso, so that check is called every time.
            If Me.oItem.Application.ServerStateExists() And Not (Me.oItem.Application.Properties.SupportSingleDataProviderRefresh And BExUtil.CheckServerSingleDPRefresh()) Then

                If (iShape.Command = cScrollDown) Then
                    Me.ScrollDown()
                ElseIf (iShape.Command = cScrollUp) Then
                    Me.ScrollUp()
                ElseIf (iShape.Command = cScrollLeft) Then
                    Me.ScrollLeft()
                ElseIf (iShape.Command = cScrollRight) Then
                    Me.ScrollRight()
                ElseIf (iShape.Command = cScrollPageDown) Then
                    Me.ScrollPageDown()
                ElseIf (iShape.Command = cScrollPageUp) Then
                    Me.ScrollPageUp()
                ElseIf (iShape.Command = cScrollPageLeft) Then
                    Me.ScrollPageLeft()
                ElseIf (iShape.Command = cScrollPageRight) Then
                    Me.ScrollPageRight()
                ElseIf (iShape.Command = cScrollBottom) Then
                    Me.ScrollBottom()
                ElseIf (iShape.Command = cScrollTop) Then
                    Me.ScrollTop()
                ElseIf (iShape.Command = cScrollLeftMost) Then
                    Me.ScrollLeftMost()
                ElseIf (iShape.Command = cScrollRightMost) Then
                    Me.ScrollRightMost()
                End If
            End If
        Catch e As COMException
            BExExcelTraceListener.WriteExceptionToTrace(e)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the ranges for the new offset, clears the old cells and shapes and re-renders.
    ''' Each stage catches its own COM failure so later stages still run and the scrolling flag is
    ''' always cleared. Only a failure while clearing also adds an error message for the user.
    ''' </summary>
    Private Sub AfterScroll()
        Me.RecalcBuffer()
        Me.Item.Application.LocalBeforeRender()
        Try
            Me.ItemRange.Clear()
            Me.Item.RenderRemoveOldShapes()
            Me.RenderNoScrollBar()
        Catch e As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" + e.Message)
            Me.Item.Application.Messages.AddRenderMessage( _
                    Me.Item.Name & ": " & e.Message, _
                    dramevel.bi.et.analyzer.api.BExMessage.MessageType.Error, "ITEM", _
                    "", "", False, "", "", "", "")
        End Try
        Try
            Me.oItem.Render()
        Catch e As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" + e.Message)
        End Try
        Try
            Me.Item.Application.LocalAfterRender()
        Catch e As COMException
            Trace.WriteLine("BexMessageListClipArea.AfterScroll->ItemRange.Clear:" + e.Message)
        End Try
        Me.pCurrentlyScrolling = False
    End Sub
    Protected Overrides Sub ScrollLeft()
    End Sub

    Protected Overrides Sub ScrollRight()
    End Sub

    Protected Overrides Sub ScrollUp()
        If Not Me.ScrollUpPossible Then Exit Sub
        Me.BeforeScroll()
        ' ScrollUpPossible has already ensured the offset is positive, so it cannot go below zero
        ' here.
        Me.pOffsetY -= 1
        Me.AfterScroll()
    End Sub

    Protected Overrides Sub ScrollDown()
        If Not Me.ScrollDownPossible Then Exit Sub
        Me.BeforeScroll()
        Me.pOffsetY += 1
        Me.AfterScroll()
    End Sub

    Protected Overrides Sub ScrollPageLeft()
    End Sub

    Protected Overrides Sub ScrollPageRight()
    End Sub

    Protected Overrides Sub ScrollPageUp()
        If Not Me.ScrollUpPossible Then Exit Sub
        Me.BeforeScroll()
        Dim nScrollCount As Integer
        ' A page equals the current number of data rows, e.g. offset 7 with 5 data rows becomes 2,
        ' and offset 3 is clamped to 0.
        If Me.ClipModeY = ClipMode.Scroll Then nScrollCount = Me.DataRange.Rows.Count()
        Me.pOffsetY = Me.pOffsetY - nScrollCount
        If Me.pOffsetY < 0 Then
            Me.pOffsetY = 0
        End If
        Me.AfterScroll()
    End Sub

    Protected Overrides Sub ScrollPageDown()
        If Not Me.ScrollDownPossible Then Exit Sub
        Me.BeforeScroll()
        Dim nScrollCount As Integer
        ' The largest offset that still fills the data rows, e.g. 20 messages and 5 data rows give
        ' 15, so offset 12 plus a page of 5 is capped at 15.
        Dim nDeltaForScrollCount As Integer = Me.NrMessageListRows - Me.DataRange.Rows.Count()
        If Me.ClipModeY = ClipMode.Scroll Then nScrollCount = Me.DataRange.Rows.Count()
        Me.pOffsetY = Me.pOffsetY + nScrollCount
        If Me.pOffsetY < 0 Then
            Me.pOffsetY = 0
        End If
        If Me.pOffsetY > nDeltaForScrollCount Then
            Me.pOffsetY = nDeltaForScrollCount
        End If
        Me.AfterScroll()
    End Sub

    ''' <summary>
    ''' Jumps to the offset that shows the last messages in the data rows, clamped at 0 when all
    ''' messages already fit.
    ''' </summary>
    Protected Overrides Sub ScrollBottom()
        Dim nScrollYAdditionalRow As Integer = 0
        If Not Me.ScrollDownPossible Then Exit Sub
        Me.BeforeScroll()
        If Me.isScrollBarVisible Then nScrollYAdditionalRow = 1
        If Me.ClipModeY = ClipMode.Scroll Then
            Me.pOffsetY = Me.NrMessageListRows - Me.DataRange.Rows.Count()
        End If
        If Me.pOffsetY < 0 Then
            Me.pOffsetY = 0
        End If
        Me.AfterScroll()
    End Sub

    ''' <summary>
    ''' Returns to the first message.
    ''' </summary>
    Protected Overrides Sub ScrollTop()
        If Not Me.ScrollUpPossible Then Exit Sub
        Me.BeforeScroll()
        Me.pOffsetY = 0
        Me.AfterScroll()
    End Sub

    Protected Overrides Sub ScrollRightMost()
    End Sub

    Protected Overrides Sub ScrollLeftMost()
    End Sub

    ''' <summary>
    ''' Has no Return, so it yields the default False and horizontal scrolling is never reported as
    ''' possible.
    ''' </summary>
    Protected Overrides Function ScrollLeftPossible() As Boolean
    End Function

    Protected Overrides Function ScrollRightPossible() As Boolean
    End Function

    ''' <summary>
    ''' Only Scroll mode with a positive offset can move up; the other modes, and any value without
    ''' a Case, give False.
    ''' </summary>
    Protected Overrides Function ScrollUpPossible() As Boolean
        Select Case Me.oClipModeY
            Case ClipMode.Full
                Return False
            Case ClipMode.Clip
                Return False
            Case ClipMode.Scroll
                If Me.pOffsetY > 0 Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' Scroll mode can move down while messages remain beyond the last index in the current window,
    ''' e.g. 20 messages with a window ending at message 8 gives True.
    ''' </summary>
    Protected Overrides Function ScrollDownPossible() As Boolean
        Dim cP1 As BExMessageListClipPart = Nothing
        Select Case Me.oClipModeY
            Case ClipMode.Full
                Return False
            Case ClipMode.Clip
                Return False
            Case ClipMode.Scroll
                cP1 = Me.GetClipPart()
                If cP1 Is Nothing Then
                    Return False
                Else
                    If Me.NrMessageListRows > cP1.P2.Y Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Case Else
                Return False
        End Select

    End Function

    Private Class ChangeLogEntry

    End Class

End Class
