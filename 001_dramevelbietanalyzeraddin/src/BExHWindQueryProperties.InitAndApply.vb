' Builds the query-properties dialog and writes the user's choices back into the data provider's
' request. The private constructor runs the designer setup and then Init, which fills in
' accessibility names, help, icons, texts and tooltips, and opens the first tab. The public
' constructor chains to it, stores the data provider and flags, and then calls SetProperties.
' ApplyProperties walks the tabs in a fixed order, and each tab method with a body reads control
' state and calls a setter on pDataProvider.Request.Properties or Request.Dimensions. The Text,
' CurrencyText and TranslationText labels all read BExConnect.DisplayTechnicalNames, which
' ProcessTechnicalNames flips before calling SetTechnicalNames.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.common
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.sapColors
Imports dramevel.bi.et.Communication

Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ArrayList is non-generic, so anything read back from this list comes out as Object and needs
    ''' a cast.
    ''' </summary>
    Private pListOfMenuItems As New ArrayList

    ''' <summary>
    ''' Default parameterised property, so form(dimension) yields the dimension's label. With
    ''' technical names on, it appends the InfoObject in brackets. For example, Text "Region" and
    ''' InfoObject "REGION_ID" give "Region[ REGION_ID]", with no space before the bracket and one
    ''' space after it.
    ''' </summary>
    Default Friend Overloads ReadOnly Property Text(ByVal iDimension As BExDimension) As String
        Get
            ' The flag is read on every call, so an existing label only changes when it is built
            ' again after the flag flips.
            Return If(BExConnect.DisplayTechnicalNames, iDimension.Text & "[ " & iDimension.InfoObject & "]", iDimension.Text)
        End Get
    End Property

    ''' <summary>
    ''' This uses the same bracket format as Text(iDimension), with Name in place of InfoObject.
    ''' </summary>
    Private ReadOnly Property CurrencyText(ByVal iCurrency As BExCurrencyTranslation.BExCurrency) As String
        Get
            ' The result is built afresh on each read from the shared flag, the same way as
            ' TranslationText, so the two stay consistent.
            Return If(BExConnect.DisplayTechnicalNames, iCurrency.Text & "[ " & iCurrency.Name & "]", iCurrency.Text)
        End Get
    End Property

    ''' <summary>
    ''' This uses the same bracket format as Text(iDimension), with Name in place of InfoObject.
    ''' </summary>
    Private ReadOnly Property TranslationText(ByVal iTranslation As BExCurrencyTranslation.BExTranslation) As String
        Get
            Return If(BExConnect.DisplayTechnicalNames, iTranslation.Text & "[ " & iTranslation.Name & "]", iTranslation.Text)
        End Get
    End Property

    ''' <summary>
    ''' InitializeComponent must come first because Init and the handler below touch controls that
    ''' it creates.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Die Initialisierung erfolgt nach dem Aufruf von InitializeComponent()
        Init()
        ' The handler is attached after Init, so data-source changes made during Init do not reach
        ' UpdateDataSourceDataFormatting. VB relaxed delegate conversion lets a parameterless Sub
        ' serve as the event handler.
        AddHandler HelperListBox.DataSourceChanged, AddressOf UpdateDataSourceDataFormatting
    End Sub

    Friend Sub New(ByVal iDataProvider As BExDataProvider, Optional ByVal iNoNewThread As Boolean = False)
        ' Chaining to the private constructor guarantees the controls and the help, text and icon
        ' setup exist before any data is loaded into them.
        Me.New()
        ' pDataProvider must be set before SetProperties and before any HelperListBox data-source
        ' change, because UpdateDataSourceDataFormatting dereferences it without a Nothing check.
        pDataProvider = iDataProvider
        pNoNewThread = iNoNewThread
        pMe = Me
        SetProperties(pDataProvider)
    End Sub

    ''' <summary>
    ''' Runs the tab writers in a fixed order, with navigation first. Nothing is rolled back, so if
    ''' a later step throws, the setter calls of the earlier tabs have already been made.
    ''' </summary>
    Private Sub ApplyProperties()
        ApplyPropertiesTabNavigation()
        ApplyPropertiesTabDataFormatting()
        ApplyPropertiesTabPresentation()
        ApplyPropertiesTabDisplayOptions()
        ApplyPropertiesTabCurrencyConversion()
        ApplyPropertiesTabZeroSuppression()
        ApplyPropertiesTabProperties()
        ApplyPropertiesTabConditions()
        ApplyPropertiesTabExceptions()
    End Sub

    ''' <summary>
    ''' Has no body, so controls on the conditions tab contribute nothing to the request when
    ''' ApplyProperties runs.
    ''' </summary>
    Private Sub ApplyPropertiesTabConditions()

    End Sub

    ''' <summary>
    ''' Has no body, so controls on the exceptions tab contribute nothing to the request when
    ''' ApplyProperties runs.
    ''' </summary>
    Private Sub ApplyPropertiesTabExceptions()

    End Sub

    ''' <summary>
    ''' Sends the currency conversion choice as names rather than objects. A drop-down with no
    ''' selection contributes Nothing for its name, so, for example, a chosen currency with no
    ''' translation sends (name, Nothing, ...).
    ''' </summary>
    Private Sub ApplyPropertiesTabCurrencyConversion()
        ' When the request reports a currency availability of 0, the method returns before reading
        ' any control, so no currency setter is called at all.
        If pDataProvider.Request.State.CurrencyAvailability = 0 Then
            Exit Sub
        End If
        Dim currency As BExCurrencyTranslation.BExCurrency = Nothing
        Dim currencyName As String = Nothing
        If Not drdnCurrConvCurrencies.SelectedValue Is Nothing Then
            ' CType needs SelectedValue to hold a BExCurrency itself; a drop-down bound to any
            ' other value type would throw InvalidCastException here.
            currency = CType(drdnCurrConvCurrencies.SelectedValue, BExCurrencyTranslation.BExCurrency)
        End If
        If Not currency Is Nothing Then
            currencyName = currency.Name
        End If
        Dim translation As BExCurrencyTranslation.BExTranslation = Nothing
        Dim translationName As String = Nothing
        If Not drdnCurrConvTranslations.SelectedValue Is Nothing Then
            ' The same rule holds here: SelectedValue must be a BExTranslation object, or the cast
            ' throws.
            translation = CType(drdnCurrConvTranslations.SelectedValue, BExCurrencyTranslation.BExTranslation)
        End If
        If Not translation Is Nothing Then
            translationName = translation.Name
        End If
        ' Of the three currency radio buttons, only the show-original one is read. The
        ' query-definition checkbox is passed as its raw Checked state.
        pDataProvider.Request.Properties.SetCurrencyTranslation(currencyName, translationName, cbxCurrConvConsiderQueryDefintion.Checked, rdbCurrConvShowOriginalCurrency.Checked)
    End Sub

    ''' <summary>
    ''' Maps the view radio buttons and the two hierarchy checkboxes onto the request. Only the OLAP
    ''' radio is tested, so any state where it is unchecked, including neither radio checked, sends
    ''' TabType.
    ''' </summary>
    Private Sub ApplyPropertiesTabDataFormatting()
        If rdbDataFormattingOlapView.Checked Then
            pDataProvider.Request.Properties.SetListFormat(BExProperties.BExListFormat.OLAPType)
        Else
            pDataProvider.Request.Properties.SetListFormat(BExProperties.BExListFormat.TabType)
        End If
        ' The level is 0 when the checkbox is off, and 1 when it is on but nothing is selected;
        ' otherwise it is CInt of the selection. For example, checked with 3 selected sends (True,
        ' 3), and unchecked sends (False, 0).
        Dim levelAxisRows As Integer = 0
        If cbxDataFormattingUniversalHierarchyColumns.Checked Then
            If Not drdnDataFormattingUniversalHierarchyColumns.SelectedValue Is Nothing Then
                levelAxisRows = CInt(drdnDataFormattingUniversalHierarchyColumns.SelectedValue)
            Else
                levelAxisRows = 1
            End If
        End If
        pDataProvider.Request.Properties.SetUniversalPresentationHierarchyOnColumns(cbxDataFormattingUniversalHierarchyColumns.Checked, levelAxisRows)
        ' The variable is reused for the rows axis, so it is reset here. Otherwise an unchecked
        ' rows box would send the columns level instead of 0.
        levelAxisRows = 0
        If cbxDataFormattingUniversalHierarchyRows.Checked Then
            If Not drdnDataFormattingUniversalHierarchyRows.SelectedValue Is Nothing Then
                levelAxisRows = CInt(drdnDataFormattingUniversalHierarchyRows.SelectedValue)
            Else
                levelAxisRows = 1
            End If
        End If
        pDataProvider.Request.Properties.SetUniversalPresentationHierarchyOnRows(cbxDataFormattingUniversalHierarchyRows.Checked, levelAxisRows)
    End Sub

    ''' <summary>
    ''' Fires when HelperListBox's data source changes. It turns the DataTables behind the rows and
    ''' columns list boxes into dimensions through cColumnKey and hands them to SetHierarchyRows and
    ''' SetHierarchyColumns. Only Request is checked for Nothing; pDataProvider itself must already
    ''' be set.
    ''' </summary>
    Private Sub UpdateDataSourceDataFormatting()
        If Not pDataProvider.Request Is Nothing Then
            ' CType needs DataSource to be a DataTable or Nothing; any other bound type throws
            ' here.
            SetHierarchyRows(pDataProvider.Request.Dimensions.DimensionsFromDataSource(CType(lbxNavigationStateRows.DataSource, DataTable), cColumnKey))
            SetHierarchyColumns(pDataProvider.Request.Dimensions.DimensionsFromDataSource(CType(lbxNavigationStateColumns.DataSource, DataTable), cColumnKey))
        End If
    End Sub

    ''' <summary>
    ''' Each of the six checkbox states is passed as it stands, so every setter is called on apply
    ''' whether or not the user changed that box.
    ''' </summary>
    Private Sub ApplyPropertiesTabDisplayOptions()
        pDataProvider.Request.Properties.SetDisplayLinksForDocumentsOnData(cbxDisplayDocumentsOnData.Checked)
        pDataProvider.Request.Properties.SetDisplayLinksForDocumentsOnMasterData(cbxDisplayDocumentsOnMasterData.Checked)
        pDataProvider.Request.Properties.SetDisplayLinksForDocumentsOnMetaData(cbxDisplayDocumentsOnMetaData.Checked)
        pDataProvider.Request.Properties.SetSupppressRepeatedKeyValues(cbxDisplaySuppressRepeatedKeyValues.Checked)
        pDataProvider.Request.Properties.SetDisplayScalingFactor(cbxDisplayScalingFactors.Checked)
        pDataProvider.Request.Properties.SetAllowInput(cbxDisplayAllowInput.Checked)
    End Sub

    ''' <summary>
    ''' Collects the InfoObject of each dimension, in the row order of the DataTable behind each
    ''' list box. Every cell under cColumnKey must hold a BExDimension, or the cast throws. A list
    ''' box with no data source yields an empty list for that axis. For example, column rows A then
    ''' B give listOfColumns = {A, B}.
    ''' </summary>
    Private Sub ApplyPropertiesTabNavigation()
        Dim maIDataTable As DataTable
        Dim maIDataRow As DataRow
        Dim listOfColumns As New ArrayList
        If lbxNavigationStateColumns.DataSource IsNot Nothing Then
            maIDataTable = CType(lbxNavigationStateColumns.DataSource, DataTable)
            If maIDataTable IsNot Nothing Then
                If maIDataTable.Rows IsNot Nothing Then
                    For Each maIDataRow In maIDataTable.Rows
                        listOfColumns.Add(CType(maIDataRow(cColumnKey), BExDimension).InfoObject)
                    Next
                End If
            End If
        End If
        Dim listOfRows As New ArrayList
        If lbxNavigationStateRows.DataSource IsNot Nothing Then
            maIDataTable = CType(lbxNavigationStateRows.DataSource, DataTable)
            If maIDataTable IsNot Nothing Then
                If maIDataTable.Rows IsNot Nothing Then
                    For Each maIDataRow In maIDataTable.Rows
                        listOfRows.Add(CType(maIDataRow(cColumnKey), BExDimension).InfoObject)
                    Next
                End If
            End If
        End If
        Dim listOfSlicers As New ArrayList
        If lbxNavigationStateSlicer.DataSource IsNot Nothing Then
            maIDataTable = CType(lbxNavigationStateSlicer.DataSource, DataTable)
            If maIDataTable IsNot Nothing AndAlso maIDataTable.Rows IsNot Nothing Then
                For Each maIDataRow In maIDataTable.Rows
                    listOfSlicers.Add(CType(maIDataRow(cColumnKey), BExDimension).InfoObject)
                Next
            End If
        End If
        ' The rows list is passed first even though the columns list was gathered first; the
        ' argument order follows the setter's signature, not the order of collection.
        pDataProvider.Request.Dimensions.SetNavigationState(listOfRows, listOfColumns, listOfSlicers, True)
    End Sub

    ''' <summary>
    ''' Each presentation setting is sent only when its drop-down exists and has a selection. With
    ''' no selection, no setter call is made for that setting.
    ''' </summary>
    Private Sub ApplyPropertiesTabPresentation()
        If Not drdnPresentationResultPositionColumns Is Nothing AndAlso Not drdnPresentationResultPositionColumns.SelectedValue Is Nothing Then
            pDataProvider.Request.Properties.SetResultPositionColumns(CType(drdnPresentationResultPositionColumns.SelectedValue, BExProperties.BExResultPositionColumns))
        End If
        If Not drdnPresentationResultPositionRows Is Nothing AndAlso Not drdnPresentationResultPositionRows.SelectedValue Is Nothing Then
            pDataProvider.Request.Properties.SetResultPositionRows(CType(drdnPresentationResultPositionRows.SelectedValue, BExProperties.BExResultPositionRows))
        End If
        If Not drdnPresentationDisplayOfZeros Is Nothing AndAlso Not drdnPresentationDisplayOfZeros.SelectedValue Is Nothing Then
            ' The show-zero-as text is sent with every zero-presentation choice, not only with one
            ' that uses it.
            pDataProvider.Request.Properties.SetZeroPresentation(CType(drdnPresentationDisplayOfZeros.SelectedValue, BExProperties.BExZeroPresentation), tbxPresentationShowZeroAs.Text)
        End If
        If Not drdnPresentationDisplayOfSigns Is Nothing AndAlso Not drdnPresentationDisplayOfSigns.SelectedValue Is Nothing Then
            pDataProvider.Request.Properties.SetSignPresentation(CType(drdnPresentationDisplayOfSigns.SelectedValue, BExProperties.BExSignPresentation))
        End If
    End Sub

    ''' <summary>
    ''' Has no body; the fields on the properties tab are not written back to the request.
    ''' </summary>
    Private Sub ApplyPropertiesTabProperties()

    End Sub

    ''' <summary>
    ''' Unlike the presentation tab, this always calls the setter. A missing selection falls back to
    ''' enum value 0 for both the suppression and the axis, and the two structure checkboxes pass
    ''' their Checked state unchanged.
    ''' </summary>
    Private Sub ApplyPropertiesTabZeroSuppression()
        Dim suppression As BExProperties.BExZeroSuppression = 0

        If Not drdnZeroSuppression Is Nothing AndAlso Not drdnZeroSuppression.SelectedValue Is Nothing Then
            suppression = CType(drdnZeroSuppression.SelectedValue, BExProperties.BExZeroSuppression)
        End If
        Dim axis As BExProperties.BExZeroSuppressionAxis = 0
        If Not drdnZeroSuppressionApplyTo Is Nothing AndAlso Not drdnZeroSuppressionApplyTo.SelectedValue Is Nothing Then
            axis = CType(drdnZeroSuppressionApplyTo.SelectedValue, BExProperties.BExZeroSuppressionAxis)
        End If

        pDataProvider.Request.Properties.SetZeroSuppression(suppression, axis, cbxZeroSuppressionApplyToStructure1.Checked, cbxZeroSuppressionApplyToStructure2.Checked)
    End Sub

    ''' <summary>
    ''' Fills in all static UI content, then selects tab index 0, so the dialog opens on the first
    ''' page whatever tab the designer last saved. TabPages(0) throws ArgumentOutOfRangeException if
    ''' the control has no pages.
    ''' </summary>
    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
        InitTooltips()
        tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages(0)
    End Sub

    ''' <summary>
    ''' Gives screen readers a name, and for the lists a role and description, for each interactive
    ''' control. Several controls share one text; for example, the group box and both view radio
    ''' buttons are all named PresentTheDataIn.
    ''' </summary>
    Private Sub InitAccessibility()
        ' Navigation State
        ' - Columns list
        lbxNavigationStateColumns.AccessibleName = BExAddInTexts.Columns
        lbxNavigationStateColumns.AccessibleDescription = BExAddInTexts.Columns
        lbxNavigationStateColumns.AccessibleRole = Windows.Forms.AccessibleRole.List
        ' - Rows list
        lbxNavigationStateRows.AccessibleName = BExAddInTexts.Rows
        lbxNavigationStateRows.AccessibleRole = Windows.Forms.AccessibleRole.List
        lbxNavigationStateRows.AccessibleDescription = BExAddInTexts.Rows
        ' - Pages list
        lbxNavigationStateSlicer.AccessibleName = BExAddInTexts.FreeCharacteristics
        lbxNavigationStateSlicer.AccessibleRole = Windows.Forms.AccessibleRole.List
        lbxNavigationStateSlicer.AccessibleDescription = BExAddInTexts.FreeCharacteristics

        ' - Move button
        ' -- Buttons Column -> Row, Row -> Column, Row -> Pages, Pages -> Row
        btnNavigationStateMoveColToRow.AccessibleName = BExAddInTexts.MoveSelectedDimensionFromColumnsToTheRows
        btnNavigationStateMoveRowToCol.AccessibleName = BExAddInTexts.MoveSelectedDimensionFromRowsToTheColumns
        btnNavigationStateMoveRowToSlicer.AccessibleName = BExAddInTexts.MoveSelectedDimensionFromRowsToTheFreeCharacteristics
        btnNavigationStateMoveSlicerToRow.AccessibleName = BExAddInTexts.MoveSelectedDimensionFromFreeCharateristicsToTheRows
        ' -- Buttons Column moving 
        btnNavigationStateMoveDownColumns.AccessibleName = BExAddInTexts.MoveDownCol
        btnNavigationStateMoveUpColumns.AccessibleName = BExAddInTexts.MoveUpCol
        btnNavigationStateMoveDownTotalColumns.AccessibleName = BExAddInTexts.MoveBottomCol
        btnNavigationStateMoveUpTotalColumns.AccessibleName = BExAddInTexts.MoveTopCol
        ' -- Buttons Row moving 
        btnNavigationStateMoveDownRows.AccessibleName = BExAddInTexts.MoveDownRows
        btnNavigationStateMoveUpRows.AccessibleName = BExAddInTexts.MoveUpRows
        btnNavigationStateMoveDownTotalRows.AccessibleName = BExAddInTexts.MoveBottomRows
        btnNavigationStateMoveUpTotalRows.AccessibleName = BExAddInTexts.MoveTopRows
        ' -- Buttons Page moving 
        btnNavigationStateMoveDownSlicer.AccessibleName = BExAddInTexts.MoveDownFree
        btnNavigationStateMoveUpSlicer.AccessibleName = BExAddInTexts.MoveUpFree
        btnNavigationStateMoveDownTotalSlicer.AccessibleName = BExAddInTexts.MoveBottomFree
        btnNavigationStateMoveUpTotalSlicer.AccessibleName = BExAddInTexts.MoveTopFree
        ' Data Formatting
        ' - Presentation
        grbDataFormattingPresentTheDataIn.AccessibleName = BExAddInTexts.PresentTheDataIn
        rdbDataFormattingTabularView.AccessibleName = BExAddInTexts.PresentTheDataIn
        rdbDataFormattingOlapView.AccessibleName = BExAddInTexts.PresentTheDataIn
        ' - Universal Hierarchy 
        drdnDataFormattingUniversalHierarchyColumns.AccessibleName = BExAddInTexts.DisplayTheColumnsHierarchicallyAndExpandTill
        drdnDataFormattingUniversalHierarchyRows.AccessibleName = BExAddInTexts.DisplayTheRowsHierarchicallyAndExpandTill

        ' Presentation Option 
        drdnPresentationDisplayOfSigns.AccessibleName = BExAddInTexts.DisplayOfSigns
        drdnPresentationDisplayOfZeros.AccessibleName = BExAddInTexts.DisplayOfZeros
        drdnPresentationResultPositionColumns.AccessibleName = BExAddInTexts.ResultPositionForTheColumns
        drdnPresentationResultPositionRows.AccessibleName = BExAddInTexts.ResultPositionForTheRows
        tbxPresentationShowZeroAs.AccessibleName = BExAddInTexts.ShowZerosAs

        ' Currency Conversion 
        drdnCurrConvCurrencies.AccessibleName = BExAddInTexts.ConvertToCurrency
        ' DropList is set explicitly so these drop-downs are announced as selection-only lists.
        drdnCurrConvCurrencies.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        drdnCurrConvTranslations.AccessibleName = BExAddInTexts.UseCurrencyTranslation
        drdnCurrConvTranslations.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList

        drdnZeroSuppression.AccessibleName = BExAddInTexts.ZeroSuppression
        drdnZeroSuppressionApplyTo.AccessibleName = BExAddInTexts.ApplyTo

        ' Properties
        tbxPropertiesOwner.AccessibleName = BExAddInTexts.Author
        tbxPropertiesChangedAt.AccessibleName = BExAddInTexts.ChangedAt
        tbxPropertiesLastChangedBy.AccessibleName = BExAddInTexts.LastChangedBy
        'Conditions
        lbxConditions.AccessibleName = BExAddInTexts.Conditions
        lbxConditions.AccessibleDescription = BExAddInTexts.Conditions
        lbxConditions.AccessibleRole = System.Windows.Forms.AccessibleRole.List
        lbxExceptions.AccessibleName = BExAddInTexts.Exceptions
        lbxExceptions.AccessibleDescription = BExAddInTexts.Exceptions
        lbxExceptions.AccessibleRole = System.Windows.Forms.AccessibleRole.List

    End Sub

    ''' <summary>
    ''' Help is set up only while a connection exists; otherwise the help provider keeps no
    ''' namespace. The documentation URL comes from BExURLServices for the Query topic.
    ''' </summary>
    Private Sub InitHelpInfo()
        If CommunicationFactory.Connected Then
            Try
                hlpQueryProperties.HelpNamespace = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.Query, "", Nothing)
                hlpQueryProperties.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Index)
            Catch ex As BExRfcException
                Dim bEx As New BExApplication.BExConnectionLostException(ex, Nothing)
                Dim serverError As New BExServerError(bEx)
                serverError.ShowDialog()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every button draws from the shared small image list, so each index must lie within that
    ''' list's count. The up, down, top and bottom buttons use the same index set for columns, rows
    ''' and slicer, so the three groups look alike.
    ''' </summary>
    Private Sub InitIcons()
        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450

        btnNavigationStateMoveColToRow.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveColToRow.ImageIndex = 20
        btnNavigationStateMoveRowToCol.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveRowToCol.ImageIndex = 19
        btnNavigationStateMoveRowToSlicer.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveRowToSlicer.ImageIndex = 20
        btnNavigationStateMoveSlicerToRow.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveSlicerToRow.ImageIndex = 19
        btnNavigationStateMoveColToRow.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveColToRow.ImageIndex = 20

        btnNavigationStateMoveDownColumns.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownColumns.ImageIndex = 18
        btnNavigationStateMoveDownTotalColumns.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownTotalColumns.ImageIndex = 17
        btnNavigationStateMoveUpColumns.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpColumns.ImageIndex = 22
        btnNavigationStateMoveUpTotalColumns.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpTotalColumns.ImageIndex = 21
        btnNavigationStateMoveDownRows.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownTotalRows.ImageIndex = 17
        btnNavigationStateMoveDownTotalRows.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownRows.ImageIndex = 18
        btnNavigationStateMoveUpRows.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpRows.ImageIndex = 22
        btnNavigationStateMoveUpTotalRows.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpTotalRows.ImageIndex = 21
        btnNavigationStateMoveDownSlicer.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownSlicer.ImageIndex = 18
        btnNavigationStateMoveDownTotalSlicer.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveDownTotalSlicer.ImageIndex = 17
        btnNavigationStateMoveUpSlicer.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpSlicer.ImageIndex = 22
        btnNavigationStateMoveUpTotalSlicer.ImageList = BExSharedImageList.SmallImageList
        btnNavigationStateMoveUpTotalSlicer.ImageIndex = 21
    End Sub

    ''' <summary>
    ''' Sets localized captions from BExAddInTexts for every tab, label, checkbox and radio button.
    ''' The list boxes also receive their descriptions here, so those values match what
    ''' InitAccessibility set.
    ''' </summary>
    Private Sub InitTexts()
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        tabNavigationState.Text = BExAddInTexts.NavigationState
        tabDataFormatting.Text = BExAddInTexts.DataFormatting
        tabPresentationOptions.Text = BExAddInTexts.PresentationOptions
        tabDisplayOptions.Text = BExAddInTexts.DisplayOptions
        tabCurrencyConversion.Text = BExAddInTexts.CurrencyConversion
        tabZeroSuppression.Text = BExAddInTexts.ZeroSuppression
        tabProperties.Text = BExAddInTexts.Properties
        tabConditions.Text = BExAddInTexts.Conditions
        tabExceptions.Text = BExAddInTexts.Exceptions

        lblNavigationStateColumns.Text = BExAddInTexts.Columns
        lbxNavigationStateColumns.Text = BExAddInTexts.Columns
        lbxNavigationStateColumns.AccessibleDescription = BExAddInTexts.Columns
        lblNavigationStateReorderColumns.Text = BExAddInTexts.ChangeOrder
        lblNavigationStateRows.Text = BExAddInTexts.Rows
        lbxNavigationStateRows.Text = BExAddInTexts.Rows
        lbxNavigationStateRows.AccessibleDescription = BExAddInTexts.Rows
        lblNavigationStateReorderRows.Text = BExAddInTexts.ChangeOrder
        lblNavigationStateSlicer.Text = BExAddInTexts.FreeCharacteristics
        lbxNavigationStateSlicer.Text = BExAddInTexts.FreeCharacteristics
        lbxNavigationStateSlicer.AccessibleDescription = BExAddInTexts.FreeCharacteristics
        lblNavigationStateReorderSlicer.Text = BExAddInTexts.ChangeOrder

        grbDataFormattingPresentTheDataIn.Text = BExAddInTexts.PresentTheDataIn
        rdbDataFormattingTabularView.Text = BExAddInTexts.TabularView
        rdbDataFormattingOlapView.Text = BExAddInTexts.MultidimensionalView
        cbxDataFormattingUniversalHierarchyColumns.Text = BExAddInTexts.DisplayTheColumnsHierarchicallyAndExpandTill
        cbxDataFormattingUniversalHierarchyRows.Text = BExAddInTexts.DisplayTheRowsHierarchicallyAndExpandTill

        lblPresentationResultPositionRows.Text = BExAddInTexts.ResultPositionForTheRows
        lblPresentationResultPositionColumns.Text = BExAddInTexts.ResultPositionForTheColumns
        lblPresentationDisplayOfSigns.Text = BExAddInTexts.DisplayOfSigns
        lblPresentationDisplayOfZeros.Text = BExAddInTexts.DisplayOfZeros
        lblPresentationShowZerosAs.Text = BExAddInTexts.ShowZerosAs

        cbxDisplayDocumentsOnData.Text = BExAddInTexts.DisplayDocumentLinksOnData
        cbxDisplayDocumentsOnMasterData.Text = BExAddInTexts.DisplayDocumentLinksOnMasterData
        cbxDisplayDocumentsOnMetaData.Text = BExAddInTexts.DisplayDocumentLinksOnMetaData
        cbxDisplayScalingFactors.Text = BExAddInTexts.DisplayScalingFactors
        cbxDisplaySuppressRepeatedKeyValues.Text = BExAddInTexts.SuppressRepeatedKeyValues
        cbxDisplayAllowInput.Text = BExAddInTexts.AllowInput

        rdbCurrConvShowOriginalCurrency.Text = BExAddInTexts.ShowOriginalCurrency
        ' The currency radio buttons get their accessible role and name here, together with their
        ' caption, so all three always match.
        rdbCurrConvShowOriginalCurrency.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        rdbCurrConvShowOriginalCurrency.AccessibleName = BExAddInTexts.ShowOriginalCurrency
        rdbCurrConvConvertAsDefinedInQD.Text = BExAddInTexts.ConverttoCurrencyAsDefinedinQuery
        rdbCurrConvConvertAsDefinedInQD.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        rdbCurrConvConvertAsDefinedInQD.AccessibleName = BExAddInTexts.ConverttoCurrencyAsDefinedinQuery
        rdbCurrConvConvertToCurrency.Text = BExAddInTexts.ConvertToCurrency
        rdbCurrConvConvertToCurrency.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
        rdbCurrConvConvertToCurrency.AccessibleName = BExAddInTexts.ConvertToCurrency
        lblCurrConvTranslations.Text = BExAddInTexts.UseCurrencyTranslation
        cbxCurrConvConsiderQueryDefintion.Text = BExAddInTexts.ConsiderQueryDefinition

        lblZeroSuppression.Text = BExAddInTexts.ZeroSuppression
        lblZeroSuppressionApplyTo.Text = BExAddInTexts.ApplyTo

        lblPropertiesOwner.Text = BExAddInTexts.Author
        lblPropertiesChangedAt.Text = BExAddInTexts.ChangedAt
        lblPropertiesLastChangedBy.Text = BExAddInTexts.LastChangedBy
        lbxConditions.Text = BExAddInTexts.Conditions
        tabExceptions.Text = BExAddInTexts.Exceptions
    End Sub

    ''' <summary>
    ''' Only the navigation buttons get tooltips. Each tooltip reuses the string that
    ''' InitAccessibility gave the same button as its accessible name, so the hovered text and the
    ''' spoken text agree.
    ''' </summary>
    Private Sub InitTooltips()
        ' Navigation State 
        ' - Dimension must have to column 
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveColToRow, BExAddInTexts.MoveSelectedDimensionFromColumnsToTheRows)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveRowToCol, BExAddInTexts.MoveSelectedDimensionFromRowsToTheColumns)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveRowToSlicer, BExAddInTexts.MoveSelectedDimensionFromRowsToTheFreeCharacteristics)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveSlicerToRow, BExAddInTexts.MoveSelectedDimensionFromFreeCharateristicsToTheRows)
        ' -- Buttons Column moving 
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownColumns, BExAddInTexts.MoveDownCol)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpColumns, BExAddInTexts.MoveUpCol)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownTotalColumns, BExAddInTexts.MoveBottomCol)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpTotalColumns, BExAddInTexts.MoveTopCol)
        ' -- Buttons Row moving 
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownRows, BExAddInTexts.MoveDownRows)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpRows, BExAddInTexts.MoveUpRows)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownTotalRows, BExAddInTexts.MoveBottomRows)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpTotalRows, BExAddInTexts.MoveTopRows)
        ' -- Buttons Page moving 
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownSlicer, BExAddInTexts.MoveDownFree)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpSlicer, BExAddInTexts.MoveUpFree)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveDownTotalSlicer, BExAddInTexts.MoveBottomFree)
        ttpLocalQueryProp.SetToolTip(btnNavigationStateMoveUpTotalSlicer, BExAddInTexts.MoveTopFree)
    End Sub

    ''' <summary>
    ''' BExConnect.DisplayTechnicalNames is reached through the type, so flipping it here changes
    ''' labels for every reader of that flag, not just this form. The flip must come before
    ''' SetTechnicalNames, so that the labels it rebuilds through Text, CurrencyText and
    ''' TranslationText see the new value.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

End Class
