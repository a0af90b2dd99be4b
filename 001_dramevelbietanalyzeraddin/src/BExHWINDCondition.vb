Option Strict On
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports System.ComponentModel

Public Class BExHWINDCondition
    Inherits Form

#Region "Declarations"
    ''' <summary>
    ''' Display makes the dialog read-only and skips all saving on OK. Create means the condition is
    ''' new, so it is removed again from the request unless the dialog ends with OK.
    ''' </summary>
    Enum BExConditionDisplayMode As Integer
        Display
        Change
        Create
    End Enum
    Private pDataProvider As BExDataProvider
    Private pCondition As BExCondition
    Private pCurrentTranslationName As String
    Private pDragStart As Boolean
    ''' <summary>
    ''' Holds the menu items built by the latest popup of the factor list's context menu; it is
    ''' cleared and refilled on each popup.
    ''' </summary>
    Private pListOfMenuItems As New ArrayList
    Private pNoNewThread As Boolean
    ''' <summary>
    ''' Set once any factor with a second member is shown, and never reset, so DetermineColumns
    ''' keeps the second structure column from then on.
    ''' </summary>
    Private pMember2Exists As Boolean
    ''' <summary>
    ''' Set once any Group or Range factor with a high value is shown, and never reset, so
    ''' DetermineColumns keeps separate Low and High columns from then on.
    ''' </summary>
    Private pHighValueExists As Boolean
    ''' <summary>
    ''' The factor row that Edit or Delete acts on. Nothing means the transfer button creates a new
    ''' factor instead of updating an existing one.
    ''' </summary>
    Private pSelectedItem As ListViewItem
    Private pUpdateFactors As Boolean
    Private pConditionDisplayMode As BExConditionDisplayMode
    ''' <summary>
    ''' True only while Initialize runs. Handlers that fire because code sets Checked, selections or
    ''' data sources check it and then leave the condition untouched.
    ''' </summary>
    Private pInitializeActive As Boolean

#End Region
#Region "Constructors & Destructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Runs the designer constructor first so every control exists, then stores the context, which
    ''' Initialize reads throughout.
    ''' </summary>
    Friend Sub New(ByVal iDataProvider As BExDataProvider, _
                   ByVal iCondition As BExCondition, _
                   ByVal iDisplayMode As BExConditionDisplayMode, _
                   Optional ByVal iNoNewThread As Boolean = False)

        Me.New()

        'Weiterleitung an Mutterklasse
        pDataProvider = iDataProvider
        pCondition = iCondition
        pNoNewThread = iNoNewThread
        pConditionDisplayMode = iDisplayMode
        Initialize()

    End Sub

#End Region
#Region "Initialization"

    ''' <summary>
    ''' The order matters: SetControls configures the lists and fills the combos and characteristic
    ''' items, SetGeneral then adds the existing factors to the configured list, and
    ''' SetCharacteristicSelections can only check characteristic items after
    ''' PopulateCharacteristics has created them.
    ''' </summary>
    Private Sub Initialize()

        pInitializeActive = True

        SetTexts(False)
        SetControls()
        SetGeneral()
        SetCharacteristicSelections()
        SetToolTips()
        SetAccessibilityNames(False)

        tbctrlConditionProperties.Select()

        ' Help is wired to the conditions documentation only while a connection exists, because
        ' the URL comes from the communication services.
        If Communication.CommunicationFactory.Connected Then
            hlpCondition.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.Conditions, "", Nothing)
            hlpCondition.SetHelpNavigator(Me, HelpNavigator.Index)
        End If

        ' Handlers attached in SetControls are live from here on. The selection and the update
        ' flag are cleared last, so nothing done during setup counts as an edit in progress.
        pInitializeActive = False

        pSelectedItem = Nothing
        pUpdateFactors = False
    End Sub

    ''' <summary>
    ''' With iSetHighValue the two value labels read Low and High, for the Group and Range
    ''' operators; otherwise both read Value, although the second one is then hidden.
    ''' </summary>
    Private Sub SetTexts(ByVal iSetHighValue As Boolean)
        Text = BExAddInTexts.Condition

        cbxStatus.Text = BExAddInTexts.ConditionIsActive
        tbpGeneral.Text = BExAddInTexts.General
        tbpCharacteristic.Text = BExAddInTexts.CharacteristicAssignment
        lblConditionDescription.Text = BExAddInTexts.Description
        lblOperator.Text = BExAddInTexts.Operator
        If iSetHighValue Then
            lblValue1.Text = BExAddInTexts.LowValue
            lblValue2.Text = BExAddInTexts.HighValue
        Else
            lblValue1.Text = BExAddInTexts.Value
            lblValue2.Text = BExAddInTexts.Value
        End If
        gbxCharAssignment.Text = BExAddInTexts.DetermineCharacteristicAssignment
        rbAssignmentIndependent.Text = BExAddInTexts.AllCharacteristicsInTheDrilldownIndependently
        rbAssignmentRows.Text = BExAddInTexts.MostDetailedCharacteristicsAlongTheRows
        rbAssignmentColumns.Text = BExAddInTexts.MostDetailedCharacteristicsAlongTheColumns
        rbAssignmentCombination.Text = BExAddInTexts.IndividualCharsAndCharsCombinations

        cmdOkay.Text = BExAddInTexts.Ok
        cmdCancel.Text = BExAddInTexts.Cancel
    End Sub

    Private Sub SetToolTips()
        ttpCondition.SetToolTip(tbpGeneral, BExAddInTexts.ConditionSelections)
        ttpCondition.SetToolTip(tbpCharacteristic, BExAddInTexts.CharacteristicAssignment)
        ttpCondition.SetToolTip(cbxStatus, BExAddInTexts.IsThisConditionActive)
    End Sub

    ''' <summary>
    ''' The structure combos take their accessible names from their labels, so this must run after
    ''' SetControls has set those label texts.
    ''' </summary>
    Private Sub SetAccessibilityNames(ByVal iSetHighValue As Boolean)
        cbxStatus.AccessibleName = BExAddInTexts.CheckToActivateThisCondition
        tbxName.AccessibleName = BExAddInTexts.Description
        cmbStructure1.AccessibleName = lblStructure1.Text
        cmbStructure2.AccessibleName = lblStructure2.Text
        cmbOperator.AccessibleName = BExAddInTexts.Operator
        If iSetHighValue Then
            tbxValue1.AccessibleName = BExAddInTexts.LowValue
            tbxValue2.AccessibleName = BExAddInTexts.HighValue
        Else
            tbxValue1.AccessibleName = BExAddInTexts.Value
            tbxValue2.AccessibleName = BExAddInTexts.Value
        End If
    End Sub

    Private Sub SetControls()
        lstviewConditionParameters.Clear()
        lstviewConditionParameters.View = View.Details
        lstviewConditionParameters.LabelEdit = False
        lstviewConditionParameters.AllowColumnReorder = False
        lstviewConditionParameters.CheckBoxes = False
        lstviewConditionParameters.FullRowSelect = True
        lstviewConditionParameters.GridLines = False
        lstviewConditionParameters.Sorting = SortOrder.None
        lstviewConditionParameters.LabelWrap = False
        lstviewConditionParameters.MultiSelect = False

        ' A structure combo is shown only when the request state names that structure. For
        ' example, a state with Structure1ObjName set and Structure2ObjName empty shows only the
        ' first combo, and factors are then built with no second member.
        If Not pDataProvider.Request.State.Structure1ObjName Is Nothing And _
               pDataProvider.Request.State.Structure1ObjName <> "" Then
            lblStructure1.Text = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Text
            If pDataProvider.Request.State.Structure1ObjName <> "" Then PopulateStructure1Members()
        Else
            lblStructure1.Visible = False
            cmbStructure1.Visible = False
        End If
        If Not pDataProvider.Request.State.Structure2ObjName Is Nothing And _
               pDataProvider.Request.State.Structure2ObjName <> "" Then
            lblStructure2.Text = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Text
            If pDataProvider.Request.State.Structure2ObjName <> "" Then PopulateStructure2Members()
        Else
            lblStructure2.Visible = False
            cmbStructure2.Visible = False
        End If

        ' Operators are bound before values are cleared, and the second value box starts hidden
        ' because no operator is chosen yet.
        PopulateOperators()

        tbxValue1.Clear()
        tbxValue2.Clear()
        lblValue2.Visible = False
        tbxValue2.Visible = False

        ' The factor inputs stay disabled until New or Edit is picked from the context menu.
        EnableFactor(False)
        rbAssignmentIndependent.Select()

        lstviewCharacteristics.Clear()
        lstviewCharacteristics.View = View.List
        lstviewCharacteristics.LabelEdit = False
        lstviewCharacteristics.AllowColumnReorder = False
        lstviewCharacteristics.CheckBoxes = True
        lstviewCharacteristics.FullRowSelect = True
        lstviewCharacteristics.GridLines = False
        lstviewCharacteristics.Sorting = SortOrder.None
        lstviewCharacteristics.LabelWrap = False
        lstviewCharacteristics.MultiSelect = True

        ' The characteristic list is filled and then disabled; HandleAssignmentChange enables it
        ' only while the combination option is checked.
        PopulateCharacteristics()
        lstviewCharacteristics.Enabled = False

        ' Handlers are attached after rbAssignmentIndependent.Select above, so that default
        ' selection does not reach HandleAssignmentChange.
        For Each lRadioButton As RadioButton In gbxCharAssignment.Controls
            If TypeOf lRadioButton Is RadioButton Then
                AddHandler lRadioButton.CheckedChanged, AddressOf HandleAssignmentChange
            End If
        Next

        ' Display mode locks every input that could change the condition. The factor inputs are
        ' already off through EnableFactor, and the context menu checks the mode itself.
        If pConditionDisplayMode = BExConditionDisplayMode.Display Then
            tbxName.Enabled = False
            cmdTransfer.Enabled = False
            cbxStatus.Enabled = False
            cmdOkay.Enabled = False
            gbxCharAssignment.Enabled = False
            lstviewCharacteristics.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' In Create mode the form starts with a default name and an inactive state. Otherwise the
    ''' name, the state and every existing factor are loaded, and columns are rebuilt after the
    ''' factors because AddFactorToList sets the flags DetermineColumns reads.
    ''' </summary>
    Private Sub SetGeneral()
        If pConditionDisplayMode = BExConditionDisplayMode.Create Then
            tbxName.Text = BExAddInTexts.NewCondition
            cbxStatus.Checked = False
            DetermineColumns()
        Else
            tbxName.Text = pCondition.Text
            If pCondition.Active = BExCondition.BExConditionState.Active Then
                cbxStatus.Checked = True
            Else
                cbxStatus.Checked = False
            End If

            For Each lFactor As BExFactor In pCondition.Factors
                AddFactorToList(lFactor)
            Next lFactor
            DetermineColumns()
            tbpGeneral.Select()
        End If
    End Sub

    ''' <summary>
    ''' Maps the condition's characteristics onto the radio buttons, with the rows and columns
    ''' options always disabled here. When a characteristic is Assigned, the combination option is
    ''' checked and each list item whose dimension has the same InfoObject is ticked. With no
    ''' characteristics, no radio button is changed, so the default from SetControls stays.
    ''' </summary>
    Private Sub SetCharacteristicSelections()
        rbAssignmentRows.Enabled = False
        rbAssignmentColumns.Enabled = False
        If pConditionDisplayMode = BExConditionDisplayMode.Create Then
            rbAssignmentIndependent.Checked = True
        Else
            Dim lConditionCharacteristics As BExConditionCharacteristics
            lConditionCharacteristics = pCondition.Characteristics
            If pCondition.Characteristics.Count > 0 Then
                For Each lConditionCharacteristic As BExConditionCharacteristic In pCondition.Characteristics
                    Select Case lConditionCharacteristic.InfoObject
                        Case BExConditionCharacteristic.BExConditionInfoObject.Independent
                            rbAssignmentIndependent.Checked = True
                        Case BExConditionCharacteristic.BExConditionInfoObject.MostDetailedRows
                            rbAssignmentRows.Checked = True
                        Case BExConditionCharacteristic.BExConditionInfoObject.MostDetailedColumns
                            rbAssignmentColumns.Checked = True
                        Case BExConditionCharacteristic.BExConditionInfoObject.Assigned
                            rbAssignmentCombination.Checked = True
                            Dim lDimension As BExDimension
                            For Each lListViewItem As ListViewItem In lstviewCharacteristics.Items
                                lDimension = CType(lListViewItem.Tag, BExDimension)
                                If lConditionCharacteristic.Dimension.InfoObject = lDimension.InfoObject Then
                                    lListViewItem.Checked = True
                                End If
                            Next lListViewItem
                    End Select
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the first structure's members to cmbStructure1 through a two-column table, so
    ''' SelectedValue returns a member's ElementUID. CreateFactor and UpdateFactorChanges use that
    ''' value to look the member up again, and SetFactor sets it to select a member.
    ''' </summary>
    Private Sub PopulateStructure1Members()
        Dim lDtbTuples As DataTable
        Dim lDtrCurrent As DataRow

        lDtbTuples = New DataTable

        lDtbTuples.Columns.Add("MemberID").DataType = GetType(String)
        lDtbTuples.Columns.Add("Text").DataType = GetType(String)

        For Each lMember As BExMember In pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Members
            lDtrCurrent = lDtbTuples.NewRow
            lDtrCurrent("MemberID") = lMember.ElementUID
            lDtrCurrent("Text") = lMember.Text
            lDtbTuples.Rows.Add(lDtrCurrent)
        Next lMember

        cmbStructure1.DataSource = lDtbTuples
        cmbStructure1.ValueMember = "MemberID"
        cmbStructure1.DisplayMember = "Text"

    End Sub

    ''' <summary>
    ''' Same as PopulateStructure1Members, but for the second structure and cmbStructure2.
    ''' </summary>
    Private Sub PopulateStructure2Members()
        Dim lDtbTuples As DataTable
        Dim lDtrCurrent As DataRow

        lDtbTuples = New DataTable

        lDtbTuples.Columns.Add("MemberID").DataType = GetType(String)
        lDtbTuples.Columns.Add("Text").DataType = GetType(String)

        For Each lMember As BExMember In pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Members
            lDtrCurrent = lDtbTuples.NewRow
            lDtrCurrent("MemberID") = lMember.ElementUID
            lDtrCurrent("Text") = lMember.Text
            lDtbTuples.Rows.Add(lDtrCurrent)
        Next lMember

        cmbStructure2.DataSource = lDtbTuples
        cmbStructure2.ValueMember = "MemberID"
        cmbStructure2.DisplayMember = "Text"

    End Sub

    ''' <summary>
    ''' Lists every dimension that is not a structure and keeps the dimension in Tag. The
    ''' characteristic selection code matches items to condition characteristics by that dimension's
    ''' InfoObject.
    ''' </summary>
    Private Sub PopulateCharacteristics()
        Dim lListViewItem As ListViewItem
        For Each lDimension As BExDimension In pDataProvider.Request.Dimensions
            If Not lDimension.IsStructure Then
                lListViewItem = New ListViewItem(lDimension.Text)
                lListViewItem.Tag = lDimension
                lListViewItem.Checked = False
                lstviewCharacteristics.Items.Add(lListViewItem)
            End If
        Next lDimension
    End Sub

    ''' <summary>
    ''' Adds one row per BExFactorOperator value with its display text, so cmbOperator.SelectedValue
    ''' can be cast straight back to the enum.
    ''' </summary>
    Private Sub PopulateOperators()
        Dim lDtbTuples As DataTable
        Dim lDtrCurrent As DataRow
        lDtbTuples = New DataTable

        lDtbTuples.Columns.Add("Operator").DataType = GetType(BExFactor.BExFactorOperator)
        lDtbTuples.Columns.Add("Text").DataType = GetType(String)

        For Each lOperator As BExFactor.BExFactorOperator In [Enum].GetValues(GetType(BExFactor.BExFactorOperator))
            lDtrCurrent = lDtbTuples.NewRow
            lDtrCurrent("Operator") = lOperator
            lDtrCurrent("Text") = BExAddInTexts.OperatorText(lOperator)
            lDtbTuples.Rows.Add(lDtrCurrent)
        Next lOperator

        cmbOperator.DataSource = lDtbTuples
        cmbOperator.ValueMember = "Operator"
        cmbOperator.DisplayMember = "Text"
    End Sub

    Private Sub EnableFactor(ByVal iEnable As Boolean)
        cmbStructure1.Enabled = iEnable
        cmbStructure2.Enabled = iEnable
        cmbOperator.Enabled = iEnable
        tbxValue1.Enabled = iEnable
        tbxValue2.Enabled = iEnable
        cmdTransfer.Enabled = iEnable
    End Sub

    ''' <summary>
    ''' Builds one row for a factor: first member text, then second member text if any, then
    ''' operator text, then the low value and, for Group or Range with a non-empty high value, the
    ''' high value. Member texts come from the data provider's current members, found by ElementUID.
    ''' Values are shown with the precision from FactorDecimals. A NullReferenceException is only
    ''' traced, so the factor is skipped; any other exception is rethrown as a new Exception with
    ''' the message CriticalProgramError.
    ''' </summary>
    Private Sub AddFactorToList(ByRef iFactor As BExFactor)
        Try
            Dim lMember1, lMember2 As BExMember

            lMember1 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Members(iFactor.Member1.ElementUID)
            Dim lListViewItem As New ListViewItem(lMember1.Text)

            If Not iFactor.Member2 Is Nothing Then
                lMember2 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Members(iFactor.Member2.ElementUID)
                lListViewItem.SubItems.Add(lMember2.Text)
                pMember2Exists = True
            End If

            lListViewItem.SubItems.Add(BExAddInTexts.OperatorText(iFactor.Operator))
            Dim lNumOfDecimals As Integer = FactorDecimals(iFactor)
            Dim lDecimalValue As String = ""
            DoubleStringToDoubleExternal(iFactor.Low, lNumOfDecimals, lDecimalValue)
            lListViewItem.SubItems.Add(lDecimalValue)
            If iFactor.Operator = BExFactor.BExFactorOperator.Group Or iFactor.Operator = BExFactor.BExFactorOperator.Range Then
                If iFactor.High <> "" Then
                    DoubleStringToDoubleExternal(iFactor.High, lNumOfDecimals, lDecimalValue)
                    lListViewItem.SubItems.Add(lDecimalValue)
                    pHighValueExists = True
                End If
            End If
            lListViewItem.Tag = iFactor

            lstviewConditionParameters.Items.Add(lListViewItem)
            ' Columns are rebuilt after each add, because this factor may have just set one of the
            ' column flags.
            DetermineColumns()
            lstviewConditionParameters.Select()
            lstviewConditionParameters.Items(lListViewItem.Index).Selected = True
            lstviewConditionParameters.Items(lListViewItem.Index).Focused = True

        Catch lNre As NullReferenceException
            BExExcelTraceListener.WriteExceptionToTrace(lNre)

        Catch lExc As Exception
            Throw New Exception("CriticalProgramError")
        End Try
    End Sub

    ''' <summary>
    ''' Removes pSelectedItem and selects a neighbour. If the removed row was the last one, the row
    ''' before it is selected; otherwise the row that moves into its place is. Example: with rows 0
    ''' to 2, removing row 2 selects row 1, and removing row 0 selects the new row 0. With a single
    ''' row the index becomes -1, but the list is then empty and nothing is selected.
    ''' </summary>
    Private Sub DeleteFactorFromList()
        Dim lIndex As Integer

        If pSelectedItem.Index >= lstviewConditionParameters.Items.Count - 1 Then
            lIndex = pSelectedItem.Index - 1
        Else
            lIndex = pSelectedItem.Index
        End If

        lstviewConditionParameters.Items.Remove(pSelectedItem)
        If lstviewConditionParameters.Items.Count > 0 Then
            lstviewConditionParameters.Items(lIndex).Selected = True
            lstviewConditionParameters.Items(lIndex).Focused = True
        End If

        pSelectedItem = Nothing

    End Sub

      ''' <summary>
      ''' Writes the input fields into an existing factor. The member and operator are assigned
      ''' before the numbers are checked, so a False result still leaves those assignments on the
      ''' factor. When both values are invalid, only one message box is shown.
      ''' </summary>
      Private Function UpdateFactorChanges(ByRef iFactor As BExFactor) As Boolean
        Dim lResult As Boolean = True
        iFactor.Member1 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Members(CStr(cmbStructure1.SelectedValue))
        ' The second member is taken only when that combo is visible and has a value; otherwise
        ' the factor keeps its current second member.
        If Not cmbStructure2.SelectedValue Is Nothing And cmbStructure2.Visible Then
            iFactor.Member2 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Members(CStr(cmbStructure2.SelectedValue))
        End If
        iFactor.Operator = CType(cmbOperator.SelectedValue, BExFactor.BExFactorOperator)
        If Not DoubleExternalToDoubleString(tbxValue1.Text, iFactor.Low) Then
            lResult = False
            MsgBox(BExAddInTexts.PleaseEnterAValidNumber, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        End If
        ' The high value is read only for Group and Range, and only when the box is not empty.
        If iFactor.Operator = BExFactor.BExFactorOperator.Group Or iFactor.Operator = BExFactor.BExFactorOperator.Range Then
            If tbxValue2.Text <> "" Then
                If Not DoubleExternalToDoubleString(tbxValue2.Text, iFactor.High) Then
                    If lResult Then
                        lResult = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' Reads the input fields into a new factor created through the condition's factor collection,
    ''' always with sign EQ. rFactor is assigned only when every entered number parses, so on
    ''' failure it stays Nothing, and cmdTransfer_Click relies on that.
    ''' </summary>
    Private Function CreateFactor(Optional ByRef rFactor As BExFactor = Nothing) As Boolean
        Dim lResult As Boolean = True
        Dim lMember1, lMember2 As BExMember
        lMember1 = Nothing
        lMember2 = Nothing
        Dim lOperator As BExFactor.BExFactorOperator
        Dim lFactorSign As BExFactor.BExFactorSign
        Dim lLow As String = ""
        Dim lHigh As String = ""

        ' Without a selected first member, lMember1 stays Nothing and is passed to NewFactor as it
        ' is.
        If Not cmbStructure1.SelectedValue Is Nothing Then
            lMember1 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Members(CStr(cmbStructure1.SelectedValue))
        End If
        If Not cmbStructure2.SelectedValue Is Nothing And cmbStructure2.Visible Then
            lMember2 = pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Members(CStr(cmbStructure2.SelectedValue))
        End If
        lOperator = CType(cmbOperator.SelectedValue, BExFactor.BExFactorOperator)
        lFactorSign = BExFactor.BExFactorSign.EQ
        If Not DoubleExternalToDoubleString(tbxValue1.Text, lLow) Then
            lResult = False
            MsgBox(BExAddInTexts.PleaseEnterAValidNumber, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        End If
        If lOperator = BExFactor.BExFactorOperator.Group Or lOperator = BExFactor.BExFactorOperator.Range Then
            If tbxValue2.Text <> "" Then
                If Not DoubleExternalToDoubleString(tbxValue2.Text, lHigh) Then
                    If lResult Then
                        lResult = False
                        MsgBox(BExAddInTexts.PleaseEnterAValidNumber, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                    End If
                End If
            End If
        End If
        If lResult Then rFactor = pCondition.Factors.NewFactor(lMember1, lMember2, lOperator, lFactorSign, lLow, "", "", lHigh)
        Return lResult
    End Function


    ''' <summary>
    ''' Rebuilds the row for pSelectedItem's factor in the same column layout as AddFactorToList,
    ''' but using the factor's own member objects. It then replaces the old row at the same index,
    ''' keeping its Tag.
    ''' </summary>
    Private Sub UpdateSelectedItemInList()
        Dim lFactor As BExFactor
        Dim lMember1, lMember2 As BExMember

        lFactor = CType(pSelectedItem.Tag, BExFactor)
        lMember1 = lFactor.Member1
        Dim lListViewItem As New ListViewItem(lMember1.Text)
        If Not lFactor.Member2 Is Nothing Then
            lMember2 = lFactor.Member2
            lListViewItem.SubItems.Add(lMember2.Text)
            pMember2Exists = True
        End If

        lListViewItem.SubItems.Add(BExAddInTexts.OperatorText(lFactor.Operator))
        Dim lNumOfDecimals As Integer = FactorDecimals(lFactor)
        Dim lDecimalValue As String = ""
        DoubleStringToDoubleExternal(lFactor.Low, lNumOfDecimals, lDecimalValue)
        lListViewItem.SubItems.Add(lDecimalValue)
        If lFactor.Operator = BExFactor.BExFactorOperator.Group Or lFactor.Operator = BExFactor.BExFactorOperator.Range Then
            If lFactor.High <> "" Then
                DoubleStringToDoubleExternal(lFactor.High, lNumOfDecimals, lDecimalValue)
                lListViewItem.SubItems.Add(lDecimalValue)
                pHighValueExists = True
            End If
        End If
        lListViewItem.Tag = pSelectedItem.Tag

        lstviewConditionParameters.Items(pSelectedItem.Index) = lListViewItem
        DetermineColumns()
        lstviewConditionParameters.Select()
        lstviewConditionParameters.Items(lListViewItem.Index).Selected = True
        lstviewConditionParameters.Items(lListViewItem.Index).Focused = True
    End Sub


    ''' <summary>
    ''' Re-syncs the characteristic checkboxes with the condition: all are cleared, then those
    ''' matching an Assigned characteristic by InfoObject are ticked again. Each change of Checked
    ''' also raises ItemCheck.
    ''' </summary>
    Private Sub UpdateCharacteristicList()
        Dim lDimension As BExDimension
        For Each lListViewItem As ListViewItem In lstviewCharacteristics.Items
            lListViewItem.Checked = False
        Next lListViewItem
        For Each lConditionCharacteristic As BExConditionCharacteristic In pCondition.Characteristics
            If lConditionCharacteristic.InfoObject = BExConditionCharacteristic.BExConditionInfoObject.Assigned Then
                For Each lListViewItem As ListViewItem In lstviewCharacteristics.Items
                    lDimension = CType(lListViewItem.Tag, BExDimension)
                    If lConditionCharacteristic.Dimension.InfoObject = lDimension.InfoObject Then
                        lListViewItem.Checked = True
                    End If
                Next lListViewItem
            End If
        Next lConditionCharacteristic

    End Sub
    ''' <summary>
    ''' Rebuilds the factor list header: first structure, then second structure if any shown factor
    ''' has a second member, then Operator, then either one Value column or Low and High columns.
    ''' Value columns are 136 pixels wide alone and 100 each as a pair.
    ''' </summary>
    Private Sub DetermineColumns()
        lstviewConditionParameters.Columns.Clear()
        If Not pDataProvider.Request.State.Structure1ObjName Is Nothing Then
            lstviewConditionParameters.Columns.Add(pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure1ObjName).Text, 136, HorizontalAlignment.Left)
        End If
        If pMember2Exists Then
            If Not pDataProvider.Request.State.Structure2ObjName Is Nothing Then
                lstviewConditionParameters.Columns.Add(pDataProvider.Request.Dimensions(pDataProvider.Request.State.Structure2ObjName).Text, 136, HorizontalAlignment.Left)
            End If
        End If
        lstviewConditionParameters.Columns.Add(BExAddInTexts.Operator, 136, HorizontalAlignment.Center)
        If pHighValueExists Then
            lstviewConditionParameters.Columns.Add(BExAddInTexts.LowValue, 100, HorizontalAlignment.Left)
            lstviewConditionParameters.Columns.Add(BExAddInTexts.HighValue, 100, HorizontalAlignment.Left)
        Else
            lstviewConditionParameters.Columns.Add(BExAddInTexts.Value, 136, HorizontalAlignment.Left)
        End If
    End Sub

    ''' <summary>
    ''' Loads a factor into the input fields for editing. Values are formatted with the factor's
    ''' precision, and the high value is loaded only for Group and Range.
    ''' </summary>
    Private Sub SetFactor(ByRef iFactor As BExFactor)
        cmbStructure1.SelectedValue = iFactor.Member1.ElementUID
        If Not iFactor.Member2 Is Nothing Then
            cmbStructure2.SelectedValue = iFactor.Member2.ElementUID
        End If
        ' An enum column keeps its values as Integer under Mono, so the operator is looked up as one.
        cmbOperator.SelectedValue = CInt(iFactor.Operator)
        Dim lNumOfDecimals As Integer = FactorDecimals(iFactor)
        DoubleStringToDoubleExternal(iFactor.Low, lNumOfDecimals, tbxValue1.Text)
        If iFactor.Operator = BExFactor.BExFactorOperator.Group Or iFactor.Operator = BExFactor.BExFactorOperator.Range Then
            DoubleStringToDoubleExternal(iFactor.High, lNumOfDecimals, tbxValue2.Text)
        End If
    End Sub

    ''' <summary>
    ''' Clears the inputs for a new factor. The second structure combo is shown again whenever the
    ''' request has a second structure, and the second value box is hidden until Group or Range is
    ''' chosen.
    ''' </summary>
    Private Sub ResetFactor()
        cmbStructure1.SelectedIndex = -1
        If Not pDataProvider.Request.State.Structure2ObjName Is Nothing Then
            If Not pDataProvider.Request.State.Structure2ObjName = "" Then
                cmbStructure2.SelectedIndex = -1
                cmbStructure2.Visible = True
            End If
        End If
        cmbOperator.SelectedIndex = -1
        tbxValue1.Clear()
        tbxValue2.Clear()
        lblValue2.Visible = False
        tbxValue2.Visible = False
    End Sub

    ''' <summary>
    ''' Switches between one value box and a Low/High pair. Hiding the pair also empties the high
    ''' box, so a later Group or Range choice starts without the earlier high value.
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

    ''' <summary>
    ''' Gets the number of decimals for a factor from the precision of the query cell at its one or
    ''' two member IDs; a missing member is passed as Nothing. A negative precision falls back to 5
    ''' decimals.
    ''' </summary>
    Private Function FactorDecimals(ByVal iFactor As BExFactor) As Integer
        Dim lMember1 As String = Nothing
        Dim lMember2 As String = Nothing
        If Not iFactor.Member1 Is Nothing Then lMember1 = iFactor.Member1.ElementUID
        If Not iFactor.Member2 Is Nothing Then lMember2 = iFactor.Member2.ElementUID
        Dim lNumOfDecimals As Integer = pDataProvider.Request.Cells.QueryCell(lMember1, lMember2).Precision
        If lNumOfDecimals < 0 Then lNumOfDecimals = 5
        Return lNumOfDecimals
    End Function
#End Region
#Region "Conversion of Numbers"
    '
    ' Methoden zum Konvertieren von Zahlen
    '
    Public Shared Function DoubleInternalToExternal(ByVal iDouble As Double, ByVal iDecimals As Integer, ByRef rDoubleExternal As String) As Boolean

        ' Formats with the culture saved in BExApiSession as an N format string. For example,
        ' 1234.5 with 2 decimals becomes 1,234.50 under an English culture. Negative decimal
        ' counts are treated as 0.
        Dim lNumberFormatInfo As Globalization.NumberFormatInfo
        Dim lCultureInfo As Globalization.CultureInfo
        Dim lDigits As String

        lCultureInfo = BExApiSession.OriginalCultureInfo
        lNumberFormatInfo = lCultureInfo.NumberFormat
        If iDecimals < 0 Then iDecimals = 0
        lDigits = iDecimals.ToString()
        rDoubleExternal = iDouble.ToString("N" & lDigits, lNumberFormatInfo)
        Return True

    End Function
    ''' <summary>
    ''' Uses the culture's default number of decimal digits instead of a caller-given count.
    ''' </summary>
    Public Shared Function DoubleInternalToExternal(ByVal iDouble As Double, ByRef rDoubleExternal As String) As Boolean

        Dim lNumberFormatInfo As Globalization.NumberFormatInfo
        Dim lCultureInfo As Globalization.CultureInfo
        Dim lDigits As String

        lCultureInfo = BExApiSession.OriginalCultureInfo
        lNumberFormatInfo = lCultureInfo.NumberFormat
        lDigits = lNumberFormatInfo.NumberDecimalDigits.ToString()
        rDoubleExternal = iDouble.ToString("N" & lDigits, lNumberFormatInfo)
        Return True

    End Function

    ''' <summary>
    ''' NumberStyles.Number accepts group separators, a decimal point and a leading or trailing sign
    ''' in the saved culture's format, but not an exponent. Returns False, with rDouble set to 0,
    ''' when the text does not parse.
    ''' </summary>
    Public Shared Function DoubleExternalToInternal(ByVal iDoubleExternal As String, ByRef rDouble As Double) As Boolean

        Dim lCultureInfo As Globalization.CultureInfo

        lCultureInfo = BExApiSession.OriginalCultureInfo
        Return Double.TryParse(iDoubleExternal, Globalization.NumberStyles.Number, lCultureInfo.NumberFormat, rDouble)

    End Function

    ''' <summary>
    ''' Parses plain number strings with a new NumberFormatInfo, which is culture-independent, so
    ''' the decimal separator is a period. NumberStyles.Float allows an exponent but no group
    ''' separators.
    ''' </summary>
    Public Shared Function DoubleStringToDouble(ByVal iDoubleString As String, ByRef rDouble As Double) As Boolean

        Dim lCultureInfo As Globalization.CultureInfo = BExApiSession.OriginalCultureInfo
        Dim lNumberFormatInfo As New Globalization.NumberFormatInfo

        Return Double.TryParse(iDoubleString, Globalization.NumberStyles.Float, lNumberFormatInfo, rDouble)

    End Function

    ''' <summary>
    ''' Turns text typed by the user into the number string stored on factors. rDoubleString is left
    ''' unchanged when parsing fails.
    ''' </summary>
    Public Shared Function DoubleExternalToDoubleString(ByVal iDoubleExternal As String, ByRef rDoubleString As String) As Boolean

        Dim lDouble As Double
        If DoubleExternalToInternal(iDoubleExternal, lDouble) Then
            rDoubleString = lDouble.ToString()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The inverse path to DoubleExternalToDoubleString: a stored number string becomes display
    ''' text with iDecimals decimals. It returns False, and leaves rDoubleExternal unchanged, when
    ''' the string does not parse.
    ''' </summary>
    Public Shared Function DoubleStringToDoubleExternal(ByVal iDoubleString As String, ByVal iDecimals As Integer, ByRef rDoubleExternal As String) As Boolean

        Dim lDouble As Double
        If DoubleStringToDouble(iDoubleString, lDouble) Then
            Return DoubleInternalToExternal(lDouble, iDecimals, rDoubleExternal)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Like the overload above, but uses the culture's default decimal count.
    ''' </summary>
    Public Shared Function DoubleStringToDoubleExternal(ByVal iDoubleString As String, ByRef rDoubleExternal As String) As Boolean

        Dim lDouble As Double
        If DoubleStringToDouble(iDoubleString, lDouble) Then
            Return DoubleInternalToExternal(lDouble, rDoubleExternal)
        Else
            Return False
        End If

    End Function

#End Region
#Region "Event Handler"

    ''' <summary>
    ''' Any close without OK drops a condition created for this dialog, whether it comes from the
    ''' title bar, Escape or the Cancel button.
    ''' </summary>
    Private Sub BExHWINDCondition_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        If Not CType(sender, BExHWINDCondition).DialogResult = DialogResult.OK Then
            If pConditionDisplayMode = BExConditionDisplayMode.Create Then
                pDataProvider.Request.Conditions.Remove(pCondition)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Group and Range take a low and a high value; every other operator takes one. Changes made
    ''' while Initialize binds the combo are ignored.
    ''' </summary>
    Private Sub OperatorSelectionChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperator.SelectedIndexChanged
        If pInitializeActive Then Return
        Dim lOperator As BExFactor.BExFactorOperator
        lOperator = CType(cmbOperator.SelectedValue, BExFactor.BExFactorOperator)
        If lOperator = BExFactor.BExFactorOperator.Group Or lOperator = BExFactor.BExFactorOperator.Range Then
            ShowLowHighValue(True)
        Else
            ShowLowHighValue(False)
        End If
    End Sub

    ''' <summary>
    ''' Raised for both the button being unchecked and the button being checked. Each call first
    ''' decides whether the characteristic list may be used, which is only for a checked combination
    ''' option outside Display mode. Outside initialization, each call deletes all characteristics,
    ''' and only the newly checked button adds a fixed one: an empty name for Independent, 1ROW for
    ''' rows, 1COLUMN for columns. Combination adds none, so its characteristics then come only from
    ''' ticking list items.
    ''' </summary>
    Private Sub HandleAssignmentChange(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not TypeOf (sender) Is RadioButton Then Return
        Dim lRadioButton As RadioButton
        lRadioButton = CType(sender, RadioButton)
        If lRadioButton.Checked And lRadioButton.Name = rbAssignmentCombination.Name And pConditionDisplayMode <> BExConditionDisplayMode.Display Then
            lstviewCharacteristics.Enabled = True
        Else
            lstviewCharacteristics.Enabled = False
        End If
        If Not pInitializeActive Then
            pCondition.Characteristics.DeleteAll()
            If lRadioButton.Checked Then
                If lRadioButton.Name = rbAssignmentIndependent.Name Then
                    pCondition.Characteristics.NewCharacteristic("")
                ElseIf lRadioButton.Name = rbAssignmentRows.Name Then
                    pCondition.Characteristics.NewCharacteristic("1ROW")
                ElseIf lRadioButton.Name = rbAssignmentColumns.Name Then
                    pCondition.Characteristics.NewCharacteristic("1COLUMN")
                End If
            End If
            UpdateCharacteristicList()
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the new state is applied, so Checked still holds the old value. A
    ''' checked item is being cleared and its characteristic is deleted; an unchecked item is being
    ''' set and gets one added. This event also fires when code sets Checked, as
    ''' SetCharacteristicSelections and UpdateCharacteristicList do, and it does nothing while
    ''' pInitializeActive is set.
    ''' </summary>
    Private Sub lstviewCharacteristics_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstviewCharacteristics.ItemCheck
        ' During initialization the condition already holds the characteristics being shown, so
        ' adding or deleting them here must be skipped.
        Dim lPos As New Point
        Dim lListView As ListView
        Dim lListViewItem As ListViewItem
        If pInitializeActive Then Return
        lListView = CType(sender, ListView)
        lListViewItem = lListView.Items(e.Index)
        If Not lListViewItem Is Nothing Then
            If lListViewItem.Checked Then
                pCondition.Characteristics.DeleteCharacteristic(CType(lListViewItem.Tag, BExDimension).InfoObject)
            ElseIf Not lListViewItem.Checked Then
                pCondition.Characteristics.NewCharacteristic(CType(lListViewItem.Tag, BExDimension).InfoObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The transfer button is enabled only when every structure the request has has a member
    ''' selected. For example, with a second structure present, choosing a first member while the
    ''' second combo is empty keeps it disabled.
    ''' </summary>
    Private Sub cmbStructure1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStructure1.SelectedIndexChanged
        If Not cmbStructure1.SelectedValue Is Nothing Then
            If Not pDataProvider.Request.Dimensions.Structure2 Is Nothing Then
                If cmbStructure2.SelectedValue Is Nothing Then
                    cmdTransfer.Enabled = False
                Else
                    cmdTransfer.Enabled = True
                End If
            Else
                cmdTransfer.Enabled = True
            End If
        Else
            cmdTransfer.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the first combo's check from the other side, since either combo can be chosen last.
    ''' </summary>
    Private Sub cmbStructure2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStructure2.SelectedIndexChanged
        If Not cmbStructure2.SelectedValue Is Nothing Then
            If cmbStructure1.SelectedValue Is Nothing Then
                cmdTransfer.Enabled = False
            Else
                cmdTransfer.Enabled = True
            End If
        Else
            cmdTransfer.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' With a selected row this updates that row's factor; otherwise it creates a new one. The list
    ''' is updated and the inputs are reset and locked only on success. On failure the fields stay
    ''' filled and enabled so the user can correct the number.
    ''' </summary>
    Private Sub cmdTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTransfer.Click
        If Not TypeOf (sender) Is Button Then Return
        Dim lFactor As BExFactor = Nothing
        Dim lSuccess As Boolean = False
        If Not pSelectedItem Is Nothing Then
            'Update Factor
            lFactor = CType(pSelectedItem.Tag, BExFactor)
            lSuccess = UpdateFactorChanges(lFactor)
        Else
            'Create new Factor
            lSuccess = CreateFactor(lFactor)
        End If
        If lSuccess AndAlso TypeOf (lFactor) Is BExFactor Then
            If Not pSelectedItem Is Nothing Then
                pSelectedItem.Tag = lFactor
                UpdateSelectedItemInList()
                pSelectedItem = Nothing
            Else
                AddFactorToList(lFactor)
            End If
            ResetFactor()
            EnableFactor(False)
        End If
    End Sub

    ''' <summary>
    ''' Outside Display mode this saves the name and active state. When the characteristic list is
    ''' enabled, which means combination is chosen, at least one characteristic must exist or the
    ''' save stops with the dialog still open. It then sends the condition to the server and
    ''' refreshes the front end. Setting DialogResult to OK closes the modal form, and the Closing
    ''' handler then keeps the condition.
    ''' </summary>
    Private Sub cmdOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOkay.Click
        If pConditionDisplayMode <> BExConditionDisplayMode.Display Then

            Cursor = Cursors.WaitCursor

            pCondition.Text = tbxName.Text
            If cbxStatus.Checked Then
                pCondition.Active = BExCondition.BExConditionState.Active
            Else
                pCondition.Active = BExCondition.BExConditionState.Inactive
            End If

            If lstviewCharacteristics.Enabled Then
                If pCondition.Characteristics.Count = 0 Then
                    MsgBox(BExAddInTexts.PleaseSelectACharacteristic, MsgBoxStyle.OkOnly _
                            , BExAddInTexts.BExAnalyzer)
                    Cursor = Cursors.Default
                    Exit Sub
                End If
            End If

            pCondition.UpdateToServer()
            pDataProvider.Application.FrontendUpdate(False, False, Nothing)

        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Removes a newly created condition here as well as in the Closing handler.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If pConditionDisplayMode = BExConditionDisplayMode.Create Then
            pDataProvider.Request.Conditions.Remove(pCondition)
        End If
    End Sub

    ''' <summary>
    ''' Runs the command of a context menu item. AddNew clears pSelectedItem so that transfer
    ''' creates a factor, and it locks transfer when a first structure exists until members are
    ''' chosen. Edit loads the menu item's factor into the inputs, and pSelectedItem, set by the
    ''' popup, makes the later transfer an update. Delete removes the factor from the condition and
    ''' the selected row from the list. Any exception is wrapped as CriticalProgramError with the
    ''' original as inner exception.
    ''' </summary>
    Private Sub HandleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Cursor = Cursors.WaitCursor

            If TypeOf (sender) Is FactorMenuItem Then
                Dim lFactorMenuItem As FactorMenuItem
                lFactorMenuItem = CType(sender, FactorMenuItem)
                Select Case lFactorMenuItem.pCommand
                    Case FactorMenuItem.BExCommand.AddNew
                        pSelectedItem = Nothing
                        EnableFactor(True)
                        ResetFactor()
                        cmbStructure1.Focus()
                        pUpdateFactors = True
                        If Not pDataProvider.Request.Dimensions.Structure1 Is Nothing Then
                            cmdTransfer.Enabled = False
                        End If
                    Case FactorMenuItem.BExCommand.Edit
                        EnableFactor(True)
                        SetFactor(lFactorMenuItem.pFactor)
                        cmbStructure1.Focus()
                        pUpdateFactors = True
                    Case FactorMenuItem.BExCommand.Delete
                        pCondition.Factors.DeleteFactor(lFactorMenuItem.pFactor)
                        DeleteFactorFromList()
                End Select
            End If
            Cursor = Cursors.Default
        Catch lExc As Exception
            Throw New Exception("CriticalProgramError", lExc)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the New, Edit and Delete items on every popup, since they depend on the current
    ''' selection. Edit and Delete carry the selected row's factor, and are disabled and carry no
    ''' factor when nothing is selected. The popup also sets pSelectedItem, which decides later
    ''' whether a transfer updates or creates. In Display mode no items are rebuilt.
    ''' </summary>
    Private Sub ctmCondition_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles ctmCondition.Popup

        Dim lListView As ListView
        Dim lSelected As ListViewItem = Nothing

        If TypeOf (sender) IsNot ContextMenu Then Return
        If pConditionDisplayMode = BExConditionDisplayMode.Display Then Return
        lListView = CType(ctmCondition.SourceControl, ListView)
        Dim lFactor As BExFactor = Nothing
        Dim lMenuItem As MenuItem = Nothing

        'remove all menu items from context menu
        ctmCondition.MenuItems.Clear()
        pListOfMenuItems.Clear()

        'determine selection
        If lListView.SelectedItems.Count > 0 Then lSelected = lListView.SelectedItems(0)
        pSelectedItem = Nothing

        'create menu items and add to context menu
        lMenuItem = New FactorMenuItem(lFactor, FactorMenuItem.BExCommand.AddNew, BExAddInTexts.[New])
        pListOfMenuItems.Add(lMenuItem)
        ctmCondition.MenuItems.Add(lMenuItem)
        AddHandler lMenuItem.Click, AddressOf HandleClick

        If Not lSelected Is Nothing Then
            pSelectedItem = lSelected
            lFactor = CType(lSelected.Tag, BExFactor)
            lMenuItem = New FactorMenuItem(lFactor, FactorMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
        Else
            lMenuItem = New FactorMenuItem(FactorMenuItem.BExCommand.Edit, BExAddInTexts.Edit)
            lMenuItem.Enabled = False
        End If
        pListOfMenuItems.Add(lMenuItem)
        ctmCondition.MenuItems.Add(lMenuItem)
        AddHandler lMenuItem.Click, AddressOf HandleClick

        If Not lSelected Is Nothing Then
            pSelectedItem = lSelected
            lFactor = CType(lSelected.Tag, BExFactor)
            lMenuItem = New FactorMenuItem(lFactor, FactorMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
        Else
            lMenuItem = New FactorMenuItem(FactorMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
            lMenuItem.Enabled = False
        End If
        pListOfMenuItems.Add(lMenuItem)
        ctmCondition.MenuItems.Add(lMenuItem)
        AddHandler lMenuItem.Click, AddressOf HandleClick

    End Sub

    ''' <summary>
    ''' An empty description disables OK, so a condition is never saved without a name.
    ''' </summary>
    Private Sub tbxName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxName.TextChanged
        If tbxName.Text = "" Then
            cmdOkay.Enabled = False
        Else
            cmdOkay.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Focusing the list always selects its first row. AddFactorToList and UpdateSelectedItemInList
    ''' set their own selection after calling Select, so their row ends up selected.
    ''' </summary>
    Private Sub lstviewConditionParameters_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstviewConditionParameters.GotFocus
        If lstviewConditionParameters.Items.Count > 0 Then
            lstviewConditionParameters.Items(0).Selected = True
            lstviewConditionParameters.Items(0).Focused = True
        End If
    End Sub

#End Region
#Region "Helper Class"
    ''' <summary>
    ''' A context menu item that carries the command to run and, for Edit and Delete, the factor it
    ''' acts on. The constructor without a factor leaves pFactor as Nothing and is used for the
    ''' disabled items.
    ''' </summary>
    Private Class FactorMenuItem
        Inherits MenuItem
        Public pFactor As BExFactor
        Public pCommand As BExCommand

        Public Enum BExCommand As Integer
            AddNew
            Edit
            Delete
        End Enum

        Public Sub New(ByRef iFactor As BExFactor, ByVal iCommand As BExCommand, ByVal iText As String)

            'Weiterleitung an Constructor der Mutterklasse
            MyBase.New(iText)
            pFactor = iFactor
            pCommand = iCommand

        End Sub

        Public Sub New(ByVal iCommand As BExCommand, ByVal iText As String)

            'Weiterleitung an Constructor der Mutterklasse
            MyBase.New(iText)
            pCommand = iCommand

        End Sub

    End Class
#End Region
End Class
