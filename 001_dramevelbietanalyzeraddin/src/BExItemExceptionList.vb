' Shows a data provider's exceptions as a two-column block on the worksheet, with each exception's
' text beside an Active/InActive cell that carries a clickable icon. Rendering goes OnRender →
' RenderException → CreateException, which adds one row per exception through CreateExceptionItem
' and records the shapes in oShapeList and the rows in pExceptions. DeleteException removes the
' cells, shapes and handlers again. When the provider is offline, the block is refilled from the
' pContent snapshot instead of being rebuilt. Clicking an icon toggles that exception's Active
' state and re-renders the sheet.
Option Explicit On 

<CLSCompliant(False)> Public Class BExItemExceptionList
    Inherits BExExcelItem

#Region " Constants "
    Private Const cCreateException As String = "CreateException"
    Private Const cShapeException As String = "ExceptionShape"
#End Region 'Constants

#Region "Fields"
    ''' <summary>
    ''' Its DataChanged event forces a full re-render through OnRender(True).
    ''' </summary>
    Private WithEvents pMessages As dramevel.bi.et.analyzer.api.BExMessages

    Private pAutoFit As Boolean = False
    ''' <summary>
    ''' Address of the block as last written to the sheet; DeleteException and SetExceptionVisible
    ''' clear this range before anything is redrawn.
    ''' </summary>
    Private pExceptionAddress As String = Nothing
    ''' <summary>
    ''' Set by OnNewResultSet and reset by GetExceptionValues, so that work runs once per result
    ''' set.
    ''' </summary>
    Private pNewResult As Boolean = False
    ''' <summary>
    ''' Snapshot of the rendered cells and shapes, used to refill the range when the provider is
    ''' offline or the sheet returns to runtime mode.
    ''' </summary>
    Private pContent As BExRange = Nothing

#End Region 'Fields

#Region "Enumerations"

#End Region 'Enumerations

#Region "Properties"
''' <summary>
''' Maps the 1-based row number in the block to the exception shown in that row.
''' </summary>
Private pExceptions As IDictionary = New Hashtable

Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
Get
Return pAutoFit
End Get
End Property

''' <summary>
''' Only the toggle-exception-state entry is offered for this item.
''' </summary>
Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
Get
Dim lPossibleEntries As New ArrayList

lPossibleEntries.Add(BExItemContextMenu.BExEntries.ToggleExceptionState)

Return CType(lPossibleEntries.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
End Get
End Property

Protected Friend Property AutoFit() As Boolean
Get
Return pAutoFit
End Get
Set(ByVal Value As Boolean)
pAutoFit = Value
End Set
End Property

#End Region 'Properties

#Region "Constructors"
Public Sub New()
MyBase.New()
End Sub 'New
#End Region 'Constructors

#Region "Destructors"

#End Region 'Destructors

#Region "Methods"
#Region "internal"

''' <summary>
''' Takes a 1-based row number, because pExceptions is keyed by row; a row that holds no exception
''' gives Nothing.
''' </summary>
Friend Function Exception(ByVal iIndex As Integer) As dramevel.bi.et.analyzer.api.BExException
Return CType(pExceptions.Item(iIndex), dramevel.bi.et.analyzer.api.BExException)
End Function

#End Region 'internal

#Region "protected"

Protected Overrides Sub CreateStandardContextMenu()
Me(BExItemContextMenu.BExEntries.ToggleExceptionState) = BExItemContextMenu.BExVisibility.Always
End Sub 'CreateStandardContextMenu

Protected Overrides Function GetAttributes() As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp()
Dim lAttributes As New ArrayList
Dim lItemAttribute As dramevel.bi.et.analyzer.api.BExDeSer_ItemProp

' The base may throw ArgumentNullException when it has no attributes; the AUTOFIT entry is still
' returned in that case.
Try
lAttributes.AddRange(MyBase.GetAttributes)
Catch e As ArgumentNullException
End Try

lItemAttribute.Name = "AUTOFIT"
' AUTOFIT is stored as "X" or an empty string; SetAttributes reads it back by comparing with "X".
lItemAttribute.Value = CStr(IIf(pAutoFit, "X", ""))
lAttributes.Add(lItemAttribute)

Return CType(lAttributes.ToArray(GetType(dramevel.bi.et.analyzer.api.BExDeSer_ItemProp)), dramevel.bi.et.analyzer.api.BExDeSer_ItemProp())
End Function 'GetAttributes

Protected Overrides Sub OnDelete()
' A DeleteMe raised while the block is cleared is swallowed, so the base deletion still runs.
Try
DeleteException()
Catch e As dramevel.bi.et.analyzer.api.BExItem.DeleteMe
End Try

MyBase.OnDelete()
End Sub 'OnDelete

Protected Overrides Sub OnDispose()
pAutoFit = False
pContent = Nothing
pNewResult = False
pExceptionAddress = ""
pExceptions.Clear()

MyBase.OnDispose()
End Sub 'OnDispose

Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
MyBase.OnF4ValueHelp(iRange, cHandled)
End Sub 'onF4ValueHelp

Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
' Clicks are ignored unless this item's worksheet is the active one.
If Me.Application.Workbook.Activesheet.Name <> WorksheetName Then Exit Sub

Dim lCheckServerDPs As Boolean

lCheckServerDPs = dramevel.bi.et.analyzer.api.BExUtil.CheckServerSingleDPRefresh()

' server dp check
If Not (Me.Application.ServerStateExists AndAlso Me.DataProvider.Online) OrElse lCheckServerDPs Then

'Not connected to server yet
If Not dramevel.bi.et.Communication.CommunicationFactory.Connected Then
	BExConnect.LogOn()
	If Not dramevel.bi.et.Communication.CommunicationFactory.Connected Then
		Exit Sub
	End If
End If

'Select Data
If lCheckServerDPs Then
	BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
Else
	Me.Application.Synchronize = True
End If

End If

If Not Me.Application.ServerStateExists Then
ElseIf Not Me.DataProvider Is Nothing AndAlso Not Me.DataProvider.Request Is Nothing Then
Dim lException As dramevel.bi.et.analyzer.api.BExException
' The exception is found through the clicked shape's Command in the request's exception
' collection; its Active flag is flipped, then the frontend and the sheet are refreshed.
lException = Me.DataProvider.Request.Exceptions(iShape.Command)
If Not lException Is Nothing Then
	lException.SetActive(Not lException.Active)
	Me.Application.FrontendUpdate()
	Me.Application.Render()
End If
End If
End Sub 'OnIconClickThreaded

Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
MyBase.OnIsInRange(cIsInRange)
End Sub 'OnIsInRange

Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
MyBase.OnNewLines(cOk, iParameter)
End Sub 'OnNewLines

Protected Overrides Sub OnNewResultSet()
pNewResult = True

GetExceptionValues()
End Sub 'OnNewResultSet

Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
RenderException()
End Sub 'OnRender

Protected Overrides Sub OnRenderClearOldRange()
        ' Clearing happens only with no provider or an online one; an offline block stays, so
        ' CreateException can refill it from pContent.
        If Me.DataProvider Is Nothing _
        OrElse Me.DataProvider.Online Then
            DeleteException()

        End If
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As dramevel.bi.et.analyzer.api.BExItem)
        MyBase.OnRendered(iItem)
    End Sub 'OnRendered

    Protected Overrides Sub OnSwitchToDesignMode()
        ' With protected drawing objects the shapes cannot be changed, so the mode switch leaves
        ' the block alone.
        If DrawingObjectsProtected Then
            Exit Sub
        End If
        SetExceptionVisible(False)
    End Sub 'OnSwitchToDesignMode

Protected Overrides Sub OnSwitchToRuntimeMode()
If DrawingObjectsProtected Then
Exit Sub
End If
SetExceptionVisible(True)
End Sub 'OnSwitchToRuntimeMode

Protected Overrides Sub SetAttributes(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
MyBase.SetAttributes(iParameter)

' Reads the AUTOFIT flag written by GetAttributes.
pExceptionAddress = RangeAddress
        pAutoFit = CBool(IIf(iParameter.Item("AUTOFIT", 0) = "X", True, False))

        Dim lNewItem As String = Nothing

        ' pContent is created only once; on an empty range the item's Name is passed as the
        ' initial content.
        If pContent Is Nothing Then
            If Me.Range.Value Is Nothing Then
                lNewItem = Name
            End If
            pContent = New BExRange(Me.Range, oShapeList, lNewItem)
        End If
    End Sub 'SetAttributes

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub 'SetDataProvider

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub ' SetDefaultProperties
#End Region 'protected

#Region "private"
    Private Sub CreateException(Optional ByVal iRange As Object = Nothing)
        Dim lRange As Object
        Dim lRowNo As Integer = 0
        Dim lColNo As Integer = 2

        ' Offline: restore the last snapshot into the current range and take a new snapshot,
        ' without asking the request for exceptions.
        If Me.DataProvider Is Nothing OrElse Not Me.DataProvider.Online Then
            BExRange.FillRange(Me, RangeAddress, pContent, Me.DisplayFormats)
            pExceptionAddress = RangeAddress
            pContent = New BExRange(Me.Range, oShapeList, Nothing)
        Else

            lRange = Nothing
            If iRange Is Nothing Then
                lRange = Me.Range
            Else
                lRange = iRange
            End If

            If Me.DataProvider Is Nothing _
            OrElse Me.DataProvider.Request Is Nothing Then
                Exit Sub
            End If

            'Determine Exceptions
            GetExceptionValues()

            Dim lException As dramevel.bi.et.analyzer.api.BExException
            ' Each exception takes the next row from row 1 down; lRowNo ends as the number of rows
            ' written.
            For Each lException In Me.DataProvider.Request.Exceptions
                lRowNo = lRowNo + 1
                CreateExceptionItem(lRange, lRowNo, lException)
            Next

            ' With no exceptions, the range still shrinks to one row. For example, 3 exceptions
            ' give AdjustRange(lRange, 3, 2), and 0 exceptions give AdjustRange(lRange, 1, 2).
            If lRowNo <= 0 Then
                lRowNo = 1
            End If
            If lColNo <= 0 Then
                lColNo = 1
            End If

            AdjustRange(lRange, lRowNo, lColNo)

            pExceptionAddress = CStr(lRange.Address)

            pContent = New BExRange(lRange, oShapeList, Nothing)

            If pAutoFit Then
                ' Hands the block's address to the base item so it can auto-fit the columns.
                oAutofitRangeAddress = pExceptionAddress
            End If
        End If
    End Sub 'CreateException

    Private Sub CreateExceptionItem( _
     ByVal iRange As Object, _
     ByVal iRow As Integer, _
     ByVal iException As dramevel.bi.et.analyzer.api.BExException _
    )
        Dim lRange As Object
        Dim lColNo As Integer = 1
        Dim lCell As Object
        Dim lTopLeft As Point
        Dim lExceptionIcon As BExShape

        Dim lActive As Boolean = True

        'set Text.Active
        If iRange Is Nothing Then
            lRange = Me.Range
        Else
            lRange = iRange
        End If

        'Exception Text
        lCell = lRange(iRow, lColNo)
        lCell.Value = iException.Text
        BExConnect.AssignStyle(Me.Application.WorkbookName, Me.WorksheetName, CStr(lCell.Address), dramevel.bi.et.analyzer.api.BExFormat.BExStyle.ExceptionText.ToString)

        ' The second column holds the Active/InActive text and the icon; the indent keeps the text
        ' clear of the icon.
        lColNo = lColNo + 1
        lCell = lRange(iRow, lColNo)

        'Determine "Active" character
        Select Case iException.Active
            Case lActive
                lCell.Value = BExAddInTexts.Active

            Case Else
                lCell.Value = BExAddInTexts.InActive

        End Select
        BExConnect.AssignStyle(Me.Application.WorkbookName, Me.WorksheetName, CStr(lCell.Address), dramevel.bi.et.analyzer.api.BExFormat.BExStyle.ExceptionActiveCell.ToString)

        lCell.IndentLevel = 2

        'Create Shape
        lTopLeft.X = CInt(lCell.Left + 4)
        lTopLeft.Y = CInt(lCell.Top + 2)
        lExceptionIcon = BExShape.CreateShapeFromFile( _
         iException.ElementUId, _
         Me.Worksheet, _
         Common.BExSharedImageList.FileName(Common.BExSharedImageList.BExImage.ExceptionActivate), _
         Me, _
         "", _
         "", _
         True, _
         BExShape.BExShapePlacement.MoveAndSize, _
         False, _
         lCell, _
         lTopLeft)

        oShapeList.Add(lExceptionIcon)

        AddHandler lExceptionIcon.Clicked, AddressOf OnIconClick

        ' Hashtable.Add throws if the row is already a key, so pExceptions must be emptied by
        ' DeleteException or OnDispose before the rows are rebuilt.
        pExceptions.Add(iRow, iException)
    End Sub 'CreateExceptionItem

    Private Sub DeleteException()
        Dim lShape As BExShape

        ' Both the last rendered address and the item's current address are cleared, because the
        ' block may have been resized since it was drawn.
        ClearAddress(pExceptionAddress, True, True)
        pExceptionAddress = ""
        ClearAddress(RangeAddress, True, True)

        For Each lShape In oShapeList

            Try
                ' Each click handler is detached before its shape is deleted; COM errors from
                ' shapes that are already gone are ignored.
                RemoveHandler lShape.Clicked, AddressOf OnIconClick
                lShape.Delete(Me.Application)
            Catch e As System.Runtime.InteropServices.COMException
                ' ignore it
            End Try
        Next
        oShapeList.Clear()
        pExceptions.Clear()

    End Sub 'DeleteException

    Private Sub GetExceptionValues()
        ' Does nothing without a pending result set, or while the provider is offline; the pending
        ' flag then stays set for a later call.
        If Not pNewResult Then Exit Sub
        If Not Me.DataProvider Is Nothing Then
            If Not Me.DataProvider.Online Then
                Exit Sub
            End If
        End If

        pNewResult = False

    End Sub 'GetExceptionValues

    Private Sub RenderException()

        Dim lRange As Object

        ' Nothing is drawn in design mode.
        If Me.Application.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.BEx_design_mode Then Exit Sub


        lRange = Me.Range
        ' An item whose range no longer exists removes itself from the application's items.
        If lRange Is Nothing Then
            Me.Application.Items.Delete(Name)
            Exit Sub
        Else
            CreateException(lRange)
        End If
    End Sub 'RenderException

    Private Sub SetExceptionVisible(Optional ByVal iVisible As Boolean = True)
        Dim lShape As BExShape
        For Each lShape In oShapeList
            Try
                lShape.Control.Visible = iVisible
            Catch e As System.Runtime.InteropServices.COMException
                ' ignore it
            End Try
        Next

        Select Case iVisible
            ' Showing refills the range from the snapshot. Hiding clears the block's cells, using
            ' the item's own address if no block was ever recorded.
            Case True
                BExRange.FillRange(Me, RangeAddress, pContent, Me.DisplayFormats)
                pExceptionAddress = RangeAddress
                pContent = New BExRange(Me.Range, oShapeList, Nothing)
            Case Else
                If pExceptionAddress = "" Then
                    pExceptionAddress = RangeAddress
                End If
                ClearAddress(pExceptionAddress, True, True)
        End Select

    End Sub 'SetExceptionVisible

#End Region 'private

#Region "handles"

Public Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef eCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
If oIsDeleting Then
Exit Sub
End If
Try
Dim lItemIncluded As Boolean = False

If Not iRange Is Nothing Then
	' The item's menu replaces the normal one only when the clicked range overlaps this item's
	' range; the menu opens at the mouse position.
	lItemIncluded = BExExcelItem.IsSubSet(Me.Range, iRange)

End If

If lItemIncluded Then
	eCancel = True

	Dim lCursorX As Integer = Windows.Forms.Cursor.Position.X
	Dim lCursorY As Integer = Windows.Forms.Cursor.Position.Y

	Dim lContextMenu As New BExItemExceptionListContextMenu(Me)

	Select Case Me.Application.Properties.ApplicationMode
		' Outside design mode the runtime menu is shown; in design mode the design menu is shown.
		Case Is <> dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.BEx_design_mode
                        If Not iRange Is Nothing Then lContextMenu.ShowContextMenu(iRange.Areas, lCursorX, lCursorY)

                    Case Else
                        If Not iRange Is Nothing Then lContextMenu.ShowDesignContextMenu(iRange.Areas, lCursorX, lCursorY)

                End Select
            End If
        Catch e As dramevel.bi.et.analyzer.api.BExItem.DeleteMe
            ' A DeleteMe raised while the menu is handled removes this item.
            Me.Application.Items.Delete(Name)
        End Try
    End Sub 'oBExApplication_SheetBeforeRightClick

#End Region 'handles

#End Region 'Methods

Private Sub pMessages_DataChanged() Handles pMessages.DataChanged
OnRender(True)
End Sub 'pMessages_DataChanged

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
Get
Return Common.BExSharedImageList.FileName(Common.BExSharedImageList.BExImage.SymbolException)
End Get
End Property
Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
Get
Return New BExItemExceptionListProperties(Me)
End Get
End Property

End Class 'BExItemExceptionList
