Partial Class BExFilterCommand
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.drdnDimension = New System.Windows.Forms.ComboBox
        Me.lblDimension = New System.Windows.Forms.Label
        Me.rbRemoveFilter = New System.Windows.Forms.RadioButton
        Me.rbSetFilter = New System.Windows.Forms.RadioButton
        Me.gbxFilterCommand = New System.Windows.Forms.GroupBox
        Me.btnF4FilterValue = New System.Windows.Forms.Button
        Me.tbxFilterValue = New System.Windows.Forms.TextBox
        Me.ttpBExFilterCommand = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbxFilterCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'drdnDimension
        '
        Me.drdnDimension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnDimension.Location = New System.Drawing.Point(8, 32)
        Me.drdnDimension.Name = "drdnDimension"
        Me.drdnDimension.Size = New System.Drawing.Size(300, 21)
        Me.drdnDimension.TabIndex = 1
        '
        'lblDimension
        '
        Me.lblDimension.Location = New System.Drawing.Point(8, 16)
        Me.lblDimension.Name = "lblDimension"
        Me.lblDimension.Size = New System.Drawing.Size(300, 16)
        Me.lblDimension.TabIndex = 0
        Me.lblDimension.Text = "Dimension to be Filtered"
        '
        'rbRemoveFilter
        '
        Me.rbRemoveFilter.Location = New System.Drawing.Point(8, 64)
        Me.rbRemoveFilter.Name = "rbRemoveFilter"
        Me.rbRemoveFilter.Size = New System.Drawing.Size(300, 24)
        Me.rbRemoveFilter.TabIndex = 2
        Me.rbRemoveFilter.TabStop = True
        Me.rbRemoveFilter.Text = "Remove Filter"
        '
        'rbSetFilter
        '
        Me.rbSetFilter.Location = New System.Drawing.Point(8, 88)
        Me.rbSetFilter.Name = "rbSetFilter"
        Me.rbSetFilter.Size = New System.Drawing.Size(300, 24)
        Me.rbSetFilter.TabIndex = 3
        Me.rbSetFilter.TabStop = True
        Me.rbSetFilter.Text = "Set Filter Value"
        '
        'gbxFilterCommand
        '
        Me.gbxFilterCommand.Controls.Add(Me.btnF4FilterValue)
        Me.gbxFilterCommand.Controls.Add(Me.tbxFilterValue)
        Me.gbxFilterCommand.Controls.Add(Me.rbSetFilter)
        Me.gbxFilterCommand.Controls.Add(Me.drdnDimension)
        Me.gbxFilterCommand.Controls.Add(Me.rbRemoveFilter)
        Me.gbxFilterCommand.Controls.Add(Me.lblDimension)
        Me.gbxFilterCommand.Location = New System.Drawing.Point(0, 0)
        Me.gbxFilterCommand.Name = "gbxFilterCommand"
        Me.gbxFilterCommand.Size = New System.Drawing.Size(345, 152)
        Me.gbxFilterCommand.TabIndex = 1
        Me.gbxFilterCommand.TabStop = False
        Me.gbxFilterCommand.Text = "Filter Command"
        '
        'btnF4FilterValue
        '
        Me.btnF4FilterValue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnF4FilterValue.Location = New System.Drawing.Point(280, 112)
        Me.btnF4FilterValue.Name = "btnF4FilterValue"
        Me.btnF4FilterValue.Size = New System.Drawing.Size(24, 22)
        Me.btnF4FilterValue.TabIndex = 5
        '
        'tbxFilterValue
        '
        Me.tbxFilterValue.Location = New System.Drawing.Point(24, 112)
        Me.tbxFilterValue.Name = "tbxFilterValue"
        Me.tbxFilterValue.Size = New System.Drawing.Size(250, 20)
        Me.tbxFilterValue.TabIndex = 4
        '
        'BExFilterCommand
        '
        Me.Controls.Add(Me.gbxFilterCommand)
        Me.Name = "BExFilterCommand"
        Me.Size = New System.Drawing.Size(350, 160)
        Me.gbxFilterCommand.ResumeLayout(False)
        Me.gbxFilterCommand.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDimension As System.Windows.Forms.Label
    Friend WithEvents tbxFilterValue As System.Windows.Forms.TextBox
    Friend WithEvents ttpBExFilterCommand As System.Windows.Forms.ToolTip
    Friend WithEvents drdnDimension As System.Windows.Forms.ComboBox
    Friend WithEvents rbRemoveFilter As System.Windows.Forms.RadioButton
    Friend WithEvents rbSetFilter As System.Windows.Forms.RadioButton
    Friend WithEvents gbxFilterCommand As System.Windows.Forms.GroupBox
    Friend WithEvents btnF4FilterValue As System.Windows.Forms.Button

End Class
