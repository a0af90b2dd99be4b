Partial Class BExItemCheckboxProperties
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents pDataProviderDisplay As dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
    Private WithEvents gbxPresentation As System.Windows.Forms.GroupBox
    Private WithEvents rbTextKey As System.Windows.Forms.RadioButton
    Private WithEvents rbKeyText As System.Windows.Forms.RadioButton
    Private WithEvents rbKey As System.Windows.Forms.RadioButton
    Private WithEvents rbText As System.Windows.Forms.RadioButton
    Private WithEvents gbxTextType As System.Windows.Forms.GroupBox
    Private WithEvents rbLong As System.Windows.Forms.RadioButton
    Private WithEvents rbMiddle As System.Windows.Forms.RadioButton
    Private WithEvents rbShort As System.Windows.Forms.RadioButton
    Private WithEvents rbDefault As System.Windows.Forms.RadioButton
    Private WithEvents lblDimension As System.Windows.Forms.Label
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents tabContextMenu As System.Windows.Forms.TabPage
    Private WithEvents tabDimension As System.Windows.Forms.TabPage
    Private WithEvents pRangeDisplay As dramevel.bi.et.analyzer.addin.BExRangeDisplay
    Private WithEvents tabTargetDP As System.Windows.Forms.TabPage
    Private WithEvents lblReadMode As System.Windows.Forms.Label
    Friend WithEvents ttpCheckBoxProperty As System.Windows.Forms.ToolTip
    Friend WithEvents lblMaxDisplayValue As System.Windows.Forms.Label
    Friend WithEvents nupDisplayValues As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxDisplayStyle As System.Windows.Forms.CheckBox
    Friend WithEvents hlpCheckbox As System.Windows.Forms.HelpProvider
    Friend WithEvents cbxDisplayLabel As CheckBox
    Private WithEvents btnCancel As Button
    Private WithEvents btnOkay As Button
    Private WithEvents tabCtrlProperties As TabControl
    Private WithEvents btnTechnicalNames As Button
    Private WithEvents pTargetDataProviderDisplay As BExTargetDataProviderDisplay
    Friend WithEvents lblDataProviderInfo As System.Windows.Forms.Label
    Private WithEvents drdnReadMode As ComboBox
    Private WithEvents drdnDimension As ComboBox
    Private WithEvents tbxItemName As TextBox
    Friend WithEvents pnlGeneralDisplay As Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemCheckboxProperties))
        Me.lblItemName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.tbxItemName = New System.Windows.Forms.TextBox()
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel()
        Me.cbxDisplayStyle = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayLabel = New System.Windows.Forms.CheckBox()
        Me.pRangeDisplay = New dramevel.bi.et.analyzer.addin.BExRangeDisplay()
        Me.pDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExDataProviderDisplay()
        Me.tabContextMenu = New System.Windows.Forms.TabPage()
        Me.tabDimension = New System.Windows.Forms.TabPage()
        Me.nupDisplayValues = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxDisplayValue = New System.Windows.Forms.Label()
        Me.lblReadMode = New System.Windows.Forms.Label()
        Me.drdnReadMode = New System.Windows.Forms.ComboBox()
        Me.gbxPresentation = New System.Windows.Forms.GroupBox()
        Me.rbTextKey = New System.Windows.Forms.RadioButton()
        Me.rbKeyText = New System.Windows.Forms.RadioButton()
        Me.rbKey = New System.Windows.Forms.RadioButton()
        Me.rbText = New System.Windows.Forms.RadioButton()
        Me.gbxTextType = New System.Windows.Forms.GroupBox()
        Me.rbLong = New System.Windows.Forms.RadioButton()
        Me.rbMiddle = New System.Windows.Forms.RadioButton()
        Me.rbShort = New System.Windows.Forms.RadioButton()
        Me.rbDefault = New System.Windows.Forms.RadioButton()
        Me.lblDimension = New System.Windows.Forms.Label()
        Me.drdnDimension = New System.Windows.Forms.ComboBox()
        Me.lblDataProviderInfo = New System.Windows.Forms.Label()
        Me.tabTargetDP = New System.Windows.Forms.TabPage()
        Me.pTargetDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExTargetDataProviderDisplay()
        Me.ttpCheckBoxProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnTechnicalNames = New System.Windows.Forms.Button()
        Me.hlpCheckbox = New System.Windows.Forms.HelpProvider()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.tabDimension.SuspendLayout()
        CType(Me.nupDisplayValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxPresentation.SuspendLayout()
        Me.gbxTextType.SuspendLayout()
        Me.tabTargetDP.SuspendLayout()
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
        Me.btnCancel.Location = New System.Drawing.Point(472, 312)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(384, 312)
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
        Me.tbxItemName.Text = ""
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Controls.Add(Me.tabContextMenu)
        Me.tabCtrlProperties.Controls.Add(Me.tabDimension)
        Me.tabCtrlProperties.Controls.Add(Me.tabTargetDP)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(544, 248)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(536, 222)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayStyle)
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxDisplayLabel)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(0, 104)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(500, 64)
        Me.pnlGeneralDisplay.TabIndex = 3
        '
        'cbxDisplayStyle
        '
        Me.cbxDisplayStyle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayStyle.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplayStyle.Name = "cbxDisplayStyle"
        Me.cbxDisplayStyle.Size = New System.Drawing.Size(450, 24)
        Me.cbxDisplayStyle.TabIndex = 2
        Me.cbxDisplayStyle.Text = "Display Horizontal"
        '
        'cbxDisplayLabel
        '
        Me.cbxDisplayLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayLabel.Location = New System.Drawing.Point(8, 8)
        Me.cbxDisplayLabel.Name = "cbxDisplayLabel"
        Me.cbxDisplayLabel.Size = New System.Drawing.Size(450, 24)
        Me.cbxDisplayLabel.TabIndex = 1
        Me.cbxDisplayLabel.Text = "Display Label"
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
        'tabContextMenu
        '
        Me.tabContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabContextMenu.Name = "tabContextMenu"
        Me.tabContextMenu.Size = New System.Drawing.Size(536, 222)
        Me.tabContextMenu.TabIndex = 1
        Me.tabContextMenu.Text = "Context Menu"
        '
        'tabDimension
        '
        Me.tabDimension.Controls.Add(Me.nupDisplayValues)
        Me.tabDimension.Controls.Add(Me.lblMaxDisplayValue)
        Me.tabDimension.Controls.Add(Me.lblReadMode)
        Me.tabDimension.Controls.Add(Me.drdnReadMode)
        Me.tabDimension.Controls.Add(Me.gbxPresentation)
        Me.tabDimension.Controls.Add(Me.gbxTextType)
        Me.tabDimension.Controls.Add(Me.lblDimension)
        Me.tabDimension.Controls.Add(Me.drdnDimension)
        Me.tabDimension.Controls.Add(Me.lblDataProviderInfo)
        Me.tabDimension.Location = New System.Drawing.Point(4, 22)
        Me.tabDimension.Name = "tabDimension"
        Me.tabDimension.Size = New System.Drawing.Size(536, 222)
        Me.tabDimension.TabIndex = 2
        Me.tabDimension.Text = "Dimension"
        '
        'nupDisplayValues
        '
        Me.nupDisplayValues.AccessibleRole = System.Windows.Forms.AccessibleRole.SpinButton
        Me.nupDisplayValues.Location = New System.Drawing.Point(280, 192)
        Me.nupDisplayValues.Name = "nupDisplayValues"
        Me.nupDisplayValues.ReadOnly = True
        Me.nupDisplayValues.Size = New System.Drawing.Size(40, 20)
        Me.nupDisplayValues.TabIndex = 5
        '
        'lblMaxDisplayValue
        '
        Me.lblMaxDisplayValue.Location = New System.Drawing.Point(8, 192)
        Me.lblMaxDisplayValue.Name = "lblMaxDisplayValue"
        Me.lblMaxDisplayValue.Size = New System.Drawing.Size(256, 16)
        Me.lblMaxDisplayValue.TabIndex = 0
        Me.lblMaxDisplayValue.Text = "Maximum number of display values"
        '
        'lblReadMode
        '
        Me.lblReadMode.Location = New System.Drawing.Point(280, 8)
        Me.lblReadMode.Name = "lblReadMode"
        Me.lblReadMode.Size = New System.Drawing.Size(224, 16)
        Me.lblReadMode.TabIndex = 0
        Me.lblReadMode.Text = "Read mode"
        '
        'drdnReadMode
        '
        Me.drdnReadMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnReadMode.Location = New System.Drawing.Point(280, 24)
        Me.drdnReadMode.Name = "drdnReadMode"
        Me.drdnReadMode.Size = New System.Drawing.Size(250, 21)
        Me.drdnReadMode.TabIndex = 2
        '
        'gbxPresentation
        '
        Me.gbxPresentation.Controls.Add(Me.rbTextKey)
        Me.gbxPresentation.Controls.Add(Me.rbKeyText)
        Me.gbxPresentation.Controls.Add(Me.rbKey)
        Me.gbxPresentation.Controls.Add(Me.rbText)
        Me.gbxPresentation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxPresentation.Location = New System.Drawing.Point(280, 56)
        Me.gbxPresentation.Name = "gbxPresentation"
        Me.gbxPresentation.Size = New System.Drawing.Size(250, 125)
        Me.gbxPresentation.TabIndex = 4
        Me.gbxPresentation.TabStop = False
        Me.gbxPresentation.Text = "Presentation"
        '
        'rbTextKey
        '
        Me.rbTextKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTextKey.Location = New System.Drawing.Point(16, 96)
        Me.rbTextKey.Name = "rbTextKey"
        Me.rbTextKey.Size = New System.Drawing.Size(144, 24)
        Me.rbTextKey.TabIndex = 4
        Me.rbTextKey.Text = "Text Key"
        '
        'rbKeyText
        '
        Me.rbKeyText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbKeyText.Location = New System.Drawing.Point(16, 72)
        Me.rbKeyText.Name = "rbKeyText"
        Me.rbKeyText.Size = New System.Drawing.Size(144, 24)
        Me.rbKeyText.TabIndex = 3
        Me.rbKeyText.Text = "Key Text"
        '
        'rbKey
        '
        Me.rbKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbKey.Location = New System.Drawing.Point(16, 48)
        Me.rbKey.Name = "rbKey"
        Me.rbKey.Size = New System.Drawing.Size(144, 24)
        Me.rbKey.TabIndex = 2
        Me.rbKey.Text = "Key"
        '
        'rbText
        '
        Me.rbText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbText.Location = New System.Drawing.Point(16, 24)
        Me.rbText.Name = "rbText"
        Me.rbText.Size = New System.Drawing.Size(152, 24)
        Me.rbText.TabIndex = 1
        Me.rbText.Text = "Text"
        '
        'gbxTextType
        '
        Me.gbxTextType.Controls.Add(Me.rbLong)
        Me.gbxTextType.Controls.Add(Me.rbMiddle)
        Me.gbxTextType.Controls.Add(Me.rbShort)
        Me.gbxTextType.Controls.Add(Me.rbDefault)
        Me.gbxTextType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxTextType.Location = New System.Drawing.Point(8, 56)
        Me.gbxTextType.Name = "gbxTextType"
        Me.gbxTextType.Size = New System.Drawing.Size(250, 125)
        Me.gbxTextType.TabIndex = 3
        Me.gbxTextType.TabStop = False
        Me.gbxTextType.Text = "Text type"
        '
        'rbLong
        '
        Me.rbLong.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbLong.Location = New System.Drawing.Point(16, 96)
        Me.rbLong.Name = "rbLong"
        Me.rbLong.Size = New System.Drawing.Size(216, 24)
        Me.rbLong.TabIndex = 4
        Me.rbLong.Text = "Long Text"
        '
        'rbMiddle
        '
        Me.rbMiddle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbMiddle.Location = New System.Drawing.Point(16, 72)
        Me.rbMiddle.Name = "rbMiddle"
        Me.rbMiddle.Size = New System.Drawing.Size(216, 24)
        Me.rbMiddle.TabIndex = 3
        Me.rbMiddle.Text = "Middle Text"
        '
        'rbShort
        '
        Me.rbShort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbShort.Location = New System.Drawing.Point(16, 48)
        Me.rbShort.Name = "rbShort"
        Me.rbShort.Size = New System.Drawing.Size(216, 24)
        Me.rbShort.TabIndex = 2
        Me.rbShort.Text = "Short Text"
        '
        'rbDefault
        '
        Me.rbDefault.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDefault.Location = New System.Drawing.Point(16, 24)
        Me.rbDefault.Name = "rbDefault"
        Me.rbDefault.Size = New System.Drawing.Size(216, 24)
        Me.rbDefault.TabIndex = 1
        Me.rbDefault.Text = "Default"
        '
        'lblDimension
        '
        Me.lblDimension.Location = New System.Drawing.Point(8, 8)
        Me.lblDimension.Name = "lblDimension"
        Me.lblDimension.Size = New System.Drawing.Size(264, 16)
        Me.lblDimension.TabIndex = 0
        Me.lblDimension.Text = "Dimension"
        '
        'drdnDimension
        '
        Me.drdnDimension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnDimension.Location = New System.Drawing.Point(8, 24)
        Me.drdnDimension.Name = "drdnDimension"
        Me.drdnDimension.Size = New System.Drawing.Size(250, 21)
        Me.drdnDimension.TabIndex = 1
        '
        'lblDataProviderInfo
        '
        Me.lblDataProviderInfo.Location = New System.Drawing.Point(8, 16)
        Me.lblDataProviderInfo.Name = "lblDataProviderInfo"
        Me.lblDataProviderInfo.Size = New System.Drawing.Size(504, 192)
        Me.lblDataProviderInfo.TabIndex = 27
        '
        'tabTargetDP
        '
        Me.tabTargetDP.Controls.Add(Me.pTargetDataProviderDisplay)
        Me.tabTargetDP.Location = New System.Drawing.Point(4, 22)
        Me.tabTargetDP.Name = "tabTargetDP"
        Me.tabTargetDP.Size = New System.Drawing.Size(536, 222)
        Me.tabTargetDP.TabIndex = 3
        Me.tabTargetDP.Text = "Target dataprovider"
        '
        'pTargetDataProviderDisplay
        '
        Me.pTargetDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pTargetDataProviderDisplay.Name = "pTargetDataProviderDisplay"
        Me.pTargetDataProviderDisplay.Size = New System.Drawing.Size(500, 200)
        Me.pTargetDataProviderDisplay.TabIndex = 1
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 312)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 3
        '
        'BExItemCheckboxProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(562, 343)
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
        Me.Name = "BExItemCheckboxProperties"
        Me.Text = "Item Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.tabDimension.ResumeLayout(False)
        CType(Me.nupDisplayValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxPresentation.ResumeLayout(False)
        Me.gbxTextType.ResumeLayout(False)
        Me.tabTargetDP.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
