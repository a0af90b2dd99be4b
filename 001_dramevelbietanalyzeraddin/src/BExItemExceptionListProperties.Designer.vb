Partial Class BExItemExceptionListProperties

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents tabContextMenu As System.Windows.Forms.TabPage
    Friend WithEvents ttpExceptionListProperty As System.Windows.Forms.ToolTip
    Friend WithEvents hlpException As System.Windows.Forms.HelpProvider

    ''' <summary>
    ''' tab for all general settings
    ''' </summary>
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl

    ''' <summary>
    ''' item name
    ''' </summary>
    Friend WithEvents tbxItemName As System.Windows.Forms.TextBox

    ''' <summary>
    ''' OK button
    ''' </summary>
    Friend WithEvents btnOkay As System.Windows.Forms.Button

    ''' <summary>
    ''' cancel button
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' label for the item name
    ''' </summary>
    Friend WithEvents lblItemName As System.Windows.Forms.Label

    ''' <summary>
    ''' frame for properties
    ''' </summary>
    Friend WithEvents gbxProperties As System.Windows.Forms.GroupBox
    Friend WithEvents pRangeDisplay As BExRangeDisplay
    Friend WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Friend WithEvents cbxAutoFit As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemExceptionListProperties))
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl
        Me.tabContextMenu = New System.Windows.Forms.TabPage
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.ttpExceptionListProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpException = New System.Windows.Forms.HelpProvider
        Me.tbxItemName = New System.Windows.Forms.TextBox
        Me.btnOkay = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblItemName = New System.Windows.Forms.Label
        Me.gbxProperties = New System.Windows.Forms.GroupBox
        Me.pRangeDisplay = New dramevel.bi.et.analyzer.addin.BExRangeDisplay
        Me.pDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox
        Me.tabCtrlProperties.SuspendLayout()
        Me.gbxProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabContextMenu)
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(296, 110)
        Me.tabCtrlProperties.TabIndex = 0
        Me.tabCtrlProperties.Visible = False
        '
        'tabContextMenu
        '
        Me.tabContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabContextMenu.Name = "tabContextMenu"
        Me.tabContextMenu.Size = New System.Drawing.Size(288, 84)
        Me.tabContextMenu.TabIndex = 1
        Me.tabContextMenu.Text = "Context Menu"
        '
        'tabGeneral
        '
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(288, 84)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'tbxItemName
        '
        Me.tbxItemName.Location = New System.Drawing.Point(9, 24)
        Me.tbxItemName.Name = "tbxItemName"
        Me.tbxItemName.ReadOnly = True
        Me.tbxItemName.Size = New System.Drawing.Size(200, 20)
        Me.tbxItemName.TabIndex = 999
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(153, 208)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 8
        Me.btnOkay.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(241, 208)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'lblItemName
        '
        Me.lblItemName.Location = New System.Drawing.Point(9, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 5
        Me.lblItemName.Text = "Item Name"
        '
        'gbxProperties
        '
        Me.gbxProperties.Controls.Add(Me.pRangeDisplay)
        Me.gbxProperties.Controls.Add(Me.pDataProviderDisplay)
        Me.gbxProperties.Controls.Add(Me.cbxAutoFit)
        Me.gbxProperties.Location = New System.Drawing.Point(9, 56)
        Me.gbxProperties.Name = "gbxProperties"
        Me.gbxProperties.Size = New System.Drawing.Size(310, 144)
        Me.gbxProperties.TabIndex = 7
        Me.gbxProperties.TabStop = False
        '
        'pRangeDisplay
        '
        Me.pRangeDisplay.Location = New System.Drawing.Point(8, 64)
        Me.pRangeDisplay.Name = "pRangeDisplay"
        Me.pRangeDisplay.Size = New System.Drawing.Size(250, 48)
        Me.pRangeDisplay.TabIndex = 2
        '
        'pDataProviderDisplay
        '
        Me.pDataProviderDisplay.DataProviderLabel = "Dataprovider"
        Me.pDataProviderDisplay.DataProviderName = ""
        Me.pDataProviderDisplay.Location = New System.Drawing.Point(8, 16)
        Me.pDataProviderDisplay.Name = "pDataProviderDisplay"
        Me.pDataProviderDisplay.Size = New System.Drawing.Size(300, 48)
        Me.pDataProviderDisplay.TabIndex = 1
        '
        'cbxAutoFit
        '
        Me.cbxAutoFit.Location = New System.Drawing.Point(8, 112)
        Me.cbxAutoFit.Name = "cbxAutoFit"
        Me.cbxAutoFit.Size = New System.Drawing.Size(200, 16)
        Me.cbxAutoFit.TabIndex = 3
        Me.cbxAutoFit.Text = "AutoFit"
        '
        'BExItemExceptionListProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(330, 239)
        Me.Controls.Add(Me.tbxItemName)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblItemName)
        Me.Controls.Add(Me.gbxProperties)
        Me.Controls.Add(Me.tabCtrlProperties)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExItemExceptionListProperties"
        Me.Text = "Item Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.gbxProperties.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
