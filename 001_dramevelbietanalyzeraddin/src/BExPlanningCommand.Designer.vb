Partial Class BExPlanningCommand
#Region "Vom Windows Form-Designer generierter Code"
    ' UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
#Region "Component Designer Support Methods"
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose( ByVal disposing As Boolean)
        If disposing Then
            If Not (components is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents gbxPlanningCommand As System.Windows.Forms.GroupBox
    Friend WithEvents rbRefresh As System.Windows.Forms.RadioButton
    Friend WithEvents rbResetArea As System.Windows.Forms.RadioButton
    Friend WithEvents rbSequence As System.Windows.Forms.RadioButton
    Friend WithEvents rbCheck As System.Windows.Forms.RadioButton
    Friend WithEvents rbSave As System.Windows.Forms.RadioButton
    Friend WithEvents rbFunction As System.Windows.Forms.RadioButton
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private Sub InitializeComponent()
        Me.gbxPlanningCommand = New System.Windows.Forms.GroupBox()
        Me.rbRefresh = New System.Windows.Forms.RadioButton()
        Me.rbResetArea = New System.Windows.Forms.RadioButton()
        Me.rbSequence = New System.Windows.Forms.RadioButton()
        Me.rbCheck = New System.Windows.Forms.RadioButton()
        Me.rbSave = New System.Windows.Forms.RadioButton()
        Me.rbFunction = New System.Windows.Forms.RadioButton()
        Me.gbxPlanningCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxPlanningCommand
        '
        Me.gbxPlanningCommand.Controls.Add(Me.rbRefresh)
        Me.gbxPlanningCommand.Controls.Add(Me.rbResetArea)
        Me.gbxPlanningCommand.Controls.Add(Me.rbSequence)
        Me.gbxPlanningCommand.Controls.Add(Me.rbCheck)
        Me.gbxPlanningCommand.Controls.Add(Me.rbSave)
        Me.gbxPlanningCommand.Controls.Add(Me.rbFunction)
        Me.gbxPlanningCommand.Location = New System.Drawing.Point(0, 0)
        Me.gbxPlanningCommand.Name = "gbxPlanningCommand"
        Me.gbxPlanningCommand.Size = New System.Drawing.Size(345, 168)
        Me.gbxPlanningCommand.TabIndex = 1
        Me.gbxPlanningCommand.TabStop = False
        Me.gbxPlanningCommand.Text = "Select the Command Type"
        '
        'rbRefresh
        '
        Me.rbRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbRefresh.Location = New System.Drawing.Point(8, 136)
        Me.rbRefresh.Name = "rbRefresh"
        Me.rbRefresh.Size = New System.Drawing.Size(300, 24)
        Me.rbRefresh.TabIndex = 6
        Me.rbRefresh.Text = "Refresh"
        '
        'rbResetArea
        '
        Me.rbResetArea.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbResetArea.Location = New System.Drawing.Point(8, 112)
        Me.rbResetArea.Name = "rbResetArea"
        Me.rbResetArea.Size = New System.Drawing.Size(300, 24)
        Me.rbResetArea.TabIndex = 5
        Me.rbResetArea.Text = "Reset"
        '
        'rbSequence
        '
        Me.rbSequence.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSequence.Location = New System.Drawing.Point(8, 88)
        Me.rbSequence.Name = "rbSequence"
        Me.rbSequence.Size = New System.Drawing.Size(300, 24)
        Me.rbSequence.TabIndex = 4
        Me.rbSequence.Text = "Execute Planning Sequence"
        '
        'rbCheck
        '
        Me.rbCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbCheck.Location = New System.Drawing.Point(8, 40)
        Me.rbCheck.Name = "rbCheck"
        Me.rbCheck.Size = New System.Drawing.Size(300, 24)
        Me.rbCheck.TabIndex = 2
        Me.rbCheck.Text = "Transfer"
        '
        'rbSave
        '
        Me.rbSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSave.Location = New System.Drawing.Point(8, 16)
        Me.rbSave.Name = "rbSave"
        Me.rbSave.Size = New System.Drawing.Size(300, 24)
        Me.rbSave.TabIndex = 1
        Me.rbSave.Text = "Save"
        '
        'rbFunction
        '
        Me.rbFunction.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFunction.Location = New System.Drawing.Point(8, 64)
        Me.rbFunction.Name = "rbFunction"
        Me.rbFunction.Size = New System.Drawing.Size(300, 24)
        Me.rbFunction.TabIndex = 3
        Me.rbFunction.Text = "Execute Planning Function"
        '
        'BExPlanningCommand
        '
        Me.Controls.Add(Me.gbxPlanningCommand)
        Me.Name = "BExPlanningCommand"
        Me.Size = New System.Drawing.Size(350, 176)
        Me.gbxPlanningCommand.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

#End Region
End Class
