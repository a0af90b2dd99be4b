Option Strict Off
Option Explicit On
Partial Friend Class BExHWindKeyfigureProperties
#Region "Windows Form Designer generated code "
	Private WithEvents btnOkay As System.Windows.Forms.Button
	Private WithEvents btnCancel As System.Windows.Forms.Button
	Private WithEvents lblDecimalPlaces As Label
	Private WithEvents lblScalingFactor As Label
	Private WithEvents lblCalculateResultAs As Label
	Private WithEvents lblCalculateSingleValuesAs As Label
	Private WithEvents btnTechnicalNames As System.Windows.Forms.Button
	Private WithEvents cbxHighlighting As System.Windows.Forms.CheckBox
	Private WithEvents rdbLeavSorting As System.Windows.Forms.RadioButton
	Private WithEvents rdbAscending As System.Windows.Forms.RadioButton
	Private WithEvents rdbDescending As System.Windows.Forms.RadioButton
	Friend WithEvents ttpKyfProp As System.Windows.Forms.ToolTip
	Friend WithEvents lblCalculations As System.Windows.Forms.Label
	Friend WithEvents hlpKyfProperties As System.Windows.Forms.HelpProvider
	Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
	Private WithEvents tabNumberFormat As System.Windows.Forms.TabPage
	Private WithEvents tabListCalculation As System.Windows.Forms.TabPage
	Private WithEvents tabSorting As System.Windows.Forms.TabPage
	Private WithEvents drdnCalculationAxis As System.Windows.Forms.ComboBox
	Private WithEvents cbxAlsoApplyToResults As System.Windows.Forms.CheckBox
	Private WithEvents cbxCumulated As System.Windows.Forms.CheckBox
	Private WithEvents drdnCalculateSingleValues As System.Windows.Forms.ComboBox
	Private WithEvents drdnCalculateResults As System.Windows.Forms.ComboBox
	Private WithEvents drdnScalingFactor As System.Windows.Forms.ComboBox
	Private WithEvents drdnDecimalPlaces As System.Windows.Forms.ComboBox

#Region "Code entered by hand"

	Protected Overloads Overrides Sub Dispose(disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
#End Region

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExHWindKeyfigureProperties))
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
        Me.tabNumberFormat = New System.Windows.Forms.TabPage()
        Me.cbxHighlighting = New System.Windows.Forms.CheckBox()
        Me.drdnScalingFactor = New System.Windows.Forms.ComboBox()
        Me.drdnDecimalPlaces = New System.Windows.Forms.ComboBox()
        Me.lblScalingFactor = New System.Windows.Forms.Label()
        Me.lblDecimalPlaces = New System.Windows.Forms.Label()
        Me.tabListCalculation = New System.Windows.Forms.TabPage()
        Me.lblCalculations = New System.Windows.Forms.Label()
        Me.drdnCalculationAxis = New System.Windows.Forms.ComboBox()
        Me.cbxAlsoApplyToResults = New System.Windows.Forms.CheckBox()
        Me.cbxCumulated = New System.Windows.Forms.CheckBox()
        Me.drdnCalculateSingleValues = New System.Windows.Forms.ComboBox()
        Me.drdnCalculateResults = New System.Windows.Forms.ComboBox()
        Me.lblCalculateSingleValuesAs = New System.Windows.Forms.Label()
        Me.lblCalculateResultAs = New System.Windows.Forms.Label()
        Me.tabSorting = New System.Windows.Forms.TabPage()
        Me.rdbLeavSorting = New System.Windows.Forms.RadioButton()
        Me.rdbAscending = New System.Windows.Forms.RadioButton()
        Me.rdbDescending = New System.Windows.Forms.RadioButton()
        Me.btnTechnicalNames = New System.Windows.Forms.Button()
        Me.ttpKyfProp = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpKyfProperties = New System.Windows.Forms.HelpProvider()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabNumberFormat.SuspendLayout()
        Me.tabListCalculation.SuspendLayout()
        Me.tabSorting.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOkay
        '
        Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(176, 240)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 3
        Me.btnOkay.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(264, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabNumberFormat)
        Me.tabCtrlProperties.Controls.Add(Me.tabListCalculation)
        Me.tabCtrlProperties.Controls.Add(Me.tabSorting)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 8)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(336, 224)
        Me.tabCtrlProperties.TabIndex = 1
        '
        'tabNumberFormat
        '
        Me.tabNumberFormat.Controls.Add(Me.cbxHighlighting)
        Me.tabNumberFormat.Controls.Add(Me.drdnScalingFactor)
        Me.tabNumberFormat.Controls.Add(Me.drdnDecimalPlaces)
        Me.tabNumberFormat.Controls.Add(Me.lblScalingFactor)
        Me.tabNumberFormat.Controls.Add(Me.lblDecimalPlaces)
        Me.tabNumberFormat.Location = New System.Drawing.Point(4, 22)
        Me.tabNumberFormat.Name = "tabNumberFormat"
        Me.tabNumberFormat.Size = New System.Drawing.Size(328, 198)
        Me.tabNumberFormat.TabIndex = 2
        Me.tabNumberFormat.Text = "Number Format"
        '
        'cbxHighlighting
        '
        Me.cbxHighlighting.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxHighlighting.Location = New System.Drawing.Point(8, 104)
        Me.cbxHighlighting.Name = "cbxHighlighting"
        Me.cbxHighlighting.Size = New System.Drawing.Size(200, 24)
        Me.cbxHighlighting.TabIndex = 5
        Me.cbxHighlighting.Text = "Highlighting"
        '
        'drdnScalingFactor
        '
        Me.drdnScalingFactor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnScalingFactor.ItemHeight = 13
        Me.drdnScalingFactor.Location = New System.Drawing.Point(8, 24)
        Me.drdnScalingFactor.Name = "drdnScalingFactor"
        Me.drdnScalingFactor.Size = New System.Drawing.Size(150, 21)
        Me.drdnScalingFactor.TabIndex = 2
        '
        'drdnDecimalPlaces
        '
        Me.drdnDecimalPlaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnDecimalPlaces.ItemHeight = 13
        Me.drdnDecimalPlaces.Location = New System.Drawing.Point(8, 72)
        Me.drdnDecimalPlaces.Name = "drdnDecimalPlaces"
        Me.drdnDecimalPlaces.Size = New System.Drawing.Size(150, 21)
        Me.drdnDecimalPlaces.TabIndex = 4
        '
        'lblScalingFactor
        '
        Me.lblScalingFactor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblScalingFactor.Location = New System.Drawing.Point(8, 8)
        Me.lblScalingFactor.Name = "lblScalingFactor"
        Me.lblScalingFactor.Size = New System.Drawing.Size(200, 16)
        Me.lblScalingFactor.TabIndex = 0
        Me.lblScalingFactor.Text = "Scaling Factor"
        '
        'lblDecimalPlaces
        '
        Me.lblDecimalPlaces.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDecimalPlaces.Location = New System.Drawing.Point(8, 56)
        Me.lblDecimalPlaces.Name = "lblDecimalPlaces"
        Me.lblDecimalPlaces.Size = New System.Drawing.Size(200, 16)
        Me.lblDecimalPlaces.TabIndex = 0
        Me.lblDecimalPlaces.Text = "Decimal Places"
        '
        'tabListCalculation
        '
        Me.tabListCalculation.Controls.Add(Me.lblCalculations)
        Me.tabListCalculation.Controls.Add(Me.drdnCalculationAxis)
        Me.tabListCalculation.Controls.Add(Me.cbxAlsoApplyToResults)
        Me.tabListCalculation.Controls.Add(Me.cbxCumulated)
        Me.tabListCalculation.Controls.Add(Me.drdnCalculateSingleValues)
        Me.tabListCalculation.Controls.Add(Me.drdnCalculateResults)
        Me.tabListCalculation.Controls.Add(Me.lblCalculateSingleValuesAs)
        Me.tabListCalculation.Controls.Add(Me.lblCalculateResultAs)
        Me.tabListCalculation.Location = New System.Drawing.Point(4, 22)
        Me.tabListCalculation.Name = "tabListCalculation"
        Me.tabListCalculation.Size = New System.Drawing.Size(328, 198)
        Me.tabListCalculation.TabIndex = 0
        Me.tabListCalculation.Text = "Calculations"
        '
        'lblCalculations
        '
        Me.lblCalculations.Location = New System.Drawing.Point(8, 8)
        Me.lblCalculations.Name = "lblCalculations"
        Me.lblCalculations.Size = New System.Drawing.Size(300, 16)
        Me.lblCalculations.TabIndex = 1
        Me.lblCalculations.Text = "Calculations apply to displayed data only."
        '
        'drdnCalculationAxis
        '
        Me.drdnCalculationAxis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnCalculationAxis.Location = New System.Drawing.Point(8, 168)
        Me.drdnCalculationAxis.Name = "drdnCalculationAxis"
        Me.drdnCalculationAxis.Size = New System.Drawing.Size(300, 21)
        Me.drdnCalculationAxis.TabIndex = 5
        '
        'cbxAlsoApplyToResults
        '
        Me.cbxAlsoApplyToResults.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAlsoApplyToResults.Location = New System.Drawing.Point(8, 144)
        Me.cbxAlsoApplyToResults.Name = "cbxAlsoApplyToResults"
        Me.cbxAlsoApplyToResults.Size = New System.Drawing.Size(200, 24)
        Me.cbxAlsoApplyToResults.TabIndex = 4
        Me.cbxAlsoApplyToResults.Text = "Also Apply to Results"
        '
        'cbxCumulated
        '
        Me.cbxCumulated.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxCumulated.Location = New System.Drawing.Point(8, 122)
        Me.cbxCumulated.Name = "cbxCumulated"
        Me.cbxCumulated.Size = New System.Drawing.Size(200, 24)
        Me.cbxCumulated.TabIndex = 3
        Me.cbxCumulated.Text = " Cumulated "
        '
        'drdnCalculateSingleValues
        '
        Me.drdnCalculateSingleValues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnCalculateSingleValues.Location = New System.Drawing.Point(8, 96)
        Me.drdnCalculateSingleValues.Name = "drdnCalculateSingleValues"
        Me.drdnCalculateSingleValues.Size = New System.Drawing.Size(300, 21)
        Me.drdnCalculateSingleValues.TabIndex = 2
        '
        'drdnCalculateResults
        '
        Me.drdnCalculateResults.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnCalculateResults.Location = New System.Drawing.Point(8, 48)
        Me.drdnCalculateResults.Name = "drdnCalculateResults"
        Me.drdnCalculateResults.Size = New System.Drawing.Size(300, 21)
        Me.drdnCalculateResults.TabIndex = 1
        '
        'lblCalculateSingleValuesAs
        '
        Me.lblCalculateSingleValuesAs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCalculateSingleValuesAs.Location = New System.Drawing.Point(8, 80)
        Me.lblCalculateSingleValuesAs.Name = "lblCalculateSingleValuesAs"
        Me.lblCalculateSingleValuesAs.Size = New System.Drawing.Size(300, 16)
        Me.lblCalculateSingleValuesAs.TabIndex = 0
        Me.lblCalculateSingleValuesAs.Text = "Calculate Single Values as"
        '
        'lblCalculateResultAs
        '
        Me.lblCalculateResultAs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCalculateResultAs.Location = New System.Drawing.Point(8, 32)
        Me.lblCalculateResultAs.Name = "lblCalculateResultAs"
        Me.lblCalculateResultAs.Size = New System.Drawing.Size(300, 16)
        Me.lblCalculateResultAs.TabIndex = 0
        Me.lblCalculateResultAs.Text = "Calculate Result as"
        '
        'tabSorting
        '
        Me.tabSorting.Controls.Add(Me.rdbLeavSorting)
        Me.tabSorting.Controls.Add(Me.rdbAscending)
        Me.tabSorting.Controls.Add(Me.rdbDescending)
        Me.tabSorting.Location = New System.Drawing.Point(4, 22)
        Me.tabSorting.Name = "tabSorting"
        Me.tabSorting.Size = New System.Drawing.Size(328, 198)
        Me.tabSorting.TabIndex = 1
        Me.tabSorting.Text = "Sorting"
        '
        'rdbLeavSorting
        '
        Me.rdbLeavSorting.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbLeavSorting.Location = New System.Drawing.Point(8, 8)
        Me.rdbLeavSorting.Name = "rdbLeavSorting"
        Me.rdbLeavSorting.Size = New System.Drawing.Size(216, 24)
        Me.rdbLeavSorting.TabIndex = 1
        Me.rdbLeavSorting.Text = "Leave Sorting"
        '
        'rdbAscending
        '
        Me.rdbAscending.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbAscending.Location = New System.Drawing.Point(8, 56)
        Me.rdbAscending.Name = "rdbAscending"
        Me.rdbAscending.Size = New System.Drawing.Size(216, 24)
        Me.rdbAscending.TabIndex = 3
        Me.rdbAscending.Text = "Ascending"
        '
        'rdbDescending
        '
        Me.rdbDescending.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbDescending.Location = New System.Drawing.Point(8, 32)
        Me.rdbDescending.Name = "rdbDescending"
        Me.rdbDescending.Size = New System.Drawing.Size(216, 24)
        Me.rdbDescending.TabIndex = 2
        Me.rdbDescending.Text = "Descending"
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Image = CType(resources.GetObject("btnTechnicalNames.Image"), System.Drawing.Image)
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 240)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 2
        '
        'BExHWindKeyfigureProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(354, 271)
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
        Me.Name = "BExHWindKeyfigureProperties"
        Me.Text = "Properties for"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabNumberFormat.ResumeLayout(False)
        Me.tabListCalculation.ResumeLayout(False)
        Me.tabSorting.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
