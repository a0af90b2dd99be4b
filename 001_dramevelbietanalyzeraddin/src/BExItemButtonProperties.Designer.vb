Partial Class BExItemButtonProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pNamedValueGrid As System.Windows.Forms.DataGrid
    Friend WithEvents pRangeDisplay As BExRangeDisplay

	Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Private WithEvents lblItemName As System.Windows.Forms.Label
	Friend WithEvents tbxButtonText As System.Windows.Forms.TextBox
	Friend WithEvents tbxCommandRange As System.Windows.Forms.TextBox
	Friend WithEvents lblButtonText As System.Windows.Forms.Label
	Friend WithEvents lblCommandRange As System.Windows.Forms.Label
	Friend WithEvents hlpButton As System.Windows.Forms.HelpProvider
	Friend WithEvents btnCommandWizard As System.Windows.Forms.Button
	Friend WithEvents cbxSpecifyPositioning As System.Windows.Forms.CheckBox
	Friend WithEvents lblShape As System.Windows.Forms.Label
	Friend WithEvents tbxShapeFile As System.Windows.Forms.TextBox
    Friend WithEvents ofdShapeFile As System.Windows.Forms.OpenFileDialog
	Friend WithEvents btnAssignShape As System.Windows.Forms.Button
	Friend WithEvents btnDeleteShapeAssignment As System.Windows.Forms.Button
	Friend WithEvents ttpBExItemButtonProperties As System.Windows.Forms.ToolTip
	Private WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents gbPositioning As System.Windows.Forms.GroupBox
	Friend WithEvents rdbDontMoveSize As System.Windows.Forms.RadioButton
	Friend WithEvents rdbMoveDontSize As System.Windows.Forms.RadioButton
    Friend WithEvents rdbMoveSize As System.Windows.Forms.RadioButton
    Private WithEvents btnOkay As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemButtonProperties))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOkay = New System.Windows.Forms.Button
		Me.tbxItemName = New System.Windows.Forms.TextBox
        Me.lblItemName = New System.Windows.Forms.Label
        Me.pNamedValueGrid = New System.Windows.Forms.DataGrid
        Me.pRangeDisplay = New BExRangeDisplay
		Me.tbxCommandRange = New System.Windows.Forms.TextBox
		Me.lblButtonText = New System.Windows.Forms.Label
		Me.lblCommandRange = New System.Windows.Forms.Label
		Me.tbxButtonText = New System.Windows.Forms.TextBox
		Me.ttpBExItemButtonProperties = New System.Windows.Forms.ToolTip(Me.components)
		Me.hlpButton = New System.Windows.Forms.HelpProvider
		Me.btnCommandWizard = New System.Windows.Forms.Button
		Me.cbxSpecifyPositioning = New System.Windows.Forms.CheckBox
		Me.lblShape = New System.Windows.Forms.Label
		Me.tbxShapeFile = New System.Windows.Forms.TextBox
        Me.ofdShapeFile = New System.Windows.Forms.OpenFileDialog
		Me.btnAssignShape = New System.Windows.Forms.Button
		Me.btnDeleteShapeAssignment = New System.Windows.Forms.Button
		Me.gbPositioning = New System.Windows.Forms.GroupBox
		Me.rdbDontMoveSize = New System.Windows.Forms.RadioButton
		Me.rdbMoveDontSize = New System.Windows.Forms.RadioButton
        Me.rdbMoveSize = New System.Windows.Forms.RadioButton
        CType(Me.pNamedValueGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.gbPositioning.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(609, 291)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(80, 22)
		Me.btnCancel.TabIndex = 13
		Me.btnCancel.Text = "Cancel"
		'
		'btnOkay
		'
		Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOkay.Location = New System.Drawing.Point(521, 291)
		Me.btnOkay.Name = "btnOkay"
		Me.btnOkay.Size = New System.Drawing.Size(80, 22)
		Me.btnOkay.TabIndex = 12
		Me.btnOkay.Text = "OK"
		'
		'tbxItemName
		'
		Me.tbxItemName.Enabled = False
		Me.tbxItemName.Location = New System.Drawing.Point(8, 24)
		Me.tbxItemName.Name = "tbxItemName"
		Me.tbxItemName.Size = New System.Drawing.Size(200, 20)
		Me.tbxItemName.TabIndex = 1
		'
		'lblItemName
		'
		Me.lblItemName.Location = New System.Drawing.Point(5, 8)
		Me.lblItemName.Name = "lblItemName"
		Me.lblItemName.Size = New System.Drawing.Size(200, 16)
		Me.lblItemName.TabIndex = 0
		Me.lblItemName.Text = "Button Group Name"
        '
        'pNamedValueGrid
        '
        Me.pNamedValueGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.Table
        Me.pNamedValueGrid.AllowSorting = False
        Me.pNamedValueGrid.CaptionText = "Static Parameters"
        Me.pNamedValueGrid.DataMember = ""
        Me.pNamedValueGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.pNamedValueGrid.Location = New System.Drawing.Point(233, 8)
        Me.pNamedValueGrid.Name = "pNamedValueGrid"
        Me.pNamedValueGrid.Size = New System.Drawing.Size(456, 208)
        Me.pNamedValueGrid.TabIndex = 10
        '
        'pRangeDisplay
        '
        Me.pRangeDisplay.Location = New System.Drawing.Point(8, 51)
        Me.pRangeDisplay.Name = "pRangeDisplay"
        Me.pRangeDisplay.Size = New System.Drawing.Size(112, 44)
        Me.pRangeDisplay.TabIndex = 2
        '
        'tbxCommandRange
        '
        Me.tbxCommandRange.AccessibleDescription = "Command Range"
		Me.tbxCommandRange.Location = New System.Drawing.Point(8, 153)
		Me.tbxCommandRange.Name = "tbxCommandRange"
		Me.tbxCommandRange.Size = New System.Drawing.Size(200, 20)
		Me.tbxCommandRange.TabIndex = 4
		'
		'lblButtonText
		'
		Me.lblButtonText.Location = New System.Drawing.Point(6, 94)
		Me.lblButtonText.Name = "lblButtonText"
		Me.lblButtonText.Size = New System.Drawing.Size(200, 16)
		Me.lblButtonText.TabIndex = 0
		Me.lblButtonText.Text = "Button Text"
		'
		'lblCommandRange
		'
		Me.lblCommandRange.Location = New System.Drawing.Point(7, 137)
		Me.lblCommandRange.Name = "lblCommandRange"
		Me.lblCommandRange.Size = New System.Drawing.Size(200, 18)
		Me.lblCommandRange.TabIndex = 0
		Me.lblCommandRange.Text = "Command Range"
		'
		'tbxButtonText
		'
		Me.tbxButtonText.AccessibleDescription = "Button Text"
		Me.tbxButtonText.AccessibleName = "Button Text"
		Me.tbxButtonText.Location = New System.Drawing.Point(8, 110)
		Me.tbxButtonText.MaxLength = 32
		Me.tbxButtonText.Name = "tbxButtonText"
		Me.tbxButtonText.Size = New System.Drawing.Size(200, 20)
		Me.tbxButtonText.TabIndex = 3
		'
		'btnCommandWizard
		'
		Me.btnCommandWizard.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCommandWizard.Location = New System.Drawing.Point(393, 291)
		Me.btnCommandWizard.Name = "btnCommandWizard"
		Me.btnCommandWizard.Size = New System.Drawing.Size(120, 22)
		Me.btnCommandWizard.TabIndex = 11
		Me.btnCommandWizard.Text = "Create Command"
		'
		'cbxSpecifyPositioning
		'
		Me.cbxSpecifyPositioning.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxSpecifyPositioning.Location = New System.Drawing.Point(8, 183)
		Me.cbxSpecifyPositioning.Name = "cbxSpecifyPositioning"
		Me.cbxSpecifyPositioning.Size = New System.Drawing.Size(220, 24)
		Me.cbxSpecifyPositioning.TabIndex = 5
		Me.cbxSpecifyPositioning.Text = "Specify Positioning"
		'
		'lblShape
		'
		Me.lblShape.AccessibleRole = System.Windows.Forms.AccessibleRole.SplitButton
		Me.lblShape.Location = New System.Drawing.Point(190, 255)
		Me.lblShape.Name = "lblShape"
		Me.lblShape.Size = New System.Drawing.Size(80, 16)
		Me.lblShape.TabIndex = 140
		Me.lblShape.Tag = "0"
		Me.lblShape.Text = "Shape "
		Me.lblShape.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'tbxShapeFile
		'
		Me.tbxShapeFile.Location = New System.Drawing.Point(272, 253)
		Me.tbxShapeFile.Name = "tbxShapeFile"
		Me.tbxShapeFile.ReadOnly = True
		Me.tbxShapeFile.Size = New System.Drawing.Size(365, 20)
		Me.tbxShapeFile.TabIndex = 7
        '
        'ofdShapeFile
        '
        Me.ofdShapeFile.DefaultExt = "bmp"
        Me.ofdShapeFile.InitialDirectory = "%temp%"
        Me.ofdShapeFile.Title = "Shape"
        '
        'btnAssignShape
        '
        Me.btnAssignShape.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnAssignShape.Image = CType(resources.GetObject("btnAssignShape.Image"), System.Drawing.Image)
		Me.btnAssignShape.Location = New System.Drawing.Point(642, 253)
		Me.btnAssignShape.Name = "btnAssignShape"
		Me.btnAssignShape.Size = New System.Drawing.Size(20, 20)
		Me.btnAssignShape.TabIndex = 8
		'
		'btnDeleteShapeAssignment
		'
		Me.btnDeleteShapeAssignment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnDeleteShapeAssignment.Image = CType(resources.GetObject("btnDeleteShapeAssignment.Image"), System.Drawing.Image)
		Me.btnDeleteShapeAssignment.Location = New System.Drawing.Point(666, 253)
		Me.btnDeleteShapeAssignment.Name = "btnDeleteShapeAssignment"
		Me.btnDeleteShapeAssignment.Size = New System.Drawing.Size(20, 20)
		Me.btnDeleteShapeAssignment.TabIndex = 9
		'
		'gbPositioning
		'
		Me.gbPositioning.Controls.Add(Me.rdbDontMoveSize)
		Me.gbPositioning.Controls.Add(Me.rdbMoveDontSize)
		Me.gbPositioning.Controls.Add(Me.rdbMoveSize)
		Me.gbPositioning.Location = New System.Drawing.Point(9, 211)
		Me.gbPositioning.Name = "gbPositioning"
		Me.gbPositioning.Size = New System.Drawing.Size(180, 91)
		Me.gbPositioning.TabIndex = 6
		Me.gbPositioning.TabStop = False
		Me.gbPositioning.Text = "Object positioning"
		'
		'rdbDontMoveSize
		'
		Me.rdbDontMoveSize.AutoSize = True
		Me.rdbDontMoveSize.Location = New System.Drawing.Point(10, 64)
		Me.rdbDontMoveSize.Name = "rdbDontMoveSize"
		Me.rdbDontMoveSize.Size = New System.Drawing.Size(158, 17)
		Me.rdbDontMoveSize.TabIndex = 2
		Me.rdbDontMoveSize.TabStop = True
		Me.rdbDontMoveSize.Text = "Don't move or size with cells"
		Me.rdbDontMoveSize.UseVisualStyleBackColor = True
		'
		'rdbMoveDontSize
		'
		Me.rdbMoveDontSize.AutoSize = True
		Me.rdbMoveDontSize.Location = New System.Drawing.Point(10, 42)
		Me.rdbMoveDontSize.Name = "rdbMoveDontSize"
		Me.rdbMoveDontSize.Size = New System.Drawing.Size(163, 17)
		Me.rdbMoveDontSize.TabIndex = 1
		Me.rdbMoveDontSize.TabStop = True
		Me.rdbMoveDontSize.Text = "Move but don't size with cells"
		Me.rdbMoveDontSize.UseVisualStyleBackColor = True
		'
		'rdbMoveSize
		'
		Me.rdbMoveSize.AutoSize = True
		Me.rdbMoveSize.Location = New System.Drawing.Point(10, 20)
		Me.rdbMoveSize.Name = "rdbMoveSize"
		Me.rdbMoveSize.Size = New System.Drawing.Size(140, 17)
		Me.rdbMoveSize.TabIndex = 0
		Me.rdbMoveSize.TabStop = True
		Me.rdbMoveSize.Text = "Move and size with cells"
		Me.rdbMoveSize.UseVisualStyleBackColor = True
		'
		'BExItemButtonProperties
		'
		Me.AcceptButton = Me.btnOkay
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(701, 323)
		Me.Controls.Add(Me.gbPositioning)
		Me.Controls.Add(Me.btnDeleteShapeAssignment)
		Me.Controls.Add(Me.btnAssignShape)
		Me.Controls.Add(Me.tbxShapeFile)
		Me.Controls.Add(Me.tbxItemName)
		Me.Controls.Add(Me.tbxCommandRange)
		Me.Controls.Add(Me.tbxButtonText)
		Me.Controls.Add(Me.lblShape)
		Me.Controls.Add(Me.cbxSpecifyPositioning)
		Me.Controls.Add(Me.btnCommandWizard)
		Me.Controls.Add(Me.pRangeDisplay)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOkay)
		Me.Controls.Add(Me.lblItemName)
		Me.Controls.Add(Me.pNamedValueGrid)
		Me.Controls.Add(Me.lblButtonText)
		Me.Controls.Add(Me.lblCommandRange)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "BExItemButtonProperties"
		Me.Text = "Button Group Properties"
        CType(Me.pNamedValueGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.gbPositioning.ResumeLayout(False)
		Me.gbPositioning.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
