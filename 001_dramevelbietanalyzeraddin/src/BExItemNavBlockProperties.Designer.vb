Partial Class BExItemNavBlockProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Private WithEvents pContextMenuDisplay As BExContextMenuDisplay
    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Private WithEvents pClippingDisplay As BExClippingYDisplay
    Private WithEvents cbxAutoFit As System.Windows.Forms.CheckBox
    Private WithEvents tabContextMenu As System.Windows.Forms.TabPage
    Private WithEvents tabClipping As System.Windows.Forms.TabPage
    Private WithEvents pRangeDisplay As BExRangeDisplay
    Private WithEvents cbxDimOnSlicer As System.Windows.Forms.CheckBox
    Private WithEvents cbxDimOnColumns As System.Windows.Forms.CheckBox
    Private WithEvents cbxDimOnRows As System.Windows.Forms.CheckBox
    Private WithEvents cbxAllowNavigation As System.Windows.Forms.CheckBox
    Private WithEvents cbxDisplayFilterTexts As System.Windows.Forms.CheckBox
    Private WithEvents gbxShowDimensions As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents nudNumDimsPerRow As System.Windows.Forms.NumericUpDown
    Private WithEvents lblNumOfDimsPerRow As System.Windows.Forms.Label
    Private WithEvents cbxDisplayStyle As System.Windows.Forms.CheckBox
    Private WithEvents tabDisplaySettings As System.Windows.Forms.TabPage
    Private WithEvents tabTargetDataProvider As System.Windows.Forms.TabPage
    Friend WithEvents ttpNavBlockProperty As System.Windows.Forms.ToolTip
    Private WithEvents cbxDisplayIcons As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents hlpNavPane As System.Windows.Forms.HelpProvider
    Friend WithEvents cbxDisplayFormats As System.Windows.Forms.CheckBox
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Friend WithEvents pTargetDataProviderDisplay As BExTargetDataProviderDisplay
    Friend WithEvents ltvSelectedDimensions As System.Windows.Forms.ListView
    Private WithEvents btnMoveDimensionDown As System.Windows.Forms.Button
    Private WithEvents btnMoveDimensionUp As System.Windows.Forms.Button
    Private WithEvents btnMoveDimensionLeft As System.Windows.Forms.Button
    Private WithEvents btnMoveDimensionRight As System.Windows.Forms.Button
    Friend WithEvents grpClippingDisplayStyle As System.Windows.Forms.GroupBox
    Friend WithEvents rdbClippingCustomStyle As System.Windows.Forms.RadioButton
    Friend WithEvents rdbClippingClassicStyle As System.Windows.Forms.RadioButton
    Friend WithEvents btnTechnicalNames As System.Windows.Forms.Button
    Friend WithEvents lblDimensionChangeOrder As System.Windows.Forms.Label
    Friend WithEvents ltvAvailableDimensions As System.Windows.Forms.ListView
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents pnlDimensions As System.Windows.Forms.Panel
    Friend WithEvents lblDataProviderInfo As System.Windows.Forms.Label
    Private WithEvents tabDimensions As System.Windows.Forms.TabPage
    Friend WithEvents pnlGeneralDisplay As System.Windows.Forms.Panel
    Friend WithEvents btnMoveDimensionDownTotal As System.Windows.Forms.Button
    Friend WithEvents cbxHighlightDrilldown As System.Windows.Forms.CheckBox
    Friend WithEvents btnMoveDimensionUpTotal As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemNavBlockProperties))
        Me.lblItemName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.tbxItemName = New System.Windows.Forms.TextBox()
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel()
        Me.cbxHighlightDrilldown = New System.Windows.Forms.CheckBox()
        Me.pRangeDisplay = New BExRangeDisplay()
        Me.pDataProviderDisplay = New BExDataProviderDisplay()
        Me.pClippingDisplay = New BExClippingYDisplay()
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayFormats = New System.Windows.Forms.CheckBox()
        Me.tabContextMenu = New System.Windows.Forms.TabPage()
        Me.tabDimensions = New System.Windows.Forms.TabPage()
        Me.pnlDimensions = New System.Windows.Forms.Panel()
        Me.btnMoveDimensionDownTotal = New System.Windows.Forms.Button()
        Me.ltvAvailableDimensions = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnMoveDimensionDown = New System.Windows.Forms.Button()
        Me.btnMoveDimensionUp = New System.Windows.Forms.Button()
        Me.btnMoveDimensionLeft = New System.Windows.Forms.Button()
        Me.btnMoveDimensionRight = New System.Windows.Forms.Button()
        Me.lblDimensionChangeOrder = New System.Windows.Forms.Label()
        Me.ltvSelectedDimensions = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnMoveDimensionUpTotal = New System.Windows.Forms.Button()
        Me.lblDataProviderInfo = New System.Windows.Forms.Label()
        Me.tabClipping = New System.Windows.Forms.TabPage()
        Me.grpClippingDisplayStyle = New System.Windows.Forms.GroupBox()
        Me.rdbClippingCustomStyle = New System.Windows.Forms.RadioButton()
        Me.rdbClippingClassicStyle = New System.Windows.Forms.RadioButton()
        Me.tabDisplaySettings = New System.Windows.Forms.TabPage()
        Me.nudNumDimsPerRow = New System.Windows.Forms.NumericUpDown()
        Me.lblNumOfDimsPerRow = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbxAllowNavigation = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayIcons = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayFilterTexts = New System.Windows.Forms.CheckBox()
        Me.gbxShowDimensions = New System.Windows.Forms.GroupBox()
        Me.cbxDimOnRows = New System.Windows.Forms.CheckBox()
        Me.cbxDimOnColumns = New System.Windows.Forms.CheckBox()
        Me.cbxDimOnSlicer = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayStyle = New System.Windows.Forms.CheckBox()
        Me.tabTargetDataProvider = New System.Windows.Forms.TabPage()
        Me.pTargetDataProviderDisplay = New BExTargetDataProviderDisplay()
        Me.ttpNavBlockProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnTechnicalNames = New System.Windows.Forms.Button()
        Me.hlpNavPane = New System.Windows.Forms.HelpProvider()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.tabDimensions.SuspendLayout()
        Me.pnlDimensions.SuspendLayout()
        Me.tabClipping.SuspendLayout()
        Me.grpClippingDisplayStyle.SuspendLayout()
        Me.tabDisplaySettings.SuspendLayout()
        CType(Me.nudNumDimsPerRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.gbxShowDimensions.SuspendLayout()
        Me.tabTargetDataProvider.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemName
        '
        Me.lblItemName.Location = New System.Drawing.Point(8, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 0
        Me.lblItemName.Text = "Item Name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(504, 296)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(416, 296)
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
        Me.tabCtrlProperties.Controls.Add(Me.tabContextMenu)
        Me.tabCtrlProperties.Controls.Add(Me.tabDimensions)
        Me.tabCtrlProperties.Controls.Add(Me.tabClipping)
        Me.tabCtrlProperties.Controls.Add(Me.tabDisplaySettings)
        Me.tabCtrlProperties.Controls.Add(Me.tabTargetDataProvider)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(576, 232)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(568, 206)
        Me.tabGeneral.TabIndex = 1
        Me.tabGeneral.Text = "General"
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxHighlightDrilldown)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxAutoFit)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayFormats)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(0, 104)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(500, 88)
        Me.pnlGeneralDisplay.TabIndex = 3
        '
        'cbxHighlightDrilldown
        '
        Me.cbxHighlightDrilldown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxHighlightDrilldown.Location = New System.Drawing.Point(8, 52)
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
        'pClippingDisplay
        '
        Me.pClippingDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pClippingDisplay.Name = "pClippingDisplay"
        Me.pClippingDisplay.Size = New System.Drawing.Size(220, 104)
        Me.pClippingDisplay.TabIndex = 1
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
        'cbxDisplayFormats
        '
        Me.cbxDisplayFormats.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayFormats.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplayFormats.Name = "cbxDisplayFormats"
        Me.cbxDisplayFormats.Size = New System.Drawing.Size(450, 24)
        Me.cbxDisplayFormats.TabIndex = 2
        Me.cbxDisplayFormats.Text = "Display Formats"
        '
        'tabContextMenu
        '
        Me.tabContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabContextMenu.Name = "tabContextMenu"
        Me.tabContextMenu.Size = New System.Drawing.Size(568, 206)
        Me.tabContextMenu.TabIndex = 0
        Me.tabContextMenu.Text = "Context Menu"
        '
        'tabDimensions
        '
        Me.tabDimensions.Controls.Add(Me.pnlDimensions)
        Me.tabDimensions.Controls.Add(Me.lblDataProviderInfo)
        Me.tabDimensions.Location = New System.Drawing.Point(4, 22)
        Me.tabDimensions.Name = "tabDimensions"
        Me.tabDimensions.Size = New System.Drawing.Size(568, 206)
        Me.tabDimensions.TabIndex = 3
        Me.tabDimensions.Text = "Display Dimensions"
        '
        'pnlDimensions
        '
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionDownTotal)
        Me.pnlDimensions.Controls.Add(Me.ltvAvailableDimensions)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionDown)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionUp)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionLeft)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionRight)
        Me.pnlDimensions.Controls.Add(Me.lblDimensionChangeOrder)
        Me.pnlDimensions.Controls.Add(Me.ltvSelectedDimensions)
        Me.pnlDimensions.Controls.Add(Me.btnMoveDimensionUpTotal)
        Me.pnlDimensions.Location = New System.Drawing.Point(0, 8)
        Me.pnlDimensions.Name = "pnlDimensions"
        Me.pnlDimensions.Size = New System.Drawing.Size(496, 192)
        Me.pnlDimensions.TabIndex = 23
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
        Me.ColumnHeader1.Width = 215
        '
        'btnMoveDimensionDown
        '
        Me.btnMoveDimensionDown.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionDown.Location = New System.Drawing.Point(284, 170)
        Me.btnMoveDimensionDown.Name = "btnMoveDimensionDown"
        Me.btnMoveDimensionDown.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionDown.TabIndex = 6
        '
        'btnMoveDimensionUp
        '
        Me.btnMoveDimensionUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionUp.Location = New System.Drawing.Point(448, 170)
        Me.btnMoveDimensionUp.Name = "btnMoveDimensionUp"
        Me.btnMoveDimensionUp.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionUp.TabIndex = 7
        Me.btnMoveDimensionUp.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'btnMoveDimensionLeft
        '
        Me.btnMoveDimensionLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionLeft.Location = New System.Drawing.Point(232, 90)
        Me.btnMoveDimensionLeft.Name = "btnMoveDimensionLeft"
        Me.btnMoveDimensionLeft.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveDimensionLeft.TabIndex = 3
        '
        'btnMoveDimensionRight
        '
        Me.btnMoveDimensionRight.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionRight.Location = New System.Drawing.Point(232, 60)
        Me.btnMoveDimensionRight.Name = "btnMoveDimensionRight"
        Me.btnMoveDimensionRight.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveDimensionRight.TabIndex = 2
        '
        'lblDimensionChangeOrder
        '
        Me.lblDimensionChangeOrder.Location = New System.Drawing.Point(288, 170)
        Me.lblDimensionChangeOrder.Name = "lblDimensionChangeOrder"
        Me.lblDimensionChangeOrder.Size = New System.Drawing.Size(176, 20)
        Me.lblDimensionChangeOrder.TabIndex = 0
        Me.lblDimensionChangeOrder.Text = "Reihenfolge ändern"
        Me.lblDimensionChangeOrder.TextAlign = System.Drawing.ContentAlignment.TopCenter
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
        Me.ColumnHeader2.Width = 216
        '
        'btnMoveDimensionUpTotal
        '
        Me.btnMoveDimensionUpTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDimensionUpTotal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDimensionUpTotal.Location = New System.Drawing.Point(468, 170)
        Me.btnMoveDimensionUpTotal.Name = "btnMoveDimensionUpTotal"
        Me.btnMoveDimensionUpTotal.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDimensionUpTotal.TabIndex = 8
        '
        'lblDataProviderInfo
        '
        Me.lblDataProviderInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblDataProviderInfo.Name = "lblDataProviderInfo"
        Me.lblDataProviderInfo.Size = New System.Drawing.Size(480, 184)
        Me.lblDataProviderInfo.TabIndex = 23
        Me.lblDataProviderInfo.Visible = False
        '
        'tabClipping
        '
        Me.tabClipping.Controls.Add(Me.grpClippingDisplayStyle)
        Me.tabClipping.Controls.Add(Me.pClippingDisplay)
        Me.tabClipping.Location = New System.Drawing.Point(4, 22)
        Me.tabClipping.Name = "tabClipping"
        Me.tabClipping.Size = New System.Drawing.Size(568, 206)
        Me.tabClipping.TabIndex = 2
        Me.tabClipping.Text = "Clipping"
        '
        'grpClippingDisplayStyle
        '
        Me.grpClippingDisplayStyle.Controls.Add(Me.rdbClippingCustomStyle)
        Me.grpClippingDisplayStyle.Controls.Add(Me.rdbClippingClassicStyle)
        Me.grpClippingDisplayStyle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpClippingDisplayStyle.Location = New System.Drawing.Point(232, 8)
        Me.grpClippingDisplayStyle.Name = "grpClippingDisplayStyle"
        Me.grpClippingDisplayStyle.Size = New System.Drawing.Size(220, 96)
        Me.grpClippingDisplayStyle.TabIndex = 2
        Me.grpClippingDisplayStyle.TabStop = False
        Me.grpClippingDisplayStyle.Text = "Display style"
        Me.grpClippingDisplayStyle.Visible = False
        '
        'rdbClippingCustomStyle
        '
        Me.rdbClippingCustomStyle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbClippingCustomStyle.Location = New System.Drawing.Point(8, 40)
        Me.rdbClippingCustomStyle.Name = "rdbClippingCustomStyle"
        Me.rdbClippingCustomStyle.Size = New System.Drawing.Size(150, 24)
        Me.rdbClippingCustomStyle.TabIndex = 2
        Me.rdbClippingCustomStyle.Text = "Custom Style"
        '
        'rdbClippingClassicStyle
        '
        Me.rdbClippingClassicStyle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdbClippingClassicStyle.Location = New System.Drawing.Point(8, 16)
        Me.rdbClippingClassicStyle.Name = "rdbClippingClassicStyle"
        Me.rdbClippingClassicStyle.Size = New System.Drawing.Size(150, 24)
        Me.rdbClippingClassicStyle.TabIndex = 1
        Me.rdbClippingClassicStyle.Text = "Classic Style"
        '
        'tabDisplaySettings
        '
        Me.tabDisplaySettings.Controls.Add(Me.nudNumDimsPerRow)
        Me.tabDisplaySettings.Controls.Add(Me.lblNumOfDimsPerRow)
        Me.tabDisplaySettings.Controls.Add(Me.GroupBox1)
        Me.tabDisplaySettings.Controls.Add(Me.gbxShowDimensions)
        Me.tabDisplaySettings.Controls.Add(Me.cbxDisplayStyle)
        Me.tabDisplaySettings.Location = New System.Drawing.Point(4, 22)
        Me.tabDisplaySettings.Name = "tabDisplaySettings"
        Me.tabDisplaySettings.Size = New System.Drawing.Size(568, 206)
        Me.tabDisplaySettings.TabIndex = 4
        Me.tabDisplaySettings.Text = "Display settings"
        '
        'nudNumDimsPerRow
        '
        Me.nudNumDimsPerRow.Enabled = False
        Me.nudNumDimsPerRow.Location = New System.Drawing.Point(240, 144)
        Me.nudNumDimsPerRow.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNumDimsPerRow.Name = "nudNumDimsPerRow"
        Me.nudNumDimsPerRow.Size = New System.Drawing.Size(40, 20)
        Me.nudNumDimsPerRow.TabIndex = 4
        Me.nudNumDimsPerRow.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblNumOfDimsPerRow
        '
        Me.lblNumOfDimsPerRow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumOfDimsPerRow.Location = New System.Drawing.Point(8, 147)
        Me.lblNumOfDimsPerRow.Name = "lblNumOfDimsPerRow"
        Me.lblNumOfDimsPerRow.Size = New System.Drawing.Size(220, 16)
        Me.lblNumOfDimsPerRow.TabIndex = 0
        Me.lblNumOfDimsPerRow.Text = "Number of dimensions per row"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbxAllowNavigation)
        Me.GroupBox1.Controls.Add(Me.cbxDisplayIcons)
        Me.GroupBox1.Controls.Add(Me.cbxDisplayFilterTexts)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(270, 96)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'cbxAllowNavigation
        '
        Me.cbxAllowNavigation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAllowNavigation.Location = New System.Drawing.Point(8, 40)
        Me.cbxAllowNavigation.Name = "cbxAllowNavigation"
        Me.cbxAllowNavigation.Size = New System.Drawing.Size(250, 24)
        Me.cbxAllowNavigation.TabIndex = 2
        Me.cbxAllowNavigation.Text = "Allow navigation"
        '
        'cbxDisplayIcons
        '
        Me.cbxDisplayIcons.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayIcons.Location = New System.Drawing.Point(8, 64)
        Me.cbxDisplayIcons.Name = "cbxDisplayIcons"
        Me.cbxDisplayIcons.Size = New System.Drawing.Size(250, 24)
        Me.cbxDisplayIcons.TabIndex = 3
        Me.cbxDisplayIcons.Text = "Display icons"
        '
        'cbxDisplayFilterTexts
        '
        Me.cbxDisplayFilterTexts.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayFilterTexts.Location = New System.Drawing.Point(8, 16)
        Me.cbxDisplayFilterTexts.Name = "cbxDisplayFilterTexts"
        Me.cbxDisplayFilterTexts.Size = New System.Drawing.Size(250, 24)
        Me.cbxDisplayFilterTexts.TabIndex = 1
        Me.cbxDisplayFilterTexts.Text = "Display filter texts"
        '
        'gbxShowDimensions
        '
        Me.gbxShowDimensions.Controls.Add(Me.cbxDimOnRows)
        Me.gbxShowDimensions.Controls.Add(Me.cbxDimOnColumns)
        Me.gbxShowDimensions.Controls.Add(Me.cbxDimOnSlicer)
        Me.gbxShowDimensions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxShowDimensions.Location = New System.Drawing.Point(288, 8)
        Me.gbxShowDimensions.Name = "gbxShowDimensions"
        Me.gbxShowDimensions.Size = New System.Drawing.Size(270, 96)
        Me.gbxShowDimensions.TabIndex = 2
        Me.gbxShowDimensions.TabStop = False
        '
        'cbxDimOnRows
        '
        Me.cbxDimOnRows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDimOnRows.Location = New System.Drawing.Point(8, 16)
        Me.cbxDimOnRows.Name = "cbxDimOnRows"
        Me.cbxDimOnRows.Size = New System.Drawing.Size(250, 24)
        Me.cbxDimOnRows.TabIndex = 1
        Me.cbxDimOnRows.Text = "Show dimensions on row"
        '
        'cbxDimOnColumns
        '
        Me.cbxDimOnColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDimOnColumns.Location = New System.Drawing.Point(8, 40)
        Me.cbxDimOnColumns.Name = "cbxDimOnColumns"
        Me.cbxDimOnColumns.Size = New System.Drawing.Size(250, 24)
        Me.cbxDimOnColumns.TabIndex = 2
        Me.cbxDimOnColumns.Text = "Show dimensions on column"
        '
        'cbxDimOnSlicer
        '
        Me.cbxDimOnSlicer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDimOnSlicer.Location = New System.Drawing.Point(8, 64)
        Me.cbxDimOnSlicer.Name = "cbxDimOnSlicer"
        Me.cbxDimOnSlicer.Size = New System.Drawing.Size(250, 24)
        Me.cbxDimOnSlicer.TabIndex = 3
        Me.cbxDimOnSlicer.Text = "Show dimensions on slicer"
        '
        'cbxDisplayStyle
        '
        Me.cbxDisplayStyle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayStyle.Location = New System.Drawing.Point(8, 112)
        Me.cbxDisplayStyle.Name = "cbxDisplayStyle"
        Me.cbxDisplayStyle.Size = New System.Drawing.Size(280, 24)
        Me.cbxDisplayStyle.TabIndex = 3
        Me.cbxDisplayStyle.Text = "Display Horizontal"
        '
        'tabTargetDataProvider
        '
        Me.tabTargetDataProvider.Controls.Add(Me.pTargetDataProviderDisplay)
        Me.tabTargetDataProvider.Location = New System.Drawing.Point(4, 22)
        Me.tabTargetDataProvider.Name = "tabTargetDataProvider"
        Me.tabTargetDataProvider.Size = New System.Drawing.Size(568, 206)
        Me.tabTargetDataProvider.TabIndex = 5
        Me.tabTargetDataProvider.Text = "Target dataprovider"
        '
        'pTargetDataProviderDisplay
        '
        Me.pTargetDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pTargetDataProviderDisplay.Name = "pTargetDataProviderDisplay"
        Me.pTargetDataProviderDisplay.Size = New System.Drawing.Size(500, 180)
        Me.pTargetDataProviderDisplay.TabIndex = 1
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
        'BExItemNavBlockProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(594, 327)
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
        Me.Name = "BExItemNavBlockProperties"
        Me.Text = "Navigation Block Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.tabDimensions.ResumeLayout(False)
        Me.pnlDimensions.ResumeLayout(False)
        Me.tabClipping.ResumeLayout(False)
        Me.grpClippingDisplayStyle.ResumeLayout(False)
        Me.tabDisplaySettings.ResumeLayout(False)
        CType(Me.nudNumDimsPerRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.gbxShowDimensions.ResumeLayout(False)
        Me.tabTargetDataProvider.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
