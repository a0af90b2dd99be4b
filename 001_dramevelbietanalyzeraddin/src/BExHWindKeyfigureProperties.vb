' Shows a properties dialog for one or more result cells and writes the chosen settings back to
' them. The public constructor loads the caption, number format, list calculation and sorting from
' the first cell, so every control starts with that cell's values even when several cells are
' passed. Two shared tables, filled once in the static constructor, decide for each single-value
' calculation whether the Cumulated and Also Apply To Results checkboxes are forced or free. The
' SelectedIndexChanged and CheckedChanged handlers apply those tables together. On OK the settings
' go out through BExThreads.Process: number format to the member or to each cell, and list
' calculation and sorting to one cell only.
Imports dramevel.bi.et.analyzer.api.BExCell
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.common
Imports dramevel.bi.et.analyzer.doss
Imports dramevel.bi.et.Communication.BExURLServices
Imports dramevel.bi.et.analyzer.common.Compatibility
Imports dramevel.bi.et.analyzer.aof.interfaces
Imports dramevel.bi.et.analyzer.controls

Imports System.Configuration

''' <summary>
''' Friend and NotInheritable, so only this assembly creates it, and callers must use the public
''' constructor because the parameterless one is private.
''' </summary>
Friend NotInheritable Class BExHWindKeyfigureProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checked forces a box on and disables it, Free enables it and keeps its value, and Unchecked
    ''' clears and disables it. Checked has the value 0.
    ''' </summary>
    Private Enum AllowedCheckboxStates
        Checked
        Unchecked
        Free
    End Enum

    ''' <summary>
    ''' Column names shared by all three dropdown tables. Name holds the enum value bound as
    ''' ValueMember and Text holds the label bound as DisplayMember. The SelectedIndexChanged
    ''' fallback also reads the Name column through this constant.
    ''' </summary>
    Private Const cColumnName As String = "Name"
    Private Const cColumnText As String = "Text"

    ''' <summary>
    ''' Server flag name that SetNumberFormat checks to choose between grouped string labels and
    ''' plain numbers for the scaling factors.
    ''' </summary>
    Private Const cSHOW_SEPARATOR As String = "ANA_SHOW_SEPARATOR"

    ''' <summary>
    ''' Keyed by BExPerCentLevel and valued by AllowedCheckboxStates, shared by all instances and
    ''' filled once in Shared Sub New. A level missing from a table comes back as Nothing, which
    ''' CType turns into 0, the Checked state.
    ''' </summary>
    Private Shared psAllowedApplyToResultsCheckboxStates As Collections.IDictionary
    Private Shared psAllowedCumulatedCheckboxStates As Collections.IDictionary

    ''' <summary>
    ''' First element of the constructor's array. Every control is loaded from it, and it is the
    ''' fallback target for list calculation and sorting when no cell was visited.
    ''' </summary>
    Private pCell As BExCell
    ''' <summary>
    ''' All selected cells; each one receives the number format on OK unless pMember is set.
    ''' </summary>
    Private pCells As BExCell()
    ''' <summary>
    ''' Read by SetSorting; False locks the sorting tab at Leave Sorting.
    ''' </summary>
    Private pEnableSorting As Boolean = True
    ''' <summary>
    ''' When set, OK sends the number format to this member instead of to the cells.
    ''' </summary>
    Private pMember As BExMember = Nothing

    ''' <summary>
    ''' Cumulated is free only for LC_CUR, LIST_CUR, LC_CUM and LC_SUP and is forced off for the
    ''' other nine levels. Also Apply To Results is free for every level but LC_SUP. No entry uses
    ''' Checked, so no level forces a box on. Each of the thirteen levels offered in
    ''' SetCalculation's single-value dropdown has an entry in both tables.
    ''' </summary>
    Shared Sub New()

        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates = New Hashtable
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMNV, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMVC, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMCS, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMZS, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMMX, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LIST_MIN, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUR, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LIST_CUR, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUM, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_MESS, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_RK, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_RKO, AllowedCheckboxStates.Unchecked)
        BExHWindKeyfigureProperties.psAllowedCumulatedCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_SUP, AllowedCheckboxStates.Free)

        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates = New Hashtable
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMNV, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMVC, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMCS, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMZS, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUMMX, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LIST_MIN, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUR, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LIST_CUR, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_CUM, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_MESS, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_RK, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_RKO, AllowedCheckboxStates.Free)
        BExHWindKeyfigureProperties.psAllowedApplyToResultsCheckboxStates.Add(BExCell.BExPerCentLevel.BExCELL_LC_SUP, AllowedCheckboxStates.Unchecked)

    End Sub

    ''' <summary>
    ''' Builds the controls and fills static texts, icons, help and accessibility names. It must run
    ''' before any Set method touches a control, which is why the public constructor chains to it
    ''' first.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        InitializeComponent()

        Init()
    End Sub

    ''' <summary>
    ''' iCells must hold at least one cell, because iCells(0) throws IndexOutOfRangeException on an
    ''' empty array. A non-empty iText replaces the caption built by SetProperties; for example,
    ''' "Sales" gives PropertiesFor followed by " Sales".
    ''' </summary>
    Public Sub New(ByVal iCells As BExCell(), Optional ByVal iText As String = "", Optional ByVal iEnableSorting As Boolean = True, Optional ByVal iMember As BExMember = Nothing)
        Me.New()

        pCell = iCells(0)
        pCells = iCells
        pEnableSorting = iEnableSorting

        pMember = iMember

        ' Must follow the field assignments, because SetNumberFormat, SetCalculation and
        ' SetTechnicalNames read pCell rather than their argument.
        SetProperties(pCell)
        If iText <> "" Then
            SetCaption(" " & iText)
        End If
        ' Runs after pEnableSorting is stored, since it decides whether the radios stay enabled.
        SetSorting()

    End Sub

    ''' <summary>
    ''' Loads everything from one cell in this order: caption, number format, calculation, technical
    ''' names. The caption set here is written again by SetTechnicalNames at the end, which sets
    ''' Me.Text once more.
    ''' </summary>
    Private Sub SetProperties(ByVal iCell As BExCell)
        Dim wCaptionText As String = ""

        If (Not (iCell.Cells.Request.Dimensions.Structure1) Is Nothing) Then
            Try
                If Not iCell.Member1 Is Nothing Then
                    wCaptionText = " " & iCell.Member1.Text
                Else
                    wCaptionText = " " & iCell.Member1.Text
                End If
            Catch ex As System.NullReferenceException
                Trace.WriteLine("BExHWindKeyfigureProperties: SetNumberFormat01")
            End Try
        End If

        If (Not (iCell.Cells.Request.Dimensions.Structure2) Is Nothing) Then
            Try
                ' When a second structure exists, the cell's own text replaces the Structure1
                ' caption instead of being appended to it.
                wCaptionText = iCell.Text
            Catch ex As System.NullReferenceException
                Trace.WriteLine("BExHWindKeyfigureProperties: SetNumberFormat02")
            End Try
        End If

        SetCaption(wCaptionText)

        SetNumberFormat(iCell)
        SetCalculation()
        SetTechnicalNames()
    End Sub

    Public Sub SetCaption(ByVal iCaption As String)
        Me.Text = BExAddInTexts.PropertiesFor & iCaption
    End Sub

    ''' <summary>
    ''' Sets only static parts of the form and reads no cell, so it can run before pCell is
    ''' assigned.
    ''' </summary>
    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()

        InitIcons()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
        drdnScalingFactor.AccessibleName = BExAddInTexts.ScalingFactor
        drdnDecimalPlaces.AccessibleName = BExAddInTexts.DecimalPlaces
        drdnCalculateResults.AccessibleName = BExAddInTexts.CalculateResultAs
        drdnCalculateSingleValues.AccessibleName = BExAddInTexts.CalculateSingleValuesAs
    End Sub

    ''' <summary>
    ''' Help is wired only while a connection exists, because the help namespace comes from
    ''' GetDocuUrl. Offline, the form gets no help index.
    ''' </summary>
    Private Sub InitHelpInfo()
        If Communication.CommunicationFactory.Connected Then
            hlpKyfProperties.HelpNamespace = GetDocuUrl(BExTopic.setting, "", Nothing)
            hlpKyfProperties.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitIcons()
        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450
    End Sub

    Private Sub InitProperties()
        rdbLeavSorting.Checked = True
    End Sub

    Private Sub InitTexts()
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok
        tabListCalculation.Text = BExAddInTexts.Calculations
        tabNumberFormat.Text = BExAddInTexts.NumberFormat
        tabSorting.Text = BExAddInTexts.Sorting
        lblScalingFactor.Text = BExAddInTexts.ScalingFactor
        lblDecimalPlaces.Text = BExAddInTexts.DecimalPlaces
        cbxHighlighting.Text = BExAddInTexts.Highlighting
        lblCalculations.Text = BExAddInTexts.CalculationsApplyToDisplayedDataOnly
        lblCalculateResultAs.Text = BExAddInTexts.CalculateResultAs
        lblCalculateSingleValuesAs.Text = BExAddInTexts.CalculateSingleValuesAs
        cbxCumulated.Text = BExAddInTexts.Cumulated
        cbxAlsoApplyToResults.Text = BExAddInTexts.AlsoApplyToResults
        rdbLeavSorting.Text = BExAddInTexts.LeaveSorting
        rdbAscending.Text = BExAddInTexts.Ascending
        rdbDescending.Text = BExAddInTexts.Descending
    End Sub

    ''' <summary>
    ''' Flips a setting held on BExConnect rather than on this form, then rebuilds the caption,
    ''' accessible name and tooltips to match the new value.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

    ''' <summary>
    ''' The accessible name describes what the next click will do, so it is the opposite of the
    ''' current setting.
    ''' </summary>
    Private Sub SetAccessibility()
        If BExConnect.DisplayTechnicalNames Then
            btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub

    ''' <summary>
    ''' Builds three DataTables, each with an enum-typed Name column and a String Text column, and
    ''' binds them to the single-value, result and axis dropdowns. Row order is display order, and
    ''' each dropdown is then preselected from pCell.
    ''' </summary>
    Private Sub SetCalculation()
        Dim wtblCombox As DataTable = Nothing
        Dim wRow As DataRow = Nothing

        wtblCombox = New DataTable


        wtblCombox.Columns.Add(cColumnName).DataType = GetType(BExCell.BExPerCentLevel)
        wtblCombox.Columns.Add(cColumnText).DataType = GetType(String)

        wRow = wtblCombox.NewRow

        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUMNV
        wRow.Item(cColumnText) = BExAddInTexts.AverageSingleValue
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUMVC
        wRow.Item(cColumnText) = BExAddInTexts.AverageNonZeroSingleValue
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUMCS
        wRow.Item(cColumnText) = BExAddInTexts.Count
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUMZS
        wRow.Item(cColumnText) = BExAddInTexts.CountNonZero
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUMMX
        wRow.Item(cColumnText) = BExAddInTexts.Maximum
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LIST_MIN
        wRow.Item(cColumnText) = BExAddInTexts.Minimum
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUR
        wRow.Item(cColumnText) = BExAddInTexts.NormOverallResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LIST_CUR
        wRow.Item(cColumnText) = BExAddInTexts.NormQueryResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_CUM
        wRow.Item(cColumnText) = BExAddInTexts.NormResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_MESS
        wRow.Item(cColumnText) = BExAddInTexts.RankedList
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_RK
        wRow.Item(cColumnText) = BExAddInTexts.RankedListOlympic
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_RKO
        wRow.Item(cColumnText) = BExAddInTexts.SuppressValues
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExPerCentLevel.BExCELL_LC_SUP
        wRow.Item(cColumnText) = BExAddInTexts.Undefined
        wtblCombox.Rows.Add(wRow)

        drdnCalculateSingleValues.DataSource = wtblCombox
        drdnCalculateSingleValues.ValueMember = cColumnName
        drdnCalculateSingleValues.DisplayMember = cColumnText
        ' SelectedValue works only after ValueMember is set, so these assignments must stay
        ' after the binding lines. An enum column keeps its values as Integer under Mono, so each
        ' value is looked up as one.
        drdnCalculateSingleValues.SelectedValue = CInt(pCell.PerCentLevel)
        ' The checkboxes are loaded from the cell before the handler call below, so the rules in
        ' the shared tables act on the cell's values and not on designer defaults.
        cbxAlsoApplyToResults.Checked = pCell.ApplyToResults
        cbxCumulated.Checked = pCell.Cumulate

        ' Called directly with no event args to apply the checkbox rules to the preselected level.
        ' For example, LC_SUP clears and disables Also Apply To Results unless Cumulated is
        ' checked.
        drdnCalculateSingleValues_SelectedIndexChanged(Me, Nothing)

        ' Result aggregation list of fourteen options ending with Undefined. No checkbox rule
        ' depends on this dropdown.
        wtblCombox = New DataTable
        wtblCombox.Columns.Add(cColumnName).DataType = GetType(BExCell.BExLocalAggregation)
        wtblCombox.Columns.Add(cColumnText).DataType = GetType(String)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationAverageResult
        wRow.Item(cColumnText) = BExAddInTexts.AverageResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationAverageNozeroResult
        wRow.Item(cColumnText) = BExAddInTexts.AverageNonZeroResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationCount
        wRow.Item(cColumnText) = BExAddInTexts.Count
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationNonzeroCount
        wRow.Item(cColumnText) = BExAddInTexts.CountNonZero
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationFirst
        wRow.Item(cColumnText) = BExAddInTexts.FirstValue
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationLast
        wRow.Item(cColumnText) = BExAddInTexts.LastValue
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationMaximum
        wRow.Item(cColumnText) = BExAddInTexts.Maximum
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationMinimum
        wRow.Item(cColumnText) = BExAddInTexts.Minimum
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationStandardDeviation
        wRow.Item(cColumnText) = BExAddInTexts.StandardDeviation
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationSummation
        wRow.Item(cColumnText) = BExAddInTexts.Summation
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationSummationOfRoundedValues
        wRow.Item(cColumnText) = BExAddInTexts.SummationOfRoundedValues
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationSuppression
        wRow.Item(cColumnText) = BExAddInTexts.SuppressResult
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationVariance
        wRow.Item(cColumnText) = BExAddInTexts.Variance
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExLocalAggregation.BExAggregationUndefined
        wRow.Item(cColumnText) = BExAddInTexts.Undefined
        wtblCombox.Rows.Add(wRow)

        drdnCalculateResults.DataSource = wtblCombox
        drdnCalculateResults.ValueMember = cColumnName
        drdnCalculateResults.DisplayMember = cColumnText
        drdnCalculateResults.SelectedValue = CInt(pCell.LocalAggregation)

        ' Calculation direction list with three rows: default, along the columns and along the
        ' rows.
        wtblCombox = New DataTable

        wtblCombox.Columns.Add(cColumnName).DataType = GetType(BExCell.BExDirectionForCalculation)
        wtblCombox.Columns.Add(cColumnText).DataType = GetType(String)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExDirectionForCalculation.BExCellLcDall
        wRow.Item(cColumnText) = BExAddInTexts.UseDefaultDircetion
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExDirectionForCalculation.BExCellLcDsp
        wRow.Item(cColumnText) = BExAddInTexts.CalculateAlongTheColumns
        wtblCombox.Rows.Add(wRow)

        wRow = wtblCombox.NewRow
        wRow.Item(cColumnName) = BExCell.BExDirectionForCalculation.BExCellLcDzs
        wRow.Item(cColumnText) = BExAddInTexts.CalculateAlongTheRows
        wtblCombox.Rows.Add(wRow)

        drdnCalculationAxis.DataSource = wtblCombox
        drdnCalculationAxis.ValueMember = cColumnName
        drdnCalculationAxis.DisplayMember = cColumnText

        drdnCalculationAxis.SelectedValue = CInt(pCell.DirectionForCalculation)
    End Sub

    ''' <summary>
    ''' The list index equals the exponent: index i holds 10^i for i from 0 to 10. A cell with
    ''' ScalingFactor 3 therefore selects 1000, and btnOkay_Click sends the SelectedIndex back as
    ''' the factor. Decimal places work the same way, with index i holding i for 0 to 9. A value
    ''' outside these ranges leaves the list with no selection made by this method.
    ''' </summary>
    Private Sub SetNumberFormat(ByVal iCell As BExCell)
        drdnScalingFactor.Items.Clear()
        Dim wScalingFactor As Double
        Dim wScalingFactorAdded As Integer
        ' When the flag check passes, labels are strings with group separators; for example, 10^6
        ' formats as "1,000,000" under a comma culture. Otherwise the Double itself is added. Both
        ' branches add 11 items in the same order, so an index means the same thing either way.
        If BExUtil.CheckServerFlag(Me.cSHOW_SEPARATOR, "X", True) Then
            Dim wHelpRef As String
            Dim wHelpRefAdded As Integer
            For i As Integer = 0 To 10
                wScalingFactor = Math.Pow(10, i)
                wHelpRef = String.Format("{0:##,###,##0}", wScalingFactor)
                wHelpRefAdded = drdnScalingFactor.Items.Add(wHelpRef)
                If iCell.ScalingFactor = i Then drdnScalingFactor.SelectedIndex = wHelpRefAdded
            Next
        Else
            For i As Integer = 0 To 10
                wScalingFactor = Math.Pow(10, i)
                wScalingFactorAdded = drdnScalingFactor.Items.Add(wScalingFactor)
                If iCell.ScalingFactor = i Then drdnScalingFactor.SelectedIndex = wScalingFactorAdded
            Next
        End If


        drdnDecimalPlaces.Items.Clear()
        Dim wAddedDecimalPlace As Integer
        For i As Integer = 0 To 9
            wAddedDecimalPlace = drdnDecimalPlaces.Items.Add(i)
            ' Precision is read from pCell, not iCell; the two are the same object when this is
            ' called from SetProperties.
            If pCell.Precision = i Then drdnDecimalPlaces.SelectedIndex = wAddedDecimalPlace
        Next

        cbxHighlighting.Checked = iCell.Emphasis
    End Sub

    ''' <summary>
    ''' Builds the caption from the members of up to two structures. Structure1 yields " Text" and
    ''' Structure2 appends " / Text", and with technical names on, each part also adds "
    ''' [ElementUID]". For example, Member1 "Revenue" with UID "R1" and Member2 "Plan" with "P1"
    ''' give " Revenue [R1] / Plan [P1]". Unlike SetProperties, no exception is caught here.
    ''' </summary>
    Private Sub SetTechnicalNames()
        Dim wCaptionText As String = ""

        If BExConnect.DisplayTechnicalNames Then
            If (Not (pCell.Cells.Request.Dimensions.Structure1) Is Nothing) Then
                If Not pCell.Member1 Is Nothing Then
                    wCaptionText = " " & pCell.Member1.Text & " [" & pCell.Member1.ElementUID & "]"
                Else
                    wCaptionText = " " & pCell.Member1.Text & " [" & pCell.Member1.ElementUID & "]"
                End If
            End If

            If (Not (pCell.Cells.Request.Dimensions.Structure2) Is Nothing) Then
                If Not pCell.Member2 Is Nothing Then
                    wCaptionText += " / " & pCell.Member2.Text & " [" & pCell.Member2.ElementUID & "]"
                Else
                    wCaptionText += " / " & pCell.Member2.Text & " [" & pCell.Member2.ElementUID & "]"
                End If
            End If

        Else
            If (Not (pCell.Cells.Request.Dimensions.Structure1) Is Nothing) Then
                If Not pCell.Member1 Is Nothing Then
                    wCaptionText = " " & pCell.Member1.Text
                Else
                    wCaptionText = " " & pCell.Member1.Text
                End If
            End If

            If (Not (pCell.Cells.Request.Dimensions.Structure2) Is Nothing) Then
                If Not pCell.Member2 Is Nothing Then
                    wCaptionText += " / " & pCell.Member2.Text
                Else
                    wCaptionText += " / " & pCell.Member2.Text
                End If
            End If

        End If

        Me.Text = BExAddInTexts.PropertiesFor & wCaptionText

        ' Accessibility and tooltips are refreshed after Me.Text because the form tooltip copies
        ' the caption.
        SetAccessibility()
        SetTooltips()
    End Sub

    ''' <summary>
    ''' Sort type A checks Ascending, D checks Descending, and anything else checks Leave Sorting.
    ''' With sorting disabled, all three radios are disabled and Leave Sorting stays checked, so
    ''' btnOkay_Click issues no Sort.
    ''' </summary>
    Private Sub SetSorting()
        If pEnableSorting Then
            If pCell.FlatSortType = BExCell.BExSortType.BExCellSortA Then
                rdbAscending.Checked = True
            ElseIf pCell.FlatSortType = BExCell.BExSortType.BExCellSortD Then
                rdbDescending.Checked = True
            Else
                rdbLeavSorting.Checked = True
            End If
        Else
            rdbLeavSorting.Checked = True
            rdbAscending.Enabled = False
            rdbDescending.Enabled = False
            rdbLeavSorting.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Calls each hover handler directly so the tooltips exist before the user hovers. The form
    ''' tooltip is taken from Me.Text, so this must run after any caption change.
    ''' </summary>
    Private Sub SetTooltips()
        ttpKyfProp.SetToolTip(Me, Me.Text)
        btnTechnicalNames_MouseHover(Me, Nothing)
        drdnCalculateResults_MouseHover(Me, Nothing)
        drdnCalculateSingleValues_MouseHover(Me, Nothing)
        drdnCalculationAxis_MouseHover(Me, Nothing)
        drdnDecimalPlaces_MouseHover(Me, Nothing)
        drdnScalingFactor_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the parameterless overload through BExThreads.Process with the cell's Excel
    ''' application. The wait cursor is shown before that call and reset once it returns.
    ''' </summary>
    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click

        Me.Cursor = Cursors.WaitCursor
        Call BExThreads.Process(AddressOf btnOkay_Click, CType(pCell.Cells.Request.DataProvider.Application, BExExcelApplication))
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' With pMember set, only the member gets highlighting, scaling and decimal places, and wCell
    ''' stays Nothing, so the first cell receives list calculation and sorting. Without it, every
    ''' cell gets the number format and wCell ends as the last cell in pCells, which alone receives
    ''' list calculation and sorting. Scaling and decimal places are passed as list indexes, which
    ''' SetNumberFormat keeps equal to the exponent and the place count.
    ''' </summary>
    Private Sub btnOkay_Click()
        Dim wCell As BExCell = Nothing

        If Not pMember Is Nothing Then
            pMember.SetValueProperties(cbxHighlighting.Checked, drdnScalingFactor.SelectedIndex, drdnDecimalPlaces.SelectedIndex)
        Else
            For Each wCellt As BExCell In pCells
                wCell = wCellt
                wCell.SetValueProperties(cbxHighlighting.Checked, drdnScalingFactor.SelectedIndex, drdnDecimalPlaces.SelectedIndex)
            Next
        End If

        If wCell Is Nothing Then
            wCell = pCells(0)
        End If

        ' The selected values are cast straight to the enums. CType also converts them when the
        ' table stores them as Integer, as SetCalculation allows for.
        wCell.SetListCalculation( _
            cbxAlsoApplyToResults.Checked, _
            cbxCumulated.Checked, _
            CType(drdnCalculateSingleValues.SelectedValue, BExCell.BExPerCentLevel), _
            CType(drdnCalculateResults.SelectedValue, BExCell.BExLocalAggregation), _
            CType(drdnCalculationAxis.SelectedValue, BExCell.BExDirectionForCalculation))

        ' Neither branch runs for Leave Sorting, so the cell's current sort is left as it is.
        If rdbAscending.Checked Then
            wCell.Sort(BExDimension.BExSortDirection.BExDimASC)
        End If

        If rdbDescending.Checked Then
            wCell.Sort(BExDimension.BExSortDirection.BExDimDSC)
        End If
    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    ''' <summary>
    ''' The tooltip names the action a click will take, based on the current BExConnect setting.
    ''' SetTooltips also calls this directly with Nothing.
    ''' </summary>
    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover
        If BExConnect.DisplayTechnicalNames Then
            ttpKyfProp.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpKyfProp.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

    ''' <summary>
    ''' An empty text leaves whatever tooltip was set before, so a dropdown without a selection
    ''' keeps its last tooltip.
    ''' </summary>
    Private Sub drdnCalculateResults_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCalculateResults.MouseHover
        If Not drdnCalculateResults.Text = "" Then
            ttpKyfProp.SetToolTip(drdnCalculateResults, drdnCalculateResults.Text)
        End If
    End Sub

    Private Sub drdnCalculateSingleValues_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCalculateSingleValues.MouseHover
        If Not drdnCalculateSingleValues.Text = "" Then ttpKyfProp.SetToolTip(drdnCalculateSingleValues, drdnCalculateSingleValues.Text)
    End Sub

    ''' <summary>
    ''' Looks up the selected level in both shared tables and forces or frees each checkbox. It
    ''' fires during data binding and is also called once directly from SetCalculation.
    ''' </summary>
    Private Sub drdnCalculateSingleValues_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCalculateSingleValues.SelectedIndexChanged
        Dim wSelectedCalculation As BExCell.BExPerCentLevel
        Dim wStatus As Boolean

        ' While DataSource is set before ValueMember, SelectedValue is the whole DataRowView,
        ' which makes the enum cast fail. The fallback then reads the Name column from that row.
        Try
            wSelectedCalculation = CType(drdnCalculateSingleValues.SelectedValue, BExCell.BExPerCentLevel)
        Catch ex As InvalidCastException
            Dim wDataRow As DataRowView = CType(drdnCalculateSingleValues.SelectedValue, DataRowView)
            wSelectedCalculation = CType(wDataRow(cColumnName), BExCell.BExPerCentLevel)
        End Try

        ' Assigning Checked here can raise cbxCumulated_CheckedChanged, which sets Enabled on Also
        ' Apply To Results. The Select below runs afterwards, so its Enabled value wins.
        Select Case CType(psAllowedCumulatedCheckboxStates.Item(wSelectedCalculation), AllowedCheckboxStates)
            Case AllowedCheckboxStates.Checked
                cbxCumulated.Checked = True
                cbxCumulated.Enabled = False

            Case AllowedCheckboxStates.Free
                cbxCumulated.Enabled = True

            Case AllowedCheckboxStates.Unchecked
                cbxCumulated.Checked = False
                cbxCumulated.Enabled = False

        End Select

        Select Case CType(psAllowedApplyToResultsCheckboxStates.Item(wSelectedCalculation), AllowedCheckboxStates)
            Case AllowedCheckboxStates.Checked
                cbxAlsoApplyToResults.Checked = True
                cbxAlsoApplyToResults.Enabled = False

            Case AllowedCheckboxStates.Free
                cbxAlsoApplyToResults.Enabled = True

            Case AllowedCheckboxStates.Unchecked
                ' Remembers whether Also Apply To Results was checked before it is forced off, so
                ' the block below can restore it. wStatus stays False in the other cases.
                wStatus = cbxAlsoApplyToResults.Checked
                cbxAlsoApplyToResults.Checked = False
                cbxAlsoApplyToResults.Enabled = False

        End Select

        'Independent Setting 
        If cbxCumulated.Checked AndAlso cbxCumulated.Enabled Then
            ' A checked and enabled Cumulated overrides the table. For example, LC_SUP with
            ' Cumulated checked first clears and disables Also Apply To Results, then this
            ' re-enables it and restores its earlier tick from wStatus.
            cbxAlsoApplyToResults.Enabled = True
            If wStatus Then cbxAlsoApplyToResults.Checked = True
        End If

    End Sub

    Private Sub drdnCalculationAxis_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCalculationAxis.MouseHover
        If Not drdnCalculationAxis.Text = "" Then
            ttpKyfProp.SetToolTip(drdnCalculationAxis, drdnCalculationAxis.Text)
        End If
    End Sub

    Private Sub drdnDecimalPlaces_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDecimalPlaces.MouseHover
        If Not drdnDecimalPlaces.Text = "" Then
            ttpKyfProp.SetToolTip(drdnDecimalPlaces, drdnDecimalPlaces.Text)
        End If
    End Sub

    ''' <summary>
    ''' The text is the label shown, so with the separator flag the tooltip reads, for example,
    ''' "1,000" rather than 1000.
    ''' </summary>
    Private Sub drdnScalingFactor_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnScalingFactor.MouseHover
        If Not drdnScalingFactor.Text = "" Then
            ttpKyfProp.SetToolTip(drdnScalingFactor, drdnScalingFactor.Text)
        End If
    End Sub

    ''' <summary>
    ''' Checking Cumulated enables Also Apply To Results. Unchecking it disables that box unless the
    ''' single-value label shown is one of the three Norm texts.
    ''' </summary>
    Private Sub cbxCumulated_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCumulated.CheckedChanged
        If cbxCumulated.Checked Then
            cbxAlsoApplyToResults.Enabled = True
        Else
            cbxAlsoApplyToResults.Enabled = False
            ' The match is on the display string, so it follows the Text column of
            ' SetCalculation's table and not the enum value. Changing those labels changes this
            ' check.
            Select Case drdnCalculateSingleValues.Text
                Case BExAddInTexts.NormQueryResult, BExAddInTexts.NormResult, BExAddInTexts.NormOverallResult
                    cbxAlsoApplyToResults.Enabled = True
            End Select
        End If
    End Sub
End Class
