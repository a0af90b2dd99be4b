Partial Class BExPSeqCommand
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblPlaningFunctionName As System.Windows.Forms.Label
    Friend WithEvents tbxPFuncName As System.Windows.Forms.TextBox
    Friend WithEvents dgrVariables As System.Windows.Forms.DataGrid
    Friend WithEvents btnAssignPlanningSequence As System.Windows.Forms.Button
    Friend WithEvents btnCreatePlanningSequence As System.Windows.Forms.Button
    Friend WithEvents btnChangePlanningSequence As System.Windows.Forms.Button
    Friend WithEvents btnDeletePlanningSequence As System.Windows.Forms.Button
    Friend WithEvents ttpBExPSeqCommand As System.Windows.Forms.ToolTip
    Friend WithEvents pDeltaPlanningSettings As BExDeltaPlanningSettings
    Friend WithEvents gbxPlanningSequence As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblPlaningFunctionName = New System.Windows.Forms.Label()
        Me.tbxPFuncName = New System.Windows.Forms.TextBox()
        Me.btnAssignPlanningSequence = New System.Windows.Forms.Button()
        Me.dgrVariables = New System.Windows.Forms.DataGrid()
        Me.gbxPlanningSequence = New System.Windows.Forms.GroupBox()
        Me.pDeltaPlanningSettings = New BExDeltaPlanningSettings()
        Me.btnCreatePlanningSequence = New System.Windows.Forms.Button()
        Me.btnChangePlanningSequence = New System.Windows.Forms.Button()
        Me.btnDeletePlanningSequence = New System.Windows.Forms.Button()
        Me.ttpBExPSeqCommand = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dgrVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxPlanningSequence.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPlaningFunctionName
        '
        Me.lblPlaningFunctionName.Location = New System.Drawing.Point(8, 16)
        Me.lblPlaningFunctionName.Name = "lblPlaningFunctionName"
        Me.lblPlaningFunctionName.Size = New System.Drawing.Size(300, 16)
        Me.lblPlaningFunctionName.TabIndex = 0
        Me.lblPlaningFunctionName.Text = "Name of the Planning Sequence"
        '
        'tbxPFuncName
        '
        Me.tbxPFuncName.Location = New System.Drawing.Point(8, 32)
        Me.tbxPFuncName.Name = "tbxPFuncName"
        Me.tbxPFuncName.ReadOnly = True
        Me.tbxPFuncName.Size = New System.Drawing.Size(220, 20)
        Me.tbxPFuncName.TabIndex = 1
        '
        'btnAssignPlanningSequence
        '
        Me.btnAssignPlanningSequence.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAssignPlanningSequence.Location = New System.Drawing.Point(232, 32)
        Me.btnAssignPlanningSequence.Name = "btnAssignPlanningSequence"
        Me.btnAssignPlanningSequence.Size = New System.Drawing.Size(22, 22)
        Me.btnAssignPlanningSequence.TabIndex = 2
        '
        'dgrVariables
        '
        Me.dgrVariables.DataMember = ""
        Me.dgrVariables.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgrVariables.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgrVariables.Location = New System.Drawing.Point(3, 160)
        Me.dgrVariables.Name = "dgrVariables"
        Me.dgrVariables.ReadOnly = True
        Me.dgrVariables.Size = New System.Drawing.Size(339, 93)
        Me.dgrVariables.TabIndex = 7
        '
        'gbxPlanningSequence
        '
        Me.gbxPlanningSequence.Controls.Add(Me.pDeltaPlanningSettings)
        Me.gbxPlanningSequence.Controls.Add(Me.btnCreatePlanningSequence)
        Me.gbxPlanningSequence.Controls.Add(Me.btnChangePlanningSequence)
        Me.gbxPlanningSequence.Controls.Add(Me.btnDeletePlanningSequence)
        Me.gbxPlanningSequence.Controls.Add(Me.dgrVariables)
        Me.gbxPlanningSequence.Controls.Add(Me.tbxPFuncName)
        Me.gbxPlanningSequence.Controls.Add(Me.btnAssignPlanningSequence)
        Me.gbxPlanningSequence.Controls.Add(Me.lblPlaningFunctionName)
        Me.gbxPlanningSequence.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxPlanningSequence.Location = New System.Drawing.Point(0, 0)
        Me.gbxPlanningSequence.Name = "gbxPlanningSequence"
        Me.gbxPlanningSequence.Size = New System.Drawing.Size(345, 256)
        Me.gbxPlanningSequence.TabIndex = 1
        Me.gbxPlanningSequence.TabStop = False
        Me.gbxPlanningSequence.Text = "Create Command: Execute Planning Sequence"
        '
        'pDeltaPlanningSettings
        '
        Me.pDeltaPlanningSettings.Location = New System.Drawing.Point(18, 63)
        Me.pDeltaPlanningSettings.Name = "pDeltaPlanningSettings"
        Me.pDeltaPlanningSettings.Size = New System.Drawing.Size(307, 91)
        Me.pDeltaPlanningSettings.TabIndex = 6
        '
        'btnCreatePlanningSequence
        '
        Me.btnCreatePlanningSequence.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCreatePlanningSequence.Location = New System.Drawing.Point(256, 32)
        Me.btnCreatePlanningSequence.Name = "btnCreatePlanningSequence"
        Me.btnCreatePlanningSequence.Size = New System.Drawing.Size(22, 22)
        Me.btnCreatePlanningSequence.TabIndex = 3
        '
        'btnChangePlanningSequence
        '
        Me.btnChangePlanningSequence.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnChangePlanningSequence.Location = New System.Drawing.Point(280, 32)
        Me.btnChangePlanningSequence.Name = "btnChangePlanningSequence"
        Me.btnChangePlanningSequence.Size = New System.Drawing.Size(22, 22)
        Me.btnChangePlanningSequence.TabIndex = 4
        '
        'btnDeletePlanningSequence
        '
        Me.btnDeletePlanningSequence.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDeletePlanningSequence.Location = New System.Drawing.Point(304, 32)
        Me.btnDeletePlanningSequence.Name = "btnDeletePlanningSequence"
        Me.btnDeletePlanningSequence.Size = New System.Drawing.Size(22, 22)
        Me.btnDeletePlanningSequence.TabIndex = 5
        '
        'BExPSeqCommand
        '
        Me.Controls.Add(Me.gbxPlanningSequence)
        Me.Name = "BExPSeqCommand"
        Me.Size = New System.Drawing.Size(350, 264)
        CType(Me.dgrVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxPlanningSequence.ResumeLayout(False)
        Me.gbxPlanningSequence.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
