Partial Public Class BExWBProperties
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExWBProperties))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.gbxGeneral = New System.Windows.Forms.GroupBox
        Me.cbxOptLrgWB = New System.Windows.Forms.CheckBox
        Me.cbxUseOptimizeStorage = New System.Windows.Forms.CheckBox
        Me.cbxSupportSingleDPRefresh = New System.Windows.Forms.CheckBox
        Me.tbxWorkbookDescription = New System.Windows.Forms.TextBox
        Me.lblWorkbookDescription = New System.Windows.Forms.Label
        Me.tbxNotUnique = New System.Windows.Forms.TextBox
        Me.tbxNotExists = New System.Windows.Forms.TextBox
        Me.lblNotUnique = New System.Windows.Forms.Label
        Me.lblNotExists = New System.Windows.Forms.Label
        Me.tbxBytesSerScript = New System.Windows.Forms.TextBox
        Me.cbxUseCompression = New System.Windows.Forms.CheckBox
        Me.drdnTransferMode = New System.Windows.Forms.ComboBox
        Me.cbxAllowDragAndDrop = New System.Windows.Forms.CheckBox
        Me.gbxPassword = New System.Windows.Forms.GroupBox
        Me.lblConfirmPassword = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.tbxConfirmPassword = New System.Windows.Forms.TextBox
        Me.tbxPassword = New System.Windows.Forms.TextBox
        Me.cbxRefreshWorkbookOnOpen = New System.Windows.Forms.CheckBox
        Me.cbxProtectWorkbook = New System.Windows.Forms.CheckBox
        Me.lblWorkbookID = New System.Windows.Forms.Label
        Me.tbxWorkbookID = New System.Windows.Forms.TextBox
        Me.btnRemoveMacros = New System.Windows.Forms.Button
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.tabDataProvider = New System.Windows.Forms.TabPage
        Me.btnMoveUpTotal = New System.Windows.Forms.Button
        Me.btnMoveDownTotal = New System.Windows.Forms.Button
        Me.btnMoveUp = New System.Windows.Forms.Button
        Me.btnMoveDown = New System.Windows.Forms.Button
        Me.btnDataProviderCreate = New System.Windows.Forms.Button
        Me.btnDataProviderDelete = New System.Windows.Forms.Button
        Me.btnDataProviderProperties = New System.Windows.Forms.Button
        Me.lbxDataProvider = New System.Windows.Forms.ListBox
        Me.ctmWorkbookSettings = New System.Windows.Forms.ContextMenu
        Me.tabVariables = New System.Windows.Forms.TabPage
        Me.cbxMeltVariables = New System.Windows.Forms.CheckBox
        Me.cbxProcessVariableOnRefresh = New System.Windows.Forms.CheckBox
        Me.gbxParentVariant = New System.Windows.Forms.GroupBox
        Me.rbVariantAuto = New System.Windows.Forms.RadioButton
        Me.rbVariantWorkbookID = New System.Windows.Forms.RadioButton
        Me.rbVariantDataprovider = New System.Windows.Forms.RadioButton
        Me.drdnVariantDataprovider = New System.Windows.Forms.ComboBox
        Me.tabThemes = New System.Windows.Forms.TabPage
        Me.btnStyleColours = New System.Windows.Forms.Button
        Me.lblStyles = New System.Windows.Forms.Label
        Me.lbxStyles = New System.Windows.Forms.ListBox
        Me.rbThemeInactive = New System.Windows.Forms.RadioButton
        Me.rbThemeAddNewStyles = New System.Windows.Forms.RadioButton
        Me.rbThemeUpdateAlways = New System.Windows.Forms.RadioButton
        Me.btnThemeSave = New System.Windows.Forms.Button
        Me.btnThemeApply = New System.Windows.Forms.Button
        Me.btnThemeDelete = New System.Windows.Forms.Button
        Me.btnThemeNew = New System.Windows.Forms.Button
        Me.lbxTheme = New System.Windows.Forms.ListBox
        Me.lblTheme = New System.Windows.Forms.Label
        Me.tabItems = New System.Windows.Forms.TabPage
        Me.btnItemDelete = New System.Windows.Forms.Button
        Me.btnItemProperties = New System.Windows.Forms.Button
        Me.lbxItems = New System.Windows.Forms.ListBox
        Me.tabExits = New System.Windows.Forms.TabPage
        Me.gbxExits = New System.Windows.Forms.GroupBox
        Me.rbRefreshExit = New System.Windows.Forms.RadioButton
        Me.rbNoExit = New System.Windows.Forms.RadioButton
        Me.tbxRefreshMacro = New System.Windows.Forms.TextBox
        Me.ttpWorkbookProperties = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpWorkbook = New System.Windows.Forms.HelpProvider
        Me.gbxGeneral.SuspendLayout()
        Me.gbxPassword.SuspendLayout()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.tabDataProvider.SuspendLayout()
        Me.tabVariables.SuspendLayout()
        Me.gbxParentVariant.SuspendLayout()
        Me.tabThemes.SuspendLayout()
        Me.tabItems.SuspendLayout()
        Me.tabExits.SuspendLayout()
        Me.gbxExits.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(247, 463)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 22)
        Me.btnOk.TabIndex = 9
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(335, 463)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        '
        'gbxGeneral
        '
        Me.gbxGeneral.Controls.Add(Me.cbxOptLrgWB)
        Me.gbxGeneral.Controls.Add(Me.cbxUseOptimizeStorage)
        Me.gbxGeneral.Controls.Add(Me.cbxSupportSingleDPRefresh)
        Me.gbxGeneral.Controls.Add(Me.tbxWorkbookDescription)
        Me.gbxGeneral.Controls.Add(Me.lblWorkbookDescription)
        Me.gbxGeneral.Controls.Add(Me.tbxNotUnique)
        Me.gbxGeneral.Controls.Add(Me.tbxNotExists)
        Me.gbxGeneral.Controls.Add(Me.lblNotUnique)
        Me.gbxGeneral.Controls.Add(Me.lblNotExists)
        Me.gbxGeneral.Controls.Add(Me.tbxBytesSerScript)
        Me.gbxGeneral.Controls.Add(Me.cbxUseCompression)
        Me.gbxGeneral.Controls.Add(Me.drdnTransferMode)
        Me.gbxGeneral.Controls.Add(Me.cbxAllowDragAndDrop)
        Me.gbxGeneral.Controls.Add(Me.gbxPassword)
        Me.gbxGeneral.Controls.Add(Me.cbxRefreshWorkbookOnOpen)
        Me.gbxGeneral.Controls.Add(Me.cbxProtectWorkbook)
        Me.gbxGeneral.Location = New System.Drawing.Point(8, 8)
        Me.gbxGeneral.Name = "gbxGeneral"
        Me.gbxGeneral.Size = New System.Drawing.Size(496, 367)
        Me.gbxGeneral.TabIndex = 7
        Me.gbxGeneral.TabStop = False
        '
        'cbxOptLrgWB
        '
        Me.cbxOptLrgWB.AutoSize = True
        Me.cbxOptLrgWB.Location = New System.Drawing.Point(214, 14)
        Me.cbxOptLrgWB.Name = "cbxOptLrgWB"
        Me.cbxOptLrgWB.Size = New System.Drawing.Size(164, 17)
        Me.cbxOptLrgWB.TabIndex = 13
        Me.cbxOptLrgWB.Text = "Optimize for Large Workbook"
        Me.cbxOptLrgWB.UseVisualStyleBackColor = True
        '
        'cbxUseOptimizeStorage
        '
        Me.cbxUseOptimizeStorage.AutoSize = True
        Me.cbxUseOptimizeStorage.Location = New System.Drawing.Point(8, 342)
        Me.cbxUseOptimizeStorage.Name = "cbxUseOptimizeStorage"
        Me.cbxUseOptimizeStorage.Size = New System.Drawing.Size(128, 17)
        Me.cbxUseOptimizeStorage.TabIndex = 12
        Me.cbxUseOptimizeStorage.Text = "Use Optimize Storage"
        Me.cbxUseOptimizeStorage.UseVisualStyleBackColor = True
        '
        'cbxSupportSingleDPRefresh
        '
        Me.cbxSupportSingleDPRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxSupportSingleDPRefresh.Location = New System.Drawing.Point(8, 312)
        Me.cbxSupportSingleDPRefresh.Name = "cbxSupportSingleDPRefresh"
        Me.cbxSupportSingleDPRefresh.Size = New System.Drawing.Size(404, 24)
        Me.cbxSupportSingleDPRefresh.TabIndex = 11
        Me.cbxSupportSingleDPRefresh.Text = "Support Single Data Provider Refresh"
        '
        'tbxWorkbookDescription
        '
        Me.tbxWorkbookDescription.Location = New System.Drawing.Point(176, 288)
        Me.tbxWorkbookDescription.MaxLength = 60
        Me.tbxWorkbookDescription.Name = "tbxWorkbookDescription"
        Me.tbxWorkbookDescription.Size = New System.Drawing.Size(300, 20)
        Me.tbxWorkbookDescription.TabIndex = 10
        '
        'lblWorkbookDescription
        '
        Me.lblWorkbookDescription.Location = New System.Drawing.Point(8, 290)
        Me.lblWorkbookDescription.Name = "lblWorkbookDescription"
        Me.lblWorkbookDescription.Size = New System.Drawing.Size(150, 16)
        Me.lblWorkbookDescription.TabIndex = 0
        Me.lblWorkbookDescription.Text = "Workbook description"
        '
        'tbxNotUnique
        '
        Me.tbxNotUnique.Location = New System.Drawing.Point(212, 88)
        Me.tbxNotUnique.MaxLength = 10
        Me.tbxNotUnique.Name = "tbxNotUnique"
        Me.tbxNotUnique.Size = New System.Drawing.Size(100, 20)
        Me.tbxNotUnique.TabIndex = 4
        Me.tbxNotUnique.Text = "#NU"
        '
        'tbxNotExists
        '
        Me.tbxNotExists.Location = New System.Drawing.Point(212, 64)
        Me.tbxNotExists.MaxLength = 10
        Me.tbxNotExists.Name = "tbxNotExists"
        Me.tbxNotExists.Size = New System.Drawing.Size(100, 20)
        Me.tbxNotExists.TabIndex = 3
        Me.tbxNotExists.Text = "#NV"
        '
        'lblNotUnique
        '
        Me.lblNotUnique.Location = New System.Drawing.Point(8, 90)
        Me.lblNotUnique.Name = "lblNotUnique"
        Me.lblNotUnique.Size = New System.Drawing.Size(200, 16)
        Me.lblNotUnique.TabIndex = 0
        Me.lblNotUnique.Text = "No Unit Indicator"
        '
        'lblNotExists
        '
        Me.lblNotExists.Location = New System.Drawing.Point(8, 66)
        Me.lblNotExists.Name = "lblNotExists"
        Me.lblNotExists.Size = New System.Drawing.Size(200, 16)
        Me.lblNotExists.TabIndex = 0
        Me.lblNotExists.Text = "No Value Indicator"
        '
        'tbxBytesSerScript
        '
        Me.tbxBytesSerScript.Location = New System.Drawing.Point(368, 120)
        Me.tbxBytesSerScript.Name = "tbxBytesSerScript"
        Me.tbxBytesSerScript.Size = New System.Drawing.Size(110, 20)
        Me.tbxBytesSerScript.TabIndex = 6
        Me.tbxBytesSerScript.Visible = False
        '
        'cbxUseCompression
        '
        Me.cbxUseCompression.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxUseCompression.Location = New System.Drawing.Point(8, 120)
        Me.cbxUseCompression.Name = "cbxUseCompression"
        Me.cbxUseCompression.Size = New System.Drawing.Size(350, 24)
        Me.cbxUseCompression.TabIndex = 5
        Me.cbxUseCompression.Text = "Use Compression when Storing the workbook"
        '
        'drdnTransferMode
        '
        Me.drdnTransferMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnTransferMode.Location = New System.Drawing.Point(8, 144)
        Me.drdnTransferMode.Name = "drdnTransferMode"
        Me.drdnTransferMode.Size = New System.Drawing.Size(420, 21)
        Me.drdnTransferMode.TabIndex = 7
        '
        'cbxAllowDragAndDrop
        '
        Me.cbxAllowDragAndDrop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAllowDragAndDrop.Location = New System.Drawing.Point(8, 32)
        Me.cbxAllowDragAndDrop.Name = "cbxAllowDragAndDrop"
        Me.cbxAllowDragAndDrop.Size = New System.Drawing.Size(400, 24)
        Me.cbxAllowDragAndDrop.TabIndex = 2
        Me.cbxAllowDragAndDrop.Text = "Allow drag and drop"
        '
        'gbxPassword
        '
        Me.gbxPassword.Controls.Add(Me.lblConfirmPassword)
        Me.gbxPassword.Controls.Add(Me.lblPassword)
        Me.gbxPassword.Controls.Add(Me.tbxConfirmPassword)
        Me.gbxPassword.Controls.Add(Me.tbxPassword)
        Me.gbxPassword.Location = New System.Drawing.Point(8, 204)
        Me.gbxPassword.Name = "gbxPassword"
        Me.gbxPassword.Size = New System.Drawing.Size(472, 72)
        Me.gbxPassword.TabIndex = 9
        Me.gbxPassword.TabStop = False
        '
        'lblConfirmPassword
        '
        Me.lblConfirmPassword.Location = New System.Drawing.Point(8, 42)
        Me.lblConfirmPassword.Name = "lblConfirmPassword"
        Me.lblConfirmPassword.Size = New System.Drawing.Size(150, 16)
        Me.lblConfirmPassword.TabIndex = 0
        Me.lblConfirmPassword.Text = "Confirm password"
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(8, 18)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(150, 16)
        Me.lblPassword.TabIndex = 0
        Me.lblPassword.Text = "Password"
        '
        'tbxConfirmPassword
        '
        Me.tbxConfirmPassword.Location = New System.Drawing.Point(168, 40)
        Me.tbxConfirmPassword.Name = "tbxConfirmPassword"
        Me.tbxConfirmPassword.PasswordChar = "*"c
        Me.tbxConfirmPassword.Size = New System.Drawing.Size(264, 20)
        Me.tbxConfirmPassword.TabIndex = 2
        '
        'tbxPassword
        '
        Me.tbxPassword.Location = New System.Drawing.Point(168, 16)
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.PasswordChar = "*"c
        Me.tbxPassword.Size = New System.Drawing.Size(264, 20)
        Me.tbxPassword.TabIndex = 1
        '
        'cbxRefreshWorkbookOnOpen
        '
        Me.cbxRefreshWorkbookOnOpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxRefreshWorkbookOnOpen.Location = New System.Drawing.Point(8, 8)
        Me.cbxRefreshWorkbookOnOpen.Name = "cbxRefreshWorkbookOnOpen"
        Me.cbxRefreshWorkbookOnOpen.Size = New System.Drawing.Size(184, 24)
        Me.cbxRefreshWorkbookOnOpen.TabIndex = 1
        Me.cbxRefreshWorkbookOnOpen.Text = "Refresh workbook on open"
        '
        'cbxProtectWorkbook
        '
        Me.cbxProtectWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxProtectWorkbook.Location = New System.Drawing.Point(8, 180)
        Me.cbxProtectWorkbook.Name = "cbxProtectWorkbook"
        Me.cbxProtectWorkbook.Size = New System.Drawing.Size(400, 24)
        Me.cbxProtectWorkbook.TabIndex = 8
        Me.cbxProtectWorkbook.Text = "Protect workbook (with password)"
        '
        'lblWorkbookID
        '
        Me.lblWorkbookID.Location = New System.Drawing.Point(8, 8)
        Me.lblWorkbookID.Name = "lblWorkbookID"
        Me.lblWorkbookID.Size = New System.Drawing.Size(150, 16)
        Me.lblWorkbookID.TabIndex = 0
        Me.lblWorkbookID.Text = "Workbook Id"
        '
        'tbxWorkbookID
        '
        Me.tbxWorkbookID.Location = New System.Drawing.Point(165, 8)
        Me.tbxWorkbookID.Name = "tbxWorkbookID"
        Me.tbxWorkbookID.ReadOnly = True
        Me.tbxWorkbookID.Size = New System.Drawing.Size(250, 20)
        Me.tbxWorkbookID.TabIndex = 999
        '
        'btnRemoveMacros
        '
        Me.btnRemoveMacros.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemoveMacros.Location = New System.Drawing.Point(423, 463)
        Me.btnRemoveMacros.Name = "btnRemoveMacros"
        Me.btnRemoveMacros.Size = New System.Drawing.Size(104, 22)
        Me.btnRemoveMacros.TabIndex = 11
        Me.btnRemoveMacros.Text = "No macro access"
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Controls.Add(Me.tabDataProvider)
        Me.tabCtrlProperties.Controls.Add(Me.tabVariables)
        Me.tabCtrlProperties.Controls.Add(Me.tabThemes)
        Me.tabCtrlProperties.Controls.Add(Me.tabItems)
        Me.tabCtrlProperties.Controls.Add(Me.tabExits)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(6, 40)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(522, 417)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.gbxGeneral)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(514, 391)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'tabDataProvider
        '
        Me.tabDataProvider.Controls.Add(Me.btnMoveUpTotal)
        Me.tabDataProvider.Controls.Add(Me.btnMoveDownTotal)
        Me.tabDataProvider.Controls.Add(Me.btnMoveUp)
        Me.tabDataProvider.Controls.Add(Me.btnMoveDown)
        Me.tabDataProvider.Controls.Add(Me.btnDataProviderCreate)
        Me.tabDataProvider.Controls.Add(Me.btnDataProviderDelete)
        Me.tabDataProvider.Controls.Add(Me.btnDataProviderProperties)
        Me.tabDataProvider.Controls.Add(Me.lbxDataProvider)
        Me.tabDataProvider.Location = New System.Drawing.Point(4, 22)
        Me.tabDataProvider.Name = "tabDataProvider"
        Me.tabDataProvider.Size = New System.Drawing.Size(514, 391)
        Me.tabDataProvider.TabIndex = 3
        Me.tabDataProvider.Text = "Data Provider"
        '
        'btnMoveUpTotal
        '
        Me.btnMoveUpTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveUpTotal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveUpTotal.Location = New System.Drawing.Point(9, 200)
        Me.btnMoveUpTotal.Name = "btnMoveUpTotal"
        Me.btnMoveUpTotal.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveUpTotal.TabIndex = 2
        Me.btnMoveUpTotal.UseVisualStyleBackColor = True
        Me.btnMoveUpTotal.Visible = False
        '
        'btnMoveDownTotal
        '
        Me.btnMoveDownTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDownTotal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDownTotal.Location = New System.Drawing.Point(70, 200)
        Me.btnMoveDownTotal.Name = "btnMoveDownTotal"
        Me.btnMoveDownTotal.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDownTotal.TabIndex = 5
        Me.btnMoveDownTotal.UseVisualStyleBackColor = True
        Me.btnMoveDownTotal.Visible = False
        '
        'btnMoveUp
        '
        Me.btnMoveUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveUp.Location = New System.Drawing.Point(27, 200)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveUp.TabIndex = 3
        Me.btnMoveUp.Text = " "
        Me.btnMoveUp.UseVisualStyleBackColor = True
        Me.btnMoveUp.Visible = False
        '
        'btnMoveDown
        '
        Me.btnMoveDown.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveDown.Location = New System.Drawing.Point(52, 200)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(15, 15)
        Me.btnMoveDown.TabIndex = 4
        Me.btnMoveDown.UseVisualStyleBackColor = True
        Me.btnMoveDown.Visible = False
        '
        'btnDataProviderCreate
        '
        Me.btnDataProviderCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDataProviderCreate.Image = CType(resources.GetObject("btnDataProviderCreate.Image"), System.Drawing.Image)
        Me.btnDataProviderCreate.Location = New System.Drawing.Point(352, 200)
        Me.btnDataProviderCreate.Name = "btnDataProviderCreate"
        Me.btnDataProviderCreate.Size = New System.Drawing.Size(22, 22)
        Me.btnDataProviderCreate.TabIndex = 6
        '
        'btnDataProviderDelete
        '
        Me.btnDataProviderDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDataProviderDelete.Image = CType(resources.GetObject("btnDataProviderDelete.Image"), System.Drawing.Image)
        Me.btnDataProviderDelete.Location = New System.Drawing.Point(378, 200)
        Me.btnDataProviderDelete.Name = "btnDataProviderDelete"
        Me.btnDataProviderDelete.Size = New System.Drawing.Size(22, 22)
        Me.btnDataProviderDelete.TabIndex = 7
        '
        'btnDataProviderProperties
        '
        Me.btnDataProviderProperties.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDataProviderProperties.Location = New System.Drawing.Point(404, 200)
        Me.btnDataProviderProperties.Name = "btnDataProviderProperties"
        Me.btnDataProviderProperties.Size = New System.Drawing.Size(100, 22)
        Me.btnDataProviderProperties.TabIndex = 8
        Me.btnDataProviderProperties.Text = "Properties"
        '
        'lbxDataProvider
        '
        Me.lbxDataProvider.AllowDrop = True
        Me.lbxDataProvider.ContextMenu = Me.ctmWorkbookSettings
        Me.lbxDataProvider.Location = New System.Drawing.Point(8, 8)
        Me.lbxDataProvider.Name = "lbxDataProvider"
        Me.lbxDataProvider.Size = New System.Drawing.Size(496, 186)
        Me.lbxDataProvider.TabIndex = 1
        '
        'tabVariables
        '
        Me.tabVariables.Controls.Add(Me.cbxMeltVariables)
        Me.tabVariables.Controls.Add(Me.cbxProcessVariableOnRefresh)
        Me.tabVariables.Controls.Add(Me.gbxParentVariant)
        Me.tabVariables.Location = New System.Drawing.Point(4, 22)
        Me.tabVariables.Name = "tabVariables"
        Me.tabVariables.Size = New System.Drawing.Size(514, 391)
        Me.tabVariables.TabIndex = 5
        Me.tabVariables.Text = "Variables"
        '
        'cbxMeltVariables
        '
        Me.cbxMeltVariables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxMeltVariables.Location = New System.Drawing.Point(8, 32)
        Me.cbxMeltVariables.Name = "cbxMeltVariables"
        Me.cbxMeltVariables.Size = New System.Drawing.Size(400, 24)
        Me.cbxMeltVariables.TabIndex = 2
        Me.cbxMeltVariables.Text = "Display same variable only once"
        '
        'cbxProcessVariableOnRefresh
        '
        Me.cbxProcessVariableOnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxProcessVariableOnRefresh.Location = New System.Drawing.Point(8, 8)
        Me.cbxProcessVariableOnRefresh.Name = "cbxProcessVariableOnRefresh"
        Me.cbxProcessVariableOnRefresh.Size = New System.Drawing.Size(400, 24)
        Me.cbxProcessVariableOnRefresh.TabIndex = 1
        Me.cbxProcessVariableOnRefresh.Text = "Show variable screen before refresh"
        '
        'gbxParentVariant
        '
        Me.gbxParentVariant.Controls.Add(Me.rbVariantAuto)
        Me.gbxParentVariant.Controls.Add(Me.rbVariantWorkbookID)
        Me.gbxParentVariant.Controls.Add(Me.rbVariantDataprovider)
        Me.gbxParentVariant.Controls.Add(Me.drdnVariantDataprovider)
        Me.gbxParentVariant.Location = New System.Drawing.Point(8, 64)
        Me.gbxParentVariant.Name = "gbxParentVariant"
        Me.gbxParentVariant.Size = New System.Drawing.Size(496, 104)
        Me.gbxParentVariant.TabIndex = 3
        Me.gbxParentVariant.TabStop = False
        Me.gbxParentVariant.Text = "Parent for variable variant"
        '
        'rbVariantAuto
        '
        Me.rbVariantAuto.Location = New System.Drawing.Point(8, 16)
        Me.rbVariantAuto.Name = "rbVariantAuto"
        Me.rbVariantAuto.Size = New System.Drawing.Size(200, 24)
        Me.rbVariantAuto.TabIndex = 1
        Me.rbVariantAuto.Text = "Automatic"
        '
        'rbVariantWorkbookID
        '
        Me.rbVariantWorkbookID.Location = New System.Drawing.Point(8, 40)
        Me.rbVariantWorkbookID.Name = "rbVariantWorkbookID"
        Me.rbVariantWorkbookID.Size = New System.Drawing.Size(200, 24)
        Me.rbVariantWorkbookID.TabIndex = 2
        Me.rbVariantWorkbookID.Text = "Workbook Id"
        '
        'rbVariantDataprovider
        '
        Me.rbVariantDataprovider.Location = New System.Drawing.Point(8, 64)
        Me.rbVariantDataprovider.Name = "rbVariantDataprovider"
        Me.rbVariantDataprovider.Size = New System.Drawing.Size(200, 24)
        Me.rbVariantDataprovider.TabIndex = 3
        Me.rbVariantDataprovider.Text = "Use Dataprovider"
        '
        'drdnVariantDataprovider
        '
        Me.drdnVariantDataprovider.Location = New System.Drawing.Point(216, 64)
        Me.drdnVariantDataprovider.Name = "drdnVariantDataprovider"
        Me.drdnVariantDataprovider.Size = New System.Drawing.Size(250, 21)
        Me.drdnVariantDataprovider.TabIndex = 4
        '
        'tabThemes
        '
        Me.tabThemes.Controls.Add(Me.btnStyleColours)
        Me.tabThemes.Controls.Add(Me.lblStyles)
        Me.tabThemes.Controls.Add(Me.lbxStyles)
        Me.tabThemes.Controls.Add(Me.rbThemeInactive)
        Me.tabThemes.Controls.Add(Me.rbThemeAddNewStyles)
        Me.tabThemes.Controls.Add(Me.rbThemeUpdateAlways)
        Me.tabThemes.Controls.Add(Me.btnThemeSave)
        Me.tabThemes.Controls.Add(Me.btnThemeApply)
        Me.tabThemes.Controls.Add(Me.btnThemeDelete)
        Me.tabThemes.Controls.Add(Me.btnThemeNew)
        Me.tabThemes.Controls.Add(Me.lbxTheme)
        Me.tabThemes.Controls.Add(Me.lblTheme)
        Me.tabThemes.Location = New System.Drawing.Point(4, 22)
        Me.tabThemes.Name = "tabThemes"
        Me.tabThemes.Size = New System.Drawing.Size(514, 391)
        Me.tabThemes.TabIndex = 1
        Me.tabThemes.Text = "Themes"
        '
        'btnStyleColours
        '
        Me.btnStyleColours.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnStyleColours.Location = New System.Drawing.Point(352, 264)
        Me.btnStyleColours.Name = "btnStyleColours"
        Me.btnStyleColours.Size = New System.Drawing.Size(150, 22)
        Me.btnStyleColours.TabIndex = 10
        Me.btnStyleColours.Text = "Colours"
        '
        'lblStyles
        '
        Me.lblStyles.Location = New System.Drawing.Point(352, 8)
        Me.lblStyles.Name = "lblStyles"
        Me.lblStyles.Size = New System.Drawing.Size(112, 16)
        Me.lblStyles.TabIndex = 0
        Me.lblStyles.Text = "Styles"
        '
        'lbxStyles
        '
        Me.lbxStyles.Items.AddRange(New Object() {"(none)"})
        Me.lbxStyles.Location = New System.Drawing.Point(352, 24)
        Me.lbxStyles.Name = "lbxStyles"
        Me.lbxStyles.Size = New System.Drawing.Size(150, 238)
        Me.lbxStyles.TabIndex = 9
        '
        'rbThemeInactive
        '
        Me.rbThemeInactive.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbThemeInactive.Location = New System.Drawing.Point(8, 216)
        Me.rbThemeInactive.Name = "rbThemeInactive"
        Me.rbThemeInactive.Size = New System.Drawing.Size(300, 24)
        Me.rbThemeInactive.TabIndex = 8
        Me.rbThemeInactive.Text = "Do Not Use a Theme"
        '
        'rbThemeAddNewStyles
        '
        Me.rbThemeAddNewStyles.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbThemeAddNewStyles.Location = New System.Drawing.Point(8, 192)
        Me.rbThemeAddNewStyles.Name = "rbThemeAddNewStyles"
        Me.rbThemeAddNewStyles.Size = New System.Drawing.Size(300, 24)
        Me.rbThemeAddNewStyles.TabIndex = 7
        Me.rbThemeAddNewStyles.Text = "Apply New Styles"
        '
        'rbThemeUpdateAlways
        '
        Me.rbThemeUpdateAlways.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbThemeUpdateAlways.Location = New System.Drawing.Point(8, 168)
        Me.rbThemeUpdateAlways.Name = "rbThemeUpdateAlways"
        Me.rbThemeUpdateAlways.Size = New System.Drawing.Size(300, 24)
        Me.rbThemeUpdateAlways.TabIndex = 6
        Me.rbThemeUpdateAlways.Text = "Reapply Theme Before Rendering"
        '
        'btnThemeSave
        '
        Me.btnThemeSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnThemeSave.Location = New System.Drawing.Point(260, 136)
        Me.btnThemeSave.Name = "btnThemeSave"
        Me.btnThemeSave.Size = New System.Drawing.Size(80, 22)
        Me.btnThemeSave.TabIndex = 5
        Me.btnThemeSave.Text = "Save"
        '
        'btnThemeApply
        '
        Me.btnThemeApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnThemeApply.Location = New System.Drawing.Point(176, 136)
        Me.btnThemeApply.Name = "btnThemeApply"
        Me.btnThemeApply.Size = New System.Drawing.Size(80, 22)
        Me.btnThemeApply.TabIndex = 4
        Me.btnThemeApply.Text = "Apply"
        '
        'btnThemeDelete
        '
        Me.btnThemeDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnThemeDelete.Location = New System.Drawing.Point(92, 136)
        Me.btnThemeDelete.Name = "btnThemeDelete"
        Me.btnThemeDelete.Size = New System.Drawing.Size(80, 22)
        Me.btnThemeDelete.TabIndex = 3
        Me.btnThemeDelete.Text = "Delete"
        '
        'btnThemeNew
        '
        Me.btnThemeNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnThemeNew.Location = New System.Drawing.Point(8, 136)
        Me.btnThemeNew.Name = "btnThemeNew"
        Me.btnThemeNew.Size = New System.Drawing.Size(80, 22)
        Me.btnThemeNew.TabIndex = 2
        Me.btnThemeNew.Text = "New"
        '
        'lbxTheme
        '
        Me.lbxTheme.Items.AddRange(New Object() {"(none)"})
        Me.lbxTheme.Location = New System.Drawing.Point(8, 24)
        Me.lbxTheme.Name = "lbxTheme"
        Me.lbxTheme.Size = New System.Drawing.Size(332, 108)
        Me.lbxTheme.TabIndex = 1
        '
        'lblTheme
        '
        Me.lblTheme.Location = New System.Drawing.Point(8, 8)
        Me.lblTheme.Name = "lblTheme"
        Me.lblTheme.Size = New System.Drawing.Size(300, 16)
        Me.lblTheme.TabIndex = 0
        Me.lblTheme.Text = "Current theme"
        '
        'tabItems
        '
        Me.tabItems.Controls.Add(Me.btnItemDelete)
        Me.tabItems.Controls.Add(Me.btnItemProperties)
        Me.tabItems.Controls.Add(Me.lbxItems)
        Me.tabItems.Location = New System.Drawing.Point(4, 22)
        Me.tabItems.Name = "tabItems"
        Me.tabItems.Size = New System.Drawing.Size(514, 391)
        Me.tabItems.TabIndex = 2
        Me.tabItems.Text = "Items"
        '
        'btnItemDelete
        '
        Me.btnItemDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnItemDelete.Image = CType(resources.GetObject("btnItemDelete.Image"), System.Drawing.Image)
        Me.btnItemDelete.Location = New System.Drawing.Point(378, 200)
        Me.btnItemDelete.Name = "btnItemDelete"
        Me.btnItemDelete.Size = New System.Drawing.Size(22, 22)
        Me.btnItemDelete.TabIndex = 2
        '
        'btnItemProperties
        '
        Me.btnItemProperties.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnItemProperties.Location = New System.Drawing.Point(404, 200)
        Me.btnItemProperties.Name = "btnItemProperties"
        Me.btnItemProperties.Size = New System.Drawing.Size(100, 22)
        Me.btnItemProperties.TabIndex = 3
        Me.btnItemProperties.Text = "Properties"
        '
        'lbxItems
        '
        Me.lbxItems.HorizontalScrollbar = True
        Me.lbxItems.Location = New System.Drawing.Point(8, 8)
        Me.lbxItems.Name = "lbxItems"
        Me.lbxItems.Size = New System.Drawing.Size(496, 186)
        Me.lbxItems.TabIndex = 1
        '
        'tabExits
        '
        Me.tabExits.Controls.Add(Me.gbxExits)
        Me.tabExits.Location = New System.Drawing.Point(4, 22)
        Me.tabExits.Name = "tabExits"
        Me.tabExits.Size = New System.Drawing.Size(514, 391)
        Me.tabExits.TabIndex = 4
        Me.tabExits.Text = "Exits"
        '
        'gbxExits
        '
        Me.gbxExits.Controls.Add(Me.rbRefreshExit)
        Me.gbxExits.Controls.Add(Me.rbNoExit)
        Me.gbxExits.Controls.Add(Me.tbxRefreshMacro)
        Me.gbxExits.Location = New System.Drawing.Point(4, 6)
        Me.gbxExits.Name = "gbxExits"
        Me.gbxExits.Size = New System.Drawing.Size(500, 90)
        Me.gbxExits.TabIndex = 1
        Me.gbxExits.TabStop = False
        '
        'rbRefreshExit
        '
        Me.rbRefreshExit.Location = New System.Drawing.Point(8, 32)
        Me.rbRefreshExit.Name = "rbRefreshExit"
        Me.rbRefreshExit.Size = New System.Drawing.Size(400, 24)
        Me.rbRefreshExit.TabIndex = 2
        Me.rbRefreshExit.Text = "Invoke macro on refresh"
        '
        'rbNoExit
        '
        Me.rbNoExit.Checked = True
        Me.rbNoExit.Location = New System.Drawing.Point(8, 8)
        Me.rbNoExit.Name = "rbNoExit"
        Me.rbNoExit.Size = New System.Drawing.Size(400, 24)
        Me.rbNoExit.TabIndex = 1
        Me.rbNoExit.TabStop = True
        Me.rbNoExit.Text = "No macros invoked on refresh"
        '
        'tbxRefreshMacro
        '
        Me.tbxRefreshMacro.Location = New System.Drawing.Point(24, 56)
        Me.tbxRefreshMacro.Name = "tbxRefreshMacro"
        Me.tbxRefreshMacro.Size = New System.Drawing.Size(300, 20)
        Me.tbxRefreshMacro.TabIndex = 3
        '
        'BExWBProperties
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(538, 497)
        Me.Controls.Add(Me.tabCtrlProperties)
        Me.Controls.Add(Me.btnRemoveMacros)
        Me.Controls.Add(Me.tbxWorkbookID)
        Me.Controls.Add(Me.lblWorkbookID)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExWBProperties"
        Me.Text = "Workbook Settings"
        Me.gbxGeneral.ResumeLayout(False)
        Me.gbxGeneral.PerformLayout()
        Me.gbxPassword.ResumeLayout(False)
        Me.gbxPassword.PerformLayout()
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabDataProvider.ResumeLayout(False)
        Me.tabVariables.ResumeLayout(False)
        Me.gbxParentVariant.ResumeLayout(False)
        Me.tabThemes.ResumeLayout(False)
        Me.tabItems.ResumeLayout(False)
        Me.tabExits.ResumeLayout(False)
        Me.gbxExits.ResumeLayout(False)
        Me.gbxExits.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lblWorkbookID As System.Windows.Forms.Label
    Friend WithEvents cbxAllowDragAndDrop As System.Windows.Forms.CheckBox
    Friend WithEvents lblTheme As System.Windows.Forms.Label
    Friend WithEvents ttpWorkbookProperties As System.Windows.Forms.ToolTip
    Friend WithEvents lbxItems As System.Windows.Forms.ListBox
    Friend WithEvents lbxDataProvider As System.Windows.Forms.ListBox
    Friend WithEvents btnItemDelete As System.Windows.Forms.Button
    Friend WithEvents btnItemProperties As System.Windows.Forms.Button
    Friend WithEvents hlpWorkbook As System.Windows.Forms.HelpProvider
    Friend WithEvents tbxRefreshMacro As System.Windows.Forms.TextBox
    Friend WithEvents rbNoExit As System.Windows.Forms.RadioButton
    Friend WithEvents rbRefreshExit As System.Windows.Forms.RadioButton
    Friend WithEvents ctmWorkbookSettings As System.Windows.Forms.ContextMenu
    Friend WithEvents lbxStyles As System.Windows.Forms.ListBox
    Friend WithEvents lblStyles As System.Windows.Forms.Label
    Private WithEvents lblConfirmPassword As System.Windows.Forms.Label
    Private WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents cbxUseCompression As System.Windows.Forms.CheckBox
    Friend WithEvents tbxBytesSerScript As System.Windows.Forms.TextBox
    Friend WithEvents lblNotUnique As System.Windows.Forms.Label
    Friend WithEvents lblNotExists As System.Windows.Forms.Label
    Friend WithEvents lblWorkbookDescription As System.Windows.Forms.Label
    Friend WithEvents cbxProcessVariableOnRefresh As System.Windows.Forms.CheckBox
    Friend WithEvents cbxMeltVariables As System.Windows.Forms.CheckBox
    Private WithEvents tbxWorkbookID As System.Windows.Forms.TextBox
    Friend WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabDataProvider As System.Windows.Forms.TabPage
    Friend WithEvents tabVariables As System.Windows.Forms.TabPage
    Friend WithEvents tabThemes As System.Windows.Forms.TabPage
    Friend WithEvents tabItems As System.Windows.Forms.TabPage
    Friend WithEvents tabExits As System.Windows.Forms.TabPage
    Friend WithEvents tbxWorkbookDescription As System.Windows.Forms.TextBox
    Friend WithEvents tbxNotUnique As System.Windows.Forms.TextBox
    Friend WithEvents tbxNotExists As System.Windows.Forms.TextBox
    Friend WithEvents drdnTransferMode As System.Windows.Forms.ComboBox
    Private WithEvents tbxConfirmPassword As System.Windows.Forms.TextBox
    Private WithEvents tbxPassword As System.Windows.Forms.TextBox
    Friend WithEvents gbxParentVariant As System.Windows.Forms.GroupBox
    Friend WithEvents rbVariantAuto As System.Windows.Forms.RadioButton
    Friend WithEvents drdnVariantDataprovider As System.Windows.Forms.ComboBox
    Friend WithEvents rbVariantWorkbookID As System.Windows.Forms.RadioButton
    Friend WithEvents btnStyleColours As System.Windows.Forms.Button
    Protected Friend WithEvents rbThemeInactive As System.Windows.Forms.RadioButton
    Friend WithEvents rbThemeAddNewStyles As System.Windows.Forms.RadioButton
    Friend WithEvents rbThemeUpdateAlways As System.Windows.Forms.RadioButton
    Friend WithEvents btnThemeSave As System.Windows.Forms.Button
    Friend WithEvents btnThemeApply As System.Windows.Forms.Button
    Friend WithEvents btnThemeDelete As System.Windows.Forms.Button
    Friend WithEvents btnThemeNew As System.Windows.Forms.Button
    Friend WithEvents lbxTheme As System.Windows.Forms.ListBox
    Friend WithEvents btnDataProviderCreate As System.Windows.Forms.Button
    Friend WithEvents btnDataProviderDelete As System.Windows.Forms.Button
    Friend WithEvents btnDataProviderProperties As System.Windows.Forms.Button
    Private WithEvents btnOk As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnRemoveMacros As System.Windows.Forms.Button
    Private WithEvents gbxGeneral As System.Windows.Forms.GroupBox
    Private WithEvents gbxPassword As System.Windows.Forms.GroupBox
    Friend WithEvents gbxExits As System.Windows.Forms.GroupBox
    Private WithEvents cbxRefreshWorkbookOnOpen As System.Windows.Forms.CheckBox
    Private WithEvents cbxProtectWorkbook As System.Windows.Forms.CheckBox
    Friend WithEvents rbVariantDataprovider As System.Windows.Forms.RadioButton
    Friend WithEvents cbxUseOptimizeStorage As System.Windows.Forms.CheckBox
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnMoveUpTotal As System.Windows.Forms.Button
    Friend WithEvents btnMoveDownTotal As System.Windows.Forms.Button
    Friend WithEvents cbxOptLrgWB As System.Windows.Forms.CheckBox
    Friend WithEvents cbxSupportSingleDPRefresh As System.Windows.Forms.CheckBox
End Class
