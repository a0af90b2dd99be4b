' Dialog that edits a text element item. It loads the item's serialized settings into controls,
' lets the user pick which constants and filters to display, and writes the choices back as a
' SET_PROPERTIES command for the item's application. SetProperties fills the selection set from
' DISPLAY_TEXT_ELEMENTS, and SetTextElements then builds two DataTables, one for constants and one
' for filters, which feed two BExCheckedListBox lists. SetTechnicalNames relabels the filter rows
' according to the global technical-name flag, which the toolbar button toggles. On OK,
' GetProperties serializes the checked rows in list order, and the command is sent only if the
' target range is free.
Option Explicit On 

Imports System.ComponentModel
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports System.Data
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports System.Resources
Imports System.Reflection

<System.CLSCompliant(False)> Partial Public Class BExItemTextElementProperties
#Region "Inner Types"
    ''' <summary>
    ''' CheckedListBox that holds a DataTable itself and fills Items by hand with each DataRowView
    ''' and its checked state, instead of using the base class data binding.
    ''' </summary>
    Public Class BExCheckedListBox
        Inherits CheckedListBox
        Public Sub New()
            ' Do nothing.
        End Sub
        Private pTable As DataTable
        ''' <summary>
        ''' Shadows the base DataSource. Assigning a table clears and rebuilds the items, assigning
        ''' Nothing leaves the list empty, and a value that is not a DataTable makes CType throw.
        ''' </summary>
        Public Shadows Property DataSource() As Object
            Get
                Return Me.pTable
            End Get
            Set(ByVal Value As Object)
                Me.pTable = CType(Value, DataTable)
                Me.Items.Clear()
                If Not Me.pTable Is Nothing Then
                    ' Each item is a DataRowView from the default view. Its check mark comes from
                    ' the Checked column of the row at the same index, and GetProperties later
                    ' reads Row(Element) from these items.
                    For myIndex As Integer = 0 To Me.pTable.DefaultView.Count - 1
                        If Me.pTable.Rows.Item(myIndex).Item(BExItemTextElementProperties.cColumnChecked) = True Then
                            Me.Items.Add(Me.pTable.DefaultView.Item(myIndex), True)
                        Else
                            Me.Items.Add(Me.pTable.DefaultView.Item(myIndex), False)
                        End If
                    Next
                End If
            End Set
        End Property
        ''' <summary>
        ''' Rebuilds the items from the stored table, so edits made to the table's Text column
        ''' appear and check marks are reset to the Checked column values; the base Refresh is not
        ''' called.
        ''' </summary>
        Public Overrides Sub Refresh()
            Me.DataSource = Me.pTable
        End Sub
        ''' <summary>
        ''' Left empty so the base list does not re-read items from a binding source; items come
        ''' only from the DataSource setter.
        ''' </summary>
        Protected Overrides Sub RefreshItem(ByVal index As Integer)
            ' Do nothing.
        End Sub
        ''' <summary>
        ''' Empty override: the base class calls SetItemsCore when it binds a data source, so
        ''' binding never replaces the manually added items.
        ''' </summary>
        Protected Overrides Sub SetItemsCore(ByVal items As System.Collections.IList)
            ' Do nothing.
        End Sub
    End Class
#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Event Handler                                                                          --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Event Handler"
    ''' <summary>
    ''' Remembers the current tab in the shared field so the next dialog opens on it, even when the
    ''' range turns out to be occupied.
    ''' </summary>
    Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        psDefaultTabName = Me.tabCtrlProperties.SelectedTab.Name
        Dim myParameter As BExParameter = New BExParameter
        myParameter.Add("CMD", 0, "SET_PROPERTIES")
        ' Fills the parameter with provider, range, flags and text elements; IsAddressOccupied
        ' reads its RANGE entry, so this step must come first.
        Me.GetProperties(myParameter)
        ' On an occupied cell the dialog stays open for another choice. Otherwise the command goes
        ' to the item's application and the dialog is hidden, not closed.
        If IsAddressOccupied(myParameter) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Else
            Me.pItem.Application.Process(myParameter)
            Me.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Unchecks every constant item. The Checked column in the table is untouched, so a later
    ''' Refresh restores the table values.
    ''' </summary>
    Private Sub btnDeSelectAllDisplayConstants_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeSelectAllDisplayConstants.Click
        For myIndex As Integer = 0 To Me.chklstDisplayConstants.Items.Count - 1
            Me.chklstDisplayConstants.SetItemChecked(myIndex, False)
        Next
    End Sub
    Private Sub btnDeselectFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeselectFilters.Click
        For myIndex As Integer = 0 To Me.chklstDisplayFilters.Items.Count - 1
            Me.chklstDisplayFilters.SetItemChecked(myIndex, False)
        Next
    End Sub
    ''' <summary>
    ''' Checks every constant item; only checked items are serialized by GetProperties.
    ''' </summary>
    Private Sub btnSelectAllDisplayConstants_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectAllDisplayConstants.Click
        For myIndex As Integer = 0 To Me.chklstDisplayConstants.Items.Count - 1
            Me.chklstDisplayConstants.SetItemChecked(myIndex, True)
        Next
    End Sub
    ''' <summary>
    ''' Checks every filter item. When all static filters are requested, GetProperties checks them
    ''' all again anyway before serializing.
    ''' </summary>
    Private Sub btnSelectAllFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectAllFilters.Click
        For myIndex As Integer = 0 To Me.chklstDisplayFilters.Items.Count - 1
            Me.chklstDisplayFilters.SetItemChecked(myIndex, True)
        Next
    End Sub
    Private Sub btnTechnicalNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        Me.ProcessTechnicalNames()
    End Sub
    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover
        ' The tooltip names the action a click would take, so it is the opposite of the current
        ' global setting.
        If BExConnect.DisplayTechnicalNames Then
            Me.ttpTextElementProperty.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            Me.ttpTextElementProperty.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim myfrmBExWBProp As BExWBProperties = New BExWBProperties(Me.pItem.Application)
            myfrmBExWBProp.Show()
        Catch exc As Exception
            Throw New Exception("CriticalProgramError", exc)
        End Try
    End Sub
    ''' <summary>
    ''' Fires when SetDataProvider writes the provider info. Empty info hides the label and shows
    ''' the filter panel; any text shows the label and hides the panel.
    ''' </summary>
    Private Sub lblDataProviderInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDataProviderInfo.TextChanged
        If Me.lblDataProviderInfo.Text = "" Then
            Me.lblDataProviderInfo.Visible = False
            Me.SetVisibility(True)
        Else
            Me.lblDataProviderInfo.Visible = True
            Me.SetVisibility(False)
        End If
    End Sub
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        ' While pSelectedTextElements is still Nothing the saved selection has not been loaded, so
        ' provider changes raised during loading are ignored. SetTextElements needs the selection
        ' for its Contains check.
        If Me.pSelectedTextElements Is Nothing Then Exit Sub
        ' Rebuilds both lists for the new provider while keeping the loaded selection, then
        ' reapplies technical-name labels, because SetTextElements writes plain labels.
        Me.SetDataProvider(Me.pDataProviderDisplay.DataProvider)
        Me.SetTechnicalNames()
    End Sub
    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        ' OK is enabled only while the range display reports a valid range.
        Me.btnOkay.Enabled = iCorrect
    End Sub
    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        Me.ttpTextElementProperty.SetToolTip(Me.tbxItemName, Me.tbxItemName.Name)
    End Sub
#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Private Constants                                                                      --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Private Constants"
    ''' <summary>
    ''' Column names shared by the constant and filter tables. Element holds the ID that keys
    ''' pDisplayTextElements and pSelectedTextElements, and Text is what the list shows.
    ''' </summary>
    Private Const cColumnElement As String = "Element"
    Private Const cColumnText As String = "Text"
    Private Const cColumnChecked As String = "Checked"
    Private Const cColumnType As String = "Type"
#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Private static variables                                                               --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Private Shared Fields"
    ''' <summary>
    ''' Shared by all instances of the dialog: the name of the tab that was open when OK was last
    ''' pressed, read by SetSelectedTabstrip.
    ''' </summary>
    Private Shared psDefaultTabName As String
#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Private member variables                                                               --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Private Fields"
    ''' <summary>
    ''' The item being edited; its serialized form seeds the dialog, and its application receives
    ''' the resulting command.
    ''' </summary>
    Private pItem As BExExcelItem

    ''' <summary>
    ''' IDs of the text elements the item currently displays, mapped to their deserialized elements;
    ''' only membership is used, to decide initial check marks.
    ''' </summary>
    Private pSelectedTextElements As System.Collections.IDictionary
    ''' <summary>
    ''' Every element offered in either list, keyed by ID; GetProperties and SetTechnicalNames map a
    ''' row's Element value back to its element through it.
    ''' </summary>
    Private pDisplayTextElements As System.Collections.IDictionary = New Hashtable
    ''' <summary>
    ''' The item's constant elements, offered instead of the provider's elements when no provider
    ''' result with text elements exists.
    ''' </summary>
    Private pConstantTextElements As System.Collections.ICollection
#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Private properties                                                                     --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Private Properties"

#Region "VariableFilterText"
    ''' <summary>
    ''' Label for a filter row. With technical names on, the known prefix is removed and the rest is
    ''' put in brackets before the description, so ID FILTER_REGION with description Region gives
    ''' Display [REGION]Region. With them off it gives Display, a space, and the description.
    ''' </summary>
    Private ReadOnly Property VariableFilterText(ByVal iTechnicalName As String, ByVal iDescription As String) As String
        Get
            If BExConnect.DisplayTechnicalNames Then
                If iTechnicalName.StartsWith("VARIABLE_") Then
                    Return BExAddInTexts.Display + " [" + iTechnicalName.Substring("VARIABLE_".Length) + "]" + iDescription
                ElseIf iTechnicalName.StartsWith("VARVALUE_") Then
                    Return BExAddInTexts.Display + " [" + iTechnicalName.Substring("VARVALUE_".Length) + "]" + iDescription
                ElseIf iTechnicalName.StartsWith("FILTER_") Then
                    Return BExAddInTexts.Display + " [" + iTechnicalName.Substring("FILTER_".Length) + "]" + iDescription
                Else
                End If
            Else
                Return BExAddInTexts.Display + " " + iDescription
            End If
        End Get
    End Property
#End Region

#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Private methods                                                                        --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Private Methods"

#Region "GetProperties"
    ''' <summary>
    ''' Writes the dialog state into iParameter. Flags use X for on and an empty string for off,
    ''' matching SetProperties, which treats any non-empty value as on.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)
        Me.pDataProviderDisplay.GetProperties(iParameter)
        Me.pRangeDisplay.GetProperties(iParameter)
        iParameter.Add("ITEM_NAME", 0, Me.tbxItemName.Text)
        If Me.cbxAutoFit.Checked Then iParameter.Add("AUTOFIT", 0, "X") Else iParameter.Add("AUTOFIT", 0, "")
        If Me.cbxDisplayCaption.Checked Then iParameter.Add("DISPLAY_CAPTION", 0, "X") Else iParameter.Add("DISPLAY_CAPTION", 0, "")
        If Me.cbxDisplayFormats.Checked Then iParameter.Add("DISPLAY_FORMATS", 0, "X") Else iParameter.Add("DISPLAY_FORMATS", 0, "")

        ' One counter numbers DISPLAY_TEXT_ELEMENTS across both lists, constants first. With two
        ' checked constants and three checked filters the indices are 0 and 1, then 2 to 4.
        Dim myDisplayTextElementsCounter As Integer = 0
        For myIndex As Integer = 0 To Me.chklstDisplayConstants.CheckedItems.Count - 1
            Dim mySymbol As String = CStr(Me.chklstDisplayConstants.CheckedItems(myIndex).Row(cColumnElement))
            ' The element is looked up by ID rather than rebuilt from the row, so the serialized
            ' element carries the symbol and value types stored when the lists were built.
            Dim myTextElement As BExItemTextElement.TextElement = CType(Me.pDisplayTextElements(mySymbol), BExItemTextElement.TextElement)
            iParameter.Add("DISPLAY_TEXT_ELEMENTS", myDisplayTextElementsCounter, myTextElement.Serialize)
            myDisplayTextElementsCounter += 1
        Next

        Dim myIndex1 As Integer
        ' With all static filters requested, every filter item is checked first, so the loop below
        ' serializes each of them as well as setting the flag.
        If Me.cbxDisplayAllStaticFilters.Checked Then
            iParameter.Add("DISPLAY_STATIC_FILTERS", 0, "X")
            For myIndex1 = 0 To Me.chklstDisplayFilters.Items.Count - 1
                Me.chklstDisplayFilters.SetItemChecked(myIndex1, True)
            Next
        Else
            iParameter.Add("DISPLAY_STATIC_FILTERS", 0, "")
        End If
        For myCheckedIndex As Integer = 0 To Me.chklstDisplayFilters.CheckedItems.Count - 1
            Try
                Dim myFilterDescr As String = CStr(Me.chklstDisplayFilters.CheckedItems(myCheckedIndex).Row(cColumnElement))
                Dim myFiterElement As BExItemTextElement.TextElement = CType(Me.pDisplayTextElements(myFilterDescr), BExItemTextElement.TextElement)
                iParameter.Add("DISPLAY_TEXT_ELEMENTS", myDisplayTextElementsCounter, myFiterElement.Serialize)
                myDisplayTextElementsCounter += 1
            Catch ex As System.IndexOutOfRangeException
                BExExcelTraceListener.WriteLine("BExItemTextElementProperties.GetProperties-01")
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
        Next
    End Sub
#End Region

#Region "InitAccessibility"
    ''' <summary>
    ''' Sets screen-reader roles and names; SetAccessibility refreshes the technical-names button's
    ''' name later, when the flag changes.
    ''' </summary>
    Private Sub InitAccessibility()
        Me.cbxAutoFit.AccessibleRole = AccessibleRole.CheckButton
        Me.cbxAutoFit.AccessibleName = BExAddInTexts.AutoFit
        Me.cbxDisplayCaption.AccessibleRole = AccessibleRole.CheckButton
        Me.cbxDisplayCaption.AccessibleName = BExAddInTexts.DisplayCaption
        Me.cbxDisplayFormats.AccessibleRole = AccessibleRole.CheckButton
        Me.cbxDisplayFormats.AccessibleName = BExAddInTexts.DisplayFormats
        Me.chklstDisplayConstants.AccessibleRole = AccessibleRole.List
        Me.chklstDisplayConstants.AccessibleName = BExAddInTexts.DisplayTextElements
        Me.chklstDisplayFilters.AccessibleRole = AccessibleRole.List
        Me.chklstDisplayFilters.AccessibleName = BExAddInTexts.DisplayFilters
        Me.cbxDisplayAllStaticFilters.AccessibleRole = AccessibleRole.CheckButton
        Me.cbxDisplayAllStaticFilters.AccessibleName = BExAddInTexts.DisplayAllStaticFilters
        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub
#End Region

#Region "InitHelpInfo"
    Private Sub InitHelpInfo()
        ' Help is wired only when a connection exists, since the documentation address comes from
        ' the URL services.
        If CommunicationFactory.Connected Then
            Me.hlpText.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.Text_Element_Properties, "", Nothing)
            Me.hlpText.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub
#End Region

#Region "InitIcons"
    Private Sub InitIcons()
        Dim rm As ResourceManager
        rm = New ResourceManager(GetType(BExItemMessageListProperties))
        ' The form icon comes from the resources of the type named above; the button image comes
        ' from the shared small image list.
        Icon = CType(rm.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        Me.btnTechnicalNames.ImageIndex = 450
    End Sub
#End Region

#Region "InitTexts"
    Private Sub InitTexts()
        Me.Text = BExAddInTexts.TextProperties
        Me.lblItemName.Text = BExAddInTexts.TextName
        Me.btnCancel.Text = BExAddInTexts.Cancel
        Me.btnOkay.Text = BExAddInTexts.Ok
        Me.tabGeneral.Text = BExAddInTexts.General
        Me.tabConstants.Text = BExAddInTexts.Constants
        Me.tabFilters.Text = BExAddInTexts.Filters
        Me.cbxAutoFit.Text = BExAddInTexts.AutoFit
        Me.cbxDisplayCaption.Text = BExAddInTexts.DisplayCaption
        Me.cbxDisplayFormats.Text = BExAddInTexts.DisplayFormats
        Me.btnDeSelectAllDisplayConstants.Text = BExAddInTexts.DeselectAll
        Me.btnSelectAllDisplayConstants.Text = BExAddInTexts.SelectAll
        Me.cbxDisplayAllStaticFilters.Text = BExAddInTexts.DisplayAllStaticFilters
        Me.btnDeselectFilters.Text = BExAddInTexts.DeselectAll
        Me.btnSelectAllFilters.Text = BExAddInTexts.SelectAll
    End Sub
#End Region

#Region "IsAddressOccupied"
    ''' <summary>
    ''' Resolves the RANGE entry written by GetProperties to a range in the item's workbook and
    ''' sheet. It returns what the item's application yields when called through its default member
    ''' with that range and this item; True blocks the OK action.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
        Dim myRange As Object = BExRange.GetRange(Me.pItem.WorkbookName, Me.pItem.WorksheetName, iParameter.Item("RANGE", 0))
        Return Me.pItem.Application(myRange, Me.pItem)
    End Function
#End Region

#Region "ProcessTechnicalNames"
    Private Sub ProcessTechnicalNames()
        ' The flag is global, so toggling it here changes every place that reads
        ' BExConnect.DisplayTechnicalNames, not only this dialog.
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        Me.SetTechnicalNames()
    End Sub
#End Region

#Region "SetAccessibility"
    Private Sub SetAccessibility()
        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub
#End Region

#Region "SetDataProvider"
    Private Sub SetDataProvider(ByVal iDataProvider As BExDataProvider)
        ' Setting the label text raises lblDataProviderInfo_TextChanged, which shows or hides the
        ' filter panel before the lists are rebuilt.
        Me.lblDataProviderInfo.Text = Me.pDataProviderDisplay.DataProviderInfo
        Me.SetTextElements(iDataProvider)
    End Sub
#End Region

#Region "SetSelectedTabstrip"
    Private Sub SetSelectedTabstrip()
        ' A stored name that matches no tab leaves the selection as it is; no stored name selects
        ' the first tab.
        If psDefaultTabName <> "" Then
            Dim myTabPage As TabPage
            For Each myTabPage In Me.tabCtrlProperties.TabPages
                If psDefaultTabName = myTabPage.Name Then
                    Me.tabCtrlProperties.SelectedTab = myTabPage
                End If
            Next
        Else
            Me.tabCtrlProperties.SelectedTab = Me.tabCtrlProperties.TabPages.Item(0)
        End If
    End Sub
#End Region

#Region "SetTechnicalNames"
    Private Sub SetTechnicalNames()
        ' Only the filter list is relabeled; constant rows keep the Display-plus-text label set in
        ' SetTextElements.
        If Not Me.chklstDisplayFilters.DataSource Is Nothing Then
            Dim myDisplayTable As DataTable = CType(Me.chklstDisplayFilters.DataSource, DataTable)
            If Not myDisplayTable Is Nothing AndAlso myDisplayTable.Rows IsNot Nothing Then
                For Each myRow As DataRow In myDisplayTable.Rows
                    ' Each row's Element value is a key in pDisplayTextElements, because both were
                    ' filled together in SetTextElements.
                    Dim myTextElement As BExItemTextElement.TextElement = CType(Me.pDisplayTextElements.Item(myRow.Item(cColumnElement)), BExItemTextElement.TextElement)
                    myRow.Item(cColumnText) = Me.VariableFilterText(myTextElement.ID, myTextElement.Text)
                Next
            End If
            ' AcceptChanges commits the edited labels. Refresh then rebuilds the items from the
            ' table, so check marks return to the Checked column values.
            myDisplayTable.AcceptChanges()
            Me.chklstDisplayFilters.Refresh()
        End If
        ' Tooltips and accessible names follow the flag too, so one toggle updates labels,
        ' tooltips and accessibility together.
        Me.SetTooltips()
        Me.SetAccessibility()
    End Sub
#End Region

#Region "SetTextElements"
    ''' <summary>
    ''' Rebuilds the available elements and both lists. Elements with the Constant symbol type go to
    ''' the constants list, and all others go to the filters list.
    ''' </summary>
    Private Sub SetTextElements(ByVal iDataProvider As BExDataProvider)
        Me.pDisplayTextElements.Clear()

        Me.chklstDisplayConstants.Items.Clear()
        Me.chklstDisplayFilters.Items.Clear()

        Dim myConstantDisplayTable As DataTable = New DataTable
        myConstantDisplayTable.Columns.Add(cColumnElement).DataType = GetType(String)
        myConstantDisplayTable.Columns.Add(cColumnText).DataType = GetType(String)
        myConstantDisplayTable.Columns.Add(cColumnChecked).DataType = GetType(Boolean)
        myConstantDisplayTable.Columns.Add(cColumnType).DataType = GetType(BExTextElement.BExSymbolType)

        Dim myFilterDisplayTable As DataTable = New DataTable
        myFilterDisplayTable.Columns.Add(cColumnElement).DataType = GetType(String)
        myFilterDisplayTable.Columns.Add(cColumnText).DataType = GetType(String)
        myFilterDisplayTable.Columns.Add(cColumnChecked).DataType = GetType(Boolean)
        myFilterDisplayTable.Columns.Add(cColumnType).DataType = GetType(BExTextElement.BExSymbolType)

        ' Provider elements are used only when the provider has a result with at least one text
        ' element; otherwise the item's own constant elements are offered. A repeated ID makes
        ' Hashtable.Add throw.
        If Not (iDataProvider Is Nothing) _
                AndAlso Not (iDataProvider.Result Is Nothing) _
                AndAlso iDataProvider.Result.TextElements.Count > 0 Then
            For Each myTextElement As BExTextElement In iDataProvider.Result.TextElements
                Me.pDisplayTextElements.Add(myTextElement.ID, New BExItemTextElement.TextElement(myTextElement.SymbolType, myTextElement.ID, myTextElement.DisplayString, myTextElement.ValueType))
            Next

            ' A non-empty view adds two extra constants, VIEWNAME and VIEWTXT, labeled as the
            ' view's technical name and description.
            If iDataProvider.View <> "" Then
                Dim myViewNameTechKey As String = "VIEWNAME"
                Dim myViewNameTechDisplay As String = BExAddInTexts.QueryViewTechName
                Me.pDisplayTextElements.Add(myViewNameTechKey, New BExItemTextElement.TextElement(BExTextElement.BExSymbolType.Constant, myViewNameTechKey, myViewNameTechDisplay, BExTextElement.BExValueType.unknown))

                Dim myViewNameTxtKey As String = "VIEWTXT"
                Dim myViewNameTxtDisplay As String = BExAddInTexts.QueryViewDescription
                Me.pDisplayTextElements.Add(myViewNameTxtKey, New BExItemTextElement.TextElement(BExTextElement.BExSymbolType.Constant, myViewNameTxtKey, myViewNameTxtDisplay, BExTextElement.BExValueType.unknown))
            End If
        Else
            For Each myBExConstantTextElement As BExItemTextElement.TextElement In Me.pConstantTextElements
                Me.pDisplayTextElements.Add(myBExConstantTextElement.ID, myBExConstantTextElement)
            Next
        End If

        ' Rows follow the Hashtable's enumeration order, which is not the order in which the
        ' elements were added.
        For Each myBExTextElement As BExItemTextElement.TextElement In Me.pDisplayTextElements.Values
            Dim myRowBelongsTo As Boolean = False
            Dim myRow As DataRow
            Select Case myBExTextElement.Type
                Case BExTextElement.BExSymbolType.Constant
                    myRow = myConstantDisplayTable.NewRow
                Case Else
                    myRow = myFilterDisplayTable.NewRow
                    ' Filters start checked when all static filters are requested. Any element,
                    ' constant or filter, is also checked when its ID is in the item's saved
                    ' selection.
                    myRowBelongsTo = Me.cbxDisplayAllStaticFilters.Checked
            End Select
            If Not myRowBelongsTo Then myRowBelongsTo = Me.pSelectedTextElements.Contains(myBExTextElement.ID)
            myRow.Item(cColumnElement) = myBExTextElement.ID
            myRow.Item(cColumnText) = BExAddInTexts.Display + " " + myBExTextElement.Text
            myRow.Item(cColumnChecked) = myRowBelongsTo
            myRow.Item(cColumnType) = myBExTextElement.Type
            Select Case myBExTextElement.Type
                Case BExTextElement.BExSymbolType.Constant
                    myConstantDisplayTable.Rows.Add(myRow)
                Case Else
                    myFilterDisplayTable.Rows.Add(myRow)
            End Select
        Next
        ' Assigning the table through the shadowed DataSource fills the list items; the value and
        ' display members are set afterwards.
        Me.chklstDisplayConstants.DataSource = myConstantDisplayTable
        Me.chklstDisplayConstants.ValueMember = cColumnElement
        Me.chklstDisplayConstants.DisplayMember = cColumnText

        Me.chklstDisplayFilters.DataSource = myFilterDisplayTable
        Me.chklstDisplayFilters.ValueMember = cColumnElement
        Me.chklstDisplayFilters.DisplayMember = cColumnText
    End Sub
#End Region

#Region "SetTooltips"
    ''' <summary>
    ''' Calls the hover handlers directly to refresh the tooltip text; both ignore their arguments,
    ''' so passing Nothing is acceptable.
    ''' </summary>
    Private Sub SetTooltips()
        Me.btnTechnicalNames_MouseHover(Me, Nothing)
        Me.tbxItemName_MouseHover(Me, Nothing)
    End Sub
#End Region

#Region "SetVisibility"
    Private Sub SetVisibility(ByVal iVisible As Boolean)
        ' Only the filter panel changes; it is shown when the data provider info label is empty.
        Me.pnlFilterTextElements.Visible = iVisible
    End Sub
#End Region

#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Constructor, initialization                                                            --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Constructor"

#Region "New"
    ''' <summary>
    ''' Creates a BExItemTextElementProperties object
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        ' --- This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' --- Initialize componnets  
        Me.Init()

    End Sub
    ''' <summary>
    ''' Creates a BExItemTextElementProperties object for the given item
    ''' </summary>
    ''' <param name="iItem">iItem is a text element item</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal iItem As BExExcelItem)
        ' Me.New runs InitializeComponent and Init before any item data is present.
        Me.New()
        Me.pItem = iItem
        ' The item must be a BExItemTextElement or CType throws. Its constants are stored before
        ' SetProperties, because SetTextElements falls back to them.
        Me.pConstantTextElements = CType(iItem, BExItemTextElement).ConstantTextElements
        Me.SetProperties(iItem)
    End Sub
#End Region

#Region "Init"
    ''' <summary>
    ''' Initiate layout of the form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Init()
        ' --- init icons 
        Me.InitIcons()

        ' --- init accessibility
        Me.InitAccessibility()

        ' --- init help info
        Me.InitHelpInfo()

        ' --- init texts
        Me.InitTexts()

        ' --- select the last used tab
        Me.SetSelectedTabstrip()
    End Sub
#End Region

#End Region
    ' ---------------------------------------------------------------------------------------------- '
    ' --- Item properties                                                                        --- '
    ' ---------------------------------------------------------------------------------------------- '
#Region "Item Properties"

#Region "SetProperties"
    ''' <summary>
    ''' Sets the dialog values from the item
    ''' </summary>
    ''' <param name="iItem">iItem the text element item</param>
    ''' <remarks></remarks>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)
        ' Serializes the item into a parameter copy and spreads its entries over the controls.
        Me.pItem = iItem
        Dim myParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize)

        ' The provider display is set before pSelectedTextElements exists, so any
        ' DataProviderChanged it raises is ignored by the handler.
        Me.pDataProviderDisplay.SetProperties(iItem.Application, myParameter.Item("DATA_PROVIDER", 0))

        Me.pRangeDisplay.SetProperties(iItem, myParameter)
        Me.tbxItemName.Text = myParameter.Item("ITEM_NAME", 0)
        ' Any non-empty value checks a box, so both the X written by GetProperties and any other
        ' marker count as on.
        Me.cbxAutoFit.Checked = IIf(myParameter.Item("AUTOFIT", 0) = "", False, True)
        Me.cbxDisplayCaption.Checked = IIf(myParameter.Item("DISPLAY_CAPTION", 0) = "", False, True)
        Me.cbxDisplayFormats.Checked = IIf(myParameter.Item("DISPLAY_FORMATS", 0) = "", False, True)
        Me.cbxDisplayAllStaticFilters.Checked = IIf(myParameter.Item("DISPLAY_STATIC_FILTERS", 0) = "", False, True)

        ' --- Insert existing text elements
        If Me.pSelectedTextElements Is Nothing Then
            ' The selection is created or emptied only here, after the provider display was set.
            Me.pSelectedTextElements = New Hashtable
        Else
            Me.pSelectedTextElements.Clear()
        End If

        ' Entries are read at indices 0 to Count-1, matching the contiguous numbering written by
        ' GetProperties; a repeated ID makes Hashtable.Add throw.
        Dim myDisplayTextElements As System.Collections.IDictionary = myParameter.ItemList("DISPLAY_TEXT_ELEMENTS")
        For Index As Integer = 0 To myDisplayTextElements.Count - 1
            Dim myTextElement As BExItemTextElement.TextElement = BExItemTextElement.TextElement.Deserialize(CStr(myDisplayTextElements(Index)))
            Me.pSelectedTextElements.Add(myTextElement.ID, myTextElement)
        Next

        ' Builds the lists now that the selection is known, so saved elements come up checked.
        Me.SetDataProvider(Me.pItem.DataProvider)

        ' --- Display according to the system settings
        Me.SetTechnicalNames()
    End Sub
#End Region

#End Region

End Class
