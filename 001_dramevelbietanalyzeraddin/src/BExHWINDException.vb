' Edits one BExException of a data provider's request in a dialog with three tabs: general
' settings with threshold terms, the structure members the exception is defined on, and
' characteristic-based cell restrictions. The constructor stores the provider, the exception and a
' display mode, then Initialize fills every control from the exception while pInitializeActive
' keeps the operator handler from swapping value fields. Context menus on the two lists route New,
' Edit and Delete through HandleClick, which loads an editor area. The transfer buttons validate
' that area and write into the live exception, and the structure combos and area radio buttons
' write into it as soon as they change. OK copies the remaining header fields, calls
' UpdateToServer and refreshes the frontend, and shared helpers convert numbers between the user's
' culture format and an internal string form.
Imports System.ComponentModel
Imports System.Globalization
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.selector
Imports dramevel.bi.et.selector.api

''' <summary>
''' Dialog that edits a BExException in place and sends it to the server on OK. In Create mode the
''' exception is removed from the request again unless the dialog closes with OK.
''' Dialog for one exception rule; its controls are built in the designer partial.
''' </summary>
Public Class BExHWINDException

    ''' <summary>
    ''' Provider whose Request supplies dimensions, structure names, query cells and the exceptions
    ''' collection; its Application is refreshed after OK.
    ''' </summary>
    Private pDataProvider As BExDataProvider
    ''' <summary>
    ''' The exception being edited, changed in place: structure combos, area radio buttons,
    ''' transfers and deletes all write to it before OK is pressed.
    ''' </summary>
    Private pException As BExException
    Private pNoNewThread As Boolean
    ''' <summary>
    ''' Set by the constructor; Display disables every editing control and builds no context-menu
    ''' items, and Create starts from defaults instead of reading the exception's values.
    ''' </summary>
    Private pExceptionDisplayMode As BExExceptionDisplayMode
    ''' <summary>
    ''' Becomes True once any listed term shows a high value and is never set back in this class, so
    ''' DetermineColumns keeps the split low/high column layout from then on.
    ''' </summary>
    Private pHighValueExists As Boolean
    ''' <summary>
    ''' Row the next transfer or delete acts on, shared by both list views. Each context-menu popup
    ''' sets it to that list's selected row or Nothing, New clears it so the transfer creates
    ''' instead of updating, and a finished update clears it again.
    ''' </summary>
    Private pSelectedItem As ListViewItem
    ''' <summary>
    ''' Keeps the menu items built at the last popup; both popups clear and refill this one list.
    ''' </summary>
    Private pListOfMenuItems As New ArrayList
    Private pUpdateFactors As Boolean
    ''' <summary>
    ''' True only while Initialize runs, so OperatorSelectionChange does not hide, show or clear the
    ''' value fields while the combos are being filled.
    ''' </summary>
    Private pInitializeActive As Boolean

    ''' <summary>
    ''' Tells UpdateComboCharacteristic whether a characteristic goes back into the choice list or
    ''' is taken out of it.
    ''' </summary>
    Private Enum Action
        ADD
        DEL
    End Enum

    ''' <summary>
    ''' Indicate how an exception is to display.
    ''' </summary>
    ''' <value>
    ''' Display = 0
    ''' Change = 1
    ''' Create = 2
    ''' </value>
    Public Enum BExExceptionDisplayMode
        Display
        Change
        Create
    End Enum

    ''' <summary>
    ''' Context-menu item for the terms list that carries its command and, for Edit and Delete, the
    ''' term of the selected row, so HandleClick needs no lookup.
    ''' </summary>
    Private Class ExcTermMenuItem
        Inherits MenuItem
        Enum BExCommand
            AddNew
            Edit
            Delete
        End Enum
        Public pExcTerm As BExExceptionTerm
        Public pCommand As BExCommand
        Public Sub New(ByRef iExcTerm As BExExceptionTerm, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pExcTerm = iExcTerm
            pCommand = iCommand
        End Sub
        ''' <summary>
        ''' Used for the disabled Edit and Delete entries shown when no row is selected; pExcTerm
        ''' stays Nothing.
        ''' </summary>
        Public Sub New(ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pCommand = iCommand
        End Sub
    End Class

    ''' <summary>
    ''' Counterpart of ExcTermMenuItem for the cell-restriction list, carrying a
    ''' BExCharacteristicRestriction instead of a term.
    ''' </summary>
    Private Class CharRestrictionMenuItem
        Inherits MenuItem
        Enum BExCommand
            AddNew
            Edit
            Delete
        End Enum
        Public pCharRestriction As BExCharacteristicRestriction
        Public pCommand As BExCommand
        Public Sub New(ByRef iCharRestriction As BExCharacteristicRestriction, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pCharRestriction = iCharRestriction
            pCommand = iCommand
        End Sub
        Public Sub New(ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pCommand = iCommand
        End Sub
    End Class

    Private Sub InitializeImages()
        Me.picValueHelp.Image = BExSharedImageList.SmallImageList.Images(14)
    End Sub

    ''' <summary>
    ''' Creates a new Instance.
    ''' </summary>
    Public Sub New()

        ' Required for Windows Form Designer support.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The fields are stored before Initialize because every Set and Populate step reads the
    ''' provider, the exception or the display mode; the parameterless constructor alone runs no
    ''' initialization.
    ''' </summary>
    Friend Sub New(ByVal iDataProvider As BExDataProvider, ByVal iException As BExException, ByVal iDisplayMode As BExExceptionDisplayMode, Optional ByVal iNoNewThread As Boolean = False)
        Me.New()
        pDataProvider = iDataProvider
        pException = iException
        pNoNewThread = iNoNewThread
        pExceptionDisplayMode = iDisplayMode

        Initialize()
        InitializeImages()
    End Sub


#Region "Control Initialization"

    ''' <summary>
    ''' Initilizes all Objects.
    ''' </summary>

    Private Sub Initialize()

        'Make sure that this is not considered as change while initializing
        pInitializeActive = True

        ' Order matters: SetControls binds the combos and sets the structure label texts before
        ' SetGeneral and SetCellRestrictions fill the lists, and SetAccessibilityNames runs after
        ' SetControls so the structure combos are named after the dimension texts.
        SetTexts(False)
        SetControls()
        SetGeneral()
        SetDefinition()
        SetCellRestrictions()

        SetToolTips()

        SetAccessibilityNames(False)

        tbctrlExceptionProperties.Select()

        pInitializeActive = False
        ' Starts with no pending row, so the first transfer on either tab creates a new entry.
        pSelectedItem = Nothing
        pUpdateFactors = False

    End Sub

    ''' <summary>
    ''' iSetHighValue True labels the two value fields as low and high for Between operators; False
    ''' gives both the plain value caption, with the second field hidden by the caller.
    ''' </summary>
    Private Sub SetTexts(ByVal iSetHighValue As Boolean)

        Me.Text = BExAddInTexts.Exception
        cbxStatus.Text = BExAddInTexts.ExceptionIsActive

        tbpGeneral.Text = BExAddInTexts.General
        lblExceptionDescription.Text = BExAddInTexts.Description
        lblAlertLevel.Text = BExAddInTexts.ExceptionAlertLevel
        lblOperator.Text = BExAddInTexts.Operator
        If iSetHighValue Then
            lblValue1.Text = BExAddInTexts.LowValue
            lblValue2.Text = BExAddInTexts.HighValue
        Else
            lblValue1.Text = BExAddInTexts.Value
            lblValue2.Text = BExAddInTexts.Value
        End If

        tbpDefinition.Text = BExAddInTexts.ExceptionDefinition
        lblDefinedOn.Text = BExAddInTexts.DefinedOn
        cbxExcAftListCalc.Text = BExAddInTexts.ExceptionAfterListCalculation

        tbpCellRestrictions.Text = BExAddInTexts.ExceptionCellRestriction
        gbxExceptionArea.Text = BExAddInTexts.ExceptionArea
        rbExceptionEverything.Text = BExAddInTexts.ExceptionAffectsEverything
        rbExceptionResults.Text = BExAddInTexts.ExceptionAffectsOnlyResults

        cmdOkay.Text = BExAddInTexts.Ok
        cmdCancel.Text = BExAddInTexts.Cancel

    End Sub

    Private Sub SetToolTips()

        ttpException.SetToolTip(tbpGeneral, BExAddInTexts.ExceptionAlertLevel)
        ttpException.SetToolTip(tbpDefinition, BExAddInTexts.ExceptionDefinition)
        ttpException.SetToolTip(tbpCellRestrictions, BExAddInTexts.ExceptionCellRestriction)
        ttpException.SetToolTip(cbxStatus, BExAddInTexts.IsThisExceptionActive)

    End Sub

    Private Sub SetAccessibilityNames(ByVal iSetHighValue As Boolean)

        cbxStatus.AccessibleName = BExAddInTexts.CheckToActivateThisException
        cmbAlertLevel.AccessibleName = BExAddInTexts.ExceptionAlertLevel
        tbxName.AccessibleName = BExAddInTexts.Description
        cmbOperator.AccessibleName = BExAddInTexts.Operator
        If iSetHighValue Then
            tbxValue1.AccessibleName = BExAddInTexts.LowValue
            tbxValue2.AccessibleName = BExAddInTexts.HighValue
        Else
            tbxValue1.AccessibleName = BExAddInTexts.Value
            tbxValue2.AccessibleName = BExAddInTexts.Value
        End If
        cmbStructure1.AccessibleName = Me.lblStructure1.Text
        cmbStructure2.AccessibleName = Me.lblStructure2.Text

        cmbChararacteristic.AccessibleName = BExAddInTexts.CellType_Characteristic
        cmbOperatorCellRest.AccessibleName = BExAddInTexts.Operator
        tbxValueCellRest.AccessibleName = BExAddInTexts.Value
    End Sub

    ''' <summary>
    ''' Configures both list views as single-select detail lists, binds the combo data sources,
    ''' shows structure combos only for structures the request has, hooks the area radio buttons
    ''' and, in Display mode, disables what edits.
    ''' </summary>
    Private Sub SetControls()

        With lstviewExceptionParameters
            .Clear()
            .View = View.Details
            .LabelEdit = False
            .AllowColumnReorder = False
            .CheckBoxes = False
            .FullRowSelect = True
            .GridLines = False
            .Sorting = SortOrder.None
            .LabelWrap = False
            .MultiSelect = False
        End With

        PopulateAlertLevels()
        PopulateOperators()
        tbxValue1.Clear()
        tbxValue2.Clear()
        lblValue2.Visible = False
        tbxValue2.Visible = False

        Call EnableExcTerm(False)

        ' Display mode makes the dialog read-only in three places: the description, status, OK and
        ' terms list here, the structure combos and definition flag further down, and the
        ' cell-restriction controls at the end.
        If pExceptionDisplayMode = BExExceptionDisplayMode.Display Then
            tbxName.Enabled = False
            cmdTransfer.Enabled = False
            cbxStatus.Enabled = False
            cmdOkay.Enabled = False
            lstviewExceptionParameters.Enabled = False
        End If

        ' Structure1ObjName names the dimension used as the first structure; when it is missing or
        ' empty, its label and combo are hidden instead of filled.
        If pDataProvider.Request.State.Structure1ObjName IsNot Nothing And pDataProvider.Request.State.Structure1ObjName <> "" Then
            lblStructure1.Text = pDataProvider.Request.Dimensions.Item(pDataProvider.Request.State.Structure1ObjName).Text
            If Not pDataProvider.Request.State.Structure1ObjName = "" Then
                PopulateStructure1Members()
            End If
        Else
            lblStructure1.Visible = False
            cmbStructure1.Visible = False
        End If

        If pDataProvider.Request.State.Structure2ObjName IsNot Nothing And pDataProvider.Request.State.Structure2ObjName <> "" Then
            lblStructure2.Text = pDataProvider.Request.Dimensions.Item(pDataProvider.Request.State.Structure2ObjName).Text
            If Not pDataProvider.Request.State.Structure2ObjName = "" Then
                PopulateStructure2Members()
            Else
                cmbStructure2.Visible = False
            End If
        Else
            lblStructure2.Visible = False
            cmbStructure2.Visible = False
            ' With no second structure, the first structure's combo and label take the full width
            ' of their container.
            cmbStructure1.Width = cmbStructure1.Parent.Width
            lblStructure1.Width = lblStructure1.Parent.Width
        End If

        If pExceptionDisplayMode = BExExceptionDisplayMode.Display Then
            cmbStructure1.Enabled = False
            If (pDataProvider.Request.State.Structure2ObjName IsNot Nothing And (pDataProvider.Request.State.Structure2ObjName <> "")) Then
                cmbStructure2.Enabled = False
            End If
            cbxExcAftListCalc.Enabled = False
        End If

        With lstviewExceptionParametersCellRest
            .Clear()
            .View = View.Details
            .LabelEdit = False
            .AllowColumnReorder = False
            .CheckBoxes = False
            .FullRowSelect = True
            .GridLines = False
            .Sorting = SortOrder.None
            .LabelWrap = False
            .MultiSelect = False
        End With

        PopulateCharacteristics()
        PopulateOperatorsCellRest()
        tbxValueCellRest.Clear()

        Call EnableCharRestriction(False)

        ' add eventhandler for the accessibility name
        Dim lCnt As RadioButton
        ' Wired before SetCellRestrictions sets a radio button, so when that initial Checked
        ' assignment changes a button it already writes ApplyToResultsOnly through
        ' HandleAssignmentChange.
        For Each lCnt In gbxExceptionArea.Controls
            If TypeOf lCnt Is RadioButton Then
                AddHandler lCnt.CheckedChanged, AddressOf HandleAssignmentChange
            End If
        Next

        If pExceptionDisplayMode = BExExceptionDisplayMode.Display Then
            cmdTransferCellRest.Enabled = False
            lstviewExceptionParametersCellRest.Enabled = False
            rbExceptionEverything.Enabled = False
            rbExceptionResults.Enabled = False
            picValueHelp.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' In Create mode the description gets a default text and the exception starts inactive;
    ''' otherwise the text, active flag and existing terms come from the exception. DetermineColumns
    ''' runs in both branches so the header exists even with no terms.
    ''' </summary>
    Private Sub SetGeneral()

        If pExceptionDisplayMode = BExExceptionDisplayMode.Create Then
            tbxName.Text = BExAddInTexts.ToggleExceptionState
            cbxStatus.Checked = False
            DetermineColumns()
        Else
            tbxName.Text = pException.Text
            If pException.Active Then
                cbxStatus.Checked = True
            Else
                cbxStatus.Checked = False
            End If

            ' get factors of dialog
            Dim lExcTerm As BExExceptionTerm
            For Each lExcTerm In pException.Terms
                AddFactorToList(lExcTerm)
            Next

            DetermineColumns()

            ' activate terms directly
            tbpGeneral.Select()
        End If
    End Sub

    Private Sub SetDefinition()
        If pException.ExceptionAfterListCalc Then
            cbxExcAftListCalc.Checked = True
        Else
            cbxExcAftListCalc.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' ApplyToResultsOnly picks the radio button, and Create mode starts with the everything
    ''' option; existing restrictions are listed through AddFactorToListCellRest.
    ''' </summary>
    Private Sub SetCellRestrictions()
        If pExceptionDisplayMode = BExExceptionDisplayMode.Create Then
            rbExceptionEverything.Checked = True
            DetermineColumnsCellRest()
        Else
            If pException.ApplyToResultsOnly Then
                rbExceptionResults.Checked = True
            Else
                rbExceptionEverything.Checked = True
            End If
            ' get factors of dialog
            Dim lCharRestriction As BExCharacteristicRestriction
            For Each lCharRestriction In pException.Restrictions
                AddFactorToListCellRest(lCharRestriction)
            Next
            DetermineColumnsCellRest()
        End If
    End Sub

    ''' <summary>
    ''' Populates Alert Levels of the Data that is to be collected.
    ''' </summary>
    Private Sub PopulateAlertLevels()

        ' Creates a Datatable with the two Columns "AlertLevel" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow
        Dim lName As String

        ' Creates the two columns 
        dataTable.Columns.Add("AlertLevel").DataType = GetType(String)
        dataTable.Columns.Add("Text").DataType = GetType(String)

        ' Creates Rows for the individual data that has to be collected.
        For Each lName In [Enum].GetValues(GetType(BExDataCell.BExAlertLevel))
            dataRow = dataTable.NewRow()
            dataRow("AlertLevel") = "0" & lName
            dataRow("Text") = ConvertBExFactorAlertLevel("0" & lName)
            dataTable.Rows.Add(dataRow)
        Next
        ' Define data table as cmbAlertLevel Data Source
        cmbAlertLevel.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbAlertLevel.ValueMember = "AlertLevel"
        cmbAlertLevel.DisplayMember = "Text"
    End Sub

    ''' <summary>
    ''' Populates Operators of the Data that are to be collected.
    ''' </summary>
    Private Sub PopulateOperators()

        ' Creates a Datatable with the two Columns "Operator" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow
        Dim lName As BExExceptionTerm.BExExcTermOperator

        ' Creates the two columns 
        dataTable.Columns.Add("Operator").DataType = GetType(BExExceptionTerm.BExExcTermOperator)
        dataTable.Columns.Add("Text").DataType = GetType(String)

        ' Creates Rows for the individual data that has to be collected.
        For Each lName In [Enum].GetValues(GetType(BExExceptionTerm.BExExcTermOperator))
            dataRow = dataTable.NewRow()
            dataRow("Operator") = lName
            dataRow("Text") = BExAddInTexts.OperatorText(lName, "")
            dataTable.Rows.Add(dataRow)
        Next
        ' Define data table as cmbOperator Data Source
        cmbOperator.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbOperator.ValueMember = "Operator"
        cmbOperator.DisplayMember = "Text"
    End Sub
#End Region

    ''' <summary>
    ''' Populates Members of Structures 1 and 2 that are chosen to display the data.
    ''' </summary>
    Private Sub PopulateStructure1Members()

        ' Creates a Datatable with the two Columns "MemberID" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow
        Dim lCnt As Integer = 0
        Dim lMember As BExMember

        ' Creates the two columns 
        dataTable.Columns.Add("MemberID").DataType = GetType(String)
        dataTable.Columns.Add("Text").DataType = GetType(String)
        ' An "ALL" row goes first, ahead of the dimension's members, which are keyed by
        ' ElementUID.
        dataRow = dataTable.NewRow()
        dataRow("MemberID") = "ALL"
        dataRow("Text") = "ALL"
        dataTable.Rows.Add(dataRow)

        ' Creates Rows for the individual data that has to be collected.
        For Each lMember In pDataProvider.Request.Dimensions.Item(pDataProvider.Request.State.Structure1ObjName).Members
            dataRow = dataTable.NewRow()
            dataRow("MemberID") = lMember.ElementUID
            dataRow("Text") = lMember.Text
            dataTable.Rows.Add(dataRow)
        Next

        ' Define data table as cmbStructure1 Data Source
        cmbStructure1.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbStructure1.ValueMember = "MemberID"
        cmbStructure1.DisplayMember = "Text"
        ' Check here for the currently defined member

        For Each dataRow In dataTable.Rows
            If CStr(dataRow("MemberID")) = pException.DefinitionStructure1 Then
                cmbStructure1.SelectedIndex = lCnt
                Exit For
            End If
            lCnt = lCnt + 1
        Next
    End Sub

    ''' <summary>
    ''' Finds the position of a value in a column of a table.
    ''' </summary>
    ''' <param name="iTable">An aquired table from Structure.</param>
    ''' <param name="iColumn">A column of iTable.</param>
    ''' <param name="iValue">A specified Value in iColumn.</param>
    ''' <returns>SelectedItem.SelectedIndex</returns>
    Private Function GetSelectedIndex(ByVal iTable As DataTable, ByVal iColumn As String, ByVal iValue As String) As Integer
        ' Returns the zero-based index of the first row whose column text equals iValue; with no
        ' match it returns the row count, for example 3 for a three-row table, which is past the
        ' last index.
        Dim lDataRow As DataRow
        Dim lCnt As Integer = 0

        For Each lDataRow In iTable.Rows
            If CStr(lDataRow(iColumn)) = iValue Then
                Exit For
            End If
            lCnt = lCnt + 1
        Next

        Return lCnt
    End Function

    ''' <summary>
    ''' Same as PopulateStructure1Members for the second structure, matching DefinitionStructure2.
    ''' </summary>
    Private Sub PopulateStructure2Members()

        ' Creates a Datatable with the two Columns "MemberID" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow
        Dim lCnt As Integer = 0
        Dim lMember As BExMember

        ' Creates the two columns 
        dataTable.Columns.Add("MemberID").DataType = GetType(String)
        dataTable.Columns.Add("Text").DataType = GetType(String)
        dataRow = dataTable.NewRow()
        dataRow("MemberID") = "ALL"
        dataRow("Text") = "ALL"
        dataTable.Rows.Add(dataRow)

        ' Creates Rows for the individual data that has to be collected.
        For Each lMember In pDataProvider.Request.Dimensions.Item(pDataProvider.Request.State.Structure2ObjName).Members
            dataRow = dataTable.NewRow()
            dataRow("MemberID") = lMember.ElementUID
            dataRow("Text") = lMember.Text
            dataTable.Rows.Add(dataRow)
        Next

        ' Define data table as cmbStructure2 Data Source
        cmbStructure2.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbStructure2.ValueMember = "MemberID"
        cmbStructure2.DisplayMember = "Text"
        ' Check here for the currently defined member
        For Each dataRow In dataTable.Rows
            If CStr(dataRow("MemberID")) = pException.DefinitionStructure2 Then
                cmbStructure2.SelectedIndex = lCnt
                Exit For
            End If
            lCnt = lCnt + 1
        Next

    End Sub

    ''' <summary>
    ''' Populates Characteristics of the Data that are to be collected.
    ''' </summary>
    Private Sub PopulateCharacteristics()

        ' Creates a Datatable with the two Columns "Characteristic" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow

        ' Creates the two columns 
        dataTable.Columns.Add("Characteristic").DataType = GetType(String)
        dataTable.Columns.Add("Text").DataType = GetType(String)

        ' Creates Rows for the individual data that has to be collected.
        For Each dim1 As BExDimension In pDataProvider.Request.Dimensions
            ' Structures are left out, and so is any characteristic that already has a restriction
            ' on this exception, so the list offers only characteristics not yet restricted;
            ' UpdateComboCharacteristic keeps it in step afterwards.
            If Not dim1.IsStructure And Not pException.Restrictions.Contains(dim1.InfoObject) Then
                dataRow = dataTable.NewRow()
                dataRow("Characteristic") = dim1.InfoObject
                dataRow("Text") = dim1.Text
                dataTable.Rows.Add(dataRow)
            End If
        Next

        ' Define data table as cmbChararacteristic Data Source
        cmbChararacteristic.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbChararacteristic.ValueMember = "Characteristic"
        cmbChararacteristic.DisplayMember = "Text"
    End Sub

    ''' <summary>
    ''' Populates Operators of the Data that are to be collected.
    ''' </summary>
    Private Sub PopulateOperatorsCellRest()

        ' Creates a Datatable with the two Columns "Operator" and "Text" as the headers
        Dim dataTable As New DataTable
        Dim dataRow As DataRow
        Dim lText As String
        Dim lName As BExCharacteristicRestriction.BExChaRestrictionOperator

        ' Creates the two columns 
        dataTable.Columns.Add("Operator").DataType = GetType(BExCharacteristicRestriction.BExChaRestrictionOperator)
        dataTable.Columns.Add("Text").DataType = GetType(String)

        ' Creates Rows for the individual data that has to be collected.
        For Each lName In [Enum].GetValues(GetType(BExCharacteristicRestriction.BExChaRestrictionOperator))
            dataRow = dataTable.NewRow()
            dataRow("Operator") = lName
            Select Case lName
                Case BExCharacteristicRestriction.BExChaRestrictionOperator.AllHierarchyNodesAndMasterData
                    lText = BExAddInTexts.Everything
                Case BExCharacteristicRestriction.BExChaRestrictionOperator.AllHierarchyNodes
                    lText = BExAddInTexts.EverythingExceptTotals
                Case BExCharacteristicRestriction.BExChaRestrictionOperator.TotalsOnly
                    lText = BExAddInTexts.Totalsonly
                Case BExCharacteristicRestriction.BExChaRestrictionOperator.FixedValue
                    lText = BExAddInTexts.FixedValue
                Case BExCharacteristicRestriction.BExChaRestrictionOperator.Level
                    lText = BExAddInTexts.Level
            End Select
            dataRow("Text") = lText
            dataTable.Rows.Add(dataRow)
        Next

        ' Define data table as cmbOperator Data Source
        cmbOperatorCellRest.DataSource = dataTable
        ' Define Value Member and Display Member
        cmbOperatorCellRest.ValueMember = "Operator"
        cmbOperatorCellRest.DisplayMember = "Text"
    End Sub

    ''' <summary>
    ''' Builds a row of alert-level text, operator text and low value, plus a high value for Between
    ''' operators when one is set, tags it with the term and selects it; values use the decimal
    ''' count from FactorDecimals.
    ''' </summary>
    Private Sub AddFactorToList(ByRef iExcTerm As BExExceptionTerm)
        Dim lSubitem As ListViewItem

        lSubitem = New ListViewItem(iExcTerm.AlertLevelText)
        lSubitem.SubItems.Add(BExAddInTexts.OperatorText(iExcTerm.Operator, ""))
        Dim pDecimals As Integer = FactorDecimals()

        Dim str As String = ""
        ' Low is kept as an internal number string and shown in the user's format with pDecimals
        ' places, for example "1234.5" with 2 places shows as "1,234.50" in a culture with comma
        ' grouping and a dot decimal mark.
        DoubleStringToDoubleExternal(iExcTerm.Low, pDecimals, str)
        lSubitem.SubItems.Add(str)

        If iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            If iExcTerm.High <> "" Then
                DoubleStringToDoubleExternal(iExcTerm.High, pDecimals, str)
                lSubitem.SubItems.Add(str)
                ' One high value is enough to switch the list to the low/high column layout.
                pHighValueExists = True
            End If
        End If

        lSubitem.Tag = iExcTerm
        lstviewExceptionParameters.Items.Add(lSubitem)
        ' Columns are rebuilt after each add because the layout depends on pHighValueExists.
        DetermineColumns()
        lstviewExceptionParameters.Select()
        lstviewExceptionParameters.Items(lSubitem.Index).Selected = True
        lstviewExceptionParameters.Items(lSubitem.Index).Focused = True
    End Sub

    Private Sub AddFactorToListCellRest(ByRef iCharRestriction As BExCharacteristicRestriction)
        Dim lSubitem As ListViewItem

        ' The first column shows the restricted characteristic's text, looked up by Iobjnm in the
        ' exception's request; the value column shows ValueExt unchanged.
        lSubitem = New ListViewItem(pException.Request.Dimensions.Item(iCharRestriction.Iobjnm).Text)
        lSubitem.SubItems.Add(BExAddInTexts.OperatorText(iCharRestriction.Operator, ""))
        lSubitem.SubItems.Add(iCharRestriction.ValueExt)

        lSubitem.Tag = iCharRestriction
        lstviewExceptionParametersCellRest.Items.Add(lSubitem)

        DetermineColumnsCellRest()
        lstviewExceptionParametersCellRest.Select()
        lstviewExceptionParametersCellRest.Items(lSubitem.Index).Selected = True
        lstviewExceptionParametersCellRest.Items(lSubitem.Index).Focused = True
    End Sub

    Private Sub DeleteFactorFromList()
        Dim lSelItem As Integer

        ' Picks the row to select after removal: the same index, now held by the row that moves
        ' up, unless the deleted row was last, then the one before. With three rows, deleting
        ' index 1 selects the old index 2 row; deleting index 2 selects index 1; deleting the only
        ' row gives -1, which the count check never uses.
        If pSelectedItem.Index < lstviewExceptionParameters.Items.Count - 1 Then
            lSelItem = pSelectedItem.Index
        Else
            lSelItem = pSelectedItem.Index - 1
        End If

        lstviewExceptionParameters.Items.Remove(pSelectedItem)
        If lstviewExceptionParameters.Items.Count > 0 Then
            lstviewExceptionParameters.Items(lSelItem).Selected = True
            lstviewExceptionParameters.Items(lSelItem).Focused = True
        End If
        pSelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Same selection rule as DeleteFactorFromList, applied to the cell-restriction list.
    ''' </summary>
    Private Sub DeleteFactorFromListCellRest()
        Dim lSelItem As Integer

        If pSelectedItem.Index < lstviewExceptionParametersCellRest.Items.Count - 1 Then
            lSelItem = pSelectedItem.Index
        Else
            lSelItem = pSelectedItem.Index - 1
        End If

        lstviewExceptionParametersCellRest.Items.Remove(pSelectedItem)
        If lstviewExceptionParametersCellRest.Items.Count > 0 Then
            lstviewExceptionParametersCellRest.Items(lSelItem).Selected = True
            lstviewExceptionParametersCellRest.Items(lSelItem).Focused = True
        End If
        pSelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Writes the editor values into an existing term and returns False when a value is not a
    ''' number in the user's format; only the first failure shows a message. The second value is
    ''' checked only for Between operators, and an empty second value is accepted.
    ''' </summary>
    Private Function UpdateFactorChanges(ByRef iExcTerm As BExExceptionTerm) As Boolean

        UpdateFactorChanges = True

        ' Set Alert Level
        iExcTerm.AlertLevel = cmbAlertLevel.SelectedValue
        ' Set Operator
        iExcTerm.Operator = cmbOperator.SelectedValue
        ' Set Value (1), or Low Value
        If Not DoubleExternalToDoubleString(tbxValue1.Text, iExcTerm.Low) Then
            UpdateFactorChanges = False
            MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
        End If


        ' Set Value (2), or High Value 
        If iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            If tbxValue2.Text <> "" Then
                If Not DoubleExternalToDoubleString(tbxValue2.Text, iExcTerm.High) Then
                    If UpdateFactorChanges Then
                        UpdateFactorChanges = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Copies characteristic, operator and value into an existing restriction. For Level the text
    ''' must parse as an integer and is stored as its plain number string: " 3" becomes "3", and
    ''' empty text becomes "0" because lInteger starts at 0.
    ''' </summary>
    Private Function UpdateFactorChangesCellRest(ByRef iCharRestriction As BExCharacteristicRestriction) As Boolean

        UpdateFactorChangesCellRest = True
        Dim lInteger As Integer = 0

        ' Set Operator
        iCharRestriction.Iobjnm = cmbChararacteristic.SelectedValue
        iCharRestriction.Operator = cmbOperatorCellRest.SelectedValue
        ' Set Value
        iCharRestriction.ValueExt = tbxValueCellRest.Text

        ' Check the level value
        If iCharRestriction.Operator = BExCharacteristicRestriction.BExChaRestrictionOperator.Level Then
            If tbxValueCellRest.Text <> "" Then
                If Not IntegerStringToInteger(tbxValueCellRest.Text, lInteger) Then
                    If UpdateFactorChangesCellRest Then
                        UpdateFactorChangesCellRest = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
            iCharRestriction.ValueExt = CStr(lInteger)
        End If

    End Function

    ''' <summary>
    ''' Validates like UpdateFactorChanges but creates nothing unless every value parses; then
    ''' pException.Terms.NewExceptionTerm returns the term through rExcTerm. A Between term with an
    ''' empty second field passes "" as pValue2.
    ''' </summary>
    Private Function CreateFactor(Optional ByRef rExcTerm As BExExceptionTerm = Nothing) As Boolean

        CreateFactor = True

        ' Local Variables for creating Factors
        Dim pAlertLevel As String
        Dim pValue1 As String = ""
        Dim pValue2 As String = ""
        Dim pOperator As BExExceptionTerm.BExExcTermOperator
        Dim pSign As BExFactor.BExFactorSign

        pAlertLevel = cmbAlertLevel.SelectedValue
        pOperator = cmbOperator.SelectedValue
        pSign = BExFactor.BExFactorSign.Default
        If Not DoubleExternalToDoubleString(tbxValue1.Text, pValue1) Then
            CreateFactor = False
            MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
        End If
        If pOperator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or pOperator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            If tbxValue2.Text <> "" Then
                If Not DoubleExternalToDoubleString(tbxValue2.Text, pValue2) Then
                    If CreateFactor Then
                        CreateFactor = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
        End If

        If CreateFactor Then
            rExcTerm = pException.Terms.NewExceptionTerm(pAlertLevel, pOperator, pValue1, pValue2)
        End If

    End Function

    ''' <summary>
    ''' Takes the value text as typed, except for Level, where it must be an integer and is passed
    ''' as its number string, with empty text giving "0"; NewCharRestriction is called only if that
    ''' check passes.
    ''' </summary>
    Private Function CreateFactorCellRest(Optional ByRef rCharRestriction As BExCharacteristicRestriction = Nothing) As Boolean

        CreateFactorCellRest = True

        ' Local Variables for creating Factors
        Dim pChararacteristic As String
        Dim pValue1 As String = ""
        Dim pValue2 As String = ""
        Dim pOperator As BExCharacteristicRestriction.BExChaRestrictionOperator
        Dim pSign As BExFactor.BExFactorSign
        Dim pValue2Int As Integer = 0

        pChararacteristic = cmbChararacteristic.SelectedValue
        pOperator = cmbOperatorCellRest.SelectedValue
        pSign = BExFactor.BExFactorSign.Default
        pValue1 = tbxValueCellRest.Text

        If pOperator = BExCharacteristicRestriction.BExChaRestrictionOperator.Level Then
            If tbxValueCellRest.Text <> "" Then
                If Not IntegerStringToInteger(tbxValueCellRest.Text, pValue2Int) Then
                    If CreateFactorCellRest Then
                        CreateFactorCellRest = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, CType(CInt(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation), MsgBoxStyle), BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
            pValue1 = CStr(pValue2Int)
        End If

        If CreateFactorCellRest Then
            rCharRestriction = pException.Restrictions.NewCharRestriction(pChararacteristic, pOperator, pValue1)
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the row from the term in pSelectedItem.Tag and puts it back at the same index with
    ''' the same tag, so the list shows what the transfer wrote; it needs pSelectedItem, so it runs
    ''' before that is cleared.
    ''' </summary>
    Private Sub UpdateSelectedItemInList()
        Dim lExcTerm As BExExceptionTerm
        Dim lSubitem As ListViewItem

        Dim pDecimals As Integer = FactorDecimals()
        Dim str As String = ""

        lExcTerm = pSelectedItem.Tag

        lSubitem = New ListViewItem(lExcTerm.AlertLevelText)
        lSubitem.SubItems.Add(BExAddInTexts.OperatorText(lExcTerm.Operator, ""))
        DoubleStringToDoubleExternal(lExcTerm.Low, pDecimals, str)
        lSubitem.SubItems.Add(str)

        If lExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or lExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            If Not lExcTerm.High = "" Then
                DoubleStringToDoubleExternal(lExcTerm.High, pDecimals, str)
                lSubitem.SubItems.Add(str)
                pHighValueExists = True
            End If
        End If

        lSubitem.Tag = pSelectedItem.Tag
        lstviewExceptionParameters.Items(pSelectedItem.Index) = lSubitem
        DetermineColumns()
        lstviewExceptionParameters.Select()
        lstviewExceptionParameters.Items(lSubitem.Index).Selected = True
        lstviewExceptionParameters.Items(lSubitem.Index).Focused = True
    End Sub

    ''' <summary>
    ''' Same as UpdateSelectedItemInList for a restriction row; the characteristic text is looked up
    ''' again because an edit can change Iobjnm.
    ''' </summary>
    Private Sub UpdateSelectedItemInListCellRest()
        Dim lCharRestriction As BExCharacteristicRestriction
        Dim lSubitem As ListViewItem

        lCharRestriction = pSelectedItem.Tag
        lSubitem = New ListViewItem(pException.Request.Dimensions.Item(lCharRestriction.Iobjnm).Text)
        lSubitem.SubItems.Add(BExAddInTexts.OperatorText(lCharRestriction.Operator, ""))
        lSubitem.SubItems.Add(lCharRestriction.ValueExt)


        lSubitem.Tag = pSelectedItem.Tag
        lstviewExceptionParametersCellRest.Items(pSelectedItem.Index) = lSubitem
        DetermineColumnsCellRest()
        lstviewExceptionParametersCellRest.Select()
        lstviewExceptionParametersCellRest.Items(lSubitem.Index).Selected = True
        lstviewExceptionParametersCellRest.Items(lSubitem.Index).Focused = True

    End Sub

    ''' <summary>
    ''' Keeps the characteristic choice list in step with the restrictions: ADD puts a
    ''' characteristic back when its restriction is edited or deleted, DEL takes it out after a
    ''' transfer. DEL removes the first row whose key and text both equal those of the row built
    ''' from the request.
    ''' </summary>
    Private Sub UpdateComboCharacteristic(ByVal iIobjnm As String, ByVal iAction As Action)

        Dim lDataRow As DataRow
        Dim lDataRow2 As DataRow
        Dim lDataTable As DataTable

        lDataTable = CType(cmbChararacteristic.DataSource, DataTable)

        ' new Row in the table
        lDataRow = lDataTable.NewRow()

        lDataRow("Characteristic") = iIobjnm
        lDataRow("Text") = pException.Request.Dimensions.Item(iIobjnm).Text

        Select Case iAction
            Case Action.ADD
                lDataTable.Rows.Add(lDataRow)
                ' Setting DataSource to Nothing and back to the table makes the combo rebind to
                ' the changed rows.
                cmbChararacteristic.DataSource = Nothing
            Case Action.DEL
                For Each lDataRow2 In lDataTable.Rows
                    If CStr(lDataRow("Characteristic")) = CStr(lDataRow2(0)) Then
                        If CStr(lDataRow("Text")) = CStr(lDataRow2(1)) Then
                            lDataTable.Rows.Remove(lDataRow2)
                            Exit For
                        End If
                    End If
                Next
                cmbChararacteristic.DataSource = Nothing
        End Select

        ' Define data table as cmbChararacteristic Data Source
        cmbChararacteristic.DataSource = lDataTable
        ' Define Value Member and Display Member
        cmbChararacteristic.ValueMember = "Characteristic"
        cmbChararacteristic.DisplayMember = "Text"
        cmbChararacteristic.Refresh()
    End Sub

    ''' <summary>
    ''' Columns are recreated from scratch each time; in the low/high layout the two value columns
    ''' are 130 and 131 wide, together the 261 of the single value column.
    ''' </summary>
    Private Sub DetermineColumns()

        lstviewExceptionParameters.Columns.Clear()

        lstviewExceptionParameters.Columns.Add(BExAddInTexts.ExceptionAlertLevel, 261, HorizontalAlignment.Left)
        lstviewExceptionParameters.Columns.Add(BExAddInTexts.Operator, 262, HorizontalAlignment.Center)

        If pHighValueExists Then
            lstviewExceptionParameters.Columns.Add(BExAddInTexts.LowValue, 130, HorizontalAlignment.Left)
            lstviewExceptionParameters.Columns.Add(BExAddInTexts.HighValue, 131, HorizontalAlignment.Left)
        Else
            lstviewExceptionParameters.Columns.Add(BExAddInTexts.Value, 261, HorizontalAlignment.Left)
        End If


    End Sub

    Private Sub DetermineColumnsCellRest()

        lstviewExceptionParametersCellRest.Columns.Clear()

        lstviewExceptionParametersCellRest.Columns.Add(BExAddInTexts.CellType_Characteristic, 261, HorizontalAlignment.Left)
        lstviewExceptionParametersCellRest.Columns.Add(BExAddInTexts.Operator, 262, HorizontalAlignment.Center)
        lstviewExceptionParametersCellRest.Columns.Add(BExAddInTexts.LowValue, 261, HorizontalAlignment.Left)

    End Sub

    ''' <summary>
    ''' Turns the term editor on for New and Edit, and off at start and after a successful transfer.
    ''' </summary>
    Private Sub EnableExcTerm(ByVal iEnable As Boolean)
        cmbAlertLevel.Enabled = iEnable
        cmbOperator.Enabled = iEnable
        tbxValue1.Enabled = iEnable
        tbxValue2.Enabled = iEnable
        cmdTransfer.Enabled = iEnable

    End Sub

    Private Sub SetExcTerm(ByRef iExcTerm As BExExceptionTerm)
        ' Set the operator before the values. Setting it raises OperatorSelectionChange, which
        ' clears tbxValue2 for single-value operators and would wipe a value written earlier.
        ' An enum column keeps its values as Integer under Mono, so each operator (also in
        ' SetCharRestriction) is looked up as one.
        cmbAlertLevel.SelectedValue = iExcTerm.AlertLevel
        cmbOperator.SelectedValue = CInt(iExcTerm.Operator)
        Dim pDecimals As Integer = FactorDecimals()
        ' tbxValue1.Text is passed by reference, so the formatted value lands straight in the box;
        ' if Low does not parse, the box keeps its text.
        DoubleStringToDoubleExternal(iExcTerm.Low, pDecimals, tbxValue1.Text)
        If iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or iExcTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            ' The high value is filled only for Between operators; the second field was already
            ' made visible by OperatorSelectionChange when the operator was set above.
            DoubleStringToDoubleExternal(iExcTerm.High, pDecimals, tbxValue2.Text)
        End If
    End Sub

    ''' <summary>
    ''' Index -1 clears both combos; the cleared alert level makes
    ''' cmbAlertLevel_SelectedIndexChanged disable cmdTransfer until a level is chosen again.
    ''' </summary>
    Private Sub ResetExcTerm()
        cmbAlertLevel.SelectedIndex = -1
        cmbOperator.SelectedIndex = -1
        tbxValue1.Clear()
        tbxValue2.Clear()
        lblValue2.Visible = False
        tbxValue2.Visible = False
    End Sub

    Private Sub EnableCharRestriction(ByVal iEnable As Boolean)
        cmbChararacteristic.Enabled = iEnable
        cmbOperatorCellRest.Enabled = iEnable
        tbxValueCellRest.Enabled = iEnable
        cmdTransferCellRest.Enabled = iEnable
    End Sub

    ''' <summary>
    ''' The characteristic must be in the combo's table before it can be selected, which is why the
    ''' Edit branch of HandleClick adds it back first.
    ''' </summary>
    Private Sub SetCharRestriction(ByRef iCharRestriction As BExCharacteristicRestriction)
        cmbChararacteristic.SelectedValue = iCharRestriction.Iobjnm
        ' Setting the operator raises cmbOperatorCellRest_SelectedIndexChanged, which clears the
        ' value box for operators without a value, so ValueExt is written after it.
        cmbOperatorCellRest.SelectedValue = CInt(iCharRestriction.Operator)
        tbxValueCellRest.Text = iCharRestriction.ValueExt
    End Sub

    ''' <summary>
    ''' Index -1 on the operator combo falls into the Case Else of
    ''' cmbOperatorCellRest_SelectedIndexChanged, which clears and disables the value box.
    ''' </summary>
    Private Sub ResetCharRestriction()
        cmbChararacteristic.SelectedIndex = -1
        cmbOperatorCellRest.SelectedIndex = -1
        tbxValueCellRest.Clear()
    End Sub

    ''' <summary>
    ''' True shows both fields with low/high captions and accessible names; False shows one value
    ''' field and empties the second, so a later switch back to a Between operator starts with no
    ''' high value.
    ''' </summary>
    Private Sub ShowLowHighValue(ByVal iShow As Boolean)

        If iShow Then
            SetTexts(True)
            SetAccessibilityNames(True)
            lblValue1.Visible = True
            lblValue2.Visible = True
            tbxValue1.Visible = True
            tbxValue2.Visible = True
        Else
            SetTexts(False)
            SetAccessibilityNames(False)
            lblValue1.Visible = True
            lblValue2.Visible = False
            tbxValue1.Visible = True
            tbxValue2.Visible = False
            tbxValue2.Text = ""
        End If

    End Sub

    '*******************************
    'Function FactorDecimals()
    '*******************************
    Private Function FactorDecimals() As Integer
        ' Decimal places for displaying term values: the precision of the query cell at the
        ' exception's two structure members. If either definition is "ALL" no cell is queried, and
        ' a missing or non-positive precision falls back to 5, so DefinitionStructure1 = "ALL"
        ' gives 5 places.
        Dim lStructure1 As String = Nothing
        Dim lStructure2 As String = Nothing

        If Not pException.DefinitionStructure1 Is Nothing AndAlso Not pException.DefinitionStructure1 = "" Then
            lStructure1 = pException.DefinitionStructure1
        End If
        If Not pException.DefinitionStructure2 Is Nothing AndAlso Not pException.DefinitionStructure2 = "" Then
            lStructure2 = pException.DefinitionStructure2
        End If

        Dim counter As Integer
        ' An empty or missing definition reaches QueryCell as Nothing, because lStructure1 and
        ' lStructure2 are only filled for non-empty definitions.
        If Not pException.DefinitionStructure1 = "ALL" AndAlso Not pException.DefinitionStructure2 = "ALL" Then
            counter = pDataProvider.Request.Cells.QueryCell(lStructure1, lStructure2).Precision
        End If
        If counter <= 0 Then
            counter = 5
        End If
        Return counter
    End Function
    '*******************************
    'Function DoubleInternalToExternal()
    '*******************************
    Public Shared Function DoubleInternalToExternal(ByVal iDouble As Double, ByVal iDecimals As Integer, ByRef rDoubleExternal As String) As Boolean

        ' Formats with the "N" format in the session's original culture, so group separators and
        ' the decimal mark follow the user; a negative decimal count becomes 0, so -2 formats
        ' 1234.6 as "1,235" in a comma-grouping culture.
        Dim lCulture As CultureInfo = BExApiSession.OriginalCultureInfo
        If iDecimals < 0 Then
            iDecimals = 0
        End If
        Dim lDecimals As String = iDecimals.ToString
        rDoubleExternal = iDouble.ToString("N" + lDecimals, lCulture.NumberFormat)

        Return True
    End Function

    Public Shared Function DoubleInternalToExternal(ByVal iDouble As Double, ByRef rDoubleExternal As String) As Boolean
        Dim lCulture As CultureInfo = BExApiSession.OriginalCultureInfo
        ' Without an explicit count, the decimal places come from the original culture's
        ' NumberDecimalDigits.
        Dim lDecimals As String = lCulture.NumberFormat.NumberDecimalDigits.ToString
        rDoubleExternal = iDouble.ToString("N" + lDecimals, lCulture.NumberFormat)

        Return True
    End Function
    '*******************************
    'Function DoubleExternalToInternal()
    '*******************************
    Public Shared Function DoubleExternalToInternal(ByVal iDoubleExternal As String, ByRef rDouble As Double) As Boolean

        ' Parses user input with NumberStyles.Number in the original culture: group separators, a
        ' leading or trailing sign and the culture's decimal mark are accepted, exponents are not,
        ' and empty text returns False.
        Dim lCulture As CultureInfo = BExApiSession.OriginalCultureInfo
        Return Double.TryParse(iDoubleExternal, NumberStyles.Number, lCulture.NumberFormat, rDouble)

    End Function
    '*******************************
    'Function DoubleStringToDouble()
    '*******************************
    Public Shared Function DoubleStringToDouble(ByVal iDoubleString As String, ByRef rDouble As Double) As Boolean

        Dim lCulture As CultureInfo = BExApiSession.OriginalCultureInfo
        ' Internal strings are read with a new NumberFormatInfo, which is culture-independent with
        ' "." as decimal mark; NumberStyles.Float allows a sign and an exponent but no group
        ' separators.
        Return Double.TryParse(iDoubleString, NumberStyles.Float, New System.Globalization.NumberFormatInfo, rDouble)

    End Function
    '*******************************
    'Function DoubleExternalToDoubleString()
    '*******************************
    Public Shared Function DoubleExternalToDoubleString(ByVal iDoubleExternal As String, ByRef rDoubleString As String) As Boolean

        ' User text to internal form: parsed in the user's culture, then written with Double's
        ' default ToString; rDoubleString is assigned only on success.
        Dim lDouble As Double
        If DoubleExternalToInternal(iDoubleExternal, lDouble) Then
            rDoubleString = lDouble.ToString
            Return True
        Else
            Return False
        End If
    End Function
    '*******************************
    'Function DoubleStringToDoubleExternal()
    '*******************************
    Public Shared Function DoubleStringToDoubleExternal(ByVal iDoubleString As String, ByVal iDecimals As Integer, ByRef rDoubleExternal As String) As Boolean

        ' Internal string to user text with a fixed number of decimals; when the internal string
        ' does not parse, it returns False and leaves rDoubleExternal untouched.
        Dim lDouble As Double
        If DoubleStringToDouble(iDoubleString, lDouble) Then
            Return DoubleInternalToExternal(lDouble, iDecimals, rDoubleExternal)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same conversion, with the decimal count taken from the original culture instead of a
    ''' caller's value.
    ''' </summary>
    Public Shared Function DoubleStringToDoubleExternal(ByVal iDoubleString As String, ByRef rDoubleExternal As String) As Boolean

        Dim lDouble As Double
        If DoubleStringToDouble(iDoubleString, lDouble) Then
            Return DoubleInternalToExternal(lDouble, rDoubleExternal)
        Else
            Return False
        End If
    End Function
    '*******************************
    'Function IntegerStringToInteger()
    '*******************************
    Public Shared Function IntegerStringToInteger(ByVal iIntegerString As String, ByRef rInterger As Integer) As Boolean
        ' Accepts an optional leading sign and surrounding white space only, so "3.0" or "1,000"
        ' fail and return False.
        Return Integer.TryParse(iIntegerString, NumberStyles.Integer, New System.Globalization.NumberFormatInfo, rInterger)
    End Function


    Private Sub BExHWINDException_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        Dim lForm As BExHWINDException = CType(sender, BExHWINDException)

        ' The test relies on DialogResult, which only cmdOkay_Click sets to OK; closing by any
        ' other path counts as not confirmed.
        If lForm.DialogResult <> DialogResult.OK Then
            If pExceptionDisplayMode = BExExceptionDisplayMode.Create Then
                pDataProvider.Request.Exceptions.Remove(pException)
            End If
        End If

    End Sub

    Private Sub OperatorSelectionChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperator.SelectedIndexChanged
        ' While Initialize runs the field layout is left alone, so loading a Between term is not
        ' undone by combo binding.
        If pInitializeActive Then
            Return
        End If

        ' The selected value is read as the enum because the Operator column holds
        ' BExExcTermOperator values.
        Dim lOperator As BExExceptionTerm.BExExcTermOperator = cmbOperator.SelectedValue

        If lOperator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding Or lOperator = BExExceptionTerm.BExExcTermOperator.BetweenIncluding Then
            ShowLowHighValue(True)
        Else
            ShowLowHighValue(False)
        End If

    End Sub

    Private Sub cmbAlertLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAlertLevel.SelectedIndexChanged
        ' A transfer needs an alert level; clearing the combo through ResetExcTerm disables the
        ' button.
        If cmbAlertLevel.SelectedValue IsNot Nothing Then
            cmdTransfer.Enabled = True
        Else
            cmdTransfer.Enabled = False
        End If
    End Sub


    Private Sub cmbStructure1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStructure1.SelectedIndexChanged

        If CType(cmbStructure1.SelectedItem, System.Data.DataRowView) Is Nothing Then Return

        ' A real member is always stored; "ALL" is stored only when no definition exists yet, so
        ' the automatic first-row selection during binding does not overwrite a saved member.
        If CStr(CType(cmbStructure1.SelectedItem, System.Data.DataRowView)(0)) <> "ALL" Or pException.DefinitionStructure1 = "" Then
            pException.DefinitionStructure1 = CStr(CType(cmbStructure1.SelectedItem, System.Data.DataRowView)(0))
        End If

    End Sub

    Private Sub cmbStructure2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStructure2.SelectedIndexChanged

        If CType(cmbStructure2.SelectedItem, System.Data.DataRowView) Is Nothing Then Return

        ' Same rule as cmbStructure1_SelectedIndexChanged, for DefinitionStructure2.
        If CStr(CType(cmbStructure2.SelectedItem, System.Data.DataRowView)(0)) <> "ALL" Or pException.DefinitionStructure2 = "" Then
            pException.DefinitionStructure2 = CStr(CType(cmbStructure2.SelectedItem, System.Data.DataRowView)(0))
        End If

    End Sub

    Private Sub cmbOperatorCellRest_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperatorCellRest.SelectedIndexChanged
        ' The selected index is used as the operator, which matches because
        ' PopulateOperatorsCellRest added rows in enum order. Fixed value allows typing and value
        ' help, Level allows typing only, and every other operator, including no selection, clears
        ' and disables the value box.
        Select Case CType(cmbOperatorCellRest.SelectedIndex, BExCharacteristicRestriction.BExChaRestrictionOperator)
            Case BExCharacteristicRestriction.BExChaRestrictionOperator.FixedValue   ' Value
                tbxValueCellRest.Enabled = True
                picValueHelp.Enabled = True
            Case BExCharacteristicRestriction.BExChaRestrictionOperator.Level    ' level
                tbxValueCellRest.Enabled = True
                picValueHelp.Enabled = False
            Case Else ' for everything, everything exept totals and totals only
                tbxValueCellRest.Enabled = False
                tbxValueCellRest.Clear()
                picValueHelp.Enabled = False
        End Select
    End Sub

    Private Sub cmbChararacteristic_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbChararacteristic.SelectedIndexChanged
        ' A transfer needs a chosen characteristic; an empty choice list or cleared selection
        ' disables the button.
        If cmbChararacteristic.SelectedValue IsNot Nothing Then
            cmdTransferCellRest.Enabled = True

        Else
            cmdTransferCellRest.Enabled = False
        End If

    End Sub

    Private Sub HandleAssignmentChange(ByVal sender As Object, ByVal e As EventArgs)
        ' Both area radio buttons are wired here; the flag is decided by the name of the button
        ' raising the event, and only rbExceptionEverything sets it False.
        If Not TypeOf sender Is RadioButton Then Return
        Dim lRB As RadioButton = CType(sender, RadioButton)

        If lRB.Name = "rbExceptionEverything" Then
            pException.ApplyToResultsOnly = False
        Else
            pException.ApplyToResultsOnly = True
        End If
    End Sub

    ''' <summary>
    ''' A pSelectedItem means the editor was opened with Edit, so the tagged term is updated;
    ''' otherwise a new term is created. On success the row is refreshed or added and the editor is
    ''' reset and disabled; on failure the editor stays open for correction.
    ''' </summary>
    Private Sub cmdTransfer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTransfer.Click
        If Not TypeOf sender Is Button Then Return
        Dim lExcTerm As BExExceptionTerm = Nothing
        Dim lSuccess As Boolean = False

        If Not pSelectedItem Is Nothing Then
            lExcTerm = pSelectedItem.Tag
            lSuccess = UpdateFactorChanges(lExcTerm)
        Else
            lSuccess = CreateFactor(lExcTerm)
        End If

        If lSuccess Then
            If Not lExcTerm Is Nothing Then
                If Not pSelectedItem Is Nothing Then
                    pSelectedItem.Tag = lExcTerm
                    UpdateSelectedItemInList()
                    ' Cleared after the refresh so the next transfer creates a new term.
                    pSelectedItem = Nothing
                Else
                    AddFactorToList(lExcTerm)
                End If
                ResetExcTerm()
                EnableExcTerm(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same update-or-create flow as cmdTransfer_Click, for a characteristic restriction.
    ''' </summary>
    Private Sub cmdTransferCellRest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTransferCellRest.Click
        If Not TypeOf sender Is Button Then Return
        Dim lCharRestriction As BExCharacteristicRestriction = Nothing
        Dim lSuccess As Boolean = False

        If Not pSelectedItem Is Nothing Then
            lCharRestriction = pSelectedItem.Tag
            lSuccess = UpdateFactorChangesCellRest(lCharRestriction)
        Else
            lSuccess = CreateFactorCellRest(lCharRestriction)
        End If

        If lSuccess Then
            If Not lCharRestriction Is Nothing Then
                If Not pSelectedItem Is Nothing Then
                    pSelectedItem.Tag = lCharRestriction
                    UpdateSelectedItemInListCellRest()
                    pSelectedItem = Nothing
                Else
                    AddFactorToListCellRest(lCharRestriction)
                End If
                ResetCharRestriction()
                EnableCharRestriction(False)
            End If
        End If

        ' After a successful transfer the characteristic leaves the choice list again, undoing the
        ' ADD of an edit, so it cannot be picked for another restriction.
        If lSuccess Then
            UpdateComboCharacteristic(lCharRestriction.Iobjnm, Action.DEL)
        End If

    End Sub

    ''' <summary>
    ''' In Change and Create modes, copies the description, active flag and after-list-calculation
    ''' flag onto the exception, then calls UpdateToServer and FrontendUpdate; terms, restrictions,
    ''' definitions and the area flag were already written to the exception while editing.
    ''' </summary>
    Private Sub cmdOkay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOkay.Click

        If Not pExceptionDisplayMode = BExExceptionDisplayMode.Display Then

            Me.Cursor = Cursors.WaitCursor

            pException.Text = tbxName.Text

            If cbxStatus.Checked Then
                pException.Active = True
            Else
                pException.Active = False
            End If

            If cbxExcAftListCalc.Checked Then
                pException.ExceptionAfterListCalc = True
            Else
                pException.ExceptionAfterListCalc = False
            End If

            pException.UpdateToServer()

            pDataProvider.Application.FrontendUpdate(False, False, Nothing)
        End If

        ' Setting DialogResult closes a modally shown dialog and tells the Closing handler the
        ' edit was confirmed.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click

        If pExceptionDisplayMode = BExExceptionDisplayMode.Create Then
            pDataProvider.Request.Exceptions.Remove(pException)
        End If
    End Sub

    ''' <summary>
    ''' Opens the selector for the characteristic chosen in the cell-restriction editor and puts the
    ''' external key of the first selected value into the value box; without a chosen characteristic
    ''' it does nothing.
    ''' </summary>
    Private Sub picValueHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picValueHelp.Click

        If CType(cmbChararacteristic.SelectedItem, System.Data.DataRowView) Is Nothing Then Return

        BExApplication.SendProcessDialogStartEvent("SELECTOR")

        Me.Cursor = Cursors.WaitCursor
        Dim lCubeName As String
        Dim lDPName As String
        Dim lSelContext As ISelContext
        Dim lSelectorDialog As BExSelectorDialog.SelUIDialog
        Dim lSelectedChar As BExDimension = pDataProvider.Request.Dimensions.Item(CStr(CType(cmbChararacteristic.SelectedItem, System.Data.DataRowView)(0)))
        Dim lDate As String
        Dim lSELDate As DateTime
        Dim lDateFormat As Globalization.DateTimeFormatInfo

        ' The thread culture is the original culture while the selector is prepared and shown, and
        ' is set to SpecialCultureInfo in Finally; CDate below therefore reads SRDate in the
        ' original culture.
        Threading.Thread.CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
        If Not lSelectedChar.IsStructure Then
            Try
                lCubeName = pDataProvider.InfoCube
                lDPName = pDataProvider.Name
                lSelectorDialog = New BExSelectorDialog.SelUIDialog
                ' A hierarchy context is built only when the characteristic names a hierarchy and
                ' hierarchy values are switched on globally or the hierarchy is active on the
                ' characteristic.
                If (lSelectedChar.HierarchyName <> "") AndAlso (BExUtil.isActiveANA_SHOW_VALUES_HIER OrElse lSelectedChar.HierarchyActive) Then
                    ' Additional Info For Selector!

                    'Get date of hierarchy selected for characteristic
                    If lSelectedChar.HierarchyDate = "00000000" Or lSelectedChar.HierarchyDate = "" Then
                        'get date selected for structure
                        If lSelectedChar.Request.State.SRDate <> "" Then
                            lDate = Format(CDate(lSelectedChar.Request.State.SRDate), "yyyyMMdd")
                        Else
                            'get current date
                            lDate = Format(System.DateTime.Today, "yyyyMMdd")
                        End If
                    Else ' get hierarchy date
                        lDate = lSelectedChar.HierarchyDate
                    End If

                    ' With ShortDatePattern set to "yyyyMMdd", the standard "d" format in
                    ' ParseExact reads the eight-digit date string; a string that does not fit
                    ' falls back to today's date.
                    lDateFormat = New System.Globalization.DateTimeFormatInfo
                    lDateFormat.ShortDatePattern = "yyyyMMdd"
                    Try
                        lSELDate = DateTime.ParseExact(lDate, "d", lDateFormat)
                    Catch lFormatEx As FormatException
                        System.Diagnostics.Trace.WriteLine("BEXHelpWIndows.SelectFIlter: FormatEXception (" & lDate & ")")
                        lDate = Format(System.DateTime.Today, "yyyyMMdd")
                        lSELDate = DateTime.ParseExact(lDate, "d", lDateFormat)
                    End Try

                    lSelContext = SELContextFactory.GetDefaultContext(SELTCaller.BookMarkManager, lSelectedChar.InfoObject, lCubeName, lSelectedChar.HierarchyName, lSelectedChar.HierarchyVersion, lSELDate, "", lSelectedChar.HierarchySID)
                Else
                    lSelContext = SELContextFactory.GetDefaultContext(SELTCaller.BookMarkManager, lSelectedChar.InfoObject, lCubeName)
                End If
                ' The selector allows several ranges but only one hierarchy and one value, with no
                ' exclude option.
                lSelContext.SelectionObject.RangeMultiplicity = SELTMultiplicity.Multiple
                lSelContext.SelectionObject.HierMultiplicity = SELTMultiplicity.Single
                lSelContext.SelectionObject.ValueMultiplicity = SELTMultiplicity.Single
                lSelContext.SelectionObject.IsHierarchyActive = True
                lSelContext.SelectionObject.AllowExcludeOption = False
                lSelContext.SelectorType = SELTSelectorType.ValueSelection
                lSelContext.DisplayFormat = ConvertToSELTPresentation(lSelectedChar.Presentation)
                lSelContext.SelectionObject.SessionHandle = pDataProvider.Application.DataProviders.Item(lDPName).Request.Handle

                ' Maps the characteristic's member access mode to the selector's read mode; any
                ' mode not listed gets AllAttributes, the same as Optimized.
                Select Case lSelectedChar.MemberAccessMode
                    Case BExDimension.BExMemberAccessMode.LowestLeaves
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.AttributesNoHiers
                    Case BExDimension.BExMemberAccessMode.NavigationAttributes
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.NavAttr
                    Case BExDimension.BExMemberAccessMode.SelectedLevel
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.LevelNonStrict
                    Case BExDimension.BExMemberAccessMode.HighestLevel
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.OneLevel
                    Case BExDimension.BExMemberAccessMode.All
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.DirectAttributes
                    Case BExDimension.BExMemberAccessMode.Optimized
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.AllAttributes
                    Case BExDimension.BExMemberAccessMode.Default
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.Default
                    Case Else
                        lSelContext.SelectionObject.ReadMode = SELTReadMode.AllAttributes
                End Select
                BExSelectorDialog.SelUIDialog.IsNonExisitngMasterDataValuesSupported = BExUtil.isActiveANA_NON_EXIST_MDVAL
                lSelectorDialog.SelectorContext = lSelContext
                ' The selector is shown only when value help is allowed or the hierarchy is
                ' active, and only the first selection is used, through ValueLowExtNC.
                If lSelectorDialog.SelectorContext.SelectionObject.AllowValueHelp Or lSelectedChar.HierarchyActive Then
                    If lSelectorDialog.ShowSelector Then
                        For Each selVal As ISelFullSelectedValue In lSelectorDialog.Selections
                            tbxValueCellRest.Text = selVal.ValueLowExtNC
                            Exit For
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Any failure is rethrown wrapped with the message "CriticalProgramError"; Finally
                ' still restores the thread culture.
                Throw New Exception("CriticalProgramError", ex)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
            End Try
        End If

        BExApplication.SendProcessDialogEndEvent()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Maps the characteristic's display form to the selector's; any value not listed becomes
    ''' SELTPresentation.Default.
    ''' </summary>
    Private Function ConvertToSELTPresentation(ByVal iDimensionPresentation As BExDimension.BExDimensionPresentation) As SELTPresentation
        Select Case iDimensionPresentation
            Case BExDimension.BExDimensionPresentation.TechnicalName
                Return SELTPresentation.TechnicalName
            Case BExDimension.BExDimensionPresentation.Text
                Return SELTPresentation.Text
            Case BExDimension.BExDimensionPresentation.KeyPlusText
                Return SELTPresentation.KeyText
            Case BExDimension.BExDimensionPresentation.TextPlusKey
                Return SELTPresentation.TextKey
            Case Else 'Everything from the default code
                Return SELTPresentation.Default
        End Select
    End Function


    ''' <summary>
    ''' Click handler for every context-menu item of both lists. New clears pSelectedItem so the
    ''' transfer creates, Edit loads the carried object into the editor, and Delete removes it from
    ''' the exception and the list at once, without a transfer. After New, transfer stays disabled
    ''' while the request has a first structure, until a combo selection enables it.
    ''' </summary>
    Private Sub HandleClick(ByVal sender As Object, ByVal e As EventArgs)

        Try

            Me.Cursor = Cursors.WaitCursor

            If TypeOf (sender) Is ExcTermMenuItem Then
                Dim pMenuItem As ExcTermMenuItem
                pMenuItem = CType(sender, ExcTermMenuItem)

                Select Case pMenuItem.pCommand
                    Case ExcTermMenuItem.BExCommand.AddNew
                        pSelectedItem = Nothing
                        EnableExcTerm(True)
                        ResetExcTerm()
                        cmbAlertLevel.Focus()
                        pUpdateFactors = True
                        If pDataProvider.Request.Dimensions.Structure1 IsNot Nothing Then
                            cmdTransfer.Enabled = False
                        End If

                    Case ExcTermMenuItem.BExCommand.Edit
                        EnableExcTerm(True)
                        SetExcTerm(pMenuItem.pExcTerm)
                        cmbAlertLevel.Focus()
                        pUpdateFactors = True

                    Case ExcTermMenuItem.BExCommand.Delete
                        pException.Terms.DeleteExceptionTerm(pMenuItem.pExcTerm)
                        ' DeleteFactorFromList removes pSelectedItem, which the popup set to the
                        ' same row whose term this menu item carries.
                        DeleteFactorFromList()
                End Select
            ElseIf TypeOf (sender) Is CharRestrictionMenuItem Then
                Dim pMenuItemCharRestriction As CharRestrictionMenuItem
                pMenuItemCharRestriction = CType(sender, CharRestrictionMenuItem)

                Select Case pMenuItemCharRestriction.pCommand
                    Case CharRestrictionMenuItem.BExCommand.AddNew
                        pSelectedItem = Nothing
                        EnableCharRestriction(True)
                        ResetCharRestriction()
                        cmbChararacteristic.Focus()
                        pUpdateFactors = True
                        If pDataProvider.Request.Dimensions.Structure1 IsNot Nothing Then
                            cmdTransferCellRest.Enabled = False
                        End If

                    Case CharRestrictionMenuItem.BExCommand.Edit
                        ' The edited restriction's characteristic goes back into the combo first
                        ' so SetCharRestriction can select it; a successful transfer takes it out
                        ' again.
                        UpdateComboCharacteristic(pMenuItemCharRestriction.pCharRestriction.Iobjnm, Action.ADD)
                        EnableCharRestriction(True)
                        SetCharRestriction(pMenuItemCharRestriction.pCharRestriction)
                        cmbChararacteristic.Focus()
                        pUpdateFactors = True

                    Case CharRestrictionMenuItem.BExCommand.Delete
                        pException.Restrictions.DeleteCharRestriction(pMenuItemCharRestriction.pCharRestriction)
                        DeleteFactorFromListCellRest()
                        ' The deleted restriction's characteristic is offered again for a new
                        ' restriction.
                        UpdateComboCharacteristic(pMenuItemCharRestriction.pCharRestriction.Iobjnm, Action.ADD)

                End Select
            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the menu each time it opens: New always, Edit and Delete enabled only when the list
    ''' has a selected row and then carrying that row's term; pSelectedItem becomes that row or
    ''' Nothing. In Display mode no items are built.
    ''' </summary>
    Private Sub ctmException_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmException.Popup
        If Not TypeOf (sender) Is ContextMenu Then
            Return
        End If

        If pExceptionDisplayMode = BExExceptionDisplayMode.Display Then
            Return
        End If

        ' SourceControl is the list view the menu was opened on.
        Dim lListView As ListView = CType(ctmException.SourceControl, ListView)

        Dim lExcTerm As BExExceptionTerm = Nothing
        Dim lMenuitem As MenuItem = Nothing
        Dim lSelectedItem As ListViewItem = Nothing

        ctmException.MenuItems.Clear()
        pListOfMenuItems.Clear()
        If lListView.SelectedItems.Count > 0 Then
            lSelectedItem = lListView.SelectedItems(0)
        End If

        pSelectedItem = Nothing

        ' ADD
        lMenuitem = New ExcTermMenuItem(lExcTerm, ExcTermMenuItem.BExCommand.AddNew, BExAddInTexts.[New])
        pListOfMenuItems.Add(lMenuitem)

        ctmException.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick


        ' Edit
        If Not lSelectedItem Is Nothing Then
            pSelectedItem = lSelectedItem
            lExcTerm = CType(lSelectedItem.Tag, BExExceptionTerm)
            lMenuitem = New ExcTermMenuItem(lExcTerm, ExcTermMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
        Else
            lMenuitem = New ExcTermMenuItem(ExcTermMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
            lMenuitem.Enabled = False
        End If

        pListOfMenuItems.Add(lMenuitem)

        ctmException.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick

        ' Delete
        If Not lSelectedItem Is Nothing Then
            pSelectedItem = lSelectedItem
            lExcTerm = CType(lSelectedItem.Tag, BExExceptionTerm)
            lMenuitem = New ExcTermMenuItem(lExcTerm, ExcTermMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
        Else
            lMenuitem = New ExcTermMenuItem(ExcTermMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
            lMenuitem.Enabled = False
        End If

        pListOfMenuItems.Add(lMenuitem)

        ctmException.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick
    End Sub

    ''' <summary>
    ''' Same menu building as ctmException_Popup for the cell-restriction list; both popups share
    ''' pListOfMenuItems and pSelectedItem.
    ''' </summary>
    Private Sub ctmExceptionCellRest_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmExceptionCellRest.Popup
        If Not TypeOf (sender) Is ContextMenu Then
            Return
        End If

        If pExceptionDisplayMode = BExExceptionDisplayMode.Display Then
            Return
        End If

        Dim lListView As ListView = CType(ctmExceptionCellRest.SourceControl, ListView)

        Dim lCharRestriction As BExCharacteristicRestriction = Nothing
        Dim lMenuitem As MenuItem = Nothing
        Dim lSelectedItem As ListViewItem = Nothing

        ctmExceptionCellRest.MenuItems.Clear()
        pListOfMenuItems.Clear()
        If lListView.SelectedItems.Count > 0 Then
            lSelectedItem = lListView.SelectedItems(0)
        End If

        pSelectedItem = Nothing

        ' ADD
        lMenuitem = New CharRestrictionMenuItem(lCharRestriction, CharRestrictionMenuItem.BExCommand.AddNew, BExAddInTexts.[New])
        pListOfMenuItems.Add(lMenuitem)

        ctmExceptionCellRest.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick


        ' Edit
        If Not lSelectedItem Is Nothing Then
            pSelectedItem = lSelectedItem
            lCharRestriction = CType(lSelectedItem.Tag, BExCharacteristicRestriction)
            lMenuitem = New CharRestrictionMenuItem(lCharRestriction, CharRestrictionMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
        Else
            lMenuitem = New CharRestrictionMenuItem(CharRestrictionMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
            lMenuitem.Enabled = False
        End If

        pListOfMenuItems.Add(lMenuitem)

        ctmExceptionCellRest.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick

        ' Delete
        If Not lSelectedItem Is Nothing Then
            pSelectedItem = lSelectedItem
            lCharRestriction = CType(lSelectedItem.Tag, BExCharacteristicRestriction)
            lMenuitem = New CharRestrictionMenuItem(lCharRestriction, CharRestrictionMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
        Else
            lMenuitem = New CharRestrictionMenuItem(CharRestrictionMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
            lMenuitem.Enabled = False
        End If

        pListOfMenuItems.Add(lMenuitem)

        ctmExceptionCellRest.MenuItems.Add(lMenuitem)
        AddHandler lMenuitem.Click, AddressOf HandleClick
    End Sub

    ''' <summary>
    ''' Turns the two-digit codes built in PopulateAlertLevels into texts; any other code returns
    ''' Nothing, which leaves that combo row without a display text.
    ''' </summary>
    Private Function ConvertBExFactorAlertLevel(ByVal iAlertLevel As String) As String
        Select Case iAlertLevel
            Case "01" : Return BExAddInTexts.ExceptionGood1
            Case "02" : Return BExAddInTexts.ExceptionGood2
            Case "03" : Return BExAddInTexts.ExceptionGood3
            Case "04" : Return BExAddInTexts.ExceptionCritical4
            Case "05" : Return BExAddInTexts.ExceptionCritical5
            Case "06" : Return BExAddInTexts.ExceptionCritical6
            Case "07" : Return BExAddInTexts.ExceptionBad7
            Case "08" : Return BExAddInTexts.ExceptionBad8
            Case "09" : Return BExAddInTexts.ExceptionBad9
        End Select
        Return Nothing
    End Function

End Class
