' Shows a properties dialog for a button item and writes the edited settings back to it. The
' public constructor copies the item's serialized parameters into text boxes, placement radio
' buttons and a three-column grid of command name, index and value rows. The grid's name and value
' columns offer combo choices built from fixed lists, variables, data providers and the commands
' already stored. On OK, GetProperties gathers the controls into a BExParameter tagged CMD
' SET_PROPERTIES, and the item's application processes it unless another item already occupies the
' target range. A new button with no command attributes opens the command wizard on load; the
' wizard's output is merged into the grid and applied at once. The command range box and the range
' display's validity flag together decide whether OK is enabled.
Imports System.IO
Imports System.Runtime.InteropServices


Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.logging
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.analyzer.api.presentation
Imports dramevel.bi.et.analyzer.api.dataconsumer

Imports dramevel.bi.et.analyzer.dataconsumer
Imports dramevel.bi.et.analyzer.types

Imports dramevel.bi.et.Communication

''' <summary>
''' Form that edits one BExItemButton; the Shared fields below are common to every instance of this
''' dialog, not kept per item.
''' </summary>
<CLSCompliant(False)> _
Public Class BExItemButtonProperties

	''' <summary>
	''' Must be set before SetProperties runs, because SetProperties and almost every handler read
	''' the item and its Application.
	''' </summary>
	Private pItem As BExItemButton = Nothing
    ''' <summary>
    ''' Backing table for pNamedValueGrid, created in SetProperties; GetProperties reads its rows in
    ''' table order.
    ''' </summary>
    Private pNamedValueTable As DataTable
    Private pWizardCommands As BExCWCommands = New BExCWCommands()

    ''' <summary>
    ''' Lazily filled caches for the Parameters and ParameterValues properties; once built, they are
    ''' reused by later dialogs.
    ''' </summary>
    Private Shared psParameters() As String = Nothing
    Private Shared psParameterValues() As String = Nothing
    Private Shared psVariables As New ArrayList()

    ''' <summary>
    ''' Last validity reported by pRangeDisplay. It is Shared, so the value stays over from one
    ''' dialog to the next, and it starts True so OK stays enabled until a range is reported as
    ''' invalid.
    ''' </summary>
    Private Shared pRangeCorrect As Boolean = True

#Region "construction"
    ''' <summary>
    ''' Only reachable through the public constructor. InitializeComponent must run before Init,
    ''' because Init sets texts and tooltips on the designer's controls.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Init()
    End Sub

	''' <summary>
	''' Assigns pItem first, because SetProperties reads pItem.ShapeFileName and pItem.Application
	''' as well as the item passed in.
	''' </summary>
	Public Sub New(ByVal iItem As BExItemButton)
        Me.New()
		Me.pItem = iItem
		Call SetProperties(pItem)
    End Sub
#End Region

#Region "properties"
    Private Const cColumnName As String = "Name"
    Private Const cColumnText As String = "Text"
    Private Const cColumnIndex As String = "Index"
    Private Const cColumnValue As String = "Value"

#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' An empty box, or an item without a worksheet or workbook name, counts as valid. Otherwise
    ''' the text must resolve to a range with exactly three columns: "A1:C10" passes, "A1:B10"
    ''' fails, and a COM error from resolving the range also fails.
    ''' </summary>
    Private ReadOnly Property CommandRangeCorrect() As Boolean
        Get
            Try
                If tbxCommandRange.Text = "" Then Return True
                If pItem.WorksheetName = "" OrElse _
                    pItem.Application.WorkbookName = "" Then Return True
                Dim lExcelRange As Object = BExRange.GetRange(pItem.Application.WorkbookName, pItem.WorksheetName, Trim(tbxCommandRange.Text))
                If BExConnect.RangeColumnsCount(lExcelRange) <> 3 Then
                    Return False
                End If
            Catch ex As COMException
                Return False
            End Try
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Eight fixed names offered in the Name column's combo, ahead of any command names already
    ''' stored on the item.
    ''' </summary>
    Private ReadOnly Property Parameters() As String()
        Get
            If psParameters Is Nothing Then
                Dim lList As New ArrayList()
                lList.Add("CMD")
                lList.Add("DATA_PROVIDER")
                lList.Add("DATA_PROVIDER_FILTER")
                lList.Add("PLANNING_FUNCTION_NAME")
                lList.Add("PLANNING_SEQUENCE_NAME")
                lList.Add("FILTER_IOBJNM")
                lList.Add("VAR_NAME")
                lList.Add("VAR_VALUE")
                psParameters = DirectCast(lList.ToArray(GetType(String)), String())
            End If
            Return psParameters
        End Get
    End Property

    ''' <summary>
    ''' Six fixed values offered in the Value column's combo, ahead of variables, data providers and
    ''' stored command values.
    ''' </summary>
    Private ReadOnly Property ParameterValues() As String()
        Get
            If psParameterValues Is Nothing Then
                Dim lList As New ArrayList()
                lList.Add("SAVE_AREA")
                lList.Add("CHECK_VALUES")
                lList.Add("EXECUTE_PLANNING_FUNCTION")
                lList.Add("EXECUTE_PLANNING_SEQUENCE")
                lList.Add("<PLANNING_FUNCTION>")
                lList.Add("<PLANNING_SEQUENCE>")
                psParameterValues = DirectCast(lList.ToArray(GetType(String)), String())
            End If
            Return psParameterValues
        End Get
    End Property

#End Region


#Region "Funktionen"

    ''' <summary>
    ''' Builds the grid style in three parts: a combo Name column, a plain Index column and a combo
    ''' Value column. It then loads the stored commands and the placement code.
    ''' </summary>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)
        Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize())
        pRangeDisplay.SetProperties(iItem, lParameter)
        ' Only non-empty stored values overwrite a control, so empty entries leave the designer's
        ' text in place.
        If lParameter("ITEM_NAME", 0) <> "" Then
            tbxItemName.Text = lParameter("ITEM_NAME", 0)
		End If
		If lParameter("BUTTONTEXT", 0) <> "" Then
            ' Button text is cut to 32 characters; a 40-character caption keeps its first 32.
            If lParameter("BUTTONTEXT", 0).Length > 32 Then
                tbxButtonText.Text = lParameter("BUTTONTEXT", 0).Substring(0, 32)
            Else
                tbxButtonText.Text = lParameter("BUTTONTEXT", 0)
            End If

        End If
        If lParameter("COMMAND_RANGE_ADDRESS", 0) <> "" Then
            tbxCommandRange.Text = lParameter("COMMAND_RANGE_ADDRESS", 0)
        End If
        tbxShapeFile.Text = pItem.ShapeFileName

        Dim lDataGridStyle As New DataGridTableStyle()

		' lList records every choice already offered, so a stored command name equal to a fixed
		' parameter such as CMD is not listed twice.
		Dim lList As New ArrayList()
		Dim lTable As New DataTable()
		lTable.Columns.Add(cColumnText)
		lTable.Columns.Add(cColumnName)
		For Each lParam As String In Me.Parameters
			lTable.Rows.Add(New Object() {lParam, lParam})
            lList.Add(lParam)
		Next
		Dim lComboColumn As BExDataGridComboButtonStyle = New BExDataGridComboButtonStyle(lTable, cColumnText, cColumnName, pNamedValueGrid)
        lComboColumn.MappingName = cColumnName
        lComboColumn.HeaderText = BExAddInTexts.Name()
		lComboColumn.Width = 180

		' Stored commands share integer keys across COMMAND_NAME, COMMAND_INDEX and COMMAND_VALUE;
		' each command name not yet offered becomes an extra combo choice.
		Dim lItemList As IDictionary = lParameter.ItemList("COMMAND_NAME")
		For Each lKey As Integer In lItemList.Keys
			Dim lCommand_Name As String = lParameter("COMMAND_NAME", lKey)
			Dim lNewRow As DataRow = lTable.NewRow()
			lNewRow(cColumnText) = lCommand_Name
            lNewRow(cColumnName) = lCommand_Name
            If Not lList.Contains(lNewRow(cColumnText)) Then
                lTable.Rows.Add(lNewRow)
                lList.Add(lNewRow(cColumnText))
            End If

        Next
		lDataGridStyle.GridColumnStyles.Add(lComboColumn)

		Dim lColumnIndex As DataGridTextBoxColumn = New DataGridTextBoxColumn()
		lColumnIndex.MappingName = cColumnIndex
		lColumnIndex.HeaderText = BExAddInTexts.Index()
		lColumnIndex.Width = 50
		lDataGridStyle.GridColumnStyles.Add(lColumnIndex)

        ' Reuses lList and starts a new choice table for the Value column, so its duplicate check
        ' starts from nothing.
        lList.Clear()
        lTable = New DataTable()
        lTable.Columns.Add(cColumnText)
        lTable.Columns.Add(cColumnName)
		For Each lParamValue As String In Me.ParameterValues
			lTable.Rows.Add(New Object() {lParamValue, lParamValue})
			lList.Add(lParamValue)
		Next
		lComboColumn = New BExDataGridComboButtonStyle(lTable, cColumnText, cColumnName, pNamedValueGrid)
		lComboColumn.MappingName = cColumnValue
		lComboColumn.HeaderText = BExAddInTexts.Value()
        lComboColumn.Width = 150

        For Each lVariable As BExVariable In pItem.Application.VariableContainer
            ' Each variable row holds a ComboBoxEntry whose ToString gives the variable's text,
            ' paired with the variable name, and only the name is recorded in lList.
            lTable.Rows.Add(New Object() {New ComboBoxEntry(lVariable.Name, lVariable.Text), lVariable.Name})
            lList.Add(lVariable.Name)
        Next
        ' Data provider names are not added to lList, so a stored command value equal to a
        ' provider name is appended once more below.
        For Each lDataProvider As BExDataProvider In pItem.Application.DataProviders
            lTable.Rows.Add(New Object() {lDataProvider.Name, lDataProvider.Name})
        Next
        lItemList = lParameter.ItemList("COMMAND_NAME")
        For Each lKey As Integer In lItemList.Keys
            Dim lCommand_Value As String = lParameter("COMMAND_VALUE", lKey)
            If Not lList.Contains(lCommand_Value) Then
                lList.Add(lCommand_Value)
                Dim lNewRow As DataRow = lTable.NewRow()
                lNewRow(cColumnText) = lCommand_Value
                lNewRow(cColumnName) = lCommand_Value
                lTable.Rows.Add(lNewRow)

            End If

        Next
        lDataGridStyle.GridColumnStyles.Add(lComboColumn)

		' The Index column is typed Integer, so the COMMAND_INDEX strings read below are converted
		' to numbers when each row is added.
		pNamedValueTable = New DataTable()
		pNamedValueTable.Columns.Add(cColumnName, GetType(String)).Caption = BExAddInTexts.Name()
		pNamedValueTable.Columns.Add(cColumnIndex, GetType(Integer)).Caption = BExAddInTexts.Index()
		pNamedValueTable.Columns.Add(cColumnValue, GetType(String)).Caption = BExAddInTexts.Value()
		pNamedValueTable.DefaultView.AllowDelete = True
		pNamedValueTable.DefaultView.AllowEdit = True
		pNamedValueTable.DefaultView.AllowNew = True
		pNamedValueGrid.DataSource = pNamedValueTable
		pNamedValueGrid.TableStyles.Add(lDataGridStyle)

		pNamedValueTable.Rows.Clear()
		' Adds one grid row per stored command key, in the order the item list yields its keys.
		lItemList = lParameter.ItemList("COMMAND_NAME")
		For Each lKey As Integer In lItemList.Keys
			Dim lCommand_Name As String = lParameter("COMMAND_NAME", lKey)
			Dim lCommand_Index As String = lParameter("COMMAND_INDEX", lKey)
			Dim lCommand_Value As String = lParameter("COMMAND_VALUE", lKey)
			pNamedValueTable.Rows.Add(New Object() {lCommand_Name, lCommand_Index, lCommand_Value})
		Next

		' Six blank rows with index 0 leave room for new commands. GetProperties skips rows whose
		' name is empty, and pNamedValueGrid_Update removes them before merging wizard output.
		For lIndex As Integer = 1 To 6
			pNamedValueTable.Rows.Add(New Object() {"", 0, ""})
		Next

        ' Placement codes are "1" move and size, "2" move without sizing, and "3" size without
        ' moving. Any other value, including empty, falls back to move and size.
        Dim sPlacement As String = lParameter("PLACEMENT", 0)
        Select Case sPlacement
            Case "1"
                rdbMoveSize.Checked = True
            Case "2"
                rdbMoveDontSize.Checked = True
            Case "3"
                rdbDontMoveSize.Checked = True
            Case Else
                rdbMoveSize.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Command rows are keyed by their position in the table starting at 1, and skipped blank rows
    ''' still use up a number. For example, rows CMD, blank, DATA_PROVIDER are written under keys 1
    ''' and 3.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)
        pRangeDisplay.GetProperties(iParameter)
        iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)
        iParameter.Add("BUTTONTEXT", 0, tbxButtonText.Text)
        iParameter.Add("COMMAND_RANGE_ADDRESS", 0, tbxCommandRange.Text)

        Dim index As Integer
        For Each row As DataRow In pNamedValueTable.Rows
            index = index + 1
            If row(cColumnName).ToString() <> "" Then
                iParameter.Add("COMMAND_NAME", index, row(cColumnName).ToString())
                ' A grid row that gets no index yields an empty COMMAND_INDEX here, because DBNull
                ' converts to an empty string.
                iParameter.Add("COMMAND_INDEX", index, row(cColumnIndex).ToString())
                iParameter.Add("COMMAND_VALUE", index, row(cColumnValue).ToString())
            End If
        Next

		' The positioning flag is stored as "X" when checked and as an empty string otherwise.
		Dim sSpecifyPositioning As String = Nothing
		If cbxSpecifyPositioning.Checked Then
			sSpecifyPositioning = "X"
		Else
			sSpecifyPositioning = ""
		End If
		iParameter.Add("SPECIFY_POSITIONING", 0, sSpecifyPositioning)

		' SetProperties always checks one radio button, so under normal use one of the three codes
		' is written here.
		Dim sPlacement As String = ""
		If rdbMoveSize.Checked Then
			sPlacement = "1"
		ElseIf rdbMoveDontSize.Checked Then
			sPlacement = "2"
		ElseIf rdbDontMoveSize.Checked Then
			sPlacement = "3"
		End If
		iParameter.Add("PLACEMENT", 0, sPlacement)
    End Sub

    ''' <summary>
    ''' Runs from the private constructor before pItem is assigned, so nothing called here may
    ''' depend on the item's contents.
    ''' </summary>
    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
		InitTooltips()
    End Sub

    ''' <summary>
    ''' The placement group stays hidden until the checkbox is ticked. SetProperties does not read
    ''' SPECIFY_POSITIONING back, so each dialog opens with the checkbox clear.
    ''' </summary>
    Private Sub InitAccessibility()
        cbxSpecifyPositioning.Visible = True
        cbxSpecifyPositioning.Checked = False
        gbPositioning.Visible = False
    End Sub

	''' <summary>
	''' Help is attached only while CommunicationFactory reports a connection; otherwise hlpButton
	''' keeps its designer settings.
	''' </summary>
	Private Sub InitHelpInfo()
		If CommunicationFactory.Connected Then
			hlpButton.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.ButtonPro, "", Nothing)
			hlpButton.SetHelpNavigator(Me, Windows.Forms.HelpNavigator.Index)
		End If
	End Sub

    Private Sub InitIcons()
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.ButtonProperties
        lblItemName.Text = BExAddInTexts.ButtonName()
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok()
        btnCommandWizard.Text = BExAddInTexts.Create()
		' Matches the wizard button's height to Cancel so the button row lines up.
		btnCommandWizard.Height = btnCancel.Height
		lblButtonText.Text = BExAddInTexts.ButtonText()
		tbxButtonText.AccessibleName = BExAddInTexts.ButtonText()
		lblCommandRange.Text = BExAddInTexts.CommandRange()
		cbxSpecifyPositioning.Text = BExAddInTexts.SpecifyPositioning()
		gbPositioning.Text = BExAddInTexts.ObjectPositioning()
		rdbMoveSize.Text = BExAddInTexts.MoveAndSize()
		rdbMoveDontSize.Text = BExAddInTexts.MoveAndDontSize()
        rdbDontMoveSize.Text = BExAddInTexts.DontMoveAndSize()
        pNamedValueGrid.AccessibleName = BExAddInTexts.StaticParameters
        pNamedValueGrid.Text = BExAddInTexts.StaticParameters
    End Sub

	''' <summary>
	''' Calls the hover handlers directly to seed the tooltips. tbxCommandRange_MouseHover evaluates
	''' CommandRangeCorrect, which returns True at once while the box is still empty.
	''' </summary>
	Private Sub InitTooltips()
		Call btnAssignShape_MouseHover(Me, Nothing)
		Call btnDeleteShapeAssignment_MouseHover(Me, Nothing)
		Call tbxItemName_MouseHover(Me, Nothing)
		Call tbxButtonText_MouseHover(Me, Nothing)
		Call tbxCommandRange_MouseHover(Me, Nothing)
		Call tbxShapeFile_MouseHover(Me, Nothing)
	End Sub

	''' <summary>
	''' Resolves the RANGE entry of iParameter on the item's workbook and sheet, then asks the
	''' application whether an item is already there, passing pItem along with the range.
	''' </summary>
	Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
		Dim lExcelRange As Object = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter("RANGE", 0))
		Return pItem.Application.Item(lExcelRange, pItem)
	End Function

#End Region

#Region "EventHandling"
    ''' <summary>
    ''' A button whose CommandAttributes is empty goes straight into the command wizard. Errors are
    ''' written to the trace rather than thrown out of the form.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            With pItem
                If .CommandAttributes.Length = 0 Then Call btnCommandWizard_Click(Nothing, Nothing)
            End With
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing an image clears and disables the button text. btnDeleteShapeAssignment_Click
    ''' enables it again.
    ''' </summary>
    Private Sub btnAssignShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignShape.Click

        ofdShapeFile.InitialDirectory = BExConnect.Temp
        ofdShapeFile.Filter = "GIF|*.gif|JPEG|*.jpg|Bitmap |*.bmp"
        ofdShapeFile.FilterIndex = 1
        ofdShapeFile.RestoreDirectory = True
        ofdShapeFile.DefaultExt = "*.gif"
        If ofdShapeFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            tbxShapeFile.Text = ofdShapeFile.FileName
            tbxButtonText.Text = ""
            tbxButtonText.Enabled = False
        End If
    End Sub

	Private Sub btnAssignShape_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssignShape.MouseHover
		ttpBExItemButtonProperties.SetToolTip(btnAssignShape, BExAddInTexts.AssignShape())
	End Sub

	''' <summary>
	''' Cancel only hides the form; nothing is written back to the item.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.Hide()
	End Sub

    ''' <summary>
    ''' The form is hidden while the selector is shown. On OK, the selector's Tag is expected to
    ''' hold the new properties, which are merged into the grid; the settings are then applied
    ''' through the parameterless btnOkay_Click without closing this form. On cancel, the form is
    ''' shown again.
    ''' </summary>
    Private Sub btnCommandWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCommandWizard.Click

        Me.Visible = False

        Dim lForm As BExCommandTypeSelector = New BExCommandTypeSelector(pItem)
        Dim lResult As System.Windows.Forms.DialogResult = lForm.ShowDialog()

        If lResult = Windows.Forms.DialogResult.OK Then
            Dim lProperties() As BExDeSer_ItemProp = lForm.Tag
            Call pNamedValueGrid_Update(lProperties)
            If tbxButtonText.Text = "" Then
                ' Fills only an empty button text. A description longer than MaxLength is cut to
                ' its first 32 characters.
                If Len(lForm.Description) <= tbxButtonText.MaxLength Then
                    tbxButtonText.Text = lForm.Description
                Else
                    tbxButtonText.Text = lForm.Description.Substring(0, 32)
                End If
            End If
            Call btnOkay_Click()
        Else
            If Not Me.Visible Then Me.Visible = True
        End If

    End Sub

    Private Sub btnDeleteShapeAssignment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteShapeAssignment.Click
        tbxShapeFile.Text = ""
        tbxButtonText.Enabled = True
    End Sub

	Private Sub btnDeleteShapeAssignment_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteShapeAssignment.MouseHover
		ttpBExItemButtonProperties.SetToolTip(btnDeleteShapeAssignment, BExAddInTexts.RemoveAssignedShape())
	End Sub

	''' <summary>
	''' Applies the settings and then always closes, even when the occupied-cell message was shown
	''' and nothing was applied.
	''' </summary>
	Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        Call btnOkay_Click()
        Me.Close()
    End Sub

	''' <summary>
	''' Starts a fresh BExParameter with CMD SET_PROPERTIES and fills it from the controls. If the
	''' target cell is occupied, only a message is shown and the item stays as it was.
	''' </summary>
	Private Sub btnOkay_Click()
		Dim lParameter As New BExParameter()
		lParameter.Add("CMD", 0, "SET_PROPERTIES")
        GetProperties(lParameter)

		If IsAddressOccupied(lParameter) Then
			MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
		Else
			' The shape file and placement are set on the item object itself before the full
			' parameter set is processed.
			pItem.ShapeFileName = tbxShapeFile.Text
			pItem.Placement = CInt(lParameter("PLACEMENT", 0))
			pItem.Application.Process(lParameter)
		End If
	End Sub

	Private Sub cbxSpecifyPositioning_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSpecifyPositioning.CheckedChanged
		If cbxSpecifyPositioning.Checked Then
			gbPositioning.Visible = True
		Else
			gbPositioning.Visible = False
		End If
	End Sub

    Private Sub cmdInvokeWBProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim lProperties As New BExWBProperties(pItem.Application)
            lProperties.Show()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

	''' <summary>
	''' Finds the highest Index in the grid and drops every row with an empty name, including the
	''' six placeholders. It then appends each wizard property with that highest index plus one; for
	''' example, existing indices 1 and 2 give new rows index 3. All rows from one wizard run share
	''' that index.
	''' </summary>
	Private Sub pNamedValueGrid_Update(ByVal iProp() As BExDeSer_ItemProp)
        If pNamedValueGrid Is Nothing OrElse pNamedValueGrid.DataSource Is Nothing Then
            Return
        End If

        Dim iCount As Integer
        Dim lList As New ArrayList()
        Dim lDataTable As DataTable = pNamedValueGrid.DataSource
        For Each lRow As DataRow In lDataTable.Rows
            ' Rows added through the grid's new-row line can have a DBNull index, which is skipped
            ' when looking for the maximum.
            If Not IsDBNull(lRow(cColumnIndex)) AndAlso iCount < CInt(lRow(cColumnIndex)) Then
                iCount = CInt(lRow(cColumnIndex))
            End If
            If lRow(cColumnName) Is Nothing OrElse lRow(cColumnName).ToString() = "" Then
                lList.Add(lRow)
            End If
        Next
        ' Rows are removed in a second loop because removing from Rows while enumerating it would
        ' break the For Each.
        For Each lRow As DataRow In lList
            lDataTable.Rows.Remove(lRow)
        Next

		iCount = iCount + 1
		If Not iProp Is Nothing Then
			For Each lProp As BExDeSer_ItemProp In iProp
				Dim lNewRow As DataRow = lDataTable.NewRow()
                lNewRow(cColumnName) = lProp.Name
                lNewRow(cColumnIndex) = iCount
                lNewRow(cColumnValue) = lProp.Value

                ' Wizard properties with an empty name are not added.
                If Not lNewRow(cColumnName) Is Nothing AndAlso lNewRow(cColumnName).ToString() <> "" Then lDataTable.Rows.Add(lNewRow)
            Next
        End If
    End Sub

    ''' <summary>
    ''' OK is enabled only when both the range display and the command range are valid. And, not
    ''' AndAlso, means CommandRangeCorrect is evaluated every time.
    ''' </summary>
    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        pRangeCorrect = iCorrect
        btnOkay.Enabled = iCorrect And CommandRangeCorrect
    End Sub

    Private Sub tbxButtonText_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxButtonText.MouseHover
        ttpBExItemButtonProperties.SetToolTip(tbxButtonText, tbxButtonText.Text)
    End Sub

    ''' <summary>
    ''' The Static fonts are created once per dialog instance. Every path ends by calling
    ''' pRangeDisplay_RangeEntered with the stored flag, so the OK button always reflects the
    ''' current command range.
    ''' </summary>
    Private Sub tbxCommandRange_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxCommandRange.TextChanged
        Static italicFont As New Font(New FontFamily("Microsoft Sans Serif"), 8, FontStyle.Italic)
        Static regularFont As New Font(New FontFamily("Microsoft Sans Serif"), 8, FontStyle.Regular)
        If tbxCommandRange.Text = "" Then
            tbxCommandRange.Font = regularFont
            ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, tbxCommandRange.Text)
            pRangeDisplay_RangeEntered(pRangeCorrect)
            Return
        End If
        Try
            ' Without a workbook or worksheet name the range cannot be checked, so it is treated
            ' as valid, matching CommandRangeCorrect.
            If pItem.WorksheetName = "" OrElse _
                pItem.Application.WorkbookName = "" Then
                pRangeDisplay_RangeEntered(pRangeCorrect)
                Return
            End If
            Dim lExcelRange As Object = BExRange.GetRange(pItem.Application.WorkbookName, pItem.WorksheetName, Trim(tbxCommandRange.Text))
            ' A range that resolves but does not have exactly three columns gets the italic font
            ' and a warning tooltip.
            If BExConnect.RangeColumnsCount(lExcelRange) <> 3 Then
                tbxCommandRange.Font = italicFont
                ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, BExAddInTexts.PleaseEnterACorrectRangeWithThreeColumns())
                pRangeDisplay_RangeEntered(pRangeCorrect)
                Return
            End If
        Catch ex As COMException
            tbxCommandRange.Font = italicFont
            ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, BExAddInTexts.PleaseEnterACorrectRangeWithThreeColumns())
            pRangeDisplay_RangeEntered(pRangeCorrect)
            Return
        End Try

        tbxCommandRange.Font = regularFont
        ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, tbxCommandRange.Text)
        pRangeDisplay_RangeEntered(pRangeCorrect)

    End Sub
    ''' <summary>
    ''' Recomputes validity on each hover, so the tooltip shows either the address or the
    ''' three-column warning.
    ''' </summary>
    Private Sub tbxCommandRange_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxCommandRange.MouseHover
        If CommandRangeCorrect Then
            ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, tbxCommandRange.Text)
        Else
            ttpBExItemButtonProperties.SetToolTip(tbxCommandRange, BExAddInTexts.PleaseEnterACorrectRangeWithThreeColumns())
        End If
    End Sub

    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        ttpBExItemButtonProperties.SetToolTip(tbxItemName, tbxItemName.Text)
    End Sub

    Private Sub tbxShapeFile_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxShapeFile.MouseHover
        ttpBExItemButtonProperties.SetToolTip(tbxShapeFile, tbxShapeFile.Text)
    End Sub


#End Region

#Region "data members"
	''' <summary>
	''' Pairs a key with display text; ToString returns the text, so a combo showing this entry
	''' displays the text rather than the key.
	''' </summary>
	Private Class ComboBoxEntry

		Public Sub New(ByVal iKey As Object, ByVal iText As String)
			pKey = iKey
			pText = iText
		End Sub

		Public ReadOnly Property Key() As Object
			Get
				Return pKey
			End Get
		End Property

		Private pKey As Object
		Private pText As String

		Public Overrides Function ToString() As String
			Return pText
		End Function

	End Class
#End Region

End Class
