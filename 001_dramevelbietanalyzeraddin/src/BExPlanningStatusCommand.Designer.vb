<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BExPlanningStatusCommand
  Inherits System.Windows.Forms.UserControl

  'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

  Friend WithEvents lblStatus As System.Windows.Forms.Label
  Friend WithEvents lblAreaOfResponsibility As System.Windows.Forms.Label
  Friend WithEvents lblSessionID As System.Windows.Forms.Label
  Friend WithEvents lblPlanID As System.Windows.Forms.Label
  Friend WithEvents tbxStatus As System.Windows.Forms.TextBox
  Friend WithEvents btnF4Status As System.Windows.Forms.Button
  Friend WithEvents btnF4AreasOfResponsibility As System.Windows.Forms.Button
  Friend WithEvents btnF4PlanSessionID As System.Windows.Forms.Button
  Friend WithEvents btnF4PlanID As System.Windows.Forms.Button
  Friend WithEvents tbxAreaOfResponsibility As System.Windows.Forms.TextBox
  Friend WithEvents tbxPlanSessionID As System.Windows.Forms.TextBox
  Friend WithEvents tbxPlanID As System.Windows.Forms.TextBox
  Friend WithEvents ttpBExPlanningStatusCommand As System.Windows.Forms.ToolTip
  Friend WithEvents gbxPlanningStatus As System.Windows.Forms.GroupBox

  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExPlanningStatusCommand))
    Me.gbxPlanningStatus = New System.Windows.Forms.GroupBox
    Me.btnF4Status = New System.Windows.Forms.Button
    Me.tbxStatus = New System.Windows.Forms.TextBox
    Me.lblStatus = New System.Windows.Forms.Label
    Me.btnF4AreasOfResponsibility = New System.Windows.Forms.Button
    Me.tbxAreaOfResponsibility = New System.Windows.Forms.TextBox
    Me.lblAreaOfResponsibility = New System.Windows.Forms.Label
    Me.btnF4PlanSessionID = New System.Windows.Forms.Button
    Me.tbxPlanSessionID = New System.Windows.Forms.TextBox
    Me.lblSessionID = New System.Windows.Forms.Label
    Me.btnF4PlanID = New System.Windows.Forms.Button
    Me.tbxPlanID = New System.Windows.Forms.TextBox
    Me.lblPlanID = New System.Windows.Forms.Label
    Me.ttpBExPlanningStatusCommand = New System.Windows.Forms.ToolTip(Me.components)
    Me.gbxPlanningStatus.SuspendLayout()
    Me.SuspendLayout()
    '
    'gbxPlanningStatus
    '
    Me.gbxPlanningStatus.Controls.Add(Me.btnF4Status)
    Me.gbxPlanningStatus.Controls.Add(Me.tbxStatus)
    Me.gbxPlanningStatus.Controls.Add(Me.lblStatus)
    Me.gbxPlanningStatus.Controls.Add(Me.btnF4AreasOfResponsibility)
    Me.gbxPlanningStatus.Controls.Add(Me.tbxAreaOfResponsibility)
    Me.gbxPlanningStatus.Controls.Add(Me.lblAreaOfResponsibility)
    Me.gbxPlanningStatus.Controls.Add(Me.btnF4PlanSessionID)
    Me.gbxPlanningStatus.Controls.Add(Me.tbxPlanSessionID)
    Me.gbxPlanningStatus.Controls.Add(Me.lblSessionID)
    Me.gbxPlanningStatus.Controls.Add(Me.btnF4PlanID)
    Me.gbxPlanningStatus.Controls.Add(Me.tbxPlanID)
    Me.gbxPlanningStatus.Controls.Add(Me.lblPlanID)
    Me.gbxPlanningStatus.Location = New System.Drawing.Point(0, 0)
    Me.gbxPlanningStatus.Name = "gbxPlanningStatus"
    Me.gbxPlanningStatus.Size = New System.Drawing.Size(345, 208)
    Me.gbxPlanningStatus.TabIndex = 1
    Me.gbxPlanningStatus.TabStop = False
    Me.gbxPlanningStatus.Text = "Set Status"
    '
    'btnF4Status
    '
    Me.btnF4Status.Enabled = True
    Me.btnF4Status.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.btnF4Status.Image = CType(resources.GetObject("btnF4Status.Image"), System.Drawing.Image)
    Me.btnF4Status.Location = New System.Drawing.Point(312, 176)
    Me.btnF4Status.Name = "btnF4Status"
    Me.btnF4Status.Size = New System.Drawing.Size(24, 22)
    Me.btnF4Status.TabIndex = 8
    '
    'tbxStatus
    '
    Me.tbxStatus.Location = New System.Drawing.Point(8, 176)
    Me.tbxStatus.Name = "tbxStatus"
    Me.tbxStatus.Size = New System.Drawing.Size(300, 20)
    Me.tbxStatus.TabIndex = 7
    Me.tbxStatus.Text = ""
    '
    'lblStatus
    '
    Me.lblStatus.Location = New System.Drawing.Point(8, 160)
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(300, 16)
    Me.lblStatus.TabIndex = 0
    Me.lblStatus.Text = "Status"
    '
    'btnF4AreasOfResponsibility
    '
    Me.btnF4AreasOfResponsibility.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.btnF4AreasOfResponsibility.Image = CType(resources.GetObject("btnF4AreasOfResponsibility.Image"), System.Drawing.Image)
    Me.btnF4AreasOfResponsibility.Location = New System.Drawing.Point(312, 128)
    Me.btnF4AreasOfResponsibility.Name = "btnF4AreasOfResponsibility"
    Me.btnF4AreasOfResponsibility.Size = New System.Drawing.Size(24, 22)
    Me.btnF4AreasOfResponsibility.TabIndex = 6
    '
    'tbxAreaOfResponsibility
    '
    Me.tbxAreaOfResponsibility.Location = New System.Drawing.Point(8, 128)
    Me.tbxAreaOfResponsibility.Name = "tbxAreaOfResponsibility"
    Me.tbxAreaOfResponsibility.Size = New System.Drawing.Size(300, 20)
    Me.tbxAreaOfResponsibility.TabIndex = 5
    Me.tbxAreaOfResponsibility.Text = ""
    '
    'lblAreaOfResponsibility
    '
    Me.lblAreaOfResponsibility.Location = New System.Drawing.Point(8, 112)
    Me.lblAreaOfResponsibility.Name = "lblAreaOfResponsibility"
    Me.lblAreaOfResponsibility.Size = New System.Drawing.Size(300, 16)
    Me.lblAreaOfResponsibility.TabIndex = 0
    Me.lblAreaOfResponsibility.Text = "Areas of Responsibility"
    '
    'btnF4PlanSessionID
    '
    Me.btnF4PlanSessionID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.btnF4PlanSessionID.Image = CType(resources.GetObject("btnF4PlanSessionID.Image"), System.Drawing.Image)
    Me.btnF4PlanSessionID.Location = New System.Drawing.Point(312, 80)
    Me.btnF4PlanSessionID.Name = "btnF4PlanSessionID"
    Me.btnF4PlanSessionID.Size = New System.Drawing.Size(24, 22)
    Me.btnF4PlanSessionID.TabIndex = 4
    '
    'tbxPlanSessionID
    '
    Me.tbxPlanSessionID.Location = New System.Drawing.Point(8, 80)
    Me.tbxPlanSessionID.Name = "tbxPlanSessionID"
    Me.tbxPlanSessionID.Size = New System.Drawing.Size(300, 20)
    Me.tbxPlanSessionID.TabIndex = 3
    Me.tbxPlanSessionID.Text = ""
    '
    'lblSessionID
    '
    Me.lblSessionID.Location = New System.Drawing.Point(8, 64)
    Me.lblSessionID.Name = "lblSessionID"
    Me.lblSessionID.Size = New System.Drawing.Size(300, 16)
    Me.lblSessionID.TabIndex = 0
    Me.lblSessionID.Text = "Plan Session ID"
    '
    'btnF4PlanID
    '
    Me.btnF4PlanID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.btnF4PlanID.Image = CType(resources.GetObject("btnF4PlanID.Image"), System.Drawing.Image)
    Me.btnF4PlanID.Location = New System.Drawing.Point(312, 32)
    Me.btnF4PlanID.Name = "btnF4PlanID"
    Me.btnF4PlanID.Size = New System.Drawing.Size(24, 22)
    Me.btnF4PlanID.TabIndex = 2
    '
    'tbxPlanID
    '
    Me.tbxPlanID.Location = New System.Drawing.Point(8, 32)
    Me.tbxPlanID.Name = "tbxPlanID"
    Me.tbxPlanID.Size = New System.Drawing.Size(300, 20)
    Me.tbxPlanID.TabIndex = 1
    Me.tbxPlanID.Text = ""
    '
    'lblPlanID
    '
    Me.lblPlanID.Location = New System.Drawing.Point(8, 16)
    Me.lblPlanID.Name = "lblPlanID"
    Me.lblPlanID.Size = New System.Drawing.Size(300, 16)
    Me.lblPlanID.TabIndex = 0
    Me.lblPlanID.Text = "Plan Id"
    '
    'BExPlanningStatusCommand
    '
    Me.Controls.Add(Me.gbxPlanningStatus)
    Me.Name = "BExPlanningStatusCommand"
    Me.Size = New System.Drawing.Size(350, 216)
    Me.gbxPlanningStatus.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
End Class
