Partial Class BExHWINDException
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExHWINDException))
        Me.tbctrlExceptionProperties = New System.Windows.Forms.TabControl
        Me.tbpGeneral = New System.Windows.Forms.TabPage
        Me.cmdTransfer = New System.Windows.Forms.Button
        Me.tbxValue2 = New System.Windows.Forms.TextBox
        Me.lblValue2 = New System.Windows.Forms.Label
        Me.tbxValue1 = New System.Windows.Forms.TextBox
        Me.cmbOperator = New System.Windows.Forms.ComboBox
        Me.cmbAlertLevel = New System.Windows.Forms.ComboBox
        Me.lblValue1 = New System.Windows.Forms.Label
        Me.lblOperator = New System.Windows.Forms.Label
        Me.lblAlertLevel = New System.Windows.Forms.Label
        Me.lstviewExceptionParameters = New System.Windows.Forms.ListView
        Me.ctmException = New System.Windows.Forms.ContextMenu
        Me.tbxName = New System.Windows.Forms.TextBox
        Me.lblExceptionDescription = New System.Windows.Forms.Label
        Me.cbxStatus = New System.Windows.Forms.CheckBox
        Me.tbpDefinition = New System.Windows.Forms.TabPage
        Me.lblDefinedOn = New System.Windows.Forms.Label
        Me.cmbStructure2 = New System.Windows.Forms.ComboBox
        Me.cmbStructure1 = New System.Windows.Forms.ComboBox
        Me.lblStructure2 = New System.Windows.Forms.Label
        Me.lblStructure1 = New System.Windows.Forms.Label
        Me.tbpCellRestrictions = New System.Windows.Forms.TabPage
        Me.gbxExceptionArea = New System.Windows.Forms.GroupBox
        Me.rbExceptionEverything = New System.Windows.Forms.RadioButton
        Me.rbExceptionResults = New System.Windows.Forms.RadioButton
        Me.picValueHelp = New System.Windows.Forms.PictureBox
        Me.lstviewExceptionParametersCellRest = New System.Windows.Forms.ListView
        Me.ctmExceptionCellRest = New System.Windows.Forms.ContextMenu
        Me.cmdTransferCellRest = New System.Windows.Forms.Button
        Me.tbxValueCellRest = New System.Windows.Forms.TextBox
        Me.cmbOperatorCellRest = New System.Windows.Forms.ComboBox
        Me.cmbChararacteristic = New System.Windows.Forms.ComboBox
        Me.lblValue = New System.Windows.Forms.Label
        Me.lblOperatorCellRest = New System.Windows.Forms.Label
        Me.lblCharacteristic = New System.Windows.Forms.Label
        Me.cmdOkay = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ttpException = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbxExcAftListCalc = New System.Windows.Forms.CheckBox
        Me.tbctrlExceptionProperties.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.tbpDefinition.SuspendLayout()
        Me.tbpCellRestrictions.SuspendLayout()
        Me.gbxExceptionArea.SuspendLayout()
        CType(Me.picValueHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbctrlExceptionProperties
        '
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpGeneral)
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpDefinition)
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpCellRestrictions)
        Me.tbctrlExceptionProperties.Location = New System.Drawing.Point(2, 12)
        Me.tbctrlExceptionProperties.Name = "tbctrlExceptionProperties"
        Me.tbctrlExceptionProperties.SelectedIndex = 0
        Me.tbctrlExceptionProperties.Size = New System.Drawing.Size(807, 370)
        Me.tbctrlExceptionProperties.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.cmdTransfer)
        Me.tbpGeneral.Controls.Add(Me.tbxValue2)
        Me.tbpGeneral.Controls.Add(Me.lblValue2)
        Me.tbpGeneral.Controls.Add(Me.tbxValue1)
        Me.tbpGeneral.Controls.Add(Me.cmbOperator)
        Me.tbpGeneral.Controls.Add(Me.cmbAlertLevel)
        Me.tbpGeneral.Controls.Add(Me.lblValue1)
        Me.tbpGeneral.Controls.Add(Me.lblOperator)
        Me.tbpGeneral.Controls.Add(Me.lblAlertLevel)
        Me.tbpGeneral.Controls.Add(Me.lstviewExceptionParameters)
        Me.tbpGeneral.Controls.Add(Me.tbxName)
        Me.tbpGeneral.Controls.Add(Me.lblExceptionDescription)
        Me.tbpGeneral.Controls.Add(Me.cbxStatus)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 25)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpGeneral.Size = New System.Drawing.Size(799, 341)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = "General"
        Me.tbpGeneral.UseVisualStyleBackColor = True
        '
        'cmdTransfer
        '
        Me.cmdTransfer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTransfer.Location = New System.Drawing.Point(661, 251)
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.Size = New System.Drawing.Size(86, 28)
        Me.cmdTransfer.TabIndex = 25
        Me.cmdTransfer.Text = "Transfer"
        '
        'tbxValue2
        '
        Me.tbxValue2.Location = New System.Drawing.Point(465, 301)
        Me.tbxValue2.MaxLength = 15
        Me.tbxValue2.Name = "tbxValue2"
        Me.tbxValue2.Size = New System.Drawing.Size(190, 22)
        Me.tbxValue2.TabIndex = 21
        '
        'lblValue2
        '
        Me.lblValue2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue2.Location = New System.Drawing.Point(465, 283)
        Me.lblValue2.Name = "lblValue2"
        Me.lblValue2.Size = New System.Drawing.Size(190, 18)
        Me.lblValue2.TabIndex = 22
        Me.lblValue2.Text = "Value"
        '
        'tbxValue1
        '
        Me.tbxValue1.Location = New System.Drawing.Point(465, 255)
        Me.tbxValue1.MaxLength = 15
        Me.tbxValue1.Name = "tbxValue1"
        Me.tbxValue1.Size = New System.Drawing.Size(190, 22)
        Me.tbxValue1.TabIndex = 20
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(228, 257)
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(208, 24)
        Me.cmbOperator.TabIndex = 18
        '
        'cmbAlertLevel
        '
        Me.cmbAlertLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAlertLevel.Location = New System.Drawing.Point(9, 255)
        Me.cmbAlertLevel.Name = "cmbAlertLevel"
        Me.cmbAlertLevel.Size = New System.Drawing.Size(190, 24)
        Me.cmbAlertLevel.TabIndex = 16
        '
        'lblValue1
        '
        Me.lblValue1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue1.Location = New System.Drawing.Point(465, 234)
        Me.lblValue1.Name = "lblValue1"
        Me.lblValue1.Size = New System.Drawing.Size(190, 21)
        Me.lblValue1.TabIndex = 19
        Me.lblValue1.Text = "Value"
        '
        'lblOperator
        '
        Me.lblOperator.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOperator.Location = New System.Drawing.Point(228, 236)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(208, 19)
        Me.lblOperator.TabIndex = 17
        Me.lblOperator.Text = "Operator"
        '
        'lblAlertLevel
        '
        Me.lblAlertLevel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAlertLevel.Location = New System.Drawing.Point(9, 234)
        Me.lblAlertLevel.Name = "lblAlertLevel"
        Me.lblAlertLevel.Size = New System.Drawing.Size(190, 18)
        Me.lblAlertLevel.TabIndex = 15
        Me.lblAlertLevel.Text = "Alert Level"
        '
        'lstviewExceptionParameters
        '
        Me.lstviewExceptionParameters.ContextMenu = Me.ctmException
        Me.lstviewExceptionParameters.GridLines = True
        Me.lstviewExceptionParameters.LabelWrap = False
        Me.lstviewExceptionParameters.Location = New System.Drawing.Point(6, 68)
        Me.lstviewExceptionParameters.Name = "lstviewExceptionParameters"
        Me.lstviewExceptionParameters.Size = New System.Drawing.Size(789, 155)
        Me.lstviewExceptionParameters.TabIndex = 14
        Me.lstviewExceptionParameters.UseCompatibleStateImageBehavior = False
        Me.lstviewExceptionParameters.View = System.Windows.Forms.View.List
        '
        'tbxName
        '
        Me.tbxName.Location = New System.Drawing.Point(6, 40)
        Me.tbxName.Name = "tbxName"
        Me.tbxName.Size = New System.Drawing.Size(345, 22)
        Me.tbxName.TabIndex = 4
        '
        'lblExceptionDescription
        '
        Me.lblExceptionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblExceptionDescription.Location = New System.Drawing.Point(6, 20)
        Me.lblExceptionDescription.Name = "lblExceptionDescription"
        Me.lblExceptionDescription.Size = New System.Drawing.Size(345, 18)
        Me.lblExceptionDescription.TabIndex = 3
        Me.lblExceptionDescription.Text = "Description"
        '
        'cbxStatus
        '
        Me.cbxStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxStatus.Location = New System.Drawing.Point(398, 42)
        Me.cbxStatus.Name = "cbxStatus"
        Me.cbxStatus.Size = New System.Drawing.Size(192, 20)
        Me.cbxStatus.TabIndex = 5
        Me.cbxStatus.Text = "Exception is Active"
        '
        'tbpDefinition
        '
        Me.tbpDefinition.Controls.Add(Me.cbxExcAftListCalc)
        Me.tbpDefinition.Controls.Add(Me.lblDefinedOn)
        Me.tbpDefinition.Controls.Add(Me.cmbStructure2)
        Me.tbpDefinition.Controls.Add(Me.cmbStructure1)
        Me.tbpDefinition.Controls.Add(Me.lblStructure2)
        Me.tbpDefinition.Controls.Add(Me.lblStructure1)
        Me.tbpDefinition.Location = New System.Drawing.Point(4, 25)
        Me.tbpDefinition.Name = "tbpDefinition"
        Me.tbpDefinition.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpDefinition.Size = New System.Drawing.Size(799, 341)
        Me.tbpDefinition.TabIndex = 1
        Me.tbpDefinition.Text = "Definition"
        Me.tbpDefinition.UseVisualStyleBackColor = True
        '
        'lblDefinedOn
        '
        Me.lblDefinedOn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDefinedOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefinedOn.Location = New System.Drawing.Point(3, 13)
        Me.lblDefinedOn.Name = "lblDefinedOn"
        Me.lblDefinedOn.Size = New System.Drawing.Size(401, 18)
        Me.lblDefinedOn.TabIndex = 12
        Me.lblDefinedOn.Text = "Exception Is Defined on"
        '
        'cmbStructure2
        '
        Me.cmbStructure2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStructure2.Location = New System.Drawing.Point(403, 50)
        Me.cmbStructure2.Name = "cmbStructure2"
        Me.cmbStructure2.Size = New System.Drawing.Size(400, 24)
        Me.cmbStructure2.TabIndex = 11
        '
        'cmbStructure1
        '
        Me.cmbStructure1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStructure1.Location = New System.Drawing.Point(4, 50)
        Me.cmbStructure1.Name = "cmbStructure1"
        Me.cmbStructure1.Size = New System.Drawing.Size(400, 24)
        Me.cmbStructure1.TabIndex = 9
        '
        'lblStructure2
        '
        Me.lblStructure2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStructure2.Location = New System.Drawing.Point(400, 31)
        Me.lblStructure2.Name = "lblStructure2"
        Me.lblStructure2.Size = New System.Drawing.Size(396, 18)
        Me.lblStructure2.TabIndex = 10
        Me.lblStructure2.Text = "Structure"
        '
        'lblStructure1
        '
        Me.lblStructure1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStructure1.Location = New System.Drawing.Point(4, 31)
        Me.lblStructure1.Name = "lblStructure1"
        Me.lblStructure1.Size = New System.Drawing.Size(400, 18)
        Me.lblStructure1.TabIndex = 8
        Me.lblStructure1.Text = "Key Figures"
        '
        'tbpCellRestrictions
        '
        Me.tbpCellRestrictions.Controls.Add(Me.gbxExceptionArea)
        Me.tbpCellRestrictions.Controls.Add(Me.picValueHelp)
        Me.tbpCellRestrictions.Controls.Add(Me.lstviewExceptionParametersCellRest)
        Me.tbpCellRestrictions.Controls.Add(Me.cmdTransferCellRest)
        Me.tbpCellRestrictions.Controls.Add(Me.tbxValueCellRest)
        Me.tbpCellRestrictions.Controls.Add(Me.cmbOperatorCellRest)
        Me.tbpCellRestrictions.Controls.Add(Me.cmbChararacteristic)
        Me.tbpCellRestrictions.Controls.Add(Me.lblValue)
        Me.tbpCellRestrictions.Controls.Add(Me.lblOperatorCellRest)
        Me.tbpCellRestrictions.Controls.Add(Me.lblCharacteristic)
        Me.tbpCellRestrictions.Location = New System.Drawing.Point(4, 25)
        Me.tbpCellRestrictions.Name = "tbpCellRestrictions"
        Me.tbpCellRestrictions.Size = New System.Drawing.Size(799, 341)
        Me.tbpCellRestrictions.TabIndex = 3
        Me.tbpCellRestrictions.Text = "Cell Restrictions"
        Me.tbpCellRestrictions.UseVisualStyleBackColor = True
        '
        'gbxExceptionArea
        '
        Me.gbxExceptionArea.Controls.Add(Me.rbExceptionEverything)
        Me.gbxExceptionArea.Controls.Add(Me.rbExceptionResults)
        Me.gbxExceptionArea.Location = New System.Drawing.Point(6, 25)
        Me.gbxExceptionArea.Name = "gbxExceptionArea"
        Me.gbxExceptionArea.Size = New System.Drawing.Size(790, 45)
        Me.gbxExceptionArea.TabIndex = 37
        Me.gbxExceptionArea.TabStop = False
        Me.gbxExceptionArea.Text = "Exception Area"
        '
        'rbExceptionEverything
        '
        Me.rbExceptionEverything.AutoSize = True
        Me.rbExceptionEverything.Location = New System.Drawing.Point(0, 18)
        Me.rbExceptionEverything.Name = "rbExceptionEverything"
        Me.rbExceptionEverything.Size = New System.Drawing.Size(208, 21)
        Me.rbExceptionEverything.TabIndex = 34
        Me.rbExceptionEverything.TabStop = True
        Me.rbExceptionEverything.Text = "Exception Affects Everything"
        Me.rbExceptionEverything.UseVisualStyleBackColor = True
        '
        'rbExceptionResults
        '
        Me.rbExceptionResults.AutoSize = True
        Me.rbExceptionResults.Location = New System.Drawing.Point(395, 18)
        Me.rbExceptionResults.Name = "rbExceptionResults"
        Me.rbExceptionResults.Size = New System.Drawing.Size(221, 21)
        Me.rbExceptionResults.TabIndex = 35
        Me.rbExceptionResults.TabStop = True
        Me.rbExceptionResults.Text = "Exception Affects Only Results"
        Me.rbExceptionResults.UseVisualStyleBackColor = True
        '
        'picValueHelp
        '
        Me.picValueHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picValueHelp.Location = New System.Drawing.Point(563, 294)
        Me.picValueHelp.Name = "picValueHelp"
        Me.picValueHelp.Size = New System.Drawing.Size(27, 21)
        Me.picValueHelp.TabIndex = 36
        Me.picValueHelp.TabStop = False
        '
        'lstviewExceptionParametersCellRest
        '
        Me.lstviewExceptionParametersCellRest.ContextMenu = Me.ctmExceptionCellRest
        Me.lstviewExceptionParametersCellRest.GridLines = True
        Me.lstviewExceptionParametersCellRest.LabelWrap = False
        Me.lstviewExceptionParametersCellRest.Location = New System.Drawing.Point(6, 93)
        Me.lstviewExceptionParametersCellRest.Name = "lstviewExceptionParametersCellRest"
        Me.lstviewExceptionParametersCellRest.Size = New System.Drawing.Size(789, 155)
        Me.lstviewExceptionParametersCellRest.TabIndex = 33
        Me.lstviewExceptionParametersCellRest.UseCompatibleStateImageBehavior = False
        Me.lstviewExceptionParametersCellRest.View = System.Windows.Forms.View.List
        '
        'cmdTransferCellRest
        '
        Me.cmdTransferCellRest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTransferCellRest.Location = New System.Drawing.Point(601, 288)
        Me.cmdTransferCellRest.Name = "cmdTransferCellRest"
        Me.cmdTransferCellRest.Size = New System.Drawing.Size(86, 28)
        Me.cmdTransferCellRest.TabIndex = 32
        Me.cmdTransferCellRest.Text = "Transfer"
        '
        'tbxValueCellRest
        '
        Me.tbxValueCellRest.Location = New System.Drawing.Point(398, 293)
        Me.tbxValueCellRest.MaxLength = 15
        Me.tbxValueCellRest.Name = "tbxValueCellRest"
        Me.tbxValueCellRest.Size = New System.Drawing.Size(163, 22)
        Me.tbxValueCellRest.TabIndex = 31
        '
        'cmbOperatorCellRest
        '
        Me.cmbOperatorCellRest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperatorCellRest.Location = New System.Drawing.Point(201, 294)
        Me.cmbOperatorCellRest.Name = "cmbOperatorCellRest"
        Me.cmbOperatorCellRest.Size = New System.Drawing.Size(163, 24)
        Me.cmbOperatorCellRest.TabIndex = 29
        '
        'cmbChararacteristic
        '
        Me.cmbChararacteristic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChararacteristic.Location = New System.Drawing.Point(11, 294)
        Me.cmbChararacteristic.Name = "cmbChararacteristic"
        Me.cmbChararacteristic.Size = New System.Drawing.Size(163, 24)
        Me.cmbChararacteristic.TabIndex = 27
        '
        'lblValue
        '
        Me.lblValue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue.Location = New System.Drawing.Point(398, 273)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(163, 20)
        Me.lblValue.TabIndex = 30
        Me.lblValue.Text = "Value"
        '
        'lblOperatorCellRest
        '
        Me.lblOperatorCellRest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOperatorCellRest.Location = New System.Drawing.Point(201, 273)
        Me.lblOperatorCellRest.Name = "lblOperatorCellRest"
        Me.lblOperatorCellRest.Size = New System.Drawing.Size(163, 20)
        Me.lblOperatorCellRest.TabIndex = 28
        Me.lblOperatorCellRest.Text = "Operator"
        '
        'lblCharacteristic
        '
        Me.lblCharacteristic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCharacteristic.Location = New System.Drawing.Point(11, 273)
        Me.lblCharacteristic.Name = "lblCharacteristic"
        Me.lblCharacteristic.Size = New System.Drawing.Size(163, 18)
        Me.lblCharacteristic.TabIndex = 26
        Me.lblCharacteristic.Text = "Characteristic"
        '
        'cmdOkay
        '
        Me.cmdOkay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOkay.Location = New System.Drawing.Point(471, 388)
        Me.cmdOkay.Name = "cmdOkay"
        Me.cmdOkay.Size = New System.Drawing.Size(96, 25)
        Me.cmdOkay.TabIndex = 23
        Me.cmdOkay.Text = "Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(574, 388)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 25)
        Me.cmdCancel.TabIndex = 24
        Me.cmdCancel.Text = "Cancel"
        '
        'cbxExcAftListCalc
        '
        Me.cbxExcAftListCalc.AutoSize = True
        Me.cbxExcAftListCalc.Location = New System.Drawing.Point(4, 81)
        Me.cbxExcAftListCalc.Name = "cbxExcAftListCalc"
        Me.cbxExcAftListCalc.Size = New System.Drawing.Size(159, 21)
        Me.cbxExcAftListCalc.TabIndex = 13
        Me.cbxExcAftListCalc.Text = "After List Calculation"
        Me.cbxExcAftListCalc.UseVisualStyleBackColor = True
        '
        'BExHWINDException
        '
        Me.AcceptButton = Me.cmdOkay
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(835, 416)
        Me.Controls.Add(Me.cmdOkay)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tbctrlExceptionProperties)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExHWINDException"
        Me.Text = "Exception"
        Me.tbctrlExceptionProperties.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.tbpDefinition.ResumeLayout(False)
        Me.tbpDefinition.PerformLayout()
        Me.tbpCellRestrictions.ResumeLayout(False)
        Me.tbpCellRestrictions.PerformLayout()
        Me.gbxExceptionArea.ResumeLayout(False)
        Me.gbxExceptionArea.PerformLayout()
        CType(Me.picValueHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Member Variables"
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tbctrlExceptionProperties As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbpDefinition As System.Windows.Forms.TabPage
    Friend WithEvents tbpCellRestrictions As System.Windows.Forms.TabPage

    Friend WithEvents tbxName As System.Windows.Forms.TextBox
    Friend WithEvents lblExceptionDescription As System.Windows.Forms.Label
    Friend WithEvents cbxStatus As System.Windows.Forms.CheckBox
    Friend WithEvents ctmException As System.Windows.Forms.ContextMenu
    Friend WithEvents ctmExceptionCellRest As System.Windows.Forms.ContextMenu
    Friend WithEvents tbxValue2 As System.Windows.Forms.TextBox
    Friend WithEvents lblValue2 As System.Windows.Forms.Label
    Friend WithEvents tbxValue1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAlertLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblValue1 As System.Windows.Forms.Label
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents lblAlertLevel As System.Windows.Forms.Label
    Friend WithEvents lstviewExceptionParameters As System.Windows.Forms.ListView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdTransfer As System.Windows.Forms.Button
    Friend WithEvents cmdOkay As System.Windows.Forms.Button
    Friend WithEvents cmbStructure2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStructure1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblStructure2 As System.Windows.Forms.Label
    Friend WithEvents lblStructure1 As System.Windows.Forms.Label
    Friend WithEvents cmdTransferCellRest As System.Windows.Forms.Button
    Friend WithEvents tbxValueCellRest As System.Windows.Forms.TextBox
    Friend WithEvents cmbOperatorCellRest As System.Windows.Forms.ComboBox
    Friend WithEvents cmbChararacteristic As System.Windows.Forms.ComboBox
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblOperatorCellRest As System.Windows.Forms.Label
    Friend WithEvents lblCharacteristic As System.Windows.Forms.Label
    Friend WithEvents lstviewExceptionParametersCellRest As System.Windows.Forms.ListView
    Friend WithEvents ttpException As System.Windows.Forms.ToolTip
    Friend WithEvents picValueHelp As System.Windows.Forms.PictureBox
    Friend WithEvents lblDefinedOn As System.Windows.Forms.Label
    Friend WithEvents gbxExceptionArea As System.Windows.Forms.GroupBox
    Friend WithEvents rbExceptionEverything As System.Windows.Forms.RadioButton
    Friend WithEvents rbExceptionResults As System.Windows.Forms.RadioButton
    Friend WithEvents cbxExcAftListCalc As System.Windows.Forms.CheckBox
#End Region

End Class
