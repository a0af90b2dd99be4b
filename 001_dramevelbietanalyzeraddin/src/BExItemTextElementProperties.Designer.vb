Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

Partial Class BExItemTextElementProperties
    Inherits System.Windows.Forms.Form

#Region "Dispose"
    ''' <summary>
    ''' Disposes objects if explicitly called
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks>Disposes the components</remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Windows Form Designer generated code"
    Private components As System.ComponentModel.IContainer

    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Private WithEvents pRangeDisplay As BExRangeDisplay
    Private WithEvents cbxAutoFit As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplayCaption As System.Windows.Forms.CheckBox
    Private WithEvents tabConstants As System.Windows.Forms.TabPage
    Friend WithEvents tabFilters As System.Windows.Forms.TabPage
    Friend WithEvents chklstDisplayFilters As BExItemTextElementProperties.BExCheckedListBox
    Friend WithEvents ttpTextElementProperty As System.Windows.Forms.ToolTip
    Friend WithEvents hlpText As System.Windows.Forms.HelpProvider
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Friend WithEvents btnSelectAllFilters As System.Windows.Forms.Button
    Friend WithEvents btnDeselectFilters As System.Windows.Forms.Button
    Friend WithEvents cbxDisplayFormats As System.Windows.Forms.CheckBox
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Friend WithEvents btnTechnicalNames As System.Windows.Forms.Button
    Friend WithEvents pnlGeneralDisplay As System.Windows.Forms.Panel
    Private WithEvents btnSelectAllDisplayConstants As System.Windows.Forms.Button
    Friend WithEvents btnDeSelectAllDisplayConstants As System.Windows.Forms.Button
    Private chklstDisplayConstants As BExItemTextElementProperties.BExCheckedListBox
    Friend WithEvents cbxDisplayAllStaticFilters As System.Windows.Forms.CheckBox
    Friend WithEvents lblDataProviderInfo As System.Windows.Forms.Label
    Friend WithEvents pnlFilterTextElements As System.Windows.Forms.Panel

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemTextElementProperties))
        Me.lblItemName = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOkay = New System.Windows.Forms.Button
        Me.tbxItemName = New System.Windows.Forms.TextBox
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel
        Me.cbxDisplayFormats = New System.Windows.Forms.CheckBox
        Me.cbxDisplayCaption = New System.Windows.Forms.CheckBox
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox
        Me.pRangeDisplay = New BExRangeDisplay
        Me.pDataProviderDisplay = New BExDataProviderDisplay
        Me.tabConstants = New System.Windows.Forms.TabPage
        Me.btnSelectAllDisplayConstants = New System.Windows.Forms.Button
        Me.btnDeSelectAllDisplayConstants = New System.Windows.Forms.Button
        Me.chklstDisplayConstants = New BExItemTextElementProperties.BExCheckedListBox
        Me.tabFilters = New System.Windows.Forms.TabPage
        Me.pnlFilterTextElements = New System.Windows.Forms.Panel
        Me.chklstDisplayFilters = New BExItemTextElementProperties.BExCheckedListBox
        Me.btnSelectAllFilters = New System.Windows.Forms.Button
        Me.btnDeselectFilters = New System.Windows.Forms.Button
        Me.cbxDisplayAllStaticFilters = New System.Windows.Forms.CheckBox
        Me.lblDataProviderInfo = New System.Windows.Forms.Label
        Me.ttpTextElementProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpText = New System.Windows.Forms.HelpProvider
        Me.btnTechnicalNames = New System.Windows.Forms.Button
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.tabConstants.SuspendLayout()
        Me.tabFilters.SuspendLayout()
        Me.pnlFilterTextElements.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemName
        '
        Me.lblItemName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblItemName.Location = New System.Drawing.Point(8, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 0
        Me.lblItemName.Text = "Text element name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(456, 296)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(368, 296)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 4
        Me.btnOkay.Text = "Ok"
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
        Me.tabCtrlProperties.Controls.Add(Me.tabConstants)
        Me.tabCtrlProperties.Controls.Add(Me.tabFilters)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(528, 232)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(520, 198)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayFormats)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayCaption)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxAutoFit)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(0, 104)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(500, 88)
        Me.pnlGeneralDisplay.TabIndex = 3
        '
        'cbxDisplayFormats
        '
        Me.cbxDisplayFormats.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayFormats.Location = New System.Drawing.Point(8, 56)
        Me.cbxDisplayFormats.Name = "cbxDisplayFormats"
        Me.cbxDisplayFormats.Size = New System.Drawing.Size(450, 24)
        Me.cbxDisplayFormats.TabIndex = 3
        Me.cbxDisplayFormats.Text = "Display Formats"
        '
        'cbxDisplayCaption
        '
        Me.cbxDisplayCaption.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayCaption.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplayCaption.Name = "cbxDisplayCaption"
        Me.cbxDisplayCaption.Size = New System.Drawing.Size(450, 24)
        Me.cbxDisplayCaption.TabIndex = 2
        Me.cbxDisplayCaption.Text = "Display Title"
        '
        'cbxAutoFit
        '
        Me.cbxAutoFit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoFit.Location = New System.Drawing.Point(8, 8)
        Me.cbxAutoFit.Name = "cbxAutoFit"
        Me.cbxAutoFit.Size = New System.Drawing.Size(450, 24)
        Me.cbxAutoFit.TabIndex = 1
        Me.cbxAutoFit.Text = "Autofit"
        '
        'pRangeDisplay
        '
        Me.pRangeDisplay.Location = New System.Drawing.Point(8, 56)
        Me.pRangeDisplay.Name = "pRangeDisplay"
        Me.pRangeDisplay.Size = New System.Drawing.Size(250, 48)
        Me.pRangeDisplay.TabIndex = 2
        '
        'pDataProviderDisplay
        '
        Me.pDataProviderDisplay.DataProviderLabel = "Dataprovider"
        Me.pDataProviderDisplay.DataProviderName = ""
        Me.pDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pDataProviderDisplay.Name = "pDataProviderDisplay"
        Me.pDataProviderDisplay.Size = New System.Drawing.Size(300, 48)
        Me.pDataProviderDisplay.TabIndex = 1
        '
        'tabConstants
        '
        Me.tabConstants.Controls.Add(Me.btnSelectAllDisplayConstants)
        Me.tabConstants.Controls.Add(Me.btnDeSelectAllDisplayConstants)
        Me.tabConstants.Controls.Add(Me.chklstDisplayConstants)
        Me.tabConstants.Location = New System.Drawing.Point(4, 22)
        Me.tabConstants.Name = "tabConstants"
        Me.tabConstants.Size = New System.Drawing.Size(520, 198)
        Me.tabConstants.TabIndex = 1
        Me.tabConstants.Text = "Constants"
        '
        'btnSelectAllDisplayConstants
        '
        Me.btnSelectAllDisplayConstants.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSelectAllDisplayConstants.Location = New System.Drawing.Point(8, 168)
        Me.btnSelectAllDisplayConstants.Name = "btnSelectAllDisplayConstants"
        Me.btnSelectAllDisplayConstants.Size = New System.Drawing.Size(240, 22)
        Me.btnSelectAllDisplayConstants.TabIndex = 2
        Me.btnSelectAllDisplayConstants.Text = "Select all"
        '
        'btnDeSelectAllDisplayConstants
        '
        Me.btnDeSelectAllDisplayConstants.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeSelectAllDisplayConstants.Location = New System.Drawing.Point(270, 168)
        Me.btnDeSelectAllDisplayConstants.Name = "btnDeSelectAllDisplayConstants"
        Me.btnDeSelectAllDisplayConstants.Size = New System.Drawing.Size(240, 22)
        Me.btnDeSelectAllDisplayConstants.TabIndex = 3
        Me.btnDeSelectAllDisplayConstants.Text = "Deselect all"
        '
        'chklstDisplayConstants
        '
        Me.chklstDisplayConstants.AccessibleRole = System.Windows.Forms.AccessibleRole.List
        Me.chklstDisplayConstants.CheckOnClick = True
        Me.chklstDisplayConstants.Location = New System.Drawing.Point(8, 8)
        Me.chklstDisplayConstants.Name = "chklstDisplayConstants"
        Me.chklstDisplayConstants.Size = New System.Drawing.Size(500, 154)
        Me.chklstDisplayConstants.TabIndex = 1
        '
        'tabFilters
        '
        Me.tabFilters.Controls.Add(Me.pnlFilterTextElements)
        Me.tabFilters.Controls.Add(Me.lblDataProviderInfo)
        Me.tabFilters.Location = New System.Drawing.Point(4, 22)
        Me.tabFilters.Name = "tabFilters"
        Me.tabFilters.Size = New System.Drawing.Size(520, 206)
        Me.tabFilters.TabIndex = 2
        Me.tabFilters.Text = "Filters"
        '
        'pnlFilterTextElements
        '
        Me.pnlFilterTextElements.Controls.Add(Me.chklstDisplayFilters)
        Me.pnlFilterTextElements.Controls.Add(Me.btnSelectAllFilters)
        Me.pnlFilterTextElements.Controls.Add(Me.btnDeselectFilters)
        Me.pnlFilterTextElements.Controls.Add(Me.cbxDisplayAllStaticFilters)
        Me.pnlFilterTextElements.Location = New System.Drawing.Point(8, 8)
        Me.pnlFilterTextElements.Name = "pnlFilterTextElements"
        Me.pnlFilterTextElements.Size = New System.Drawing.Size(500, 192)
        Me.pnlFilterTextElements.TabIndex = 6
        '
        'chklstDisplayFilters
        '
        Me.chklstDisplayFilters.CheckOnClick = True
        Me.chklstDisplayFilters.Location = New System.Drawing.Point(8, 8)
        Me.chklstDisplayFilters.Name = "chklstDisplayFilters"
        Me.chklstDisplayFilters.Size = New System.Drawing.Size(500, 124)
        Me.chklstDisplayFilters.TabIndex = 1
        '
        'btnSelectAllFilters
        '
        Me.btnSelectAllFilters.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSelectAllFilters.Location = New System.Drawing.Point(8, 136)
        Me.btnSelectAllFilters.Name = "btnSelectAllFilters"
        Me.btnSelectAllFilters.Size = New System.Drawing.Size(240, 22)
        Me.btnSelectAllFilters.TabIndex = 2
        Me.btnSelectAllFilters.Text = "Select all"
        '
        'btnDeselectFilters
        '
        Me.btnDeselectFilters.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeselectFilters.Location = New System.Drawing.Point(268, 136)
        Me.btnDeselectFilters.Name = "btnDeselectFilters"
        Me.btnDeselectFilters.Size = New System.Drawing.Size(240, 22)
        Me.btnDeselectFilters.TabIndex = 3
        Me.btnDeselectFilters.Text = "Deselect all"
        '
        'cbxDisplayAllStaticFilters
        '
        Me.cbxDisplayAllStaticFilters.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayAllStaticFilters.Location = New System.Drawing.Point(8, 168)
        Me.cbxDisplayAllStaticFilters.Name = "cbxDisplayAllStaticFilters"
        Me.cbxDisplayAllStaticFilters.Size = New System.Drawing.Size(500, 24)
        Me.cbxDisplayAllStaticFilters.TabIndex = 4
        Me.cbxDisplayAllStaticFilters.Text = "Display all static Filters"
        '
        'lblDataProviderInfo
        '
        Me.lblDataProviderInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblDataProviderInfo.Name = "lblDataProviderInfo"
        Me.lblDataProviderInfo.Size = New System.Drawing.Size(500, 180)
        Me.lblDataProviderInfo.TabIndex = 6
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 296)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 3
        '
        'BExItemTextElementProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(546, 327)
        Me.Controls.Add(Me.btnTechnicalNames)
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
        Me.Name = "BExItemTextElementProperties"
        Me.Text = "Text Element Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.tabConstants.ResumeLayout(False)
        Me.tabFilters.ResumeLayout(False)
        Me.pnlFilterTextElements.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
