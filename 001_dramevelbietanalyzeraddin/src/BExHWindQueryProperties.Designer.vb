Partial Friend NotInheritable Class BExHWindQueryProperties
	Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExHWindQueryProperties))
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.btnOkay = New System.Windows.Forms.Button()
		Me.btnTechnicalNames = New System.Windows.Forms.Button()
		Me.tabDataFormatting = New System.Windows.Forms.TabPage()
		Me.grbDataFormattingPresentTheDataIn = New System.Windows.Forms.GroupBox()
		Me.rdbDataFormattingTabularView = New System.Windows.Forms.RadioButton()
		Me.rdbDataFormattingOlapView = New System.Windows.Forms.RadioButton()
		Me.cbxDataFormattingUniversalHierarchyColumns = New System.Windows.Forms.CheckBox()
		Me.drdnDataFormattingUniversalHierarchyColumns = New System.Windows.Forms.ComboBox()
		Me.cbxDataFormattingUniversalHierarchyRows = New System.Windows.Forms.CheckBox()
		Me.drdnDataFormattingUniversalHierarchyRows = New System.Windows.Forms.ComboBox()
		Me.tabPresentationOptions = New System.Windows.Forms.TabPage()
		Me.drdnPresentationResultPositionColumns = New System.Windows.Forms.ComboBox()
		Me.lblPresentationResultPositionColumns = New System.Windows.Forms.Label()
		Me.tbxPresentationShowZeroAs = New System.Windows.Forms.TextBox()
		Me.drdnPresentationDisplayOfZeros = New System.Windows.Forms.ComboBox()
		Me.drdnPresentationDisplayOfSigns = New System.Windows.Forms.ComboBox()
		Me.drdnPresentationResultPositionRows = New System.Windows.Forms.ComboBox()
		Me.lblPresentationDisplayOfZeros = New System.Windows.Forms.Label()
		Me.lblPresentationShowZerosAs = New System.Windows.Forms.Label()
		Me.lblPresentationDisplayOfSigns = New System.Windows.Forms.Label()
		Me.lblPresentationResultPositionRows = New System.Windows.Forms.Label()
		Me.tabDisplayOptions = New System.Windows.Forms.TabPage()
		Me.cbxDisplayAllowInput = New System.Windows.Forms.CheckBox()
		Me.cbxDisplayDocumentsOnMasterData = New System.Windows.Forms.CheckBox()
		Me.cbxDisplaySuppressRepeatedKeyValues = New System.Windows.Forms.CheckBox()
		Me.cbxDisplayScalingFactors = New System.Windows.Forms.CheckBox()
		Me.cbxDisplayDocumentsOnMetaData = New System.Windows.Forms.CheckBox()
		Me.cbxDisplayDocumentsOnData = New System.Windows.Forms.CheckBox()
		Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
		Me.tabNavigationState = New System.Windows.Forms.TabPage()
		Me.btnNavigationStateMoveUpTotalColumns = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveDownTotalColumns = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveUpTotalRows = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveDownTotalRows = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveDownTotalSlicer = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveUpTotalSlicer = New System.Windows.Forms.Button()
		Me.lblNavigationStateSlicer = New System.Windows.Forms.Label()
		Me.lbxNavigationStateSlicer = New System.Windows.Forms.ListBox()
		Me.ctmNavigation = New System.Windows.Forms.ContextMenu()
		Me.lblNavigationStateRows = New System.Windows.Forms.Label()
		Me.lbxNavigationStateRows = New System.Windows.Forms.ListBox()
		Me.lblNavigationStateColumns = New System.Windows.Forms.Label()
		Me.lbxNavigationStateColumns = New System.Windows.Forms.ListBox()
		Me.lblNavigationStateReorderColumns = New System.Windows.Forms.Label()
		Me.lblNavigationStateReorderRows = New System.Windows.Forms.Label()
		Me.lblNavigationStateReorderSlicer = New System.Windows.Forms.Label()
		Me.btnNavigationStateMoveDownColumns = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveUpColumns = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveRowToCol = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveColToRow = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveSlicerToRow = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveRowToSlicer = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveDownRows = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveUpRows = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveDownSlicer = New System.Windows.Forms.Button()
		Me.btnNavigationStateMoveUpSlicer = New System.Windows.Forms.Button()
		Me.tabCurrencyConversion = New System.Windows.Forms.TabPage()
		Me.rdbCurrConvConvertAsDefinedInQD = New System.Windows.Forms.RadioButton()
		Me.cbxCurrConvConsiderQueryDefintion = New System.Windows.Forms.CheckBox()
		Me.drdnCurrConvTranslations = New System.Windows.Forms.ComboBox()
		Me.lblCurrConvTranslations = New System.Windows.Forms.Label()
		Me.drdnCurrConvCurrencies = New System.Windows.Forms.ComboBox()
		Me.rdbCurrConvConvertToCurrency = New System.Windows.Forms.RadioButton()
		Me.rdbCurrConvShowOriginalCurrency = New System.Windows.Forms.RadioButton()
		Me.tabZeroSuppression = New System.Windows.Forms.TabPage()
		Me.cbxZeroSuppressionApplyToStructure2 = New System.Windows.Forms.CheckBox()
		Me.cbxZeroSuppressionApplyToStructure1 = New System.Windows.Forms.CheckBox()
		Me.drdnZeroSuppressionApplyTo = New System.Windows.Forms.ComboBox()
		Me.lblZeroSuppressionApplyTo = New System.Windows.Forms.Label()
		Me.lblZeroSuppression = New System.Windows.Forms.Label()
		Me.drdnZeroSuppression = New System.Windows.Forms.ComboBox()
		Me.tabProperties = New System.Windows.Forms.TabPage()
		Me.tbxPropertiesLastChangedBy = New System.Windows.Forms.TextBox()
		Me.tbxPropertiesChangedAt = New System.Windows.Forms.TextBox()
		Me.tbxPropertiesOwner = New System.Windows.Forms.TextBox()
		Me.lblPropertiesChangedAt = New System.Windows.Forms.Label()
		Me.lblPropertiesLastChangedBy = New System.Windows.Forms.Label()
		Me.lblPropertiesOwner = New System.Windows.Forms.Label()
		Me.tabConditions = New System.Windows.Forms.TabPage()
		Me.lbxConditions = New System.Windows.Forms.ListBox()
		Me.tabExceptions = New System.Windows.Forms.TabPage()
		Me.lbxExceptions = New System.Windows.Forms.ListBox()
		Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.ttpLocalQueryProp = New System.Windows.Forms.ToolTip(Me.components)
		Me.hlpQueryProperties = New System.Windows.Forms.HelpProvider()
		Me.tabDataFormatting.SuspendLayout()
		Me.grbDataFormattingPresentTheDataIn.SuspendLayout()
		Me.tabPresentationOptions.SuspendLayout()
		Me.tabDisplayOptions.SuspendLayout()
		Me.tabCtrlProperties.SuspendLayout()
		Me.tabNavigationState.SuspendLayout()
		Me.tabCurrencyConversion.SuspendLayout()
		Me.tabZeroSuppression.SuspendLayout()
		Me.tabProperties.SuspendLayout()
		Me.tabConditions.SuspendLayout()
		Me.tabExceptions.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(720, 264)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(80, 22)
		Me.btnCancel.TabIndex = 4
		Me.btnCancel.Text = "Cancel"
		'
		'btnOkay
		'
		Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOkay.Location = New System.Drawing.Point(632, 264)
		Me.btnOkay.Name = "btnOkay"
		Me.btnOkay.Size = New System.Drawing.Size(80, 22)
		Me.btnOkay.TabIndex = 3
		Me.btnOkay.Text = "OK"
		'
		'btnTechnicalNames
		'
		Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnTechnicalNames.Image = CType(resources.GetObject("btnTechnicalNames.Image"), System.Drawing.Image)
		Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 264)
		Me.btnTechnicalNames.Name = "btnTechnicalNames"
		Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
		Me.btnTechnicalNames.TabIndex = 2
		'
		'tabDataFormatting
		'
		Me.tabDataFormatting.Controls.Add(Me.grbDataFormattingPresentTheDataIn)
		Me.tabDataFormatting.Location = New System.Drawing.Point(4, 22)
		Me.tabDataFormatting.Name = "tabDataFormatting"
		Me.tabDataFormatting.Size = New System.Drawing.Size(784, 222)
		Me.tabDataFormatting.TabIndex = 0
		Me.tabDataFormatting.Text = "Data formatting "
		'
		'grbDataFormattingPresentTheDataIn
		'
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.rdbDataFormattingTabularView)
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.rdbDataFormattingOlapView)
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.cbxDataFormattingUniversalHierarchyColumns)
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.drdnDataFormattingUniversalHierarchyColumns)
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.cbxDataFormattingUniversalHierarchyRows)
		Me.grbDataFormattingPresentTheDataIn.Controls.Add(Me.drdnDataFormattingUniversalHierarchyRows)
		Me.grbDataFormattingPresentTheDataIn.Location = New System.Drawing.Point(8, 8)
		Me.grbDataFormattingPresentTheDataIn.Name = "grbDataFormattingPresentTheDataIn"
		Me.grbDataFormattingPresentTheDataIn.Size = New System.Drawing.Size(360, 192)
		Me.grbDataFormattingPresentTheDataIn.TabIndex = 7
		Me.grbDataFormattingPresentTheDataIn.TabStop = False
		Me.grbDataFormattingPresentTheDataIn.Text = "Present the data in"
		'
		'rdbDataFormattingTabularView
		'
		Me.rdbDataFormattingTabularView.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.rdbDataFormattingTabularView.Location = New System.Drawing.Point(8, 24)
		Me.rdbDataFormattingTabularView.Name = "rdbDataFormattingTabularView"
		Me.rdbDataFormattingTabularView.Size = New System.Drawing.Size(176, 24)
		Me.rdbDataFormattingTabularView.TabIndex = 1
		Me.rdbDataFormattingTabularView.Text = "tabular view"
		'
		'rdbDataFormattingOlapView
		'
		Me.rdbDataFormattingOlapView.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.rdbDataFormattingOlapView.Location = New System.Drawing.Point(8, 56)
		Me.rdbDataFormattingOlapView.Name = "rdbDataFormattingOlapView"
		Me.rdbDataFormattingOlapView.Size = New System.Drawing.Size(192, 24)
		Me.rdbDataFormattingOlapView.TabIndex = 2
		Me.rdbDataFormattingOlapView.Text = "multidimensional view"
		'
		'cbxDataFormattingUniversalHierarchyColumns
		'
		Me.cbxDataFormattingUniversalHierarchyColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDataFormattingUniversalHierarchyColumns.Location = New System.Drawing.Point(24, 80)
		Me.cbxDataFormattingUniversalHierarchyColumns.Name = "cbxDataFormattingUniversalHierarchyColumns"
		Me.cbxDataFormattingUniversalHierarchyColumns.Size = New System.Drawing.Size(280, 24)
		Me.cbxDataFormattingUniversalHierarchyColumns.TabIndex = 3
		Me.cbxDataFormattingUniversalHierarchyColumns.Text = "display the columns hierarchically, and expand till"
		'
		'drdnDataFormattingUniversalHierarchyColumns
		'
		Me.drdnDataFormattingUniversalHierarchyColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnDataFormattingUniversalHierarchyColumns.Enabled = False
		Me.drdnDataFormattingUniversalHierarchyColumns.Location = New System.Drawing.Point(40, 104)
		Me.drdnDataFormattingUniversalHierarchyColumns.Name = "drdnDataFormattingUniversalHierarchyColumns"
		Me.drdnDataFormattingUniversalHierarchyColumns.Size = New System.Drawing.Size(248, 21)
		Me.drdnDataFormattingUniversalHierarchyColumns.TabIndex = 4
		'
		'cbxDataFormattingUniversalHierarchyRows
		'
		Me.cbxDataFormattingUniversalHierarchyRows.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDataFormattingUniversalHierarchyRows.Location = New System.Drawing.Point(24, 136)
		Me.cbxDataFormattingUniversalHierarchyRows.Name = "cbxDataFormattingUniversalHierarchyRows"
		Me.cbxDataFormattingUniversalHierarchyRows.Size = New System.Drawing.Size(264, 16)
		Me.cbxDataFormattingUniversalHierarchyRows.TabIndex = 5
		Me.cbxDataFormattingUniversalHierarchyRows.Text = "display the rows hierarchically and expand till"
		'
		'drdnDataFormattingUniversalHierarchyRows
		'
		Me.drdnDataFormattingUniversalHierarchyRows.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnDataFormattingUniversalHierarchyRows.Enabled = False
		Me.drdnDataFormattingUniversalHierarchyRows.Location = New System.Drawing.Point(40, 160)
		Me.drdnDataFormattingUniversalHierarchyRows.Name = "drdnDataFormattingUniversalHierarchyRows"
		Me.drdnDataFormattingUniversalHierarchyRows.Size = New System.Drawing.Size(248, 21)
		Me.drdnDataFormattingUniversalHierarchyRows.TabIndex = 6
		'
		'tabPresentationOptions
		'
		Me.tabPresentationOptions.Controls.Add(Me.drdnPresentationResultPositionColumns)
		Me.tabPresentationOptions.Controls.Add(Me.lblPresentationResultPositionColumns)
		Me.tabPresentationOptions.Controls.Add(Me.tbxPresentationShowZeroAs)
		Me.tabPresentationOptions.Controls.Add(Me.drdnPresentationDisplayOfZeros)
		Me.tabPresentationOptions.Controls.Add(Me.drdnPresentationDisplayOfSigns)
		Me.tabPresentationOptions.Controls.Add(Me.drdnPresentationResultPositionRows)
		Me.tabPresentationOptions.Controls.Add(Me.lblPresentationDisplayOfZeros)
		Me.tabPresentationOptions.Controls.Add(Me.lblPresentationShowZerosAs)
		Me.tabPresentationOptions.Controls.Add(Me.lblPresentationDisplayOfSigns)
		Me.tabPresentationOptions.Controls.Add(Me.lblPresentationResultPositionRows)
		Me.tabPresentationOptions.Location = New System.Drawing.Point(4, 22)
		Me.tabPresentationOptions.Name = "tabPresentationOptions"
		Me.tabPresentationOptions.Size = New System.Drawing.Size(784, 222)
		Me.tabPresentationOptions.TabIndex = 1
		Me.tabPresentationOptions.Text = "Presentation options"
		'
		'drdnPresentationResultPositionColumns
		'
		Me.drdnPresentationResultPositionColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnPresentationResultPositionColumns.Items.AddRange(New Object() {"bottom/right", "top/left", "bottom/left", "top/right"})
		Me.drdnPresentationResultPositionColumns.Location = New System.Drawing.Point(240, 24)
		Me.drdnPresentationResultPositionColumns.Name = "drdnPresentationResultPositionColumns"
		Me.drdnPresentationResultPositionColumns.Size = New System.Drawing.Size(200, 21)
		Me.drdnPresentationResultPositionColumns.TabIndex = 2
		'
		'lblPresentationResultPositionColumns
		'
		Me.lblPresentationResultPositionColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPresentationResultPositionColumns.Location = New System.Drawing.Point(240, 8)
		Me.lblPresentationResultPositionColumns.Name = "lblPresentationResultPositionColumns"
		Me.lblPresentationResultPositionColumns.Size = New System.Drawing.Size(200, 16)
		Me.lblPresentationResultPositionColumns.TabIndex = 0
		Me.lblPresentationResultPositionColumns.Text = "Result position of the columns"
		'
		'tbxPresentationShowZeroAs
		'
		Me.tbxPresentationShowZeroAs.Location = New System.Drawing.Point(8, 120)
		Me.tbxPresentationShowZeroAs.Name = "tbxPresentationShowZeroAs"
		Me.tbxPresentationShowZeroAs.Size = New System.Drawing.Size(200, 20)
		Me.tbxPresentationShowZeroAs.TabIndex = 5
		'
		'drdnPresentationDisplayOfZeros
		'
		Me.drdnPresentationDisplayOfZeros.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnPresentationDisplayOfZeros.Items.AddRange(New Object() {"with currency/unit", "without currency/unit", "as empty cell", "show zeros as"})
		Me.drdnPresentationDisplayOfZeros.Location = New System.Drawing.Point(240, 72)
		Me.drdnPresentationDisplayOfZeros.Name = "drdnPresentationDisplayOfZeros"
		Me.drdnPresentationDisplayOfZeros.Size = New System.Drawing.Size(200, 21)
		Me.drdnPresentationDisplayOfZeros.TabIndex = 4
		'
		'drdnPresentationDisplayOfSigns
		'
		Me.drdnPresentationDisplayOfSigns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnPresentationDisplayOfSigns.Items.AddRange(New Object() {"-5", "5-", "(5)", ""})
		Me.drdnPresentationDisplayOfSigns.Location = New System.Drawing.Point(8, 72)
		Me.drdnPresentationDisplayOfSigns.Name = "drdnPresentationDisplayOfSigns"
		Me.drdnPresentationDisplayOfSigns.Size = New System.Drawing.Size(200, 21)
		Me.drdnPresentationDisplayOfSigns.TabIndex = 3
		'
		'drdnPresentationResultPositionRows
		'
		Me.drdnPresentationResultPositionRows.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnPresentationResultPositionRows.Items.AddRange(New Object() {"bottom/right", "top/left", "bottom/left", "top/right"})
		Me.drdnPresentationResultPositionRows.Location = New System.Drawing.Point(8, 24)
		Me.drdnPresentationResultPositionRows.Name = "drdnPresentationResultPositionRows"
		Me.drdnPresentationResultPositionRows.Size = New System.Drawing.Size(200, 21)
		Me.drdnPresentationResultPositionRows.TabIndex = 1
		'
		'lblPresentationDisplayOfZeros
		'
		Me.lblPresentationDisplayOfZeros.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPresentationDisplayOfZeros.Location = New System.Drawing.Point(240, 56)
		Me.lblPresentationDisplayOfZeros.Name = "lblPresentationDisplayOfZeros"
		Me.lblPresentationDisplayOfZeros.Size = New System.Drawing.Size(200, 16)
		Me.lblPresentationDisplayOfZeros.TabIndex = 0
		Me.lblPresentationDisplayOfZeros.Text = "Display of Zeros"
		'
		'lblPresentationShowZerosAs
		'
		Me.lblPresentationShowZerosAs.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPresentationShowZerosAs.Location = New System.Drawing.Point(8, 104)
		Me.lblPresentationShowZerosAs.Name = "lblPresentationShowZerosAs"
		Me.lblPresentationShowZerosAs.Size = New System.Drawing.Size(200, 16)
		Me.lblPresentationShowZerosAs.TabIndex = 0
		Me.lblPresentationShowZerosAs.Text = "Show Zeros as"
		'
		'lblPresentationDisplayOfSigns
		'
		Me.lblPresentationDisplayOfSigns.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPresentationDisplayOfSigns.Location = New System.Drawing.Point(8, 56)
		Me.lblPresentationDisplayOfSigns.Name = "lblPresentationDisplayOfSigns"
		Me.lblPresentationDisplayOfSigns.Size = New System.Drawing.Size(200, 16)
		Me.lblPresentationDisplayOfSigns.TabIndex = 0
		Me.lblPresentationDisplayOfSigns.Text = "Display of +/- signs"
		'
		'lblPresentationResultPositionRows
		'
		Me.lblPresentationResultPositionRows.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPresentationResultPositionRows.Location = New System.Drawing.Point(8, 8)
		Me.lblPresentationResultPositionRows.Name = "lblPresentationResultPositionRows"
		Me.lblPresentationResultPositionRows.Size = New System.Drawing.Size(200, 16)
		Me.lblPresentationResultPositionRows.TabIndex = 0
		Me.lblPresentationResultPositionRows.Text = "Result position of the rows"
		'
		'tabDisplayOptions
		'
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplayAllowInput)
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplayDocumentsOnMasterData)
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplaySuppressRepeatedKeyValues)
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplayScalingFactors)
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplayDocumentsOnMetaData)
		Me.tabDisplayOptions.Controls.Add(Me.cbxDisplayDocumentsOnData)
		Me.tabDisplayOptions.Location = New System.Drawing.Point(4, 22)
		Me.tabDisplayOptions.Name = "tabDisplayOptions"
		Me.tabDisplayOptions.Size = New System.Drawing.Size(784, 222)
		Me.tabDisplayOptions.TabIndex = 2
		Me.tabDisplayOptions.Text = "Display options"
		'
		'cbxDisplayAllowInput
		'
		Me.cbxDisplayAllowInput.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplayAllowInput.Location = New System.Drawing.Point(8, 128)
		Me.cbxDisplayAllowInput.Name = "cbxDisplayAllowInput"
		Me.cbxDisplayAllowInput.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplayAllowInput.TabIndex = 6
		Me.cbxDisplayAllowInput.Text = "Allow Input of Plan Values"
		'
		'cbxDisplayDocumentsOnMasterData
		'
		Me.cbxDisplayDocumentsOnMasterData.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplayDocumentsOnMasterData.Location = New System.Drawing.Point(8, 80)
		Me.cbxDisplayDocumentsOnMasterData.Name = "cbxDisplayDocumentsOnMasterData"
		Me.cbxDisplayDocumentsOnMasterData.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplayDocumentsOnMasterData.TabIndex = 4
		Me.cbxDisplayDocumentsOnMasterData.Text = "Display documents on masterdata"
		'
		'cbxDisplaySuppressRepeatedKeyValues
		'
		Me.cbxDisplaySuppressRepeatedKeyValues.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplaySuppressRepeatedKeyValues.Location = New System.Drawing.Point(8, 104)
		Me.cbxDisplaySuppressRepeatedKeyValues.Name = "cbxDisplaySuppressRepeatedKeyValues"
		Me.cbxDisplaySuppressRepeatedKeyValues.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplaySuppressRepeatedKeyValues.TabIndex = 5
		Me.cbxDisplaySuppressRepeatedKeyValues.Text = "Display drag and relate links"
		'
		'cbxDisplayScalingFactors
		'
		Me.cbxDisplayScalingFactors.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplayScalingFactors.Location = New System.Drawing.Point(8, 8)
		Me.cbxDisplayScalingFactors.Name = "cbxDisplayScalingFactors"
		Me.cbxDisplayScalingFactors.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplayScalingFactors.TabIndex = 1
		Me.cbxDisplayScalingFactors.Text = "Display scaling factors"
		'
		'cbxDisplayDocumentsOnMetaData
		'
		Me.cbxDisplayDocumentsOnMetaData.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplayDocumentsOnMetaData.Location = New System.Drawing.Point(8, 56)
		Me.cbxDisplayDocumentsOnMetaData.Name = "cbxDisplayDocumentsOnMetaData"
		Me.cbxDisplayDocumentsOnMetaData.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplayDocumentsOnMetaData.TabIndex = 3
		Me.cbxDisplayDocumentsOnMetaData.Text = "Display documents on metadata"
		'
		'cbxDisplayDocumentsOnData
		'
		Me.cbxDisplayDocumentsOnData.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxDisplayDocumentsOnData.Location = New System.Drawing.Point(8, 32)
		Me.cbxDisplayDocumentsOnData.Name = "cbxDisplayDocumentsOnData"
		Me.cbxDisplayDocumentsOnData.Size = New System.Drawing.Size(300, 24)
		Me.cbxDisplayDocumentsOnData.TabIndex = 2
		Me.cbxDisplayDocumentsOnData.Text = "Display documents on data"
		'
		'tabCtrlProperties
		'
		Me.tabCtrlProperties.Controls.Add(Me.tabNavigationState)
		Me.tabCtrlProperties.Controls.Add(Me.tabDataFormatting)
		Me.tabCtrlProperties.Controls.Add(Me.tabPresentationOptions)
		Me.tabCtrlProperties.Controls.Add(Me.tabDisplayOptions)
		Me.tabCtrlProperties.Controls.Add(Me.tabCurrencyConversion)
		Me.tabCtrlProperties.Controls.Add(Me.tabZeroSuppression)
		Me.tabCtrlProperties.Controls.Add(Me.tabProperties)
		Me.tabCtrlProperties.Controls.Add(Me.tabConditions)
		Me.tabCtrlProperties.Controls.Add(Me.tabExceptions)
		Me.tabCtrlProperties.ItemSize = New System.Drawing.Size(136, 18)
		Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 8)
		Me.tabCtrlProperties.Name = "tabCtrlProperties"
		Me.tabCtrlProperties.SelectedIndex = 0
		Me.tabCtrlProperties.Size = New System.Drawing.Size(792, 248)
		Me.tabCtrlProperties.TabIndex = 1
		'
		'tabNavigationState
		'
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpTotalColumns)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownTotalColumns)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpTotalRows)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownTotalRows)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownTotalSlicer)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpTotalSlicer)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateSlicer)
		Me.tabNavigationState.Controls.Add(Me.lbxNavigationStateSlicer)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateRows)
		Me.tabNavigationState.Controls.Add(Me.lbxNavigationStateRows)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateColumns)
		Me.tabNavigationState.Controls.Add(Me.lbxNavigationStateColumns)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateReorderColumns)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateReorderRows)
		Me.tabNavigationState.Controls.Add(Me.lblNavigationStateReorderSlicer)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownColumns)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpColumns)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveRowToCol)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveColToRow)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveSlicerToRow)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveRowToSlicer)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownRows)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpRows)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveDownSlicer)
		Me.tabNavigationState.Controls.Add(Me.btnNavigationStateMoveUpSlicer)
		Me.tabNavigationState.Location = New System.Drawing.Point(4, 22)
		Me.tabNavigationState.Name = "tabNavigationState"
		Me.tabNavigationState.Size = New System.Drawing.Size(784, 222)
		Me.tabNavigationState.TabIndex = 4
		Me.tabNavigationState.Text = "Navigation State"
		'
		'btnNavigationStateMoveUpTotalColumns
		'
		Me.btnNavigationStateMoveUpTotalColumns.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpTotalColumns.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpTotalColumns.Location = New System.Drawing.Point(8, 192)
		Me.btnNavigationStateMoveUpTotalColumns.Name = "btnNavigationStateMoveUpTotalColumns"
		Me.btnNavigationStateMoveUpTotalColumns.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpTotalColumns.TabIndex = 2
		'
		'btnNavigationStateMoveDownTotalColumns
		'
		Me.btnNavigationStateMoveDownTotalColumns.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownTotalColumns.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownTotalColumns.Location = New System.Drawing.Point(213, 192)
		Me.btnNavigationStateMoveDownTotalColumns.Name = "btnNavigationStateMoveDownTotalColumns"
		Me.btnNavigationStateMoveDownTotalColumns.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownTotalColumns.TabIndex = 5
		'
		'btnNavigationStateMoveUpTotalRows
		'
		Me.btnNavigationStateMoveUpTotalRows.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpTotalRows.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpTotalRows.Location = New System.Drawing.Point(258, 192)
		Me.btnNavigationStateMoveUpTotalRows.Name = "btnNavigationStateMoveUpTotalRows"
		Me.btnNavigationStateMoveUpTotalRows.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpTotalRows.TabIndex = 9
		'
		'btnNavigationStateMoveDownTotalRows
		'
		Me.btnNavigationStateMoveDownTotalRows.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownTotalRows.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownTotalRows.Location = New System.Drawing.Point(463, 192)
		Me.btnNavigationStateMoveDownTotalRows.Name = "btnNavigationStateMoveDownTotalRows"
		Me.btnNavigationStateMoveDownTotalRows.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownTotalRows.TabIndex = 12
		'
		'btnNavigationStateMoveDownTotalSlicer
		'
		Me.btnNavigationStateMoveDownTotalSlicer.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownTotalSlicer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownTotalSlicer.Location = New System.Drawing.Point(713, 192)
		Me.btnNavigationStateMoveDownTotalSlicer.Name = "btnNavigationStateMoveDownTotalSlicer"
		Me.btnNavigationStateMoveDownTotalSlicer.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownTotalSlicer.TabIndex = 19
		'
		'btnNavigationStateMoveUpTotalSlicer
		'
		Me.btnNavigationStateMoveUpTotalSlicer.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpTotalSlicer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpTotalSlicer.Location = New System.Drawing.Point(508, 192)
		Me.btnNavigationStateMoveUpTotalSlicer.Name = "btnNavigationStateMoveUpTotalSlicer"
		Me.btnNavigationStateMoveUpTotalSlicer.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpTotalSlicer.TabIndex = 16
		'
		'lblNavigationStateSlicer
		'
		Me.lblNavigationStateSlicer.Location = New System.Drawing.Point(508, 8)
		Me.lblNavigationStateSlicer.Name = "lblNavigationStateSlicer"
		Me.lblNavigationStateSlicer.Size = New System.Drawing.Size(220, 16)
		Me.lblNavigationStateSlicer.TabIndex = 0
		Me.lblNavigationStateSlicer.Text = "Free Characteristics"
		'
		'lbxNavigationStateSlicer
		'
		Me.lbxNavigationStateSlicer.AllowDrop = True
		Me.lbxNavigationStateSlicer.ContextMenu = Me.ctmNavigation
		Me.lbxNavigationStateSlicer.Location = New System.Drawing.Point(508, 24)
		Me.lbxNavigationStateSlicer.Name = "lbxNavigationStateSlicer"
		Me.lbxNavigationStateSlicer.Size = New System.Drawing.Size(220, 160)
		Me.lbxNavigationStateSlicer.TabIndex = 15
		'
		'lblNavigationStateRows
		'
		Me.lblNavigationStateRows.Location = New System.Drawing.Point(258, 8)
		Me.lblNavigationStateRows.Name = "lblNavigationStateRows"
		Me.lblNavigationStateRows.Size = New System.Drawing.Size(220, 16)
		Me.lblNavigationStateRows.TabIndex = 0
		Me.lblNavigationStateRows.Text = "Rows"
		'
		'lbxNavigationStateRows
		'
		Me.lbxNavigationStateRows.AllowDrop = True
		Me.lbxNavigationStateRows.ContextMenu = Me.ctmNavigation
		Me.lbxNavigationStateRows.Location = New System.Drawing.Point(258, 24)
		Me.lbxNavigationStateRows.Name = "lbxNavigationStateRows"
		Me.lbxNavigationStateRows.Size = New System.Drawing.Size(220, 160)
		Me.lbxNavigationStateRows.TabIndex = 8
		'
		'lblNavigationStateColumns
		'
		Me.lblNavigationStateColumns.Location = New System.Drawing.Point(8, 8)
		Me.lblNavigationStateColumns.Name = "lblNavigationStateColumns"
		Me.lblNavigationStateColumns.Size = New System.Drawing.Size(220, 16)
		Me.lblNavigationStateColumns.TabIndex = 0
		Me.lblNavigationStateColumns.Text = "Columns"
		'
		'lbxNavigationStateColumns
		'
		Me.lbxNavigationStateColumns.AllowDrop = True
		Me.lbxNavigationStateColumns.ContextMenu = Me.ctmNavigation
		Me.lbxNavigationStateColumns.Location = New System.Drawing.Point(8, 24)
		Me.lbxNavigationStateColumns.Name = "lbxNavigationStateColumns"
		Me.hlpQueryProperties.SetShowHelp(Me.lbxNavigationStateColumns, False)
		Me.lbxNavigationStateColumns.Size = New System.Drawing.Size(220, 160)
		Me.lbxNavigationStateColumns.TabIndex = 1
		'
		'lblNavigationStateReorderColumns
		'
		Me.lblNavigationStateReorderColumns.Location = New System.Drawing.Point(42, 192)
		Me.lblNavigationStateReorderColumns.Name = "lblNavigationStateReorderColumns"
		Me.lblNavigationStateReorderColumns.Size = New System.Drawing.Size(152, 16)
		Me.lblNavigationStateReorderColumns.TabIndex = 0
		Me.lblNavigationStateReorderColumns.Text = "Reihenfolge ändern"
		Me.lblNavigationStateReorderColumns.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblNavigationStateReorderRows
		'
		Me.lblNavigationStateReorderRows.Location = New System.Drawing.Point(292, 192)
		Me.lblNavigationStateReorderRows.Name = "lblNavigationStateReorderRows"
		Me.lblNavigationStateReorderRows.Size = New System.Drawing.Size(152, 16)
		Me.lblNavigationStateReorderRows.TabIndex = 0
		Me.lblNavigationStateReorderRows.Text = "Reihenfolge ändern"
		Me.lblNavigationStateReorderRows.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblNavigationStateReorderSlicer
		'
		Me.lblNavigationStateReorderSlicer.Location = New System.Drawing.Point(542, 192)
		Me.lblNavigationStateReorderSlicer.Name = "lblNavigationStateReorderSlicer"
		Me.lblNavigationStateReorderSlicer.Size = New System.Drawing.Size(152, 16)
		Me.lblNavigationStateReorderSlicer.TabIndex = 0
		Me.lblNavigationStateReorderSlicer.Text = "Reihenfolge ändern"
		Me.lblNavigationStateReorderSlicer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'btnNavigationStateMoveDownColumns
		'
		Me.btnNavigationStateMoveDownColumns.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownColumns.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownColumns.Location = New System.Drawing.Point(194, 192)
		Me.btnNavigationStateMoveDownColumns.Name = "btnNavigationStateMoveDownColumns"
		Me.btnNavigationStateMoveDownColumns.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownColumns.TabIndex = 4
		'
		'btnNavigationStateMoveUpColumns
		'
		Me.btnNavigationStateMoveUpColumns.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpColumns.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpColumns.Location = New System.Drawing.Point(27, 192)
		Me.btnNavigationStateMoveUpColumns.Name = "btnNavigationStateMoveUpColumns"
		Me.btnNavigationStateMoveUpColumns.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpColumns.TabIndex = 3
		'
		'btnNavigationStateMoveRowToCol
		'
		Me.btnNavigationStateMoveRowToCol.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveRowToCol.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveRowToCol.Location = New System.Drawing.Point(232, 108)
		Me.btnNavigationStateMoveRowToCol.Name = "btnNavigationStateMoveRowToCol"
		Me.btnNavigationStateMoveRowToCol.Size = New System.Drawing.Size(22, 22)
		Me.btnNavigationStateMoveRowToCol.TabIndex = 7
		'
		'btnNavigationStateMoveColToRow
		'
		Me.btnNavigationStateMoveColToRow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveColToRow.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveColToRow.Location = New System.Drawing.Point(232, 78)
		Me.btnNavigationStateMoveColToRow.Name = "btnNavigationStateMoveColToRow"
		Me.btnNavigationStateMoveColToRow.Size = New System.Drawing.Size(22, 22)
		Me.btnNavigationStateMoveColToRow.TabIndex = 6
		Me.ttpLocalQueryProp.SetToolTip(Me.btnNavigationStateMoveColToRow, "Move selected dimension from columns to the rows")
		'
		'btnNavigationStateMoveSlicerToRow
		'
		Me.btnNavigationStateMoveSlicerToRow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveSlicerToRow.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveSlicerToRow.Location = New System.Drawing.Point(482, 108)
		Me.btnNavigationStateMoveSlicerToRow.Name = "btnNavigationStateMoveSlicerToRow"
		Me.btnNavigationStateMoveSlicerToRow.Size = New System.Drawing.Size(22, 22)
		Me.btnNavigationStateMoveSlicerToRow.TabIndex = 14
		'
		'btnNavigationStateMoveRowToSlicer
		'
		Me.btnNavigationStateMoveRowToSlicer.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveRowToSlicer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveRowToSlicer.Location = New System.Drawing.Point(482, 78)
		Me.btnNavigationStateMoveRowToSlicer.Name = "btnNavigationStateMoveRowToSlicer"
		Me.btnNavigationStateMoveRowToSlicer.Size = New System.Drawing.Size(22, 22)
		Me.btnNavigationStateMoveRowToSlicer.TabIndex = 13
		'
		'btnNavigationStateMoveDownRows
		'
		Me.btnNavigationStateMoveDownRows.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownRows.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownRows.Location = New System.Drawing.Point(444, 192)
		Me.btnNavigationStateMoveDownRows.Name = "btnNavigationStateMoveDownRows"
		Me.btnNavigationStateMoveDownRows.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownRows.TabIndex = 11
		'
		'btnNavigationStateMoveUpRows
		'
		Me.btnNavigationStateMoveUpRows.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpRows.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpRows.Location = New System.Drawing.Point(277, 192)
		Me.btnNavigationStateMoveUpRows.Name = "btnNavigationStateMoveUpRows"
		Me.btnNavigationStateMoveUpRows.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpRows.TabIndex = 10
		'
		'btnNavigationStateMoveDownSlicer
		'
		Me.btnNavigationStateMoveDownSlicer.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveDownSlicer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveDownSlicer.Location = New System.Drawing.Point(694, 192)
		Me.btnNavigationStateMoveDownSlicer.Name = "btnNavigationStateMoveDownSlicer"
		Me.btnNavigationStateMoveDownSlicer.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveDownSlicer.TabIndex = 18
		'
		'btnNavigationStateMoveUpSlicer
		'
		Me.btnNavigationStateMoveUpSlicer.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnNavigationStateMoveUpSlicer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnNavigationStateMoveUpSlicer.Location = New System.Drawing.Point(527, 192)
		Me.btnNavigationStateMoveUpSlicer.Name = "btnNavigationStateMoveUpSlicer"
		Me.btnNavigationStateMoveUpSlicer.Size = New System.Drawing.Size(15, 15)
		Me.btnNavigationStateMoveUpSlicer.TabIndex = 17
		'
		'tabCurrencyConversion
		'
		Me.tabCurrencyConversion.Controls.Add(Me.rdbCurrConvConvertAsDefinedInQD)
		Me.tabCurrencyConversion.Controls.Add(Me.cbxCurrConvConsiderQueryDefintion)
		Me.tabCurrencyConversion.Controls.Add(Me.drdnCurrConvTranslations)
		Me.tabCurrencyConversion.Controls.Add(Me.lblCurrConvTranslations)
		Me.tabCurrencyConversion.Controls.Add(Me.drdnCurrConvCurrencies)
		Me.tabCurrencyConversion.Controls.Add(Me.rdbCurrConvConvertToCurrency)
		Me.tabCurrencyConversion.Controls.Add(Me.rdbCurrConvShowOriginalCurrency)
		Me.tabCurrencyConversion.Location = New System.Drawing.Point(4, 22)
		Me.tabCurrencyConversion.Name = "tabCurrencyConversion"
		Me.tabCurrencyConversion.Size = New System.Drawing.Size(784, 222)
		Me.tabCurrencyConversion.TabIndex = 6
		Me.tabCurrencyConversion.Text = "Currency conversion"
		'
		'rdbCurrConvConvertAsDefinedInQD
		'
		Me.rdbCurrConvConvertAsDefinedInQD.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
		Me.rdbCurrConvConvertAsDefinedInQD.Checked = True
		Me.rdbCurrConvConvertAsDefinedInQD.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.rdbCurrConvConvertAsDefinedInQD.Location = New System.Drawing.Point(8, 32)
		Me.rdbCurrConvConvertAsDefinedInQD.Name = "rdbCurrConvConvertAsDefinedInQD"
		Me.rdbCurrConvConvertAsDefinedInQD.Size = New System.Drawing.Size(300, 24)
		Me.rdbCurrConvConvertAsDefinedInQD.TabIndex = 2
		Me.rdbCurrConvConvertAsDefinedInQD.TabStop = True
		Me.rdbCurrConvConvertAsDefinedInQD.Text = "Convert to currency as defined in the query definition"
		Me.rdbCurrConvConvertAsDefinedInQD.Visible = False
		'
		'cbxCurrConvConsiderQueryDefintion
		'
		Me.cbxCurrConvConsiderQueryDefintion.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxCurrConvConsiderQueryDefintion.Location = New System.Drawing.Point(8, 112)
		Me.cbxCurrConvConsiderQueryDefintion.Name = "cbxCurrConvConsiderQueryDefintion"
		Me.cbxCurrConvConsiderQueryDefintion.Size = New System.Drawing.Size(300, 24)
		Me.cbxCurrConvConsiderQueryDefintion.TabIndex = 6
		Me.cbxCurrConvConsiderQueryDefintion.Text = "Consider translation from query definition"
		'
		'drdnCurrConvTranslations
		'
		Me.drdnCurrConvTranslations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnCurrConvTranslations.Location = New System.Drawing.Point(336, 80)
		Me.drdnCurrConvTranslations.Name = "drdnCurrConvTranslations"
		Me.drdnCurrConvTranslations.Size = New System.Drawing.Size(300, 21)
		Me.drdnCurrConvTranslations.TabIndex = 5
		'
		'lblCurrConvTranslations
		'
		Me.lblCurrConvTranslations.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblCurrConvTranslations.Location = New System.Drawing.Point(336, 64)
		Me.lblCurrConvTranslations.Name = "lblCurrConvTranslations"
		Me.lblCurrConvTranslations.Size = New System.Drawing.Size(300, 16)
		Me.lblCurrConvTranslations.TabIndex = 0
		Me.lblCurrConvTranslations.Text = "Use currency translation"
		'
		'drdnCurrConvCurrencies
		'
		Me.drdnCurrConvCurrencies.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
		Me.drdnCurrConvCurrencies.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnCurrConvCurrencies.Location = New System.Drawing.Point(24, 80)
		Me.drdnCurrConvCurrencies.Name = "drdnCurrConvCurrencies"
		Me.drdnCurrConvCurrencies.Size = New System.Drawing.Size(300, 21)
		Me.drdnCurrConvCurrencies.TabIndex = 4
		'
		'rdbCurrConvConvertToCurrency
		'
		Me.rdbCurrConvConvertToCurrency.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
		Me.rdbCurrConvConvertToCurrency.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.rdbCurrConvConvertToCurrency.Location = New System.Drawing.Point(8, 56)
		Me.rdbCurrConvConvertToCurrency.Name = "rdbCurrConvConvertToCurrency"
		Me.rdbCurrConvConvertToCurrency.Size = New System.Drawing.Size(300, 24)
		Me.rdbCurrConvConvertToCurrency.TabIndex = 3
		Me.rdbCurrConvConvertToCurrency.Text = "Convert to currency"
		'
		'rdbCurrConvShowOriginalCurrency
		'
		Me.rdbCurrConvShowOriginalCurrency.AccessibleRole = System.Windows.Forms.AccessibleRole.RadioButton
		Me.rdbCurrConvShowOriginalCurrency.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.rdbCurrConvShowOriginalCurrency.Location = New System.Drawing.Point(8, 8)
		Me.rdbCurrConvShowOriginalCurrency.Name = "rdbCurrConvShowOriginalCurrency"
		Me.rdbCurrConvShowOriginalCurrency.Size = New System.Drawing.Size(300, 24)
		Me.rdbCurrConvShowOriginalCurrency.TabIndex = 1
		Me.rdbCurrConvShowOriginalCurrency.Text = "Show original currency"
		'
		'tabZeroSuppression
		'
		Me.tabZeroSuppression.Controls.Add(Me.cbxZeroSuppressionApplyToStructure2)
		Me.tabZeroSuppression.Controls.Add(Me.cbxZeroSuppressionApplyToStructure1)
		Me.tabZeroSuppression.Controls.Add(Me.drdnZeroSuppressionApplyTo)
		Me.tabZeroSuppression.Controls.Add(Me.lblZeroSuppressionApplyTo)
		Me.tabZeroSuppression.Controls.Add(Me.lblZeroSuppression)
		Me.tabZeroSuppression.Controls.Add(Me.drdnZeroSuppression)
		Me.tabZeroSuppression.Location = New System.Drawing.Point(4, 22)
		Me.tabZeroSuppression.Name = "tabZeroSuppression"
		Me.tabZeroSuppression.Size = New System.Drawing.Size(784, 222)
		Me.tabZeroSuppression.TabIndex = 5
		Me.tabZeroSuppression.Text = "Zero suppression"
		'
		'cbxZeroSuppressionApplyToStructure2
		'
		Me.cbxZeroSuppressionApplyToStructure2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxZeroSuppressionApplyToStructure2.Location = New System.Drawing.Point(8, 128)
		Me.cbxZeroSuppressionApplyToStructure2.Name = "cbxZeroSuppressionApplyToStructure2"
		Me.cbxZeroSuppressionApplyToStructure2.Size = New System.Drawing.Size(400, 24)
		Me.cbxZeroSuppressionApplyToStructure2.TabIndex = 4
		Me.cbxZeroSuppressionApplyToStructure2.Text = "Suppress zeroes as well for members of structure <Name2>"
		'
		'cbxZeroSuppressionApplyToStructure1
		'
		Me.cbxZeroSuppressionApplyToStructure1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxZeroSuppressionApplyToStructure1.Location = New System.Drawing.Point(8, 102)
		Me.cbxZeroSuppressionApplyToStructure1.Name = "cbxZeroSuppressionApplyToStructure1"
		Me.cbxZeroSuppressionApplyToStructure1.Size = New System.Drawing.Size(400, 24)
		Me.cbxZeroSuppressionApplyToStructure1.TabIndex = 3
		Me.cbxZeroSuppressionApplyToStructure1.Text = "Suppress zeroes as well for members of structure <Name1>"
		'
		'drdnZeroSuppressionApplyTo
		'
		Me.drdnZeroSuppressionApplyTo.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
		Me.drdnZeroSuppressionApplyTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnZeroSuppressionApplyTo.Location = New System.Drawing.Point(8, 72)
		Me.drdnZeroSuppressionApplyTo.Name = "drdnZeroSuppressionApplyTo"
		Me.drdnZeroSuppressionApplyTo.Size = New System.Drawing.Size(300, 21)
		Me.drdnZeroSuppressionApplyTo.TabIndex = 2
		'
		'lblZeroSuppressionApplyTo
		'
		Me.lblZeroSuppressionApplyTo.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblZeroSuppressionApplyTo.Location = New System.Drawing.Point(8, 56)
		Me.lblZeroSuppressionApplyTo.Name = "lblZeroSuppressionApplyTo"
		Me.lblZeroSuppressionApplyTo.Size = New System.Drawing.Size(300, 16)
		Me.lblZeroSuppressionApplyTo.TabIndex = 0
		Me.lblZeroSuppressionApplyTo.Text = "Apply to"
		'
		'lblZeroSuppression
		'
		Me.lblZeroSuppression.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblZeroSuppression.Location = New System.Drawing.Point(8, 8)
		Me.lblZeroSuppression.Name = "lblZeroSuppression"
		Me.lblZeroSuppression.Size = New System.Drawing.Size(152, 16)
		Me.lblZeroSuppression.TabIndex = 1
		Me.lblZeroSuppression.Text = "Suppression"
		'
		'drdnZeroSuppression
		'
		Me.drdnZeroSuppression.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
		Me.drdnZeroSuppression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnZeroSuppression.Location = New System.Drawing.Point(8, 24)
		Me.drdnZeroSuppression.Name = "drdnZeroSuppression"
		Me.drdnZeroSuppression.Size = New System.Drawing.Size(300, 21)
		Me.drdnZeroSuppression.TabIndex = 1
		'
		'tabProperties
		'
		Me.tabProperties.Controls.Add(Me.tbxPropertiesLastChangedBy)
		Me.tabProperties.Controls.Add(Me.tbxPropertiesChangedAt)
		Me.tabProperties.Controls.Add(Me.tbxPropertiesOwner)
		Me.tabProperties.Controls.Add(Me.lblPropertiesChangedAt)
		Me.tabProperties.Controls.Add(Me.lblPropertiesLastChangedBy)
		Me.tabProperties.Controls.Add(Me.lblPropertiesOwner)
		Me.tabProperties.Location = New System.Drawing.Point(4, 22)
		Me.tabProperties.Name = "tabProperties"
		Me.tabProperties.Size = New System.Drawing.Size(784, 222)
		Me.tabProperties.TabIndex = 3
		Me.tabProperties.Text = "Properties"
		'
		'tbxPropertiesLastChangedBy
		'
		Me.tbxPropertiesLastChangedBy.Location = New System.Drawing.Point(8, 72)
		Me.tbxPropertiesLastChangedBy.Name = "tbxPropertiesLastChangedBy"
		Me.tbxPropertiesLastChangedBy.ReadOnly = True
		Me.tbxPropertiesLastChangedBy.Size = New System.Drawing.Size(200, 20)
		Me.tbxPropertiesLastChangedBy.TabIndex = 2
		'
		'tbxPropertiesChangedAt
		'
		Me.tbxPropertiesChangedAt.Location = New System.Drawing.Point(8, 120)
		Me.tbxPropertiesChangedAt.Name = "tbxPropertiesChangedAt"
		Me.tbxPropertiesChangedAt.ReadOnly = True
		Me.tbxPropertiesChangedAt.Size = New System.Drawing.Size(200, 20)
		Me.tbxPropertiesChangedAt.TabIndex = 3
		'
		'tbxPropertiesOwner
		'
		Me.tbxPropertiesOwner.Location = New System.Drawing.Point(8, 24)
		Me.tbxPropertiesOwner.Name = "tbxPropertiesOwner"
		Me.tbxPropertiesOwner.ReadOnly = True
		Me.tbxPropertiesOwner.Size = New System.Drawing.Size(200, 20)
		Me.tbxPropertiesOwner.TabIndex = 1
		'
		'lblPropertiesChangedAt
		'
		Me.lblPropertiesChangedAt.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPropertiesChangedAt.Location = New System.Drawing.Point(8, 104)
		Me.lblPropertiesChangedAt.Name = "lblPropertiesChangedAt"
		Me.lblPropertiesChangedAt.Size = New System.Drawing.Size(200, 16)
		Me.lblPropertiesChangedAt.TabIndex = 0
		Me.lblPropertiesChangedAt.Text = "Changed at"
		'
		'lblPropertiesLastChangedBy
		'
		Me.lblPropertiesLastChangedBy.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPropertiesLastChangedBy.Location = New System.Drawing.Point(8, 56)
		Me.lblPropertiesLastChangedBy.Name = "lblPropertiesLastChangedBy"
		Me.lblPropertiesLastChangedBy.Size = New System.Drawing.Size(200, 16)
		Me.lblPropertiesLastChangedBy.TabIndex = 0
		Me.lblPropertiesLastChangedBy.Text = "Last changed by"
		'
		'lblPropertiesOwner
		'
		Me.lblPropertiesOwner.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPropertiesOwner.Location = New System.Drawing.Point(8, 8)
		Me.lblPropertiesOwner.Name = "lblPropertiesOwner"
		Me.lblPropertiesOwner.Size = New System.Drawing.Size(200, 16)
		Me.lblPropertiesOwner.TabIndex = 0
		Me.lblPropertiesOwner.Text = "Owner"
		'
		'tabConditions
		'
		Me.tabConditions.Controls.Add(Me.lbxConditions)
		Me.tabConditions.Location = New System.Drawing.Point(4, 22)
		Me.tabConditions.Name = "tabConditions"
		Me.tabConditions.Size = New System.Drawing.Size(784, 222)
		Me.tabConditions.TabIndex = 7
		Me.tabConditions.Text = "Conditions"
		'
		'lbxConditions
		'
		Me.lbxConditions.ContextMenu = Me.ctmNavigation
		Me.lbxConditions.Location = New System.Drawing.Point(8, 8)
		Me.lbxConditions.Name = "lbxConditions"
		Me.lbxConditions.Size = New System.Drawing.Size(770, 199)
		Me.lbxConditions.TabIndex = 1
		'
		'tabExceptions
		'
		Me.tabExceptions.Controls.Add(Me.lbxExceptions)
		Me.tabExceptions.Location = New System.Drawing.Point(4, 22)
		Me.tabExceptions.Name = "tabConditions"
		Me.tabExceptions.Size = New System.Drawing.Size(784, 222)
		Me.tabExceptions.TabIndex = 7
		Me.tabExceptions.Text = "Exceptions"
		'
		'lbxExceptions
		'
		Me.lbxExceptions.ContextMenu = Me.ctmNavigation
		Me.lbxExceptions.Location = New System.Drawing.Point(8, 8)
		Me.lbxExceptions.Name = "lbxExceptions"
		Me.lbxExceptions.Size = New System.Drawing.Size(770, 199)
		Me.lbxExceptions.TabIndex = 1
		'
		'DataGridTextBoxColumn1
		'
		Me.DataGridTextBoxColumn1.Format = ""
		Me.DataGridTextBoxColumn1.FormatInfo = Nothing
		Me.DataGridTextBoxColumn1.HeaderText = "Name"
		Me.DataGridTextBoxColumn1.Width = 75
		'
		'DataGridTextBoxColumn2
		'
		Me.DataGridTextBoxColumn2.Format = ""
		Me.DataGridTextBoxColumn2.FormatInfo = Nothing
		Me.DataGridTextBoxColumn2.HeaderText = cColumnText
		Me.DataGridTextBoxColumn2.Width = 75
		'
		'DataGridTextBoxColumn3
		'
		Me.DataGridTextBoxColumn3.Format = ""
		Me.DataGridTextBoxColumn3.FormatInfo = Nothing
		Me.DataGridTextBoxColumn3.HeaderText = "Presentation"
		Me.DataGridTextBoxColumn3.Width = 75
		'
		'ttpLocalQueryProp
		'
		Me.ttpLocalQueryProp.ShowAlways = True
		'
		'BExHWindQueryProperties
		'
		Me.AcceptButton = Me.btnOkay
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(810, 295)
		Me.Controls.Add(Me.btnTechnicalNames)
		Me.Controls.Add(Me.tabCtrlProperties)
		Me.Controls.Add(Me.btnOkay)
		Me.Controls.Add(Me.btnCancel)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "BExHWindQueryProperties"
		Me.Text = "Local query properties"
		Me.tabDataFormatting.ResumeLayout(False)
		Me.grbDataFormattingPresentTheDataIn.ResumeLayout(False)
		Me.tabPresentationOptions.ResumeLayout(False)
		Me.tabPresentationOptions.PerformLayout()
		Me.tabDisplayOptions.ResumeLayout(False)
		Me.tabCtrlProperties.ResumeLayout(False)
		Me.tabNavigationState.ResumeLayout(False)
		Me.tabCurrencyConversion.ResumeLayout(False)
		Me.tabZeroSuppression.ResumeLayout(False)
		Me.tabProperties.ResumeLayout(False)
		Me.tabProperties.PerformLayout()
		Me.tabConditions.ResumeLayout(False)
		Me.tabExceptions.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
