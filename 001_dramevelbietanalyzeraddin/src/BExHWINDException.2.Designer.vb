<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BExHWINDException
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ListViewItem17 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item1", "item1col2", "item1col3"}, -1)
        Dim ListViewItem18 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item2", "item2col2", "item2col3"}, -1)
        Dim ListViewItem19 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item1", "item1col2", "item1col3"}, -1)
        Dim ListViewItem20 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"item2", "item2col2", "item2col3"}, -1)
        Me.tbctrlExceptionProperties = New System.Windows.Forms.TabControl()
        Me.tbpGeneral = New System.Windows.Forms.TabPage()
        Me.cmdTransfer = New System.Windows.Forms.Button()
        Me.tbxValue2 = New System.Windows.Forms.TextBox()
        Me.lblValue2 = New System.Windows.Forms.Label()
        Me.tbxValue1 = New System.Windows.Forms.TextBox()
        Me.cmbOperator = New System.Windows.Forms.ComboBox()
        Me.cmbStructure1 = New System.Windows.Forms.ComboBox()
        Me.lblValue1 = New System.Windows.Forms.Label()
        Me.lblOperator = New System.Windows.Forms.Label()
        Me.lblStructure1 = New System.Windows.Forms.Label()
        Me.lstviewConditionParameters = New System.Windows.Forms.ListView()
        Me.tbxName = New System.Windows.Forms.TextBox()
        Me.lblConditionDescription = New System.Windows.Forms.Label()
        Me.cbxStatus = New System.Windows.Forms.CheckBox()
        Me.tbpDefinition = New System.Windows.Forms.TabPage()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbpDisplay = New System.Windows.Forms.TabPage()
        Me.tbpCellRestrictions = New System.Windows.Forms.TabPage()
        Me.cmdTransferCell = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.cmdOkay = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tbctrlExceptionProperties.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.tbpDefinition.SuspendLayout()
        Me.tbpCellRestrictions.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbctrlExceptionProperties
        '
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpGeneral)
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpDefinition)
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpDisplay)
        Me.tbctrlExceptionProperties.Controls.Add(Me.tbpCellRestrictions)
        Me.tbctrlExceptionProperties.Location = New System.Drawing.Point(19, 18)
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
        Me.tbpGeneral.Controls.Add(Me.cmbStructure1)
        Me.tbpGeneral.Controls.Add(Me.lblValue1)
        Me.tbpGeneral.Controls.Add(Me.lblOperator)
        Me.tbpGeneral.Controls.Add(Me.lblStructure1)
        Me.tbpGeneral.Controls.Add(Me.lstviewConditionParameters)
        Me.tbpGeneral.Controls.Add(Me.tbxName)
        Me.tbpGeneral.Controls.Add(Me.lblConditionDescription)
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
        Me.cmdTransfer.Location = New System.Drawing.Point(608, 250)
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.Size = New System.Drawing.Size(86, 28)
        Me.cmdTransfer.TabIndex = 17
        Me.cmdTransfer.Text = "Transfer"
        '
        'tbxValue2
        '
        Me.tbxValue2.Location = New System.Drawing.Point(420, 302)
        Me.tbxValue2.MaxLength = 15
        Me.tbxValue2.Name = "tbxValue2"
        Me.tbxValue2.Size = New System.Drawing.Size(163, 22)
        Me.tbxValue2.TabIndex = 26
        Me.tbxValue2.Text = "Value"
        '
        'lblValue2
        '
        Me.lblValue2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue2.Location = New System.Drawing.Point(420, 284)
        Me.lblValue2.Name = "lblValue2"
        Me.lblValue2.Size = New System.Drawing.Size(163, 18)
        Me.lblValue2.TabIndex = 27
        Me.lblValue2.Text = "Value"
        '
        'tbxValue1
        '
        Me.tbxValue1.Location = New System.Drawing.Point(420, 256)
        Me.tbxValue1.MaxLength = 15
        Me.tbxValue1.Name = "tbxValue1"
        Me.tbxValue1.Size = New System.Drawing.Size(163, 22)
        Me.tbxValue1.TabIndex = 25
        Me.tbxValue1.Text = "Value"
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(214, 257)
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(163, 24)
        Me.cmbOperator.TabIndex = 23
        '
        'cmbStructure1
        '
        Me.cmbStructure1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStructure1.Location = New System.Drawing.Point(11, 257)
        Me.cmbStructure1.Name = "cmbStructure1"
        Me.cmbStructure1.Size = New System.Drawing.Size(163, 24)
        Me.cmbStructure1.TabIndex = 19
        '
        'lblValue1
        '
        Me.lblValue1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblValue1.Location = New System.Drawing.Point(420, 238)
        Me.lblValue1.Name = "lblValue1"
        Me.lblValue1.Size = New System.Drawing.Size(163, 18)
        Me.lblValue1.TabIndex = 24
        Me.lblValue1.Text = "Value"
        '
        'lblOperator
        '
        Me.lblOperator.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOperator.Location = New System.Drawing.Point(214, 238)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(163, 18)
        Me.lblOperator.TabIndex = 22
        Me.lblOperator.Text = "Operator"
        '
        'lblStructure1
        '
        Me.lblStructure1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStructure1.Location = New System.Drawing.Point(11, 238)
        Me.lblStructure1.Name = "lblStructure1"
        Me.lblStructure1.Size = New System.Drawing.Size(163, 18)
        Me.lblStructure1.TabIndex = 18
        Me.lblStructure1.Text = "Alert Level"
        '
        'lstviewConditionParameters
        '
        Me.lstviewConditionParameters.GridLines = True
        Me.lstviewConditionParameters.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem17, ListViewItem18})
        Me.lstviewConditionParameters.LabelWrap = False
        Me.lstviewConditionParameters.Location = New System.Drawing.Point(11, 74)
        Me.lstviewConditionParameters.Name = "lstviewConditionParameters"
        Me.lstviewConditionParameters.Size = New System.Drawing.Size(777, 155)
        Me.lstviewConditionParameters.TabIndex = 17
        Me.lstviewConditionParameters.UseCompatibleStateImageBehavior = False
        Me.lstviewConditionParameters.View = System.Windows.Forms.View.List
        '
        'tbxName
        '
        Me.tbxName.Location = New System.Drawing.Point(11, 37)
        Me.tbxName.Name = "tbxName"
        Me.tbxName.Size = New System.Drawing.Size(345, 22)
        Me.tbxName.TabIndex = 15
        Me.tbxName.Text = "tbxName"
        '
        'lblConditionDescription
        '
        Me.lblConditionDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblConditionDescription.Location = New System.Drawing.Point(11, 17)
        Me.lblConditionDescription.Name = "lblConditionDescription"
        Me.lblConditionDescription.Size = New System.Drawing.Size(201, 18)
        Me.lblConditionDescription.TabIndex = 14
        Me.lblConditionDescription.Text = "Description"
        '
        'cbxStatus
        '
        Me.cbxStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxStatus.Location = New System.Drawing.Point(423, 37)
        Me.cbxStatus.Name = "cbxStatus"
        Me.cbxStatus.Size = New System.Drawing.Size(192, 20)
        Me.cbxStatus.TabIndex = 16
        Me.cbxStatus.Text = "Exception is Active"
        '
        'tbpDefinition
        '
        Me.tbpDefinition.Controls.Add(Me.ComboBox4)
        Me.tbpDefinition.Controls.Add(Me.Label5)
        Me.tbpDefinition.Controls.Add(Me.ComboBox3)
        Me.tbpDefinition.Controls.Add(Me.Label4)
        Me.tbpDefinition.Location = New System.Drawing.Point(4, 25)
        Me.tbpDefinition.Name = "tbpDefinition"
        Me.tbpDefinition.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpDefinition.Size = New System.Drawing.Size(799, 341)
        Me.tbpDefinition.TabIndex = 1
        Me.tbpDefinition.Text = "Definition"
        Me.tbpDefinition.UseVisualStyleBackColor = True
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.Location = New System.Drawing.Point(17, 153)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(164, 24)
        Me.ComboBox4.TabIndex = 25
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(17, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(164, 18)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Structure"
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.Location = New System.Drawing.Point(17, 67)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(164, 24)
        Me.ComboBox3.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(17, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(164, 18)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Structure"
        '
        'tbpDisplay
        '
        Me.tbpDisplay.Location = New System.Drawing.Point(4, 25)
        Me.tbpDisplay.Name = "tbpDisplay"
        Me.tbpDisplay.Size = New System.Drawing.Size(799, 341)
        Me.tbpDisplay.TabIndex = 2
        Me.tbpDisplay.Text = "Display"
        Me.tbpDisplay.UseVisualStyleBackColor = True
        '
        'tbpCellRestrictions
        '
        Me.tbpCellRestrictions.Controls.Add(Me.cmdTransferCell)
        Me.tbpCellRestrictions.Controls.Add(Me.TextBox1)
        Me.tbpCellRestrictions.Controls.Add(Me.ComboBox2)
        Me.tbpCellRestrictions.Controls.Add(Me.Label2)
        Me.tbpCellRestrictions.Controls.Add(Me.Label3)
        Me.tbpCellRestrictions.Controls.Add(Me.ListView1)
        Me.tbpCellRestrictions.Location = New System.Drawing.Point(4, 25)
        Me.tbpCellRestrictions.Name = "tbpCellRestrictions"
        Me.tbpCellRestrictions.Size = New System.Drawing.Size(799, 341)
        Me.tbpCellRestrictions.TabIndex = 3
        Me.tbpCellRestrictions.Text = "Cell Restrictions"
        Me.tbpCellRestrictions.UseVisualStyleBackColor = True
        '
        'cmdTransferCell
        '
        Me.cmdTransferCell.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTransferCell.Location = New System.Drawing.Point(398, 284)
        Me.cmdTransferCell.Name = "cmdTransferCell"
        Me.cmdTransferCell.Size = New System.Drawing.Size(86, 28)
        Me.cmdTransferCell.TabIndex = 32
        Me.cmdTransferCell.Text = "Transfer"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(220, 290)
        Me.TextBox1.MaxLength = 15
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(163, 22)
        Me.TextBox1.TabIndex = 31
        Me.TextBox1.Text = "Value"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(8, 288)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(163, 24)
        Me.ComboBox2.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(220, 269)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(163, 18)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Value"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(8, 269)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(163, 18)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Structure"
        '
        'ListView1
        '
        Me.ListView1.GridLines = True
        Me.ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem19, ListViewItem20})
        Me.ListView1.LabelWrap = False
        Me.ListView1.Location = New System.Drawing.Point(11, 93)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(777, 155)
        Me.ListView1.TabIndex = 4
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.List
        '
        'cmdOkay
        '
        Me.cmdOkay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOkay.Location = New System.Drawing.Point(624, 397)
        Me.cmdOkay.Name = "cmdOkay"
        Me.cmdOkay.Size = New System.Drawing.Size(96, 25)
        Me.cmdOkay.TabIndex = 15
        Me.cmdOkay.Text = "Ok"
        '
        'cmdCancel
        '
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(730, 397)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        '
        'BExHWINDException
        '
        Me.AcceptButton = Me.cmdOkay
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(845, 434)
        Me.Controls.Add(Me.cmdOkay)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tbctrlExceptionProperties)
        Me.Name = "BExHWINDException"
        Me.Text = "BExHWINDException"
        Me.tbctrlExceptionProperties.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.tbpDefinition.ResumeLayout(False)
        Me.tbpCellRestrictions.ResumeLayout(False)
        Me.tbpCellRestrictions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbpDisplay As System.Windows.Forms.TabPage
    Friend WithEvents lstviewConditionParameters As ListView
    Friend WithEvents lblConditionDescription As Label
    Friend WithEvents ListView1 As ListView
    Friend WithEvents cmdTransferCell As Button
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboBox3 As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents ComboBox4 As ComboBox
    Friend WithEvents Label5 As Label
End Class
