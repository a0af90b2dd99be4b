Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills every tab of the dialog from one provider. The tab fillers run first because
    ''' SetTechnicalNames, called last, rewrites the title set just below and relabels the lists
    ''' those fillers bound. The handler at the end and SetTechnicalNames read the pDataProvider
    ''' field rather than iDataProvider, so the field must already point at the provider being shown
    ''' before this runs.
    ''' </summary>
    Private Sub SetProperties(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        Text = BExAddInTexts.LocalQueryPropertiesOf(iDataProvider.Request.Properties.QueryDescription)

        SetPropertiesTabNavigation(iDataProvider)
        SetPropertiesTabDataFormatting(iDataProvider)
        SetPropertiesTabPresentation(iDataProvider)
        SetPropertiesTabDisplayOptions(iDataProvider)
        SetPropertiesTabCurrencyConversion(iDataProvider)
        SetPropertiesTabZeroSuppression(iDataProvider)
        SetPropertiesTabProperties(iDataProvider)
        SetPropertiesTabConditions(iDataProvider)
        SetPropertiesTabExceptions(iDataProvider)
        ' Must stay after all the tab fillers. It only relabels lists whose DataSource is already
        ' set, and it ends by building tooltips from the selections those fillers made.
        SetTechnicalNames()

        ' The handler is attached only here. Each further call to SetProperties on the same form
        ' attaches one more subscription to the same event.
        AddHandler pDataProvider.DataChanged, AddressOf pDataProvider_DataChanged
    End Sub


#Region "Tab 'Conditions'"

    ''' <summary>
    ''' The conditions list is rebuilt by SetConditions, which reuses its table on later calls.
    ''' </summary>
    Private Sub SetPropertiesTabConditions(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        SetConditions(iDataProvider.Request.Conditions)
    End Sub

#End Region


#Region "Tab 'Exceptions'"

    Private Sub SetPropertiesTabExceptions(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        SetExceptions(iDataProvider.Request.Exceptions)
    End Sub

#End Region


#Region "Tab 'Currency Conversion'"

    ''' <summary>
    ''' Hides the tab when the query offers no conversion. In that case neither currency list gets a
    ''' DataSource, and SetTechnicalNames and SetToolTips skip them.
    ''' </summary>
    Private Sub SetPropertiesTabCurrencyConversion(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        With iDataProvider.Request
            If .State.CurrencyAvailability = dramevel.bi.et.analyzer.api.BExState.BExCurrencyAvailability.NoConversion Then
                tabCurrencyConversion.Visible = False
                tabCurrencyConversion.Enabled = False
            Else
                ' With only the original currency available, the 'consider query definition'
                ' option and its label are greyed out, and the original-currency radio button is
                ' preselected.
                If .State.CurrencyAvailability = dramevel.bi.et.analyzer.api.BExState.BExCurrencyAvailability.OriginalCurrency Then
                    rdbCurrConvShowOriginalCurrency.Checked = True
                    cbxCurrConvConsiderQueryDefintion.Enabled = False
                    lblCurrConvTranslations.Enabled = False
                End If
                If .Properties.ConsiderQueryDefinitonForCurrency Then cbxCurrConvConsiderQueryDefintion.Checked = True

                ' Currencies are filled before translations. Both calls receive the provider's
                ' current currency name, which the lists use to preselect an entry.
                SetCurrencies(.Properties.CurrencyName)
                SetTranslations(.Properties.CurrencyTranslationName, .Properties.CurrencyName)

                ' The type is compared as text. Odd codes ("1", "3") check the query-definition
                ' box, and codes "2" and "3" choose conversion over the original currency. For
                ' example, "3" gives the box checked and 'convert' selected.
                Select Case .Properties.CurrencyTranslationType()
                    Case "0"
                        cbxCurrConvConsiderQueryDefintion.Checked = False
                        rdbCurrConvShowOriginalCurrency.Checked = True
                        rdbCurrConvConvertToCurrency.Checked = False
                    Case "1"
                        cbxCurrConvConsiderQueryDefintion.Checked = True
                        rdbCurrConvShowOriginalCurrency.Checked = True
                        rdbCurrConvConvertToCurrency.Checked = False
                    Case "2"
                        cbxCurrConvConsiderQueryDefintion.Checked = False
                        rdbCurrConvShowOriginalCurrency.Checked = False
                        rdbCurrConvConvertToCurrency.Checked = True
                    Case "3"
                        cbxCurrConvConsiderQueryDefintion.Checked = True
                        rdbCurrConvShowOriginalCurrency.Checked = False
                        rdbCurrConvConvertToCurrency.Checked = True
                End Select
            End If
        End With
    End Sub

#End Region


#Region "Tab 'Data formatting'"

    ''' <summary>
    ''' Only TabularView selects the tabular radio button; any other ListFormat value shows the OLAP
    ''' view.
    ''' </summary>
    Private Sub SetPropertiesTabDataFormatting(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        With iDataProvider.Request
            If .Properties.ListFormat = dramevel.bi.et.analyzer.api.BExProperties.BExListFormat.TabularView Then
                rdbDataFormattingOlapView.Checked = False
                rdbDataFormattingTabularView.Checked = True
            Else
                rdbDataFormattingOlapView.Checked = True
                rdbDataFormattingTabularView.Checked = False
            End If

            ' Each axis fills its hierarchy drop-down from that axis's dimensions, then sets its
            ' universal-hierarchy flag. SetTechnicalNames later relabels these drop-downs through
            ' their cColumnDimension column.
            SetHierarchyColumns(.Dimensions.ColumnDimensions)
            cbxDataFormattingUniversalHierarchyColumns.Checked = .Properties.UniversalHierarchyOnColumns
            SetHierarchyRows(.Dimensions.RowDimensions)
            cbxDataFormattingUniversalHierarchyRows.Checked = .Properties.UniversalHierarchyOnRows
        End With
    End Sub

#End Region


#Region "Tab 'Display Options'"

    ''' <summary>
    ''' Copies the display flags, then decides whether input can be toggled and whether scaling
    ''' factors can be toggled.
    ''' </summary>
    Private Sub SetPropertiesTabDisplayOptions(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        Dim lItemProperties As dramevel.bi.et.analyzer.api.BExParameter = Nothing

        With iDataProvider.Request
            cbxDisplayDocumentsOnData.Checked = .Properties.DisplayDocumentLinksOnData
            cbxDisplayDocumentsOnMasterData.Checked = .Properties.DisplayDocumentLinksOnMasterData
            cbxDisplayDocumentsOnMetaData.Checked = .Properties.DisplayDocumentLinksOnMetaData
            cbxDisplayScalingFactors.Checked = .Properties.DisplayScalingFactor
            cbxDisplaySuppressRepeatedKeyValues.Checked = .Properties.SuppressRepeatedKeyValues

            ' Enabled and restricted input both let the user change the flag. Disabled input
            ' forces it off and locks it. An input mode outside these three cases leaves the
            ' checkbox as it was.
            Select Case .State.Input
                Case dramevel.bi.et.analyzer.api.BExState.BExInputMode.EnabledInput, dramevel.bi.et.analyzer.api.BExState.BExInputMode.RestrictedInput
                    cbxDisplayAllowInput.Enabled = True
                    cbxDisplayAllowInput.Checked = .Properties.AllowInput
                Case dramevel.bi.et.analyzer.api.BExState.BExInputMode.DisabledInput
                    cbxDisplayAllowInput.Enabled = False
                    cbxDisplayAllowInput.Checked = False
            End Select

            ' The check below covers the case where lItemProperties is still Nothing after this
            ' call. In that case the scaling-factor checkbox keeps its enabled state.
            pDataProvider.CollectItemProperties(lItemProperties)
            ' The scaling-factor box stays usable only when the FORMULA entry at position 0 has no
            ' text. Any text there disables it, although its checked state from above is kept.
            If lItemProperties IsNot Nothing Then cbxDisplayScalingFactors.Enabled = IIf(lItemProperties("FORMULA", 0) = "", True, False)
        End With
    End Sub

#End Region


#Region "Tab 'Navigation State'"

    ''' <summary>
    ''' With no dimensions the tab is hidden and none of its three lists is bound. SetTechnicalNames
    ''' then skips them because their DataSource is Nothing.
    ''' </summary>
    Private Sub SetPropertiesTabNavigation(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        If iDataProvider.Request.Dimensions.Count = 0 Then
            tabNavigationState.Visible = False
            Exit Sub
        Else
            SetNavigationColumns(iDataProvider.Request.Dimensions.ColumnDimensions)
            SetNavigationRows(iDataProvider.Request.Dimensions.RowDimensions)
            ' Slicers are taken from the whole dimension collection, not from one axis.
            SetNavigationSlicers(iDataProvider.Request.Dimensions)
        End If
    End Sub

#End Region


#Region "Tab 'Presentation'"

    ''' <summary>
    ''' Each drop-down on this tab is built the same way: a two-column table whose key column is
    ''' typed as the property's enum and whose text column holds the localized label, bound by value
    ''' and display member. The current property value is then selected.
    ''' </summary>
    Private Sub SetPropertiesTabPresentation(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        Dim lDataTable As System.Data.DataTable = Nothing
        Dim lDataRow As System.Data.DataRow = Nothing

        With iDataProvider.Request.Properties

            'DisplayResultPositionRows
            lDataTable = New System.Data.DataTable

            ' The key column takes the enum type, so each row's key holds the enum value itself.
            ' The text column carries what the user sees.
            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionRows)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionRows.Left
            lDataRow(cColumnText) = BExAddInTexts.Left
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionRows.Right
            lDataRow(cColumnText) = BExAddInTexts.Right
            lDataTable.Rows.Add(lDataRow)

            ' ValueMember and DisplayMember are set before DataSource, so the binding uses these
            ' columns as soon as the rows arrive.
            drdnPresentationResultPositionRows.ValueMember = cColumnKey
            drdnPresentationResultPositionRows.DisplayMember = cColumnText
            drdnPresentationResultPositionRows.DataSource = lDataTable

            ' An enum column keeps its values as Integer under Mono, so each value in these lists is
            ' looked up as one.
            drdnPresentationResultPositionRows.SelectedValue = CInt(.ResultPositionRows)


            'DisplayResultPositionColumns
            lDataTable = New System.Data.DataTable

            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionColumns)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionColumns.Bottom
            lDataRow(cColumnText) = BExAddInTexts.Bottom
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExResultPositionColumns.Top
            lDataRow(cColumnText) = BExAddInTexts.Top
            lDataTable.Rows.Add(lDataRow)

            drdnPresentationResultPositionColumns.ValueMember = cColumnKey
            drdnPresentationResultPositionColumns.DisplayMember = cColumnText
            drdnPresentationResultPositionColumns.DataSource = lDataTable

            drdnPresentationResultPositionColumns.SelectedValue = CInt(.ResultPositionColumns)


            'DisplayOfSigns
            lDataTable = New System.Data.DataTable

            ' Sign display has four choices. Their row order here is also their order in the
            ' drop-down.
            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExSignPresentation)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExSignPresentation.AtEndSigns
            lDataRow(cColumnText) = BExAddInTexts.SignDisplayAfter
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExSignPresentation.LeadingSigns
            lDataRow(cColumnText) = BExAddInTexts.SignDisplayBefore
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExSignPresentation.Brackets
            lDataRow(cColumnText) = BExAddInTexts.SignDisplayBrackets
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExSignPresentation.NoSeperateSign
            lDataRow(cColumnText) = BExAddInTexts.SignDisplayDefault
            lDataTable.Rows.Add(lDataRow)

            drdnPresentationDisplayOfSigns.ValueMember = cColumnKey
            drdnPresentationDisplayOfSigns.DisplayMember = cColumnText
            drdnPresentationDisplayOfSigns.DataSource = lDataTable

            drdnPresentationDisplayOfSigns.SelectedValue = CInt(.SignPresentation)


            'DisplayOfZeros
            lDataTable = New System.Data.DataTable

            ' Zero display has four choices. Only DisplayAs uses the free text box below.
            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation.Display
            lDataRow(cColumnText) = BExAddInTexts.Display
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation.DoNotDisplay
            lDataRow(cColumnText) = BExAddInTexts.DoNotDisplay
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation.DisplayWithoutUnit
            lDataRow(cColumnText) = BExAddInTexts.DisplayWithoutUnit
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation.DisplayAs
            lDataRow(cColumnText) = BExAddInTexts.DisplayAs
            lDataTable.Rows.Add(lDataRow)

            drdnPresentationDisplayOfZeros.ValueMember = cColumnKey
            drdnPresentationDisplayOfZeros.DisplayMember = cColumnText
            drdnPresentationDisplayOfZeros.DataSource = lDataTable

            drdnPresentationDisplayOfZeros.SelectedValue = CInt(.ZeroPresentation)

            ' The zero text is loaded whatever the choice, but this line only ever disables the
            ' box, and only when DisplayAs is not the current setting.
            If .ZeroPresentation <> dramevel.bi.et.analyzer.api.BExProperties.BExZeroPresentation.DisplayAs Then tbxPresentationShowZeroAs.Enabled = False
            tbxPresentationShowZeroAs.Text = .ZeroText
        End With
    End Sub

#End Region


#Region "Tab 'Properties'"

    ''' <summary>
    ''' The query's change time, last modifier and owner are copied as read-only facts, with no
    ''' formatting.
    ''' </summary>
    Private Sub SetPropertiesTabProperties(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        With iDataProvider.Request
            tbxPropertiesChangedAt.Text = .Properties.QueryModifiedTime
            tbxPropertiesLastChangedBy.Text = .Properties.QueryModifier
            tbxPropertiesOwner.Text = .Properties.QueryAuthor
        End With
    End Sub

#End Region


#Region "Tab 'Zero Suppression'"

    ''' <summary>
    ''' Each structure checkbox is filled only when that structure exists; otherwise it is hidden.
    ''' Its caption names the structure through its Text, so the caption is set only in the same
    ''' case.
    ''' </summary>
    Private Sub SetPropertiesTabZeroSuppression(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
        With iDataProvider.Request
            If .Dimensions.Structure1 IsNot Nothing Then
                cbxZeroSuppressionApplyToStructure1.Checked = .Properties.ApplyZeroSuppressionToMembersOfStructure1
            Else
                cbxZeroSuppressionApplyToStructure1.Visible = False
            End If
            If .Dimensions.Structure1 IsNot Nothing Then cbxZeroSuppressionApplyToStructure1.Text = BExAddInTexts.ApplyZeroSuppressionToMembersOf(.Dimensions.Structure1.Text)

            If .Dimensions.Structure2 IsNot Nothing Then
                cbxZeroSuppressionApplyToStructure2.Checked = .Properties.ApplyZeroSuppressionToMembersOfStructure2
            Else
                cbxZeroSuppressionApplyToStructure2.Visible = False
            End If
            If .Dimensions.Structure2 IsNot Nothing Then cbxZeroSuppressionApplyToStructure2.Text = BExAddInTexts.ApplyZeroSuppressionToMembersOf(.Dimensions.Structure2.Text)

            ' The drop-downs on this tab follow the same table-and-binding pattern as the
            ' Presentation tab.
            Dim lDataTable As System.Data.DataTable = Nothing
            Dim lDataRow As System.Data.DataRow = Nothing

            'RemoveRowsWithoutData
            lDataTable = New System.Data.DataTable

            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppression)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppression.None
            lDataRow(cColumnText) = BExAddInTexts.None
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppression.ActiveNoDataOrAllValuesZero
            lDataRow(cColumnText) = BExAddInTexts.ActiveAllValuesZero
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppression.Active
            lDataRow(cColumnText) = BExAddInTexts.Active
            lDataTable.Rows.Add(lDataRow)

            drdnZeroSuppression.ValueMember = cColumnKey
            drdnZeroSuppression.DisplayMember = cColumnText
            drdnZeroSuppression.DataSource = lDataTable

            ' Selected by value, with the Integer conversion the Presentation tab uses.
            drdnZeroSuppression.SelectedValue = CInt(.Properties.ZeroSuppression)


            'Rows
            lDataTable = New System.Data.DataTable

            ' The row order matters for this drop-down, because its selection below is made by
            ' position rather than by value.
            lDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppressionAxis)
            lDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppressionAxis.RowsAndColumns
            lDataRow(cColumnText) = BExAddInTexts.RowsAndColumns
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppressionAxis.Rows
            lDataRow(cColumnText) = BExAddInTexts.Rows
            lDataTable.Rows.Add(lDataRow)

            lDataRow = lDataTable.NewRow
            lDataRow(cColumnKey) = dramevel.bi.et.analyzer.api.BExProperties.BExZeroSuppressionAxis.Columns
            lDataRow(cColumnText) = BExAddInTexts.Columns
            lDataTable.Rows.Add(lDataRow)

            drdnZeroSuppressionApplyTo.ValueMember = cColumnKey
            drdnZeroSuppressionApplyTo.DisplayMember = cColumnText
            drdnZeroSuppressionApplyTo.DataSource = lDataTable

            ' SelectedIndex picks by position, so the axis value's number must equal the row's
            ' position as added: RowsAndColumns at 0, Rows at 1, Columns at 2. This reads the
            ' pDataProvider field, not the parameter.
            drdnZeroSuppressionApplyTo.SelectedIndex = pDataProvider.Request.Properties.ZeroSuppressionAxis
        End With
    End Sub

#End Region

    Private Sub SetAccessibility()
    End Sub

    ''' <summary>
    ''' On first use this builds and binds a table whose key column holds the condition object. On
    ''' later calls it clears the rows of the bound table, so the binding stays in place. An empty
    ''' collection leaves the list empty.
    ''' </summary>
    Private Sub SetConditions(ByVal iConditions As dramevel.bi.et.analyzer.api.BExConditions)
        Dim mDataTable As System.Data.DataTable = Nothing

        If lbxConditions.DataSource Is Nothing Then
            mDataTable = New System.Data.DataTable

            mDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExCondition)
            mDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)
            lbxConditions.ValueMember = cColumnKey
            lbxConditions.DisplayMember = cColumnText
            lbxConditions.DataSource = mDataTable
        Else
            mDataTable = DirectCast(lbxConditions.DataSource, System.Data.DataTable)
            mDataTable.Rows.Clear()
        End If

        For Each lCondition As dramevel.bi.et.analyzer.api.BExCondition In iConditions
            Dim mDataRow As System.Data.DataRow = mDataTable.NewRow

            mDataRow(cColumnKey) = lCondition
            ' The label is the condition text followed by its localized active state in
            ' parentheses. For example, a condition "Top 10" that is active shows as "Top 10 ("
            ' plus the active-state text plus ")".
            mDataRow(cColumnText) = "" & lCondition.Text & " (" & BExAddInTexts.BExConditionState(lCondition.Active) & ")"
            mDataTable.Rows.Add(mDataRow)
        Next
    End Sub

    ''' <summary>
    ''' Same rebuild pattern as SetConditions. The state text comes from an enum here rather than
    ''' straight from the Boolean.
    ''' </summary>
    Private Sub SetExceptions(ByVal iExceptions As dramevel.bi.et.analyzer.api.BExExceptions)
        Dim mActiveState As dramevel.bi.et.analyzer.api.BExException.BExExceptionState
        Dim mDataTable As System.Data.DataTable = Nothing

        If lbxExceptions.DataSource Is Nothing Then
            mDataTable = New System.Data.DataTable

            mDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExException)
            mDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)
            lbxExceptions.ValueMember = cColumnKey
            lbxExceptions.DisplayMember = cColumnText
            lbxExceptions.DataSource = mDataTable
        Else
            mDataTable = DirectCast(lbxExceptions.DataSource, System.Data.DataTable)
            mDataTable.Rows.Clear()
        End If

        For Each lException As dramevel.bi.et.analyzer.api.BExException In iExceptions
            Dim mDataRow As System.Data.DataRow = mDataTable.NewRow()

            mDataRow(cColumnKey) = lException
            ' Active is Boolean, so each pass assigns mActiveState in one of the two cases. The
            ' value never carries over from the previous exception.
            Select Case lException.Active
                Case False : mActiveState = dramevel.bi.et.analyzer.api.BExException.BExExceptionState.Deactivated
                Case True : mActiveState = dramevel.bi.et.analyzer.api.BExException.BExExceptionState.Activated
            End Select
            mDataRow(cColumnText) = "" & lException.Text & " (" & BExAddInTexts.BExExceptionState(mActiveState) & ")"
            mDataTable.Rows.Add(mDataRow)
        Next
    End Sub

    ''' <summary>
    ''' Builds or clears the currency table as the other lists do, then adds one row per available
    ''' currency. It preselects the row whose Name equals iCurrencyName. A NullReferenceException
    ''' anywhere in the body is caught and ignored, leaving whatever rows were added up to that
    ''' point.
    ''' </summary>
    Private Sub SetCurrencies(ByVal iCurrencyName As String)
        Try
            Dim mDataTable As System.Data.DataTable = Nothing

            If drdnCurrConvCurrencies.DataSource Is Nothing Then
                mDataTable = New System.Data.DataTable

                mDataTable.Columns.Add(cColumnKey).DataType = GetType(dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExCurrency)
                mDataTable.Columns.Add(cColumnText).DataType = GetType(System.String)
                drdnCurrConvCurrencies.ValueMember = cColumnKey
                drdnCurrConvCurrencies.DisplayMember = cColumnText
                drdnCurrConvCurrencies.DataSource = mDataTable
            Else
                mDataTable = DirectCast(drdnCurrConvCurrencies.DataSource, System.Data.DataTable)
                mDataTable.Rows.Clear()
            End If

            ' With no currencies at all, the currency and translation drop-downs and the 'convert'
            ' option are disabled. Only the original currency can then be shown.
            If dramevel.bi.et.analyzer.api.BExCurrencyTranslation.Currencies.Length = 0 Then
                drdnCurrConvCurrencies.Enabled = False

                drdnCurrConvTranslations.Enabled = False
                rdbCurrConvConvertToCurrency.Enabled = False
            Else
                Dim lCurrencies As System.Collections.IEnumerable = dramevel.bi.et.analyzer.api.BExCurrencyTranslation.Currencies
                Dim lCurrencyDefault As dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExCurrency = Nothing
                Dim lDefaultIndex As Integer
                Dim lCurrencyIndex As Integer

                For Each lCurrency As dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExCurrency In lCurrencies
                    Dim mDataRow As System.Data.DataRow = mDataTable.NewRow

                    mDataRow(cColumnKey) = lCurrency
                    mDataRow(cColumnText) = CurrencyText(lCurrency)
                    mDataTable.Rows.Add(mDataRow)

                    ' lCurrencyIndex counts the rows as they are added, so it equals the row's
                    ' position. For example, with currencies A, B, C and iCurrencyName "B", the
                    ' index is 1. If several currencies share the name, the last one wins.
                    If iCurrencyName = lCurrency.Name Then
                        lCurrencyDefault = lCurrency
                        lDefaultIndex = lCurrencyIndex
                    End If
                    lCurrencyIndex += 1
                Next
                ' When no name matches, the selection is left as binding set it.
                If lCurrencyDefault IsNot Nothing Then drdnCurrConvCurrencies.SelectedIndex = lDefaultIndex
            End If
        Catch ex As System.NullReferenceException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every user-visible label from the objects stored in the lists, so it can run again
    ''' after BExConnect.DisplayTechnicalNames changes. With the flag on, a description "Sales" and
    ''' a query "Q1" give the title text "Sales [Q1]".
    ''' </summary>
    Private Sub SetTechnicalNames()
        If BExConnect.DisplayTechnicalNames Then
            Text = BExAddInTexts.LocalQueryPropertiesOf(Me.pDataProvider.Request.Properties.QueryDescription & " [" & Me.pDataProvider.Request.Properties.Query & "]")
        Else
            Text = BExAddInTexts.LocalQueryPropertiesOf(Me.pDataProvider.Request.Properties.QueryDescription)
        End If


        Dim mDataTable As System.Data.DataTable = Nothing

        ' Each bound list is relabeled in place from the key stored in its row. Lists that were
        ' never bound are skipped.
        If Me.drdnCurrConvCurrencies.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.drdnCurrConvCurrencies.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                Dim mCurrency As dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExCurrency = DirectCast(lDataRow(cColumnKey), dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExCurrency)

                lDataRow(cColumnText) = CurrencyText(mCurrency)
            Next
            ' AcceptChanges marks the edited rows as unchanged, so only the new labels remain and
            ' no pending edits are left in the table.
            mDataTable.AcceptChanges()
        End If
        If Me.drdnCurrConvTranslations.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.drdnCurrConvTranslations.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                Dim mTranslation As dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExTranslation = DirectCast(lDataRow(cColumnKey), dramevel.bi.et.analyzer.api.BExCurrencyTranslation.BExTranslation)

                lDataRow(cColumnText) = TranslationText(mTranslation)
            Next
            mDataTable.AcceptChanges()
        End If

        If Me.lbxNavigationStateColumns.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.lbxNavigationStateColumns.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                ' The form's default indexed property, given the dimension, supplies the row
                ' label.
                lDataRow(cColumnText) = Me(DirectCast(lDataRow(cColumnKey), dramevel.bi.et.analyzer.api.BExDimension))
            Next
            mDataTable.AcceptChanges()
        End If
        If Me.lbxNavigationStateRows.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.lbxNavigationStateRows.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                lDataRow(cColumnText) = Me(DirectCast(lDataRow(cColumnKey), dramevel.bi.et.analyzer.api.BExDimension))
            Next
            mDataTable.AcceptChanges()
        End If
        If Me.lbxNavigationStateSlicer.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.lbxNavigationStateSlicer.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                lDataRow(cColumnText) = Me(DirectCast(lDataRow(cColumnKey), dramevel.bi.et.analyzer.api.BExDimension))
            Next
            mDataTable.AcceptChanges()
        End If
        If Me.drdnDataFormattingUniversalHierarchyColumns.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.drdnDataFormattingUniversalHierarchyColumns.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                ' The hierarchy drop-downs keep their dimension in cColumnDimension, not in
                ' cColumnKey as the navigation lists do.
                lDataRow(cColumnText) = Me(DirectCast(lDataRow(cColumnDimension), dramevel.bi.et.analyzer.api.BExDimension))
            Next
            mDataTable.AcceptChanges()
        End If
        If Me.drdnDataFormattingUniversalHierarchyRows.DataSource IsNot Nothing Then
            mDataTable = DirectCast(Me.drdnDataFormattingUniversalHierarchyRows.DataSource, System.Data.DataTable)
            For Each lDataRow As System.Data.DataRow In mDataTable.Rows
                lDataRow(cColumnText) = Me(DirectCast(lDataRow(cColumnDimension), dramevel.bi.et.analyzer.api.BExDimension))
            Next
            mDataTable.AcceptChanges()
        End If

        SetAccessibility()
        SetToolTips()
    End Sub

    ''' <summary>
    ''' Only lists with a selection (SelectedIndex above -1) get a tooltip, and it shows the
    ''' selected item. The form's tooltip repeats the title set by SetTechnicalNames, so this must
    ''' run after that title is set.
    ''' </summary>
    Private Sub SetToolTips()
        If Me.drdnDataFormattingUniversalHierarchyColumns.SelectedIndex > -1 Then ttpLocalQueryProp.SetToolTip(Me.drdnDataFormattingUniversalHierarchyColumns, Me.drdnDataFormattingUniversalHierarchyColumns.Items(Me.drdnDataFormattingUniversalHierarchyColumns.SelectedIndex).ToString())
        If Me.drdnDataFormattingUniversalHierarchyRows.SelectedIndex > -1 Then ttpLocalQueryProp.SetToolTip(Me.drdnDataFormattingUniversalHierarchyRows, Me.drdnDataFormattingUniversalHierarchyRows.Items(Me.drdnDataFormattingUniversalHierarchyRows.SelectedIndex).ToString())
        If Me.drdnCurrConvTranslations.SelectedIndex > -1 Then ttpLocalQueryProp.SetToolTip(Me.drdnCurrConvTranslations, Me.drdnCurrConvTranslations.Items(Me.drdnCurrConvTranslations.SelectedIndex).ToString())
        If Me.drdnCurrConvCurrencies.SelectedIndex > -1 Then ttpLocalQueryProp.SetToolTip(Me.drdnCurrConvCurrencies, Me.drdnCurrConvCurrencies.Items(Me.drdnCurrConvCurrencies.SelectedIndex).ToString())

        ttpLocalQueryProp.SetToolTip(Me, Me.Text)
        ' The button's tooltip names the opposite of the current setting, meaning the action a
        ' click would take.
        If BExConnect.DisplayTechnicalNames Then
            ttpLocalQueryProp.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpLocalQueryProp.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

End Class
