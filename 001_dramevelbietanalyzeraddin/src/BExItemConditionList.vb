' Shows the conditions of the data provider's request as a two-column worksheet list. Each
' condition gets one row with its text, its state and a clickable icon that toggles the condition.
' RenderCondition and CreateCondition write the rows while online; when the provider is offline,
' they refill the cells from the cached pContent snapshot instead. pConditions maps each 1-based
' row to its condition so the icon and the context menu can find it, and DeleteCondition empties
' that map and the shape list before rows are built again. Design mode hides the icons and clears
' the cells, and runtime mode restores them.
Imports dramevel.bi.et.analyzer.api
Imports System.Windows.Forms
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

<System.CLSCompliant(False)> Public Class BExItemConditionList
    Inherits BExExcelItem
    Private Const cShapeCondition As String = "ConditionShape"

    Private pAutoFit As Boolean = False
    ''' <summary>
    ''' Address of the cells last filled with the list; it is emptied on delete and used to wipe the
    ''' cells when switching to design mode.
    ''' </summary>
    Private pConditionAddress As String = Nothing
    Private pNewResult As Boolean = False
    ''' <summary>
    ''' Snapshot of the list's cells and shapes that BExRange.FillRange uses to restore the content
    ''' when the provider is offline or the item returns to runtime mode.
    ''' </summary>
    Private pContent As BExRange = Nothing
    ''' <summary>
    ''' Keys are the 1-based list rows numbered in CreateCondition; values are the BExCondition
    ''' shown in that row.
    ''' </summary>
    Private pConditions As IDictionary = New Hashtable

#Region " Properties "
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Return pAutoFit
        End Get
    End Property

    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim oMenuEntries As ArrayList = New ArrayList
            oMenuEntries.Add(BExItemContextMenu.BExEntries.ToggleConditionState)
            Return oMenuEntries.ToArray(GetType(BExItemContextMenu.BExEntries))
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.ConditionItem)  'Konstante für designelementname
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As Form
        Get
            Return New BExItemConditionListProperties(Me)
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
#End Region

#Region " Methods "
    ''' <summary>
    ''' Hashtable lookup by row key, so a row without a condition returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Friend Function Condition(ByVal iIndex As Integer) As BExCondition
        Return DirectCast(pConditions.Item(iIndex), BExCondition)
    End Function

    Protected Overrides Sub CreateStandardContextMenu()
        Me(BExItemContextMenu.BExEntries.ToggleConditionState) = BExItemContextMenu.BExVisibility.Always
    End Sub

    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Dim attList As ArrayList = New ArrayList
        Dim att As BExDeSer_ItemProp
        ' A null-argument failure from the base attributes is ignored, which leaves only AUTOFIT
        ' in the result.
        Try
            attList.AddRange(MyBase.GetAttributes)
        Catch ex As ArgumentNullException
        End Try
        att.Name = "AUTOFIT"
        ' Stored as "X" or an empty string; SetAttributes reads it back as True only for "X".
        att.Value = IIf(pAutoFit, "X", "")
        attList.Add(att)
        Return DirectCast(attList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Protected Overrides Sub OnDelete()
        Try
            ' DeleteMe is swallowed so the base deletion below still runs.
            DeleteCondition()
        Catch ex As BExItem.DeleteMe
        End Try
        MyBase.OnDelete()
    End Sub

    Protected Overrides Sub OnDispose()
        pAutoFit = False
        pContent = Nothing
        pNewResult = False
        pConditionAddress = ""
        pConditions.Clear()
        MyBase.OnDispose()
    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        ' Clicks are ignored unless the item's own sheet is active. A missing connection triggers
        ' a logon, and after a fresh logon Synchronize is switched on.
        If Application.Workbook.Activesheet.Name <> WorksheetName Then Exit Sub
        If Not CommunicationFactory.Connected Then
            BExConnect.LogOn()
            If Not CommunicationFactory.Connected Then Exit Sub
            Application.Synchronize = True
        End If

        'Benutzeraktionen nicht erlauben, wenn noch nicht alle Daten geliefert wurden
        If Not Application.ServerStateExists Then Exit Sub

        If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then
            Exit Sub
        End If
        ' The shape's Command is the key into the request's conditions; an unknown key gives
        ' Nothing and the click does nothing.
        Dim oCondition As BExCondition = DataProvider.Request.Conditions(iShape.Command)
        If Not oCondition Is Nothing Then
            ' Active and DoesNotApply both switch to inactive, and any other state switches to
            ' active; FrontendUpdate and Render then redraw the list with the new state.
            If oCondition.Active = BExCondition.BExConditionState.Active Or oCondition.Active = BExCondition.BExConditionState.DoesNotApply Then
                oCondition.SetActive(False)
            Else
                oCondition.SetActive(True)
            End If
            Application.FrontendUpdate()
            Application.Render()
        End If
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub

    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetConditionValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderCondition()
    End Sub

    Protected Overrides Sub OnRenderClearOldRange()
        ' Old cells and icons are removed only when there is no provider or it is online; offline,
        ' the rendered list stays as it is.
        If DataProvider Is Nothing OrElse DataProvider.Online Then DeleteCondition()
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    Protected Overrides Sub OnSwitchToDesignMode()
        ' Nothing is hidden or shown while drawing objects are protected.
        If DrawingObjectsProtected Then Exit Sub
        SetConditionVisible(False)
    End Sub

    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then Exit Sub
        SetConditionVisible(True)
    End Sub
#End Region

#Region " PM Listener "
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)
        ' Records the item's current address so design-mode clearing knows which cells to wipe.
        pConditionAddress = RangeAddress

        pAutoFit = IIf(iParameter.Item("AUTOFIT") = "X", True, False)
        Dim strEmptyName As String = Nothing
        ' The content snapshot is taken only once; when the range holds no value, the item's name
        ' is passed to it.
        If pContent Is Nothing Then
            If Range.Value Is Nothing Then strEmptyName = Name
            pContent = New BExRange(Range, oShapeList, strEmptyName)
        End If
    End Sub

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub
#End Region

#Region " Supporting functions "
    Private Sub CreateCondition(Optional ByVal iRange As Object = Nothing)
        Dim oRange As Object
        ' Offline or without a provider, the cached content is written back and snapshotted again
        ' instead of reading conditions.
        If DataProvider Is Nothing OrElse Not DataProvider.Online Then
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pConditionAddress = RangeAddress()
            pContent = New BExRange(Range, oShapeList, Nothing)
        Else
            If iRange Is Nothing Then
                oRange = Me.Range
            Else
                oRange = iRange
            End If
            If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then Exit Sub

            GetConditionValues()
            'Holen der Condition Werte und übereinstimmende Filterwerte
            Dim iRow As Integer = 0
            ' The list always spans two columns: condition text and state.
            Dim iCol As Integer = 2

            ' Rows are numbered from 1 in request order, and the same number becomes the key
            ' stored in pConditions.
            For Each oBExCondition As BExCondition In DataProvider.Request.Conditions
                iRow += 1
                CreateConditionItem(oRange, iRow, oBExCondition)
            Next
            If BExUtil.CheckServerSingleDPRefresh Then
                If Application.Properties.SupportSingleDataProviderRefresh Then
                    ' When the new list is shorter than the previous content, the leftover rows
                    ' are cleared. For example, 3 conditions after 5 earlier rows clear from row
                    ' 4, column 1 to row 5, column 2.
                    If iRow < pContent.Rows Then
                        Try
                            Dim curadd As String
                            curadd = oRange.Cells(iRow + 1, 1).Address & ":" & oRange.Cells(pContent.Rows, iCol).Address
                            Range(WorksheetName, curadd).Clear()
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

            ' With no conditions, the range is still adjusted to at least one row by two columns.
            If iRow <= 0 Then iRow = 1
            If iCol <= 0 Then iCol = 1

            AdjustRange(oRange, iRow, iCol)

            pConditionAddress = oRange.Address
            ' The rendered range becomes the snapshot used by later offline refills.
            pContent = New BExRange(oRange, oShapeList, Nothing)

            If pAutoFit Then
                oAutofitRangeAddress = pConditionAddress
            End If
        End If
    End Sub

    Private Sub CreateConditionItem(ByVal iRange As Object, ByVal iRow As Integer, ByVal iCondition As BExCondition)
        Dim oRange As Object = Nothing
        If iRange Is Nothing Then
            oRange = Me.Range
        Else
            oRange = iRange
        End If
        Dim iCol As Integer = 1
        Dim oRangeToFill As Object = Nothing
        ' oRange(iRow, iCol) is relative to the list's top-left cell, so row 1, column 1 is the
        ' first cell of the list.
        oRangeToFill = oRange(iRow, iCol)

        oRangeToFill.Value = iCondition.Text
        BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, oRangeToFill.Address, BExFormat.BExStyle.conditionnotactive2.ToString)
        iCol += 1
        oRangeToFill = oRange(iRow, iCol)

        'Add active/inactive here
        Select Case iCondition.Active()
            Case BExCondition.BExConditionState.Active
                oRangeToFill.Value = BExAddInTexts.Active
            Case BExCondition.BExConditionState.DoesNotApply
                oRangeToFill.Value = BExAddInTexts.NotApplicable
            Case Else
                oRangeToFill.Value = BExAddInTexts.InActive
        End Select

        BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, oRangeToFill.Address, BExFormat.BExStyle.conditionactive1.ToString)
        ' The state text is indented while the icon is placed 4 points right of and 2 points below
        ' the cell's top-left corner.
        oRangeToFill.IndentLevel = 2
        Dim pnt As Point = New Point
        pnt.X = oRangeToFill.Left + 4
        pnt.Y = oRangeToFill.Top + 2

        Dim oShape As BExShape = BExShape.CreateShapeFromFile(iCondition.ElementUId, Worksheet, BExSharedImageList.FileName(BExSharedImageList.BExImage.Cancel), Me, "", "", True, BExShape.BExShapePlacement.MoveAndSize, False, oRangeToFill, pnt)
        oShapeList.Add(oShape)
        AddHandler oShape.Clicked, AddressOf OnIconClick
        ' Hashtable.Add throws on a row key that already exists, so the map must be cleared before
        ' a list is built again.
        pConditions.Add(iRow, iCondition)
    End Sub

    Private Sub DeleteCondition()
        ' Both the last rendered address and the item's current range are cleared, since they need
        ' not match.
        ClearAddress(pConditionAddress, True, True)
        pConditionAddress = ""
        ClearAddress(RangeAddress, True, True)

        For Each oBExShape As BExShape In oShapeList
            Try
                ' Each handler is removed before its shape is deleted; a COM error on one shape
                ' does not stop the others.
                RemoveHandler oBExShape.Clicked, AddressOf OnIconClick
                oBExShape.Delete(Application)
            Catch comExc As System.Runtime.InteropServices.COMException
            End Try
        Next
        oShapeList.Clear()
        pConditions.Clear()
    End Sub

    Private Sub GetConditionValues()
        ' The flag is reset only when a new result is pending and the provider is not offline;
        ' offline, it stays set.
        If Not pNewResult Then Exit Sub
        If DataProvider IsNot Nothing AndAlso Not DataProvider.Online Then Exit Sub
        pNewResult = False
    End Sub

    Private Sub RenderCondition()
        ' Nothing is drawn in design mode.
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then Exit Sub
        Dim oRange As Object = Me.Range
        If oRange Is Nothing Then
            'Geht eigentlich nicht da im Selectionchange bereits geprüft! 
            Application.Items.Delete(Name)
        Else
            CreateCondition(oRange)
        End If
    End Sub

    Private Sub SetConditionVisible(Optional ByVal iVisible As Boolean = True)
        For Each oShape As BExShape In oShapeList
            Try
                oShape.Control.Visible = iVisible
            Catch comExc As System.Runtime.InteropServices.COMException
            End Try
        Next
        ' Showing refills the cells from the snapshot and takes a new one. Hiding clears the
        ' recorded address, falling back to the item's range when none was recorded.
        Select Case iVisible
            Case True
                BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                pConditionAddress = RangeAddress
                pContent = New BExRange(Range, oShapeList, Nothing)
            Case Else
                If pConditionAddress = "" Then
                    pConditionAddress = RangeAddress
                End If
                ClearAddress(pConditionAddress, True, True)
        End Select
    End Sub
#End Region

    Public Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef eCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        ' The custom menu replaces Excel's own only when the clicked cells lie within the item's
        ' range. The runtime or design menu is chosen by the application mode and opened at the
        ' cursor.
        If oIsDeleting Then Exit Sub
        Try
            Dim blnSubset As Boolean = False
            If Not iRange Is Nothing Then blnSubset = IsSubSet(Range, iRange)
            If blnSubset Then
                eCancel = True
                Dim iX As Integer = System.Windows.Forms.Cursor.Position.X
                Dim iY As Integer = System.Windows.Forms.Cursor.Position.Y

                Dim oContextMenu As BExItemConditionListContextMenu = New BExItemConditionListContextMenu(Me)
                If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Runtime Then
                    If Not iRange Is Nothing Then oContextMenu.ShowContextMenu(iRange.Areas, iX, iY)
                Else
                    If Not iRange Is Nothing Then oContextMenu.ShowDesignContextMenu(iRange.Areas, iX, iY)
                End If
            End If
        Catch ex As BExItem.DeleteMe
            ' A DeleteMe raised while handling the click removes this item from the application.
            Application.Items.Delete(Name)
        End Try
    End Sub
End Class
