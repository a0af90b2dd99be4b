Option Strict Off
Option Explicit On
Partial Class BExItemMessageListProperties
#Region "Windows Form Designer generated code "
	Inherits System.Windows.Forms.Form
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents pContextMenuDisplay As BExContextMenuDisplay
    Private WithEvents pClippingDisplay As BExClippingYDisplay
    Private WithEvents cbxAutoFit As System.Windows.Forms.CheckBox
	Private WithEvents pRangeDisplay As BExRangeDisplay
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents tabContextMenu As System.Windows.Forms.TabPage
	Private WithEvents tabClipping As System.Windows.Forms.TabPage
	Friend WithEvents ttpMessageListProperty As System.Windows.Forms.ToolTip
	Friend WithEvents hlpMessage As System.Windows.Forms.HelpProvider
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Friend WithEvents cbxDisplayInformation As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDisplaySuccess As System.Windows.Forms.CheckBox
	Private WithEvents cbxDisplayWarnings As System.Windows.Forms.CheckBox
	Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
	Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
	'NOTE: the following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Friend WithEvents pnlGeneralDisplay As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemMessageListProperties))
        Me.lblItemName = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOkay = New System.Windows.Forms.Button
        Me.tbxItemName = New System.Windows.Forms.TextBox
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.cbxDisplayInformation = New System.Windows.Forms.CheckBox
        Me.cbxDisplaySuccess = New System.Windows.Forms.CheckBox
        Me.cbxDisplayWarnings = New System.Windows.Forms.CheckBox
        Me.pRangeDisplay = New BExRangeDisplay
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox
        Me.tabContextMenu = New System.Windows.Forms.TabPage
        Me.tabClipping = New System.Windows.Forms.TabPage
        Me.pClippingDisplay = New BExClippingYDisplay
        Me.ttpMessageListProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpMessage = New System.Windows.Forms.HelpProvider
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.tabClipping.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemName
        '
        Me.lblItemName.Location = New System.Drawing.Point(8, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 0
        Me.lblItemName.Text = "Item name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(224, 272)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(144, 272)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 3
        Me.btnOkay.Text = "OK"
        '
        'tbxItemName
        '
        Me.tbxItemName.Location = New System.Drawing.Point(8, 24)
        Me.tbxItemName.Name = "tbxItemName"
        Me.tbxItemName.ReadOnly = True
        Me.tbxItemName.Size = New System.Drawing.Size(200, 20)
        Me.tbxItemName.TabIndex = 999
        Me.tbxItemName.Text = ""
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Controls.Add(Me.tabContextMenu)
        Me.tabCtrlProperties.Controls.Add(Me.tabClipping)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(296, 210)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(288, 184)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'cbxDisplayInformation
        '
        Me.cbxDisplayInformation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayInformation.Location = New System.Drawing.Point(8, 56)
        Me.cbxDisplayInformation.Name = "cbxDisplayInformation"
        Me.cbxDisplayInformation.Size = New System.Drawing.Size(250, 24)
        Me.cbxDisplayInformation.TabIndex = 3
        Me.cbxDisplayInformation.Text = "Display Information"
        '
        'cbxDisplaySuccess
        '
        Me.cbxDisplaySuccess.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplaySuccess.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplaySuccess.Name = "cbxDisplaySuccess"
        Me.cbxDisplaySuccess.Size = New System.Drawing.Size(250, 24)
        Me.cbxDisplaySuccess.TabIndex = 2
        Me.cbxDisplaySuccess.Text = "Display success"
        '
        'cbxDisplayWarnings
        '
        Me.cbxDisplayWarnings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayWarnings.Location = New System.Drawing.Point(8, 8)
        Me.cbxDisplayWarnings.Name = "cbxDisplayWarnings"
        Me.cbxDisplayWarnings.Size = New System.Drawing.Size(250, 24)
        Me.cbxDisplayWarnings.TabIndex = 1
        Me.cbxDisplayWarnings.Text = "Display Warnings"
        '
        'pRangeDisplay
        '
        Me.pRangeDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pRangeDisplay.Name = "pRangeDisplay"
        Me.pRangeDisplay.Size = New System.Drawing.Size(250, 48)
        Me.pRangeDisplay.TabIndex = 1
        '
        'cbxAutoFit
        '
        Me.cbxAutoFit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoFit.Location = New System.Drawing.Point(8, 80)
        Me.cbxAutoFit.Name = "cbxAutoFit"
        Me.cbxAutoFit.Size = New System.Drawing.Size(250, 24)
        Me.cbxAutoFit.TabIndex = 4
        Me.cbxAutoFit.Text = "AutoFit"
        '
        'tabContextMenu
        '
        Me.tabContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabContextMenu.Name = "tabContextMenu"
        Me.tabContextMenu.Size = New System.Drawing.Size(288, 184)
        Me.tabContextMenu.TabIndex = 1
        Me.tabContextMenu.Text = "Context Menu"
        '
        'tabClipping
        '
        Me.tabClipping.Controls.Add(Me.pClippingDisplay)
        Me.tabClipping.Location = New System.Drawing.Point(4, 22)
        Me.tabClipping.Name = "tabClipping"
        Me.tabClipping.Size = New System.Drawing.Size(288, 184)
        Me.tabClipping.TabIndex = 2
        Me.tabClipping.Text = "Clipping"
        '
        'pClippingDisplay
        '
        Me.pClippingDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pClippingDisplay.Name = "pClippingDisplay"
        Me.pClippingDisplay.Size = New System.Drawing.Size(272, 168)
        Me.pClippingDisplay.TabIndex = 0
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayInformation)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplaySuccess)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayWarnings)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxAutoFit)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(8, 56)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(272, 112)
        Me.pnlGeneralDisplay.TabIndex = 2
        '
        'BExItemMessageListProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(314, 303)
        Me.Controls.Add(Me.tabCtrlProperties)
        Me.Controls.Add(Me.tbxItemName)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblItemName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExItemMessageListProperties"
        Me.Text = "Item Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabClipping.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
