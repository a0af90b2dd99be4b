Partial Class BExWorkbookSpecificCommand
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cbxWithPersonalizedVariable As System.Windows.Forms.CheckBox
    Friend WithEvents rbProcessVariables As System.Windows.Forms.RadioButton
    Friend WithEvents rbToggleDragDrop As System.Windows.Forms.RadioButton
    Friend WithEvents gbxWBSpecificCommand As System.Windows.Forms.GroupBox
    Friend WithEvents rbAllowBExDragDrop As System.Windows.Forms.RadioButton
    Friend WithEvents rbDisableBExDragDrop As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rbProcessVariables = New System.Windows.Forms.RadioButton()
        Me.rbToggleDragDrop = New System.Windows.Forms.RadioButton()
        Me.gbxWBSpecificCommand = New System.Windows.Forms.GroupBox()
        Me.cbxWithPersonalizedVariable = New System.Windows.Forms.CheckBox()
        Me.rbAllowBExDragDrop = New System.Windows.Forms.RadioButton()
        Me.rbDisableBExDragDrop = New System.Windows.Forms.RadioButton()
        Me.gbxWBSpecificCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbProcessVariables
        '
        Me.rbProcessVariables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbProcessVariables.Location = New System.Drawing.Point(8, 16)
        Me.rbProcessVariables.Name = "rbProcessVariables"
        Me.rbProcessVariables.Size = New System.Drawing.Size(300, 24)
        Me.rbProcessVariables.TabIndex = 1
        Me.rbProcessVariables.Text = "Process Variable Screen"
        '
        'rbToggleDragDrop
        '
        Me.rbToggleDragDrop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbToggleDragDrop.Location = New System.Drawing.Point(8, 64)
        Me.rbToggleDragDrop.Name = "rbToggleDragDrop"
        Me.rbToggleDragDrop.Size = New System.Drawing.Size(300, 24)
        Me.rbToggleDragDrop.TabIndex = 3
        Me.rbToggleDragDrop.Text = "Toggle BEx Drag and Drop"
        '
        'gbxWBSpecificCommand
        '
        Me.gbxWBSpecificCommand.Controls.Add(Me.cbxWithPersonalizedVariable)
        Me.gbxWBSpecificCommand.Controls.Add(Me.rbAllowBExDragDrop)
        Me.gbxWBSpecificCommand.Controls.Add(Me.rbDisableBExDragDrop)
        Me.gbxWBSpecificCommand.Controls.Add(Me.rbProcessVariables)
        Me.gbxWBSpecificCommand.Controls.Add(Me.rbToggleDragDrop)
        Me.gbxWBSpecificCommand.Location = New System.Drawing.Point(0, 0)
        Me.gbxWBSpecificCommand.Name = "gbxWBSpecificCommand"
        Me.gbxWBSpecificCommand.Size = New System.Drawing.Size(345, 144)
        Me.gbxWBSpecificCommand.TabIndex = 1
        Me.gbxWBSpecificCommand.TabStop = False
        Me.gbxWBSpecificCommand.Text = "Workbook Specific Command"
        '
        'cbxWithPersonalizedVariable
        '
        Me.cbxWithPersonalizedVariable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxWithPersonalizedVariable.Location = New System.Drawing.Point(24, 40)
        Me.cbxWithPersonalizedVariable.Name = "cbxWithPersonalizedVariable"
        Me.cbxWithPersonalizedVariable.Size = New System.Drawing.Size(300, 24)
        Me.cbxWithPersonalizedVariable.TabIndex = 2
        Me.cbxWithPersonalizedVariable.Text = "Display Personalized Variable"
        '
        'rbAllowBExDragDrop
        '
        Me.rbAllowBExDragDrop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAllowBExDragDrop.Location = New System.Drawing.Point(8, 112)
        Me.rbAllowBExDragDrop.Name = "rbAllowBExDragDrop"
        Me.rbAllowBExDragDrop.Size = New System.Drawing.Size(300, 24)
        Me.rbAllowBExDragDrop.TabIndex = 5
        Me.rbAllowBExDragDrop.Text = "Allow BEx Drag And Drop"
        '
        'rbDisableBExDragDrop
        '
        Me.rbDisableBExDragDrop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDisableBExDragDrop.Location = New System.Drawing.Point(8, 88)
        Me.rbDisableBExDragDrop.Name = "rbDisableBExDragDrop"
        Me.rbDisableBExDragDrop.Size = New System.Drawing.Size(300, 24)
        Me.rbDisableBExDragDrop.TabIndex = 4
        Me.rbDisableBExDragDrop.Text = "Disable BEx Drag And Drop"
        '
        'BExWorkbookSpecificCommand
        '
        Me.Controls.Add(Me.gbxWBSpecificCommand)
        Me.Name = "BExWorkbookSpecificCommand"
        Me.Size = New System.Drawing.Size(350, 152)
        Me.gbxWBSpecificCommand.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
