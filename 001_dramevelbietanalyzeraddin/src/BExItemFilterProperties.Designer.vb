Partial Class BExItemFilterProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemFilterProperties))
        Me.lblItemName = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOkay = New System.Windows.Forms.Button
        Me.tbxItemName = New System.Windows.Forms.TextBox
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel
        Me.cbxHighlightDrilldown = New System.Windows.Forms.CheckBox
        Me.pRangeDisplay = New dramevel.bi.et.analyzer.addin.BExRangeDisplay
        Me.pDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox
        Me.cbxDisplayCharText = New System.Windows.Forms.CheckBox
        Me.tabDimensions = New System.Windows.Forms.TabPage
        Me.pnlDimensions = New System.Windows.Forms.Panel
        Me.btnMoveDimensionDownTotal = New System.Windows.Forms.Button
        Me.btnMoveDimensionUpTotal = New System.Windows.Forms.Button
        Me.ltvAvailableDimensions = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ltvSelectedDimensions = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.btnMoveDimensionRight = New System.Windows.Forms.Button
        Me.btnMoveDimensionLeft = New System.Windows.Forms.Button
        Me.btnMoveDimensionDown = New System.Windows.Forms.Button
        Me.btnMoveDimensionUp = New System.Windows.Forms.Button
        Me.lblChangeOrder = New System.Windows.Forms.Label
        Me.drdnPresentation = New System.Windows.Forms.ComboBox
        Me.lblPresentationStyle = New System.Windows.Forms.Label
        Me.lblDataProviderInfo = New System.Windows.Forms.Label
        Me.ttpFilterProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnTechnicalNames = New System.Windows.Forms.Button
        Me.hlpFilter = New System.Windows.Forms.HelpProvider
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.tabDimensions.SuspendLayout()
        Me.pnlDimensions.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemName
        '
        Me.lblItemName.Location = New System.Drawing.Point(8, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 0
        Me.lblItemName.Text = "Filter List Name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(432, 344)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(344, 344)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 4
        Me.btnOkay.Text = "OK"
        '
        'tbxItemName
        '
        Me.tbxItemName.Location = New System.Drawing.Point(8, 24)
        Me.tbxItemName.Name = "tbxItemName"
        Me.tbxItemName.ReadOnly = True
        Me.tbxItemName.Size = New System.Drawing.Size(200, 20)
        Me.tbxItemName.TabIndex = 999
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Controls.Add(Me.tabDimensions)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(504, 280)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(496, 254)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxHighlightDrilldown)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxAutoFit)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayCharText)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(0, 104)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(480, 100)
        Me.pnlGeneralDisplay.TabIndex = 3
        '
        'cbxHighlightDrilldown
        '
        Me.cbxHighlightDrilldown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxHighlightDrilldown.Location = New System.Drawing.Point(8, 57)
        Me.cbxHighlightDrilldown.Name = "cbxHighlightDrilldown"
        Me.cbxHighlightDrilldown.Size = New System.Drawing.Size(450, 24)
        Me.cbxHighlightDrilldown.TabIndex = 3
        Me.cbxHighlightDrilldown.Text = "Use Different Style To Highlight Drilldown"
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
        'cbxAutoFit
        '
        Me.cbxAutoFit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoFit.Location = New System.Drawing.Point(8, 8)
        Me.cbxAutoFit.Name = "cbxAutoFit"
        Me.cbxAutoFit.Size = New System.Drawing.Size(450, 24)
        Me.cbxAutoFit.TabIndex = 1
        Me.cbxAutoFit.Text = "Auto Fit"
        '
        'cbxDisplayCharText
        '
        Me.cbxDisplayCharText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayCharText.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplayCharText.Name = "cbxDisplayCharText"
        Me.cbxDisplayCharText.Size = New System.Drawing.Size(184, 24)
        Me.cbxDisplayCharText.TabIndex = 2
        Me.cbxDisplayCharText.Text = "Display Characteristic Text"
        '
        'tabDimensions
        '
        Me.tabDimensions.Controls.Add(Me.pnlDimensions)
        Me.tabDimensions.Controls.Add(Me.lblDataProviderInfo)
        Me.tabDimensions.Location = New System.Drawing.Point(4, 22)
        Me.tabDimensions.Name = "tabDimensions"
        Me.tabDimensions.Size = New System.Drawing.Size(496, 254)
        Me.tabDimensions.TabIndex = 1
        Me.tabDimensions.Text = "Dimensions"
        '
        'pnlDimensions
        '
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionDownTotal)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionUpTotal)
        Me.pnlDimensions.Controls.Add(Me.ltvAvailableDimensions)
        Me.pnlDimensions.Controls.Add(Me.ltvSelectedDimensions)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionRight)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionLeft)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionDown)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionUp)
        Me.pnlDimensions.Controls.Add(Me.lblChangeOrder)
        Me.pnlDimensions.Controls.Add(Me.drdnPresentation)
        Me.pnlDimensions.Controls.Add(Me.lblPresentationStyle)
        Me.pnlDimensions.Location = New System.Drawing.Point(0, 8)
        Me.pnlDimensions.Name = "pnlDimensions"
        Me.pnlDimensions.Size = New System.Drawing.Size(496, 240)
        Me.pnlDimensions.TabIndex = 1
        '
        'btnMoveDimensionDownTotal
        '
        Me.btnMoveDimensionDownTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionDownTotal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionDownTotal.Location = New System.Drawing.Point(264, 170)
        Me.btnMoveDimensionDownTotal.Name = "btnMoveDimensionDownTotal"
        Me.btnMoveDimensionDownTotal.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionDownTotal.TabIndex = 5
        '
        'btnMoveDimensionUpTotal
        '
        Me.btnMoveDimensionUpTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionUpTotal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionUpTotal.Location = New System.Drawing.Point(469, 170)
        Me.btnMoveDimensionUpTotal.Name = "btnMoveDimensionUpTotal"
        Me.btnMoveDimensionUpTotal.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionUpTotal.TabIndex = 8
        '
        'ltvAvailableDimensions
        '
        Me.ltvAvailableDimensions.AllowDrop = True
        Me.ltvAvailableDimensions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ltvAvailableDimensions.FullRowSelect = True
        Me.ltvAvailableDimensions.GridLines = True
        Me.ltvAvailableDimensions.Location = New System.Drawing.Point(8, 8)
        Me.ltvAvailableDimensions.MultiSelect = False
        Me.ltvAvailableDimensions.Name = "ltvAvailableDimensions"
        Me.ltvAvailableDimensions.Size = New System.Drawing.Size(220, 160)
        Me.ltvAvailableDimensions.TabIndex = 1
        Me.ltvAvailableDimensions.UseCompatibleStateImageBehavior = False
        Me.ltvAvailableDimensions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Available Dimensions"
        Me.ColumnHeader1.Width = 214
        '
        'ltvSelectedDimensions
        '
        Me.ltvSelectedDimensions.AllowDrop = True
        Me.ltvSelectedDimensions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.ltvSelectedDimensions.FullRowSelect = True
        Me.ltvSelectedDimensions.GridLines = True
        Me.ltvSelectedDimensions.Location = New System.Drawing.Point(264, 8)
        Me.ltvSelectedDimensions.MultiSelect = False
        Me.ltvSelectedDimensions.Name = "ltvSelectedDimensions"
        Me.ltvSelectedDimensions.Size = New System.Drawing.Size(220, 160)
        Me.ltvSelectedDimensions.TabIndex = 4
        Me.ltvSelectedDimensions.UseCompatibleStateImageBehavior = False
        Me.ltvSelectedDimensions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Selected Dimensions"
        Me.ColumnHeader2.Width = 215
        '
        'btnMoveDimensionRight
        '
        Me.btnMoveDimensionRight.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionRight.Image = CType(resources.GetObject("btnMoveDimensionRight.Image"), System.Drawing.Image)
        Me.btnMoveDimensionRight.Location = New System.Drawing.Point(232, 60)
        Me.btnMoveDimensionRight.Name = "btnMoveDimensionRight"
        Me.btnMoveDimensionRight.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveDimensionRight.TabIndex = 2
        '
        'btnMoveDimensionLeft
        '
        Me.btnMoveDimensionLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionLeft.Image = CType(resources.GetObject("btnMoveDimensionLeft.Image"), System.Drawing.Image)
        Me.btnMoveDimensionLeft.Location = New System.Drawing.Point(232, 90)
        Me.btnMoveDimensionLeft.Name = "btnMoveDimensionLeft"
        Me.btnMoveDimensionLeft.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveDimensionLeft.TabIndex = 3
        '
        'btnMoveDimensionDown
        '
        Me.btnMoveDimensionDown.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionDown.Location = New System.Drawing.Point(283, 170)
        Me.btnMoveDimensionDown.Name = "btnMoveDimensionDown"
        Me.btnMoveDimensionDown.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionDown.TabIndex = 6
        '
        'btnMoveDimensionUp
        '
        Me.btnMoveDimensionUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionUp.Location = New System.Drawing.Point(450, 170)
        Me.btnMoveDimensionUp.Name = "btnMoveDimensionUp"
        Me.btnMoveDimensionUp.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionUp.TabIndex = 7
        Me.btnMoveDimensionUp.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'lblChangeOrder
        '
        Me.lblChangeOrder.Location = New System.Drawing.Point(288, 170)
        Me.lblChangeOrder.Name = "lblChangeOrder"
        Me.lblChangeOrder.Size = New System.Drawing.Size(176, 20)
        Me.lblChangeOrder.TabIndex = 0
        Me.lblChangeOrder.Text = "Reihenfolge ändern"
        Me.lblChangeOrder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'drdnPresentation
        '
        Me.drdnPresentation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnPresentation.Location = New System.Drawing.Point(8, 208)
        Me.drdnPresentation.Name = "drdnPresentation"
        Me.drdnPresentation.Size = New System.Drawing.Size(150, 21)
        Me.drdnPresentation.TabIndex = 9
        '
        'lblPresentationStyle
        '
        Me.lblPresentationStyle.Location = New System.Drawing.Point(8, 192)
        Me.lblPresentationStyle.Name = "lblPresentationStyle"
        Me.lblPresentationStyle.Size = New System.Drawing.Size(250, 16)
        Me.lblPresentationStyle.TabIndex = 0
        Me.lblPresentationStyle.Text = "Presentation Style"
        '
        'lblDataProviderInfo
        '
        Me.lblDataProviderInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblDataProviderInfo.Name = "lblDataProviderInfo"
        Me.lblDataProviderInfo.Size = New System.Drawing.Size(480, 248)
        Me.lblDataProviderInfo.TabIndex = 32
        Me.lblDataProviderInfo.Visible = False
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 344)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 3
        '
        'BExItemFilterProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(522, 375)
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
        Me.Name = "BExItemFilterProperties"
        Me.Text = "Filter List Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.tabDimensions.ResumeLayout(False)
        Me.pnlDimensions.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lblItemName As Label
    Private WithEvents tabGeneral As TabPage
    Private WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Private WithEvents pRangeDisplay As BExRangeDisplay
    Private WithEvents cbxDisplayCharText As CheckBox
    Private WithEvents lblPresentationStyle As Label
    Friend WithEvents ttpFilterProperty As ToolTip
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ltvSelectedDimensions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblChangeOrder As System.Windows.Forms.Label
    Friend WithEvents hlpFilter As HelpProvider
    Private WithEvents tbxItemName As TextBox
    Private WithEvents tabCtrlProperties As TabControl
    Private WithEvents tabDimensions As TabPage
    Private WithEvents btnCancel As Button
    Private WithEvents btnOkay As Button
    Private WithEvents btnMoveDimensionDown As Button
    Private WithEvents btnMoveDimensionUp As Button
    Friend WithEvents btnTechnicalNames As Button
    Friend WithEvents ltvAvailableDimensions As ListView
    Private WithEvents btnMoveDimensionLeft As Button
    Private WithEvents btnMoveDimensionRight As Button
    Friend WithEvents pnlDimensions As Panel
    Private WithEvents drdnPresentation As ComboBox
    Friend WithEvents lblDataProviderInfo As Label
    Friend WithEvents pnlGeneralDisplay As Panel
    Friend WithEvents cbxAutoFit As CheckBox
    Friend WithEvents btnMoveDimensionDownTotal As Button
    Friend WithEvents cbxHighlightDrilldown As CheckBox
    Friend WithEvents btnMoveDimensionUpTotal As Button
End Class
