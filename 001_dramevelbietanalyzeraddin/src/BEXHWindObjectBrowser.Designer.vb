<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BEXHWindObjectBrowser
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.workbookComboBox = New System.Windows.Forms.ComboBox
        Me.workbookLabel = New System.Windows.Forms.Label
        Me.BexTreeView = New System.Windows.Forms.TreeView
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnDeleteUnusedRanges = New System.Windows.Forms.Button
        Me.OptimizeViewHideCells = New System.Windows.Forms.CheckBox
        Me.ObjectBrowserTabControl = New System.Windows.Forms.TabControl
        Me.BExViewTab = New System.Windows.Forms.TabPage
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.ExcelViewTab = New System.Windows.Forms.TabPage
        Me.ExcelTreeView = New System.Windows.Forms.TreeView
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.PropertyGrid2 = New System.Windows.Forms.PropertyGrid
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ExitButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.JumpToComboBox = New System.Windows.Forms.ComboBox
        Me.PropertiesDialogButton = New System.Windows.Forms.Button
        Me.ShowRange = New System.Windows.Forms.Button
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.ttpDeleteUnusedRanges = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.ObjectBrowserTabControl.SuspendLayout()
        Me.BExViewTab.SuspendLayout()
        Me.ExcelViewTab.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'workbookComboBox
        '
        Me.workbookComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.workbookComboBox.FormattingEnabled = True
        Me.workbookComboBox.Location = New System.Drawing.Point(79, 23)
        Me.workbookComboBox.Name = "workbookComboBox"
        Me.workbookComboBox.Size = New System.Drawing.Size(206, 21)
        Me.workbookComboBox.TabIndex = 0
        '
        'workbookLabel
        '
        Me.workbookLabel.AutoSize = True
        Me.workbookLabel.Location = New System.Drawing.Point(10, 27)
        Me.workbookLabel.Name = "workbookLabel"
        Me.workbookLabel.Size = New System.Drawing.Size(57, 13)
        Me.workbookLabel.TabIndex = 1
        Me.workbookLabel.Text = "Workbook"
        '
        'BexTreeView
        '
        Me.BexTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BexTreeView.Location = New System.Drawing.Point(3, 3)
        Me.BexTreeView.Name = "BexTreeView"
        Me.BexTreeView.Size = New System.Drawing.Size(409, 345)
        Me.BexTreeView.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnDeleteUnusedRanges)
        Me.GroupBox1.Controls.Add(Me.OptimizeViewHideCells)
        Me.GroupBox1.Controls.Add(Me.workbookComboBox)
        Me.GroupBox1.Controls.Add(Me.workbookLabel)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(10, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(806, 85)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'btnDeleteUnusedRanges
        '
        Me.btnDeleteUnusedRanges.Location = New System.Drawing.Point(636, 20)
        Me.btnDeleteUnusedRanges.Name = "btnDeleteUnusedRanges"
        Me.btnDeleteUnusedRanges.Size = New System.Drawing.Size(148, 23)
        Me.btnDeleteUnusedRanges.TabIndex = 3
        Me.btnDeleteUnusedRanges.Text = "Delete Unused Ranges"
        Me.btnDeleteUnusedRanges.UseVisualStyleBackColor = True
        '
        'OptimizeViewHideCells
        '
        Me.OptimizeViewHideCells.AutoSize = True
        Me.OptimizeViewHideCells.Checked = True
        Me.OptimizeViewHideCells.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OptimizeViewHideCells.Location = New System.Drawing.Point(318, 27)
        Me.OptimizeViewHideCells.Name = "OptimizeViewHideCells"
        Me.OptimizeViewHideCells.Size = New System.Drawing.Size(89, 17)
        Me.OptimizeViewHideCells.TabIndex = 2
        Me.OptimizeViewHideCells.Text = "OptimizeView"
        Me.OptimizeViewHideCells.UseVisualStyleBackColor = True
        '
        'ObjectBrowserTabControl
        '
        Me.ObjectBrowserTabControl.Controls.Add(Me.BExViewTab)
        Me.ObjectBrowserTabControl.Controls.Add(Me.ExcelViewTab)
        Me.ObjectBrowserTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectBrowserTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ObjectBrowserTabControl.Location = New System.Drawing.Point(10, 90)
        Me.ObjectBrowserTabControl.Name = "ObjectBrowserTabControl"
        Me.ObjectBrowserTabControl.SelectedIndex = 0
        Me.ObjectBrowserTabControl.Size = New System.Drawing.Size(806, 377)
        Me.ObjectBrowserTabControl.TabIndex = 5
        '
        'BExViewTab
        '
        Me.BExViewTab.Controls.Add(Me.BexTreeView)
        Me.BExViewTab.Controls.Add(Me.Splitter1)
        Me.BExViewTab.Controls.Add(Me.PropertyGrid1)
        Me.BExViewTab.Location = New System.Drawing.Point(4, 22)
        Me.BExViewTab.Name = "BExViewTab"
        Me.BExViewTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BExViewTab.Size = New System.Drawing.Size(798, 351)
        Me.BExViewTab.TabIndex = 0
        Me.BExViewTab.Text = "BEx View"
        Me.BExViewTab.UseVisualStyleBackColor = True
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(412, 3)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 345)
        Me.Splitter1.TabIndex = 4
        Me.Splitter1.TabStop = False
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.BackColor = System.Drawing.SystemColors.Control
        Me.PropertyGrid1.CommandsBackColor = System.Drawing.SystemColors.Control
        Me.PropertyGrid1.Cursor = System.Windows.Forms.Cursors.No
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Right
        Me.PropertyGrid1.Location = New System.Drawing.Point(415, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(380, 345)
        Me.PropertyGrid1.TabIndex = 3
        '
        'ExcelViewTab
        '
        Me.ExcelViewTab.Controls.Add(Me.ExcelTreeView)
        Me.ExcelViewTab.Controls.Add(Me.Splitter2)
        Me.ExcelViewTab.Controls.Add(Me.PropertyGrid2)
        Me.ExcelViewTab.Location = New System.Drawing.Point(4, 22)
        Me.ExcelViewTab.Name = "ExcelViewTab"
        Me.ExcelViewTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ExcelViewTab.Size = New System.Drawing.Size(798, 351)
        Me.ExcelViewTab.TabIndex = 1
        Me.ExcelViewTab.Text = "Excel View"
        Me.ExcelViewTab.UseVisualStyleBackColor = True
        '
        'ExcelTreeView
        '
        Me.ExcelTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTreeView.Location = New System.Drawing.Point(3, 3)
        Me.ExcelTreeView.Name = "ExcelTreeView"
        Me.ExcelTreeView.Size = New System.Drawing.Size(409, 345)
        Me.ExcelTreeView.TabIndex = 4
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(412, 3)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(3, 345)
        Me.Splitter2.TabIndex = 6
        Me.Splitter2.TabStop = False
        '
        'PropertyGrid2
        '
        Me.PropertyGrid2.BackColor = System.Drawing.SystemColors.Control
        Me.PropertyGrid2.CommandsBackColor = System.Drawing.SystemColors.Control
        Me.PropertyGrid2.Dock = System.Windows.Forms.DockStyle.Right
        Me.PropertyGrid2.Location = New System.Drawing.Point(415, 3)
        Me.PropertyGrid2.Name = "PropertyGrid2"
        Me.PropertyGrid2.Size = New System.Drawing.Size(380, 345)
        Me.PropertyGrid2.TabIndex = 5
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ExitButton)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.JumpToComboBox)
        Me.GroupBox2.Controls.Add(Me.PropertiesDialogButton)
        Me.GroupBox2.Controls.Add(Me.ShowRange)
        Me.GroupBox2.Controls.Add(Me.RefreshButton)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(10, 467)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(806, 65)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        '
        'ExitButton
        '
        Me.ExitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ExitButton.Location = New System.Drawing.Point(719, 23)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(75, 23)
        Me.ExitButton.TabIndex = 5
        Me.ExitButton.Text = "&Close"
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(314, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Jump To"
        '
        'JumpToComboBox
        '
        Me.JumpToComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.JumpToComboBox.FormattingEnabled = True
        Me.JumpToComboBox.Items.AddRange(New Object() {"BEx View", "Excel View"})
        Me.JumpToComboBox.Location = New System.Drawing.Point(366, 25)
        Me.JumpToComboBox.Name = "JumpToComboBox"
        Me.JumpToComboBox.Size = New System.Drawing.Size(121, 21)
        Me.JumpToComboBox.TabIndex = 3
        '
        'PropertiesDialogButton
        '
        Me.PropertiesDialogButton.Location = New System.Drawing.Point(196, 23)
        Me.PropertiesDialogButton.Name = "PropertiesDialogButton"
        Me.PropertiesDialogButton.Size = New System.Drawing.Size(99, 23)
        Me.PropertiesDialogButton.TabIndex = 2
        Me.PropertiesDialogButton.Text = "&Properties Dialog"
        Me.PropertiesDialogButton.UseVisualStyleBackColor = True
        '
        'ShowRange
        '
        Me.ShowRange.Location = New System.Drawing.Point(96, 23)
        Me.ShowRange.Name = "ShowRange"
        Me.ShowRange.Size = New System.Drawing.Size(89, 23)
        Me.ShowRange.TabIndex = 1
        Me.ShowRange.Text = "&Show Range"
        Me.ShowRange.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(11, 23)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.Size = New System.Drawing.Size(75, 23)
        Me.RefreshButton.TabIndex = 0
        Me.RefreshButton.Text = "&Refresh"
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'BEXHWindObjectBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ExitButton
        Me.ClientSize = New System.Drawing.Size(826, 542)
        Me.Controls.Add(Me.ObjectBrowserTabControl)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "BEXHWindObjectBrowser"
        Me.Padding = New System.Windows.Forms.Padding(10, 5, 10, 10)
        Me.Text = cBExObjectBrowser
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ObjectBrowserTabControl.ResumeLayout(False)
        Me.BExViewTab.ResumeLayout(False)
        Me.ExcelViewTab.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents workbookComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents workbookLabel As System.Windows.Forms.Label
    Friend WithEvents BexTreeView As System.Windows.Forms.TreeView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ObjectBrowserTabControl As System.Windows.Forms.TabControl
    Friend WithEvents BExViewTab As System.Windows.Forms.TabPage
    Friend WithEvents ExcelViewTab As System.Windows.Forms.TabPage
    Friend WithEvents ExcelTreeView As System.Windows.Forms.TreeView
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents PropertyGrid2 As System.Windows.Forms.PropertyGrid
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ShowRange As System.Windows.Forms.Button
    Friend WithEvents PropertiesDialogButton As System.Windows.Forms.Button
    Friend WithEvents OptimizeViewHideCells As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents JumpToComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents btnDeleteUnusedRanges As System.Windows.Forms.Button
    Friend WithEvents ttpDeleteUnusedRanges As System.Windows.Forms.ToolTip

End Class
