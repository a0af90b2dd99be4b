<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BEXHWindRequestBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BEXHWindRequestBrowser))
        Me.dataProviderComboBox = New System.Windows.Forms.ComboBox()
        Me.tableComboBox = New System.Windows.Forms.ComboBox()
        Me.ComboGroupBox = New System.Windows.Forms.Panel()
        Me.highlightDiffCheckBox = New System.Windows.Forms.CheckBox()
        Me.lightDisplayCheckBox = New System.Windows.Forms.CheckBox()
        Me.swapCheckBox = New System.Windows.Forms.CheckBox()
        Me.freeTextTextBox = New System.Windows.Forms.TextBox()
        Me.queryTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.buttonGroupBox = New System.Windows.Forms.Panel()
        Me.displayXMLButton = New System.Windows.Forms.Button()
        Me.swapTableButton = New System.Windows.Forms.Button()
        Me.copyTableButton = New System.Windows.Forms.Button()
        Me.refreshButton = New System.Windows.Forms.Button()
        Me.exitButton = New System.Windows.Forms.Button()
        Me.dataGridView = New System.Windows.Forms.DataGridView()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.ComboGroupBox.SuspendLayout()
        Me.buttonGroupBox.SuspendLayout()
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dataProviderComboBox
        '
        Me.dataProviderComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dataProviderComboBox.FormattingEnabled = True
        Me.dataProviderComboBox.Location = New System.Drawing.Point(93, 11)
        Me.dataProviderComboBox.Name = "dataProviderComboBox"
        Me.dataProviderComboBox.Size = New System.Drawing.Size(175, 21)
        Me.dataProviderComboBox.TabIndex = 1
        '
        'tableComboBox
        '
        Me.tableComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tableComboBox.FormattingEnabled = True
        Me.tableComboBox.Location = New System.Drawing.Point(93, 49)
        Me.tableComboBox.Name = "tableComboBox"
        Me.tableComboBox.Size = New System.Drawing.Size(175, 21)
        Me.tableComboBox.TabIndex = 2
        '
        'ComboGroupBox
        '
        Me.ComboGroupBox.Controls.Add(Me.highlightDiffCheckBox)
        Me.ComboGroupBox.Controls.Add(Me.lightDisplayCheckBox)
        Me.ComboGroupBox.Controls.Add(Me.swapCheckBox)
        Me.ComboGroupBox.Controls.Add(Me.freeTextTextBox)
        Me.ComboGroupBox.Controls.Add(Me.queryTextBox)
        Me.ComboGroupBox.Controls.Add(Me.Label2)
        Me.ComboGroupBox.Controls.Add(Me.Label1)
        Me.ComboGroupBox.Controls.Add(Me.dataProviderComboBox)
        Me.ComboGroupBox.Controls.Add(Me.tableComboBox)
        Me.ComboGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.ComboGroupBox.Name = "ComboGroupBox"
        Me.ComboGroupBox.Size = New System.Drawing.Size(841, 100)
        Me.ComboGroupBox.TabIndex = 3
        Me.ComboGroupBox.Text = "Selection"
        '
        'highlightDiffCheckBox
        '
        Me.highlightDiffCheckBox.AutoSize = True
        Me.highlightDiffCheckBox.Checked = True
        Me.highlightDiffCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.highlightDiffCheckBox.Location = New System.Drawing.Point(274, 77)
        Me.highlightDiffCheckBox.Name = "highlightDiffCheckBox"
        Me.highlightDiffCheckBox.Size = New System.Drawing.Size(119, 17)
        Me.highlightDiffCheckBox.TabIndex = 6
        Me.highlightDiffCheckBox.Text = "Highlight Difference"
        Me.highlightDiffCheckBox.UseVisualStyleBackColor = True
        '
        'lightDisplayCheckBox
        '
        Me.lightDisplayCheckBox.AutoSize = True
        Me.lightDisplayCheckBox.Location = New System.Drawing.Point(274, 57)
        Me.lightDisplayCheckBox.Name = "lightDisplayCheckBox"
        Me.lightDisplayCheckBox.Size = New System.Drawing.Size(86, 17)
        Me.lightDisplayCheckBox.TabIndex = 5
        Me.lightDisplayCheckBox.Text = "Light Display"
        Me.lightDisplayCheckBox.UseVisualStyleBackColor = True
        '
        'swapCheckBox
        '
        Me.swapCheckBox.AutoSize = True
        Me.swapCheckBox.Location = New System.Drawing.Point(274, 37)
        Me.swapCheckBox.Name = "swapCheckBox"
        Me.swapCheckBox.Size = New System.Drawing.Size(83, 17)
        Me.swapCheckBox.TabIndex = 4
        Me.swapCheckBox.Text = "Swap Table"
        Me.swapCheckBox.UseVisualStyleBackColor = True
        '
        'freeTextTextBox
        '
        Me.freeTextTextBox.Location = New System.Drawing.Point(399, 3)
        Me.freeTextTextBox.Multiline = True
        Me.freeTextTextBox.Name = "freeTextTextBox"
        Me.freeTextTextBox.Size = New System.Drawing.Size(439, 94)
        Me.freeTextTextBox.TabIndex = 7
        Me.freeTextTextBox.Text = "Free Text Area"
        '
        'queryTextBox
        '
        Me.queryTextBox.Location = New System.Drawing.Point(274, 11)
        Me.queryTextBox.Name = "queryTextBox"
        Me.queryTextBox.ReadOnly = True
        Me.queryTextBox.Size = New System.Drawing.Size(119, 20)
        Me.queryTextBox.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Request Table"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Data Provider"
        '
        'buttonGroupBox
        '
        Me.buttonGroupBox.Controls.Add(Me.displayXMLButton)
        Me.buttonGroupBox.Controls.Add(Me.swapTableButton)
        Me.buttonGroupBox.Controls.Add(Me.copyTableButton)
        Me.buttonGroupBox.Controls.Add(Me.refreshButton)
        Me.buttonGroupBox.Controls.Add(Me.exitButton)
        Me.buttonGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.buttonGroupBox.Location = New System.Drawing.Point(0, 447)
        Me.buttonGroupBox.Name = "buttonGroupBox"
        Me.buttonGroupBox.Size = New System.Drawing.Size(841, 57)
        Me.buttonGroupBox.TabIndex = 9
        Me.buttonGroupBox.Text = "Buttons"
        '
        'displayXMLButton
        '
        Me.displayXMLButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.displayXMLButton.Location = New System.Drawing.Point(259, 19)
        Me.displayXMLButton.Name = "displayXMLButton"
        Me.displayXMLButton.Size = New System.Drawing.Size(107, 23)
        Me.displayXMLButton.TabIndex = 4
        Me.displayXMLButton.Text = "&Display SerString"
        Me.displayXMLButton.UseVisualStyleBackColor = True
        '
        'swapTableButton
        '
        Me.swapTableButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.swapTableButton.Location = New System.Drawing.Point(178, 19)
        Me.swapTableButton.Name = "swapTableButton"
        Me.swapTableButton.Size = New System.Drawing.Size(75, 23)
        Me.swapTableButton.TabIndex = 3
        Me.swapTableButton.Text = "&Swap Table"
        Me.swapTableButton.UseVisualStyleBackColor = True
        '
        'copyTableButton
        '
        Me.copyTableButton.Location = New System.Drawing.Point(97, 19)
        Me.copyTableButton.Name = "copyTableButton"
        Me.copyTableButton.Size = New System.Drawing.Size(75, 23)
        Me.copyTableButton.TabIndex = 2
        Me.copyTableButton.Text = "Copy &Table"
        Me.copyTableButton.UseVisualStyleBackColor = True
        '
        'refreshButton
        '
        Me.refreshButton.Location = New System.Drawing.Point(16, 19)
        Me.refreshButton.Name = "refreshButton"
        Me.refreshButton.Size = New System.Drawing.Size(75, 23)
        Me.refreshButton.TabIndex = 1
        Me.refreshButton.Text = "&Refresh"
        Me.refreshButton.UseVisualStyleBackColor = True
        '
        'exitButton
        '
        Me.exitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.exitButton.Location = New System.Drawing.Point(372, 19)
        Me.exitButton.Name = "exitButton"
        Me.exitButton.Size = New System.Drawing.Size(75, 23)
        Me.exitButton.TabIndex = 5
        Me.exitButton.Text = "&Close"
        Me.exitButton.UseVisualStyleBackColor = True
        '
        'dataGridView
        '
        Me.dataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridView.Location = New System.Drawing.Point(0, 100)
        Me.dataGridView.Name = "dataGridView"
        Me.dataGridView.Size = New System.Drawing.Size(841, 347)
        Me.dataGridView.TabIndex = 8
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 100)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(841, 3)
        Me.Splitter1.TabIndex = 6
        Me.Splitter1.TabStop = False
        '
        'BEXHWindRequestBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.exitButton
        Me.ClientSize = New System.Drawing.Size(841, 504)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.dataGridView)
        Me.Controls.Add(Me.buttonGroupBox)
        Me.Controls.Add(Me.ComboGroupBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(475, 300)
        Me.Name = "BEXHWindRequestBrowser"
        Me.Text = "BEx Request Browser"
        Me.ComboGroupBox.ResumeLayout(False)
        Me.ComboGroupBox.PerformLayout()
        Me.buttonGroupBox.ResumeLayout(False)
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dataProviderComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents tableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ComboGroupBox As System.Windows.Forms.Panel
    Friend WithEvents buttonGroupBox As System.Windows.Forms.Panel
    Friend WithEvents exitButton As System.Windows.Forms.Button
    Friend WithEvents dataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents refreshButton As System.Windows.Forms.Button
    Friend WithEvents queryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents freeTextTextBox As System.Windows.Forms.TextBox
    Friend WithEvents copyTableButton As System.Windows.Forms.Button
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents swapTableButton As System.Windows.Forms.Button
    Friend WithEvents swapCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents lightDisplayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents displayXMLButton As System.Windows.Forms.Button
    Friend WithEvents highlightDiffCheckBox As System.Windows.Forms.CheckBox


End Class
