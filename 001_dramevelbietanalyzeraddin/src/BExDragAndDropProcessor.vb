' Lets the user drag query elements around inside Excel by subclassing Excel's child windows and
' intercepting their mouse and cursor messages. Hook swaps each window procedure for
' WindowNewWindowProcedure, which dispatches by message. A plain left-button press asks
' IsDragPossible whether the cell under the pointer is a drag source, which it learns through the
' RegisterDragSource event. Mouse moves during a drag call DropAllowed to pick a drop handler and
' cursor, and the button release runs ProcessDrop. The drag source, the drop handler and the
' pDragging flag are state shared across these messages and are reset together. The nested
' BExExecuter subclasses are the drop actions: every one changes a dimension of the query, then
' calls FrontendUpdate and Render.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

''' <summary>
''' This Class includes the Drag and Drop Logic
''' </summary>
Public NotInheritable Class BExDragAndDropProcessor

    'code modified for OBA Addin

    Friend Enum BExDragDropSourceType
        ''' <summary>
        ''' Classifies what was picked up; the value is stored in BExDragSource.DragDropSourceType.
        ''' </summary>
        CharacteristicValues
        CharacteristicCaption
        StructureMember
        Undefined
        FilterText
        LeftMostDataCell    'OBA specifique 
        TopMostDataCell     'OBA specifique
    End Enum

    ''' <summary>
    ''' Two-step state held in pCurrentState; the constructor starts it at FirstChange.
    ''' </summary>
    Private Enum BExSheetChangeState
        FirstChange
        SecondChange
    End Enum

    Private Enum BExExcelBorders
        ''' <summary>
        ''' These values match Excel's XlBordersIndex constants for the four outer edges of a cell.
        ''' </summary>
        xlEdgeBottom = 9
        xlEdgeLeft = 7
        xlEdgeRight = 10
        xlEdgeTop = 8
    End Enum
    ''' <summary>
    ''' Bookkeeping for one subclassed window, stored in pWindowList under its handle.
    ''' </summary>
    Private Structure WindowProcedureTuple
        Dim Handle As Integer
        ''' <summary>
        ''' Address of the window procedure that SetWindowLongW replaced, kept as a 32-bit Integer.
        ''' It is used to forward messages through CallWindowProc and is written back by Unhook.
        ''' </summary>
        Dim OriginalProcedure As Integer
        ''' <summary>
        ''' Holding the delegate here keeps it referenced while Windows calls it through a native
        ''' pointer; if the garbage collector freed it, the window would call into freed code.
        ''' </summary>
        Dim CurrentProcedure As BExWinAPI.SubClassProcDelegate
    End Structure

    ''' <summary>
    ''' Information about the border of a selected cell
    ''' </summary>
    Private Structure BExCellBorderDescription

        ''' <summary>
        ''' Weight and style for each of the four outer edges, with Valid telling whether the other
        ''' fields were filled.
        ''' </summary>
        Dim Valid As Boolean
        Dim xlEdgeBottomWeight As Integer
        Dim xlEdgeBottomStyle As Integer
        Dim xlEdgeLeftWeight As Integer
        Dim xlEdgeLeftStyle As Integer
        Dim xlEdgeRightWeight As Integer
        Dim xlEdgeRightStyle As Integer
        Dim xlEdgeTopWeight As Integer
        Dim xlEdgeTopStyle As Integer

    End Structure

    ''' <summary>
    ''' Information about the current drag source
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class BExDragSource
        'code modified for OBA Addin
        Friend DragDropSourceType As BExDragAndDropProcessor.BExDragDropSourceType

        ''' <summary>
        ''' drag source as a BExExcelItem
        ''' </summary>
        ''' <remarks></remarks>
        Public Item As BExExcelItem

        ''' <summary>
        ''' Excel range address that initiated the drag
        ''' </summary>
        ''' <remarks></remarks>
        Public RangeAddress As String

        ''' <summary>
        ''' Exel Sheet name of the drag source
        ''' </summary>
        ''' <remarks></remarks>
        Public SheetName As String

        ''' <summary>
        ''' dimension object of the drag source
        ''' </summary>
        ''' <remarks></remarks>
        Public Dimension As BExDimension

        '''<summary>
        'All characteristic values (filter values)  which are selected by the drag source range address 
        '</summary>
        Public Values As IList

    End Class

    ''' <summary>
    ''' Information about the current drop handler that holds a dropexecuter object
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class BExDropHandler

        ''' <summary>
        ''' Copied from pDragSource by DropAllowed so that handlers of the drop events can see what
        ''' is being dragged.
        ''' </summary>
        Public DragSource As BExDragSource

        ''' <summary>
        ''' Action run by ProcessDrop when the button is released; while it is Nothing, DropAllowed
        ''' reports the drop as not allowed.
        ''' </summary>
        Friend HandleDrop As BExThreads.BExExecuter
        ''' <summary>
        ''' cursor to be shown in the inside area of an item range
        ''' </summary>
        ''' <remarks></remarks>
        Public Cursor As Cursor

    End Class

    

    Private Structure RangeClick
        Dim RangeAdress As String
        Dim SheetName As String
        Dim Ticks As Long
    End Structure

    Friend Event DetermineDropSource(ByVal iRangeAddress As String, ByVal iSheetName As String, ByVal iDropSource As BExDragSource)
    ''' <summary>
    ''' Raised by IsDragPossible after pDragSource has been reset to Nothing. A handler that accepts
    ''' the cell assigns cDragSource, and only a non-Nothing result turns the click into a drag.
    ''' </summary>
    Friend Event RegisterDragSource(ByVal iRangeAddress As String, ByVal iSheetName As String, ByRef cDragSource As BExDragSource)
    ''' <summary>
    ''' Raised by DropAllowed on every mouse move during a drag. Handlers fill HandleDrop and Cursor
    ''' on the object passed in; because it is a reference, DropAllowed sees those changes after the
    ''' event returns.
    ''' </summary>
    Friend Event RetrieveDropHandlerInsideItemRange(ByVal iRange As Object, ByVal cDropHandler As BExDropHandler)
    Friend Event RetrieveDropHandlerOutsideItemRange(ByVal iRangeAddress As String, ByVal iSheetName As String, ByVal cDropHandler As BExDropHandler)
    Friend Event IsInRange(ByVal iSheetName As String, ByVal iRangeAddress As String, ByRef eIsInRange As Boolean)
    Friend Event OnDrop(ByVal iDropSource As BExDragSource, ByVal iRangeAdress As String, ByVal iSheetName As String, ByRef cHandled As Boolean)

    ''' <summary>
    ''' Reused for every drag start: the constructor sets cbSize and the flags once, and
    ''' StartDragDetect sets hwndTrack for each drag.
    ''' </summary>
    Private pTrackMouseEvent As BExWinAPI.TRACKMOUSEEVENTs


    ''' <summary>
    ''' The cursors are shared by all instances and are loaded once by the shared constructor.
    ''' psDragAndDropCursor is the cursor forced while dragging and starts out as the no-drop
    ''' cursor.
    ''' </summary>
    Friend Shared psDragAndDropCursor As System.Windows.Forms.Cursor
    Friend Shared psDropDrillRowCursor As Cursor
    Friend Shared psDropFilterCursor As Cursor
    Friend Shared psDropFilterExcludeCursor As Cursor
    Friend Shared psDropDrillColCursor As Cursor
    Friend Shared psDropExchangeCursor As Cursor
    Friend Shared psDropPlaceCursor As Cursor
    Friend Shared psDropRemoveDrillCursor As Cursor
    Friend Shared psNoDropCursor As Cursor

    'code modified for OBa Addin
    Private WithEvents pApplication As BExExcelApplication
    Private pCurrentState As BExSheetChangeState

    Private pFirstRange As RangeClick
    Private pSecondRange As RangeClick
    Private pSourceRange As RangeClick
    ''' <summary>
    ''' Non-Nothing only between a successful IsDragPossible and the end of that drag.
    ''' </summary>
    Private pDragSource As BExDragSource
    Private pDropHandler As BExDropHandler
    ''' <summary>
    ''' True from a left-button press on a valid drag source until the drop, a cancel or a cursor
    ''' move onto another window.
    ''' </summary>
    Private pDragging As Boolean

    ''' <summary>
    ''' Maps an Integer window handle to its WindowProcedureTuple for every window currently
    ''' subclassed.
    ''' </summary>
    Private pWindowList As IDictionary
    ''' <summary>
    ''' Cell address last examined by DropAllowed; emptied whenever a drag ends.
    ''' </summary>
    Private pOldRangeAddress As String

    'modified BExWindow instead of BexWindows
    Private pHooked As Boolean


    Private Shared psOldBorderInformation As BExCellBorderDescription

    Friend ReadOnly Property IsHooked() As Boolean
        Get
            Return pHooked
        End Get
    End Property

    ''' <summary>
    ''' Runs once, before the type is first used. If cursor loading throws here, .NET reports it as
    ''' a TypeInitializationException and the class becomes unusable.
    ''' </summary>
    Shared Sub New()
        WindowCreateCursor()
    End Sub

    '
    ' Constructor
    '
    '
    Friend Sub New(ByVal iApplication As BExExcelApplication)
        MyBase.New()

        pApplication = iApplication
        pCurrentState = BExSheetChangeState.FirstChange
        ' Keyed by window handle; Hook fills it and Unhook empties it.
        pWindowList = New Hashtable()

        ' 16 bytes is the size of the four 4-byte fields of a 32-bit TRACKMOUSEEVENT. TME_LEAVE
        ' asks Windows to post WM_MOUSELEAVE when the pointer leaves the tracked window.
        pTrackMouseEvent.cbSize = 16
        pTrackMouseEvent.dwFlags = BExWinAPI.cTME_LEAVE

    End Sub

    '
    ' Important to clear references to all subwindows
    '
    '
    Public Sub Dispose()
        ' Unhook must run before pWindowList is dropped, because it reads the original procedures
        ' from that list.
        Me.Unhook()
        Me.pWindowList = Nothing
        Me.pApplication = Nothing
        Me.pDropHandler = Nothing
        Me.pDragSource = Nothing
    End Sub

    '
    ' Install the message hook
    '
    '
    Friend Sub Hook()

        ' Hook is called again at the start of most message handlers, so these guards make
        ' repeated calls cheap. It does nothing when the application mode is undefined, when drag
        ' and drop is switched off, or when hooking is already done.
        If Me.pApplication.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Undefined Then Return

        If Not Me.pApplication.Properties.AllowDragAndDrop Then Return

        If Me.pHooked Then Return

        Dim windowhandles As IEnumerable = Me.pApplication.SubWindowHandleList

        ' With no handle list there is nothing to subclass, and pHooked stays False so a later
        ' call can try again.
        If windowhandles Is Nothing Then Return

        For Each iWindowHandle As Integer In windowhandles

            ' A handle already in the list is skipped, so no window is subclassed twice and the
            ' saved original procedure is never overwritten with our own.
            If Not Me.pWindowList.Contains(iWindowHandle) Then
                Dim currTuple As WindowProcedureTuple
                currTuple.Handle = iWindowHandle
                currTuple.CurrentProcedure = AddressOf Me.WindowNewWindowProcedure
                ' SetWindowLongW with GWL_WNDPROC installs the delegate as the new window
                ' procedure and returns the previous one, which must be kept for forwarding and
                ' for restoring.
                currTuple.OriginalProcedure = BExWinAPI.SetWindowLongW(iWindowHandle, BExWinAPI.cGWL_WNDPROC, currTuple.CurrentProcedure)
                Me.pWindowList.Add(iWindowHandle, currTuple)
            End If

        Next

        ' This is set even if the loop added nothing. Windows that appear later are not subclassed
        ' until Unhook clears the flag.
        Me.pHooked = True

    End Sub


    ''' <summary>
    ''' Restore original window procedures
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Unhook()

        ' With nothing hooked there is nothing to restore.
        If Not Me.pHooked Then Return

        Dim currTuple As WindowProcedureTuple

        For Each iWindowHandle As Integer In Me.pWindowList.Keys

            ' A zero handle is skipped; there is no window to give a procedure back to.
            If iWindowHandle <> 0 Then

                currTuple = CType(Me.pWindowList.Item(iWindowHandle), WindowProcedureTuple)
                ' Puts the saved procedure back so Excel handles this window's messages directly
                ' again.
                BExWinAPI.SetWindowLongFromPointerW(currTuple.Handle, BExWinAPI.cGWL_WNDPROC, currTuple.OriginalProcedure)
                currTuple.OriginalProcedure = 0

                Dim theWindow As BExWindow = BExWindow.GetWindow(iWindowHandle)


                currTuple.CurrentProcedure.GetInvocationList()
                currTuple.CurrentProcedure = DirectCast([Delegate].Remove(currTuple.CurrentProcedure, currTuple.CurrentProcedure), BExWinAPI.SubClassProcDelegate)


                currTuple.CurrentProcedure = Nothing
                currTuple.OriginalProcedure = 0

                currTuple = Nothing

            End If

        Next

        ' Clearing the list drops the last references to the delegates, which only becomes
        ' harmless once every window has its original procedure back.
        Me.pWindowList.Clear()
        GC.Collect()
        ' A fresh table and a False flag let a later Hook subclass the windows from scratch.
        Me.pWindowList = New Hashtable()
        Me.pHooked = False
    End Sub

    '
    ' Anyway we have to cancel the drag drop operation and reset configuration
    '
    '
    Private Sub CancelDragDrop()
        ' Resets all shared drag state at once, so no later message sees a half-finished drag.
        Me.pDragging = False
        Me.pOldRangeAddress = ""
        Me.pDragSource = Nothing
        Me.pDropHandler = Nothing
    End Sub

    Private Function GetExcelObjectAtCursor() As Object
        Try
            ' Asks for the Excel object under the mouse pointer in the workbook's first window;
            ' Excel's collections start at 1.
            Dim result As Object = BExConnect.RangeFromPoint(Me.pApplication.Workbook.Windows(1))
            Return result
        Catch exc As System.Runtime.InteropServices.COMException
            ' A COM failure, for example while Excel is busy, is treated as nothing under the
            ' cursor.
            Return Nothing
        End Try
    End Function


    '
    ' Check if sections valid
    '
    '
    Private Function IsDragPossible() As Boolean

        ' A drag can start only when the application is synchronized and Excel shows its default
        ' pointer, so busy or special pointer states block it.
        If Not Me.pApplication.Synchronize Then Return False

        If BExConnect.Cursor <> BExConnect.MousePointer.Default Then Return False

        ' Events are switched off around the probes below, and the saved setting is restored on
        ' every exit path.
        Dim enableEvents As Boolean = BExConnect.EnableEvents
        BExConnect.EnableEvents = False
        ' IsInInputMode fails while a cell is being edited, so no drag starts during cell entry.
        If Not IsInInputMode() Then
            BExConnect.EnableEvents = enableEvents
            Return False
        End If

        Dim range As Object = GetExcelObjectAtCursor()
        If range Is Nothing Then
            BExConnect.EnableEvents = enableEvents
            Return False
        End If

        Try
            ' Late-bound access: an object under the cursor without Address or Parent.Name throws
            ' MissingMemberException, which the catch below turns into False.
            Dim rangeAddress As String = CStr(range.address)
            Dim sheetName As String = CStr(range.parent.name)
            'Point addin does not correctly handle drag operation starting in selected block, which is outside the query grid
            Try
                ' When the pressed cell lies outside the current selection and is not the active
                ' cell, it is selected first. Events are briefly re-enabled so that Excel's
                ' selection events fire for it.
                If Not BExExcelItem.IntersectsWith(BExConnect.ExcelApplication.selection, range) Then
                    If Not range.address = BExConnect.ExcelApplication.activecell.address Then
                        BExConnect.EnableEvents = enableEvents
                        range.select()
                        BExConnect.EnableEvents = False
                    End If
                End If
            Catch ex As Exception
                ' If the intersection test itself throws, the same selection rule is applied
                ' without it.
                If Not range.address = BExConnect.ExcelApplication.activecell.address Then
                    BExConnect.EnableEvents = enableEvents
                    range.select()
                    BExConnect.EnableEvents = False
                End If
            End Try

            ' Reset before the event so that only a handler's assignment can make the result
            ' non-Nothing.
            Me.pDragSource = Nothing
            RaiseEvent RegisterDragSource(rangeAddress, sheetName, Me.pDragSource)


            BExConnect.EnableEvents = enableEvents


            Return Me.pDragSource IsNot Nothing

        Catch ex As MissingMemberException
            BExConnect.EnableEvents = enableEvents
            Return False
        Catch ex As Exception
            BExConnect.EnableEvents = enableEvents
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try


    End Function

    '
    ' Check if the dargged object is allowed to drop on the current cell
    '
    '
    Private Function DropAllowed() As Boolean
        ' Runs on every mouse move during a drag. It builds a fresh drop handler for the cell
        ' under the pointer, sets the cursor, and returns True only when some handler supplied a
        ' drop action.
        Dim result As Object = GetExcelObjectAtCursor()
        If result Is Nothing Then
            Return False
        End If

        Dim rangeAddress As String
        Dim sheetName As String
        Try
            rangeAddress = CStr(result.address)
            sheetName = CStr(result.parent.name)
        Catch ex As MissingMemberException
            ' A pointer over an object without Address or Parent.Name means no drop, and the
            ' previous handler is left in place.
            Return False
        End Try

        Me.pDropHandler = New BExDropHandler()
        Me.pOldRangeAddress = rangeAddress
        Me.pDropHandler.DragSource = Me.pDragSource
        ' Handlers of the event first get the chance to supply a drop action for the range under
        ' the pointer.
        RaiseEvent RetrieveDropHandlerInsideItemRange(result, Me.pDropHandler)

        ' When no action was set, the application's items are checked: if the range intersects
        ' none of them, the drag source's own item is asked for a handler meant for areas outside
        ' any item.
        If Me.pDropHandler.HandleDrop Is Nothing Then
            Dim itemfound As Boolean
            For Each item As BExExcelItem In Me.pApplication.Items
                If BExExcelItem.IntersectsWith(item.Range, result) Then
                    itemfound = True
                End If
            Next
            If Not itemfound Then
                Me.pDropHandler.DragSource.Item.pDragAndDropProcessor_RetrieveDropHandlerOutsideItemRange(rangeAddress, sheetName, Me.pDropHandler)
            End If
        End If

        ' With no cursor chosen, the no-drop cursor is shown, so the pointer always reflects the
        ' current target.
        If Me.pDropHandler.Cursor Is Nothing Then Me.pDropHandler.Cursor = BExDragAndDropProcessor.psNoDropCursor
        BExWinAPI.SetCursor(Me.pDropHandler.Cursor.Handle.ToInt32)

        If (Not Me.pDropHandler Is Nothing) AndAlso (Not (Me.pDropHandler.HandleDrop Is Nothing)) Then
            Return True
        Else
            Return False
        End If

    End Function


    '
    ' Drop item
    '
    '
    Private Sub ProcessDrop()

        ' All three checks must pass; in any other case the release does nothing here.
        If Not Me.pDragging Then Return

        If Me.pDropHandler Is Nothing Then Return

        If Me.pDropHandler.HandleDrop Is Nothing Then Return

        BExConnect.Cursor = BExConnect.MousePointer.Wait
        ' The action is copied out before the shared state is cleared, so it still runs while
        ' messages that arrive during execution see no drag in progress.
        Dim currentDropHandler As BExThreads.BExExecuter = Me.pDropHandler.HandleDrop

        Me.pDragging = False
        Me.pOldRangeAddress = ""
        Me.pDragSource = Nothing
        Me.pDropHandler = Nothing

        ' Execution is handed to BExUserInteraction as a step of type Drop, not run inline.
        BExUserInteraction.ProcessUserInteraction(AddressOf currentDropHandler.Execute, BExUserInteraction.BExStepType.Drop)

    End Sub

    '
    ' Process window messages
    '
    '
#Region "Window Messages"

    ' Process left mouse button down
    '
    '
    Private Function ProcessWindowsMessageLButtonDown(ByVal iWindowHandle As Integer, _
                                                      ByVal iMessage As Integer, _
                                                      ByVal iwParam As Integer, _
                                                      ByVal ilParam As Integer) As Integer

        Me.Hook()
        ' Equality with MK_LBUTTON means the left button alone: holding Shift or Ctrl adds their
        ' flags to wParam, so such a press cancels any drag.
        If iwParam = BExWinAPI.cMK_LBUTTON Then
            Me.pDragging = Me.IsDragPossible()
        Else
            Me.CancelDragDrop()
        End If
        If Me.pDragging Then
            ' When a drag starts, Excel's own procedure is not called, so Excel never sees the
            ' press and does not start its own selection.
            Return CInt(Me.StartDragDetect(iWindowHandle, iMessage, iwParam, ilParam))
        Else
            Return BExWinAPI.CallWindowProc(CInt(Me.pWindowList.Item(iWindowHandle).OriginalProcedure), iWindowHandle, iMessage, iwParam, ilParam)
        End If

    End Function

    ' Process left mouse button up
    '
    '
    Private Function ProcessWindowsMessageLButtonUp(ByVal iWindowHandle As Integer, _
                                                    ByVal iMessage As Integer, _
                                                    ByVal iwParam As Integer, _
                                                    ByVal ilParam As Integer) As Integer

        Me.Hook()
        ' On release during a drag the drop runs and the message is kept from Excel.
        If Me.pDragging Then
            Me.ProcessDrop()
            Return 0
        Else
            Return BExWinAPI.CallWindowProc(CInt(Me.pWindowList.Item(iWindowHandle).OriginalProcedure), iWindowHandle, iMessage, iwParam, ilParam)
        End If

    End Function

    ' Process mouse moving out of excel client area
    '
    '
    Private Function ProcessWindowsMessageMouseLeave(ByVal iWindowHandle As Integer, _
                                                     ByVal iMessage As Integer, _
                                                     ByVal iwParam As Integer, _
                                                     ByVal ilParam As Integer) As Integer

        ' WM_MOUSELEAVE arrives because StartDragDetect registered with TrackMouseEvent; leaving
        ' the window during a drag cancels it.
        If Me.pDragging Then

            Me.CancelDragDrop()
            Return 0

        Else

            Dim currWindowTuple As WindowProcedureTuple = Me.pWindowList.Item(iWindowHandle)
            Return BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)

        End If

    End Function

    '
    ' Process mouse moving
    '
    '
    Private Function ProcessWindowsMessageMouseMove(ByVal iWindowHandle As Integer, _
                                                    ByVal iMessage As Integer, _
                                                    ByVal iwParam As Integer, _
                                                    ByVal ilParam As Integer) As Integer

        Me.Hook()

        ' Moving with only the left button held keeps the drag alive and updates target and
        ' cursor; Excel does not see the move.
        If Me.pDragging AndAlso iwParam = BExWinAPI.cMK_LBUTTON Then

            Me.DropAllowed()
            Return 0

        Else

            ' Any other button state ends the drag, and the move is then passed on to Excel as
            ' normal.
            If Me.pDragging Then Me.CancelDragDrop()
            Dim currWindowTuple As WindowProcedureTuple = Me.pWindowList.Item(iWindowHandle)
            Return BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)

        End If

    End Function

    '
    ' Process other Windows Messages
    '
    '
    Private Function ProcessWindowsMessageOtherMessages(ByVal iWindowHandle As Integer, _
                                                        ByVal iMessage As Integer, _
                                                        ByVal iwParam As Integer, _
                                                        ByVal ilParam As Integer) As Integer

        Me.Hook()
        ' While a drag is in progress, every message not handled elsewhere in the dispatcher is
        ' withheld from Excel and answered with 0.
        If Me.pDragging Then Return 0
        Dim currWindowTuple As WindowProcedureTuple = Me.pWindowList.Item(iWindowHandle)
        Return BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)

    End Function

    '
    ' Process Set cursor command from Window
    '
    '
    Private Function ProcessWindowsMessageSetCursor(ByVal iWindowHandle As Integer, _
                                                    ByVal iMessage As Integer, _
                                                    ByVal iwParam As Integer, _
                                                    ByVal ilParam As Integer) As Integer

        Hook()
        Dim wasDragging As Boolean = Me.pDragging
        ' For WM_SETCURSOR, wParam is the handle of the window holding the pointer. If it is not
        ' this window, the drag is dropped.
        If iwParam <> iWindowHandle Then
            wasDragging = False
            Me.pDragging = False
            Me.pOldRangeAddress = ""
        End If
        ' The drag cursor is set both before and after Excel's procedure, because Excel sets its
        ' own cursor while handling this message.
        If wasDragging Then BExWinAPI.SetCursor(psDragAndDropCursor.Handle.ToInt32)
        ' An unknown window has no saved procedure to forward to.
        If Not pWindowList.Contains(iWindowHandle) Then Return 0

        Dim currWindowTuple As WindowProcedureTuple = Me.pWindowList.Item(iWindowHandle)
        Dim theResult As Integer = BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)
        If wasDragging Then BExWinAPI.SetCursor(psDragAndDropCursor.Handle.ToInt32)
        Return theResult

    End Function

    '
    ' Start drag detect
    '
    '
    Private Function StartDragDetect(ByVal iWindowHandle As Integer, _
                                     ByVal iMessage As Integer, _
                                     ByVal iwParam As Integer, _
                                     ByVal ilParam As Integer) As BExWindow.BExWinMessage

        ' Current pointer position in screen coordinates, passed to DragDetect as the start point.
        Dim point As BExWinAPI.Point
        point.x = System.Windows.Forms.Cursor.Position.X
        point.y = System.Windows.Forms.Cursor.Position.Y
        Me.pTrackMouseEvent.hwndTrack = New System.IntPtr(iWindowHandle)
        ' DragDetect follows the mouse until it leaves the system drag rectangle or the button is
        ' released; its result is ignored here.
        BExWinAPI.DragDetect(iWindowHandle, point)
        ' Registers for WM_MOUSELEAVE on this window so that ProcessWindowsMessageMouseLeave can
        ' cancel the drag.
        BExWinAPI.TrackMouseEvent(pTrackMouseEvent)
        ' WM_NULL converts to 0, the value the caller returns for the press.
        Return BExWindow.BExWinMessage.WM_NULL

    End Function

#End Region

    '
    ' Create cursors
    '
    '
    Private Shared Sub WindowCreateCursor()


        ' Any failure to load a cursor is wrapped in a new exception so the shared constructor
        ' fails rather than leaving cursors unset.
        Try

            psNoDropCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.No)
            psDropDrillRowCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragRow)
            psDropDrillColCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragCol)

            psDropFilterExcludeCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragExclude)
            psDropFilterCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragFilter)
            psDropRemoveDrillCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragRemove)
            psDropExchangeCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragMove)
            psDropPlaceCursor = BExSharedImageList.Cursor(BExSharedImageList.BExCursor.DragPlace)
            ' The drag cursor set during WM_SETCURSOR is the no-drop cursor until DropAllowed sets
            ' a target-specific one.
            psDragAndDropCursor = psNoDropCursor
        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub

    '
    ' Window procedure... receive and process windows messages
    '
    '
    Private Function WindowNewWindowProcedure(ByVal iWindowHandle As Integer, _
                                              ByVal iMessage As Integer, _
                                              ByVal iwParam As Integer, _
                                              ByVal ilParam As Integer) As Integer

        ' Process messages
        '
        Try

            Dim currWindowTuple As WindowProcedureTuple

            ' Entry point for every message to a subclassed window. Hit-testing and double-clicks
            ' go straight to Excel without calling Hook or touching drag state; the other cases go
            ' to the handlers above.
            Select Case iMessage

                    ' If mouse moves out of client area of Excel.... reset everything and cancel drag and drop
                    '
                Case BExWinAPI.WM_MOUSELEAVE
                    Return Me.ProcessWindowsMessageMouseLeave(iWindowHandle, iMessage, iwParam, ilParam)

                    ' prevent disabled buttons to show hover effect
                Case BExWinAPI.cWM_NCHITTEST
                    currWindowTuple = Me.pWindowList.Item(iWindowHandle)
                    Return BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)

                    ' Mouse moving
                    '
                Case BExWinAPI.WndMessage.WM_MOUSEMOVE
                    Return Me.ProcessWindowsMessageMouseMove(iWindowHandle, iMessage, iwParam, ilParam)

                    ' Mouse down
                    '
                Case BExWinAPI.WndMessage.WM_LBUTTONDOWN
                    Return Me.ProcessWindowsMessageLButtonDown(iWindowHandle, iMessage, iwParam, ilParam)

                    ' Mouse Up
                    '
                Case BExWinAPI.WndMessage.WM_LBUTTONUP
                    Return Me.ProcessWindowsMessageLButtonUp(iWindowHandle, iMessage, iwParam, ilParam)

                    ' Set cursor
                    '
                Case BExWinAPI.WM_SETCURSOR
                    Return Me.ProcessWindowsMessageSetCursor(iWindowHandle, iMessage, iwParam, ilParam)

                    ' Double click
                    '
                Case BExWinAPI.WndMessage.WM_LBUTTONDBLCLK
                    currWindowTuple = Me.pWindowList.Item(iWindowHandle)
                    Return BExWinAPI.CallWindowProc(currWindowTuple.OriginalProcedure, iWindowHandle, iMessage, iwParam, ilParam)

                    ' All other messages... 
                    '
                Case Else
                    Return Me.ProcessWindowsMessageOtherMessages(iWindowHandle, iMessage, iwParam, ilParam)

            End Select

        Catch exc As Exception
            ' A failure is traced and the function returns 0, the default for Integer, without
            ' forwarding the message to Excel.
            BExExcelTraceListener.WriteExceptionToTrace(exc)
        End Try


    End Function

    '
    ' Ask if we are in enter mode for an excel ce
    '
    '
    Private Function IsInInputMode() As Boolean
        Try
            ' Probes edit mode by writing to cell A1 of the repository sheet: Excel rejects the
            ' COM call while a cell is being edited. The Saved flag is restored so the probe does
            ' not mark the workbook as changed.
            Dim savedOld As Boolean = Me.pApplication.Workbook.saved
            Me.pApplication.RepositorySheet.Range("A1") = 7
            Me.pApplication.Workbook.saved = savedOld
            Return True
        Catch ex As COMException
            Return False
        Catch ex As System.NullReferenceException
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Drop action that moves the dimension to the given axis at the given position, then updates
    ''' and re-renders the application.
    ''' </summary>
    Friend Class DropAddDrilldown
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension
        Private pAxis As BExDimension.BExAxis
        Private pPosition As Integer

        Public Sub New(ByVal iDimension As BExDimension, ByVal iAxis As BExDimension.BExAxis, ByVal iPosition As Integer)
            pDimension = iDimension
            pAxis = iAxis
            pPosition = iPosition
        End Sub

        Public Overrides Sub Execute()
            ' The Excel application is reached through the dimension's request and data provider;
            ' the cast fails for any other application type.
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.SetNavigationState(pAxis, pPosition)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that makes the request swap the first dimension, identified by its InfoObject,
    ''' with the dimension named by the string.
    ''' </summary>
    Friend Class DropExchange
        Inherits BExThreads.BExExecuter

        Private pDimension1 As BExDimension
        Private pDimension2 As String

        Public Sub New(ByVal iDimension1 As BExDimension, ByVal iDimension2 As String)
            pDimension1 = iDimension1
            pDimension2 = iDimension2
        End Sub

        Public Overrides Sub Execute()
            Dim theRequest As BExRequest = pDimension1.Request
            Dim theApplication As BExExcelApplication = DirectCast(theRequest.DataProvider.Application, BExExcelApplication)
            theRequest.Dimensions.Exchange(pDimension1.InfoObject, pDimension2)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that moves the dimension onto the given axis through Expand, with no position.
    ''' </summary>
    Friend Class DropExpand
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension
        Private pAxis As BExDimension.BExAxis

        Public Sub New(ByVal iDimension As BExDimension, ByVal iAxis As BExDimension.BExAxis)
            pDimension = iDimension
            pAxis = iAxis
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Expand(pAxis)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that adds the dropped values to the dimension's filter, passing True as the
    ''' second argument.
    ''' </summary>
    Friend Class DropAddFilterValues
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension
        Private pMemberValues As ICollection

        Public Sub New(ByVal iDimension As BExDimension, ByVal iMemberValues As ICollection)
            pDimension = iDimension
            pMemberValues = iMemberValues
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Filters.AddFilterValues(pMemberValues, True)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that replaces the dimension's filter with the dropped values and, when
    ''' requested, then sorts the dimension by text in ascending order.
    ''' </summary>
    Friend Class DropSetFilterValues
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension
        Private pMemberValues As ICollection
        Private pSort As Boolean

        Public Sub New(ByVal iDimension As BExDimension, ByVal iMemberValues As ICollection, ByVal iSort As Boolean)
            pDimension = iDimension
            pMemberValues = iMemberValues
            pSort = iSort
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Filters.SetFilterValues(pMemberValues, False, False)
            If pSort Then pDimension.Sort(BExDimension.BExSortType.Text, BExDimension.BExSortDirection.Ascending, "")
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that removes the dimension's filter.
    ''' </summary>
    Friend Class DropRemoveFilter
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension

        Public Sub New(ByVal iDimension As BExDimension)
            pDimension = iDimension
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Filters.RemoveFilter()
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that sets the dimension's members to the dropped collection.
    ''' </summary>
    Friend Class DropSetMembers
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension
        Private pMembers As ICollection

        Public Sub New(ByVal iDimension As BExDimension, ByVal iMembers As ICollection)
            pDimension = iDimension
            pMembers = iMembers
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Members.SetMembers(pMembers)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Drop action that takes the dimension off the rows and columns by moving it to the free axis.
    ''' </summary>
    Friend Class DropRemoveDrillDown
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension

        Public Sub New(ByVal iDimension As BExDimension)
            pDimension = iDimension
        End Sub

        Public Overrides Sub Execute()
            Dim theApplication As BExExcelApplication = DirectCast(pDimension.Request.DataProvider.Application, BExExcelApplication)
            pDimension.Expand(BExDimension.BExAxis.Free)
            theApplication.FrontendUpdate(False, False, Nothing)
            theApplication.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
        End Sub
    End Class


End Class
