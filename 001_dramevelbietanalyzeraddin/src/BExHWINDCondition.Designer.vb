<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BExHWINDCondition
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOkay As System.Windows.Forms.Button
    Friend WithEvents tbxName As System.Windows.Forms.TextBox
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbctrlConditionProperties As System.Windows.Forms.TabControl
    Friend WithEvents tbpCharacteristic As System.Windows.Forms.TabPage
    Friend WithEvents lblConditionDescription As System.Windows.Forms.Label
    Friend WithEvents lstviewConditionParameters As System.Windows.Forms.ListView
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents cbxStatus As System.Windows.Forms.CheckBox
    Friend WithEvents ctmCondition As System.Windows.Forms.ContextMenu
    Friend WithEvents ttpCondition As System.Windows.Forms.ToolTip
    Friend WithEvents hlpCondition As System.Windows.Forms.HelpProvider
    Friend WithEvents cmbStructure1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStructure2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents tbxValue1 As System.Windows.Forms.TextBox
    Friend WithEvents lblValue1 As System.Windows.Forms.Label
    Friend WithEvents tbxValue2 As System.Windows.Forms.TextBox
    Friend WithEvents lblValue2 As System.Windows.Forms.Label
    Friend WithEvents cmdTransfer As System.Windows.Forms.Button
    Friend WithEvents lblStructure2 As System.Windows.Forms.Label
    Friend WithEvents lblStructure1 As System.Windows.Forms.Label
    Friend WithEvents gbxCharAssignment As System.Windows.Forms.GroupBox
    Friend WithEvents lstviewCharacteristics As System.Windows.Forms.ListView
    Friend WithEvents rbAssignmentIndependent As System.Windows.Forms.RadioButton
    Friend WithEvents rbAssignmentRows As System.Windows.Forms.RadioButton
    Friend WithEvents rbAssignmentColumns As System.Windows.Forms.RadioButton
    Friend WithEvents rbAssignmentCombination As System.Windows.Forms.RadioButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item1", "item1col2", "item1col3"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item2", "item2col2", "item2col3"}, -1)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExHWINDCondition))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOkay = New System.Windows.Forms.Button
        Me.cbxStatus = New System.Windows.Forms.CheckBox
        Me.tbxName = New System.Windows.Forms.TextBox
        Me.tbctrlConditionProperties = New System.Windows.Forms.TabControl
        Me.tbpGeneral = New System.Windows.Forms.TabPage
        Me.cmdTransfer = New System.Windows.Forms.Button
        Me.tbxValue2 = New System.Windows.Forms.TextBox
        Me.lblValue2 = New System.Windows.Forms.Label
        Me.tbxValue1 = New System.Windows.Forms.TextBox
        Me.cmbOperator = New System.Windows.Forms.ComboBox
        Me.cmbStructure2 = New System.Windows.Forms.ComboBox
        Me.cmbStructure1 = New System.Windows.Forms.ComboBox
        Me.lblStructure2 = New System.Windows.Forms.Label
        Me.lblValue1 = New System.Windows.Forms.Label
        Me.lblOperator = New System.Windows.Forms.Label
        Me.lblStructure1 = New System.Windows.Forms.Label
        Me.lstviewConditionParameters = New System.Windows.Forms.ListView
        Me.ctmCondition = New System.Windows.Forms.ContextMenu
        Me.lblConditionDescription = New System.Windows.Forms.Label
        Me.tbpCharacteristic = New System.Windows.Forms.TabPage
        Me.lstviewCharacteristics = New System.Windows.Forms.ListView
        Me.gbxCharAssignment = New System.Windows.Forms.GroupBox
        Me.rbAssignmentCombination = New System.Windows.Forms.RadioButton
        Me.rbAssignmentColumns = New System.Windows.Forms.RadioButton
        Me.rbAssignmentRows = New System.Windows.Forms.RadioButton
        Me.rbAssignmentIndependent = New System.Windows.Forms.RadioButton
        Me.ttpCondition = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpCondition = New System.Windows.Forms.HelpProvider
        Me.tbctrlConditionProperties.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.tbpCharacteristic.SuspendLayout()
        Me.gbxCharAssignment.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(608, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 22)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOkay
        '
        Me.cmdOkay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOkay.Location = New System.Drawing.Point(520, 344)
        Me.cmdOkay.Name = "cmdOkay"
        Me.cmdOkay.Size = New System.Drawing.Size(80, 22)
        Me.cmdOkay.TabIndex = 1
        Me.cmdOkay.Text = "Ok"
        '
        'cbxStatus
        '
        Me.cbxStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxStatus.Location = New System.Drawing.Point(352, 26)
        Me.cbxStatus.Name = "cbxStatus"
        Me.cbxStatus.Size = New System.Drawing.Size(160, 17)
        Me.cbxStatus.TabIndex = 2
        Me.cbxStatus.Text = "Condition is Active"
        '
        'tbxName
        '
        Me.tbxName.Location = New System.Drawing.Point(8, 26)
        Me.tbxName.Name = "tbxName"
        Me.tbxName.Size = New System.Drawing.Size(288, 20)
        Me.tbxName.TabIndex = 1
        Me.tbxName.Text = "tbxName"
        '
        'tbctrlConditionProperties
        '
        Me.tbctrlConditionProperties.Controls.Add(Me.tbpGeneral)
        Me.tbctrlConditionProperties.Controls.Add(Me.tbpCharacteristic)
        Me.tbctrlConditionProperties.Location = New System.Drawing.Point(16, 16)
        Me.tbctrlConditionProperties.Name = "tbctrlConditionProperties"
        Me.tbctrlConditionProperties.SelectedIndex = 0
        Me.tbctrlConditionProperties.Size = New System.Drawing.Size(672, 320)
        Me.tbctrlConditionProperties.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.AllowDrop = True
        Me.tbpGeneral.Controls.Add(Me.cmdTransfer)
        Me.tbpGeneral.Controls.Add(Me.tbxValue2)
        Me.tbpGeneral.Controls.Add(Me.lblValue2)
        Me.tbpGeneral.Controls.Add(Me.tbxValue1)
        Me.tbpGeneral.Controls.Add(Me.cmbOperator)
        Me.tbpGeneral.Controls.Add(Me.cmbStructure2)
        Me.tbpGeneral.Controls.Add(Me.cmbStructure1)
        Me.tbpGeneral.Controls.Add(Me.lblStructure2)
        Me.tbpGeneral.Controls.Add(Me.lblValue1)
        Me.tbpGeneral.Controls.Add(Me.lblOperator)
        Me.tbpGeneral.Controls.Add(Me.lblStructure1)
        Me.tbpGeneral.Controls.Add(Me.lstviewConditionParameters)
        Me.tbpGeneral.Controls.Add(Me.tbxName)
        Me.tbpGeneral.Controls.Add(Me.lblConditionDescription)
        Me.tbpGeneral.Controls.Add(Me.cbxStatus)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(664, 294)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = "General"
        '
        'cmdTransfer
        '
        Me.cmdTransfer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTransfer.Location = New System.Drawing.Point(584, 216)
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.Size = New System.Drawing.Size(72, 24)
        Me.cmdTransfer.TabIndex = 14
        Me.cmdTransfer.Text = "Transfer"
        '
        'tbxValue2
        '
        Me.tbxValue2.Location = New System.Drawing.Point(440, 256)
        Me.tbxValue2.MaxLength = 15
        Me.tbxValue2.Name = "tbxValue2"
        Me.tbxValue2.Size = New System.Drawing.Size(136, 20)
        Me.tbxValue2.TabIndex = 12
        Me.tbxValue2.Text = "Value"
        '
        'lblValue2
        '
        Me.lblValue2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue2.Location = New System.Drawing.Point(440, 240)
        Me.lblValue2.Name = "lblValue2"
        Me.lblValue2.Size = New System.Drawing.Size(136, 16)
        Me.lblValue2.TabIndex = 13
        Me.lblValue2.Text = "Value"
        '
        'tbxValue1
        '
        Me.tbxValue1.Location = New System.Drawing.Point(440, 216)
        Me.tbxValue1.MaxLength = 15
        Me.tbxValue1.Name = "tbxValue1"
        Me.tbxValue1.Size = New System.Drawing.Size(136, 20)
        Me.tbxValue1.TabIndex = 11
        Me.tbxValue1.Text = "Value"
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(296, 217)
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(136, 21)
        Me.cmbOperator.TabIndex = 9
        '
        'cmbStructure2
        '
        Me.cmbStructure2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStructure2.Location = New System.Drawing.Point(152, 217)
        Me.cmbStructure2.Name = "cmbStructure2"
        Me.cmbStructure2.Size = New System.Drawing.Size(136, 21)
        Me.cmbStructure2.TabIndex = 7
        '
        'cmbStructure1
        '
        Me.cmbStructure1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStructure1.Location = New System.Drawing.Point(8, 217)
        Me.cmbStructure1.Name = "cmbStructure1"
        Me.cmbStructure1.Size = New System.Drawing.Size(136, 21)
        Me.cmbStructure1.TabIndex = 5
        '
        'lblStructure2
        '
        Me.lblStructure2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStructure2.Location = New System.Drawing.Point(152, 200)
        Me.lblStructure2.Name = "lblStructure2"
        Me.lblStructure2.Size = New System.Drawing.Size(136, 16)
        Me.lblStructure2.TabIndex = 6
        Me.lblStructure2.Text = "Structure"
        '
        'lblValue1
        '
        Me.lblValue1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue1.Location = New System.Drawing.Point(440, 200)
        Me.lblValue1.Name = "lblValue1"
        Me.lblValue1.Size = New System.Drawing.Size(136, 16)
        Me.lblValue1.TabIndex = 10
        Me.lblValue1.Text = "Value"
        '
        'lblOperator
        '
        Me.lblOperator.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOperator.Location = New System.Drawing.Point(296, 200)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(96, 16)
        Me.lblOperator.TabIndex = 8
        Me.lblOperator.Text = "Operator"
        '
        'lblStructure1
        '
        Me.lblStructure1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStructure1.Location = New System.Drawing.Point(8, 200)
        Me.lblStructure1.Name = "lblStructure1"
        Me.lblStructure1.Size = New System.Drawing.Size(100, 16)
        Me.lblStructure1.TabIndex = 4
        Me.lblStructure1.Text = "Structure"
        '
        'lstviewConditionParameters
        '
        Me.lstviewConditionParameters.ContextMenu = Me.ctmCondition
        Me.lstviewConditionParameters.GridLines = True
        Me.lstviewConditionParameters.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2})
        Me.lstviewConditionParameters.LabelWrap = False
        Me.lstviewConditionParameters.Location = New System.Drawing.Point(8, 58)
        Me.lstviewConditionParameters.Name = "lstviewConditionParameters"
        Me.lstviewConditionParameters.Size = New System.Drawing.Size(648, 134)
        Me.lstviewConditionParameters.TabIndex = 3
        Me.lstviewConditionParameters.UseCompatibleStateImageBehavior = False
        Me.lstviewConditionParameters.View = System.Windows.Forms.View.List
        '
        'lblConditionDescription
        '
        Me.lblConditionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblConditionDescription.Location = New System.Drawing.Point(8, 9)
        Me.lblConditionDescription.Name = "lblConditionDescription"
        Me.lblConditionDescription.Size = New System.Drawing.Size(168, 15)
        Me.lblConditionDescription.TabIndex = 0
        Me.lblConditionDescription.Text = "Description"
        '
        'tbpCharacteristic
        '
        Me.tbpCharacteristic.Controls.Add(Me.lstviewCharacteristics)
        Me.tbpCharacteristic.Controls.Add(Me.gbxCharAssignment)
        Me.tbpCharacteristic.Location = New System.Drawing.Point(4, 22)
        Me.tbpCharacteristic.Name = "tbpCharacteristic"
        Me.tbpCharacteristic.Size = New System.Drawing.Size(664, 294)
        Me.tbpCharacteristic.TabIndex = 1
        Me.tbpCharacteristic.Text = "Characteristic Assignment"
        '
        'lstviewCharacteristics
        '
        Me.lstviewCharacteristics.CheckBoxes = True
        Me.lstviewCharacteristics.Location = New System.Drawing.Point(8, 144)
        Me.lstviewCharacteristics.Name = "lstviewCharacteristics"
        Me.lstviewCharacteristics.Size = New System.Drawing.Size(544, 120)
        Me.lstviewCharacteristics.TabIndex = 1
        Me.lstviewCharacteristics.UseCompatibleStateImageBehavior = False
        '
        'gbxCharAssignment
        '
        Me.gbxCharAssignment.Controls.Add(Me.rbAssignmentCombination)
        Me.gbxCharAssignment.Controls.Add(Me.rbAssignmentColumns)
        Me.gbxCharAssignment.Controls.Add(Me.rbAssignmentRows)
        Me.gbxCharAssignment.Controls.Add(Me.rbAssignmentIndependent)
        Me.gbxCharAssignment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxCharAssignment.Location = New System.Drawing.Point(8, 11)
        Me.gbxCharAssignment.Name = "gbxCharAssignment"
        Me.gbxCharAssignment.Size = New System.Drawing.Size(544, 120)
        Me.gbxCharAssignment.TabIndex = 0
        Me.gbxCharAssignment.TabStop = False
        Me.gbxCharAssignment.Text = "Determine Characteristic Assignment"
        '
        'rbAssignmentCombination
        '
        Me.rbAssignmentCombination.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAssignmentCombination.Location = New System.Drawing.Point(8, 96)
        Me.rbAssignmentCombination.Name = "rbAssignmentCombination"
        Me.rbAssignmentCombination.Size = New System.Drawing.Size(520, 16)
        Me.rbAssignmentCombination.TabIndex = 3
        Me.rbAssignmentCombination.Text = "Individual Chars. and Chars. Combinations"
        '
        'rbAssignmentColumns
        '
        Me.rbAssignmentColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAssignmentColumns.Location = New System.Drawing.Point(8, 72)
        Me.rbAssignmentColumns.Name = "rbAssignmentColumns"
        Me.rbAssignmentColumns.Size = New System.Drawing.Size(520, 16)
        Me.rbAssignmentColumns.TabIndex = 2
        Me.rbAssignmentColumns.Text = "Most Detailed Characteristics along the Columns"
        '
        'rbAssignmentRows
        '
        Me.rbAssignmentRows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAssignmentRows.Location = New System.Drawing.Point(8, 48)
        Me.rbAssignmentRows.Name = "rbAssignmentRows"
        Me.rbAssignmentRows.Size = New System.Drawing.Size(520, 16)
        Me.rbAssignmentRows.TabIndex = 1
        Me.rbAssignmentRows.Text = "Most Detailed Characteristics along the Rows"
        '
        'rbAssignmentIndependent
        '
        Me.rbAssignmentIndependent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAssignmentIndependent.Location = New System.Drawing.Point(8, 24)
        Me.rbAssignmentIndependent.Name = "rbAssignmentIndependent"
        Me.rbAssignmentIndependent.Size = New System.Drawing.Size(520, 16)
        Me.rbAssignmentIndependent.TabIndex = 0
        Me.rbAssignmentIndependent.Text = "All Characteristics in the Drilldown Independently"
        '
        'BExHWINDCondition
        '
        Me.AcceptButton = Me.cmdOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(698, 376)
        Me.Controls.Add(Me.tbctrlConditionProperties)
        Me.Controls.Add(Me.cmdOkay)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExHWINDCondition"
        Me.hlpCondition.SetShowHelp(Me, False)
        Me.Text = "Condition"
        Me.tbctrlConditionProperties.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.tbpCharacteristic.ResumeLayout(False)
        Me.gbxCharAssignment.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
