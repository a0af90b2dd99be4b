Partial Class BExItemDropDownBoxProperties
    Inherits System.Windows.Forms.Form

    'Form reference overrides dispose to clean up the component list.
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
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Private WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Private WithEvents pTargetDataProviderDisplay As BExTargetDataProviderDisplay
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents tabTargetDP As System.Windows.Forms.TabPage
    Private WithEvents pRangeDisplay As BExRangeDisplay
    Friend WithEvents ttpDropDownProperties As System.Windows.Forms.ToolTip
    Friend WithEvents hlpDropDown As System.Windows.Forms.HelpProvider
    Friend WithEvents lblDimension As System.Windows.Forms.Label
    Friend WithEvents lblReadMode As System.Windows.Forms.Label
    Friend WithEvents cbxKeepOnAxis As System.Windows.Forms.CheckBox
    Friend WithEvents nupDisplayValues As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxDisplayValue As System.Windows.Forms.Label
    Friend WithEvents lblPresentation As System.Windows.Forms.Label
    Friend WithEvents gbxFilterDimension As System.Windows.Forms.GroupBox
    Friend WithEvents gbxFilterView As System.Windows.Forms.GroupBox
    Private WithEvents tabFilter As System.Windows.Forms.TabPage
    Friend WithEvents drdnDimension As System.Windows.Forms.ComboBox
    Friend WithEvents drdnReadMode As System.Windows.Forms.ComboBox
    Friend WithEvents drdnPresentation As System.Windows.Forms.ComboBox
    Friend WithEvents lblTextType As System.Windows.Forms.Label
    Friend WithEvents drdnTextType As System.Windows.Forms.ComboBox
    Friend WithEvents cbxFilterViewOwn As System.Windows.Forms.CheckBox
    Friend WithEvents cbxFilterViewBookmarks As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDisplayLabel As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDisplayAllEntry As System.Windows.Forms.CheckBox
    Friend WithEvents rbFilterViews As System.Windows.Forms.RadioButton
    Friend WithEvents rbFilterDimensions As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDisplay As System.Windows.Forms.Panel
    Friend WithEvents pnlTabstrip As System.Windows.Forms.Panel
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents btnTechnicalNames As System.Windows.Forms.Button
    Friend WithEvents lblDataProviderInfo As System.Windows.Forms.Label
    Friend WithEvents pnlGeneralDisplay As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemDropDownBoxProperties))
        Me.lblItemName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.tbxItemName = New System.Windows.Forms.TextBox()
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.pnlGeneralDisplay = New System.Windows.Forms.Panel()
        Me.cbxKeepOnAxis = New System.Windows.Forms.CheckBox()
        Me.pRangeDisplay = New BExRangeDisplay()
        Me.pDataProviderDisplay = New BExDataProviderDisplay()
        Me.tabFilter = New System.Windows.Forms.TabPage()
        Me.pnlTabstrip = New System.Windows.Forms.Panel()
        Me.pnlDisplay = New System.Windows.Forms.Panel()
        Me.drdnPresentation = New System.Windows.Forms.ComboBox()
        Me.lblPresentation = New System.Windows.Forms.Label()
        Me.nupDisplayValues = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxDisplayValue = New System.Windows.Forms.Label()
        Me.gbxFilterView = New System.Windows.Forms.GroupBox()
        Me.cbxFilterViewBookmarks = New System.Windows.Forms.CheckBox()
        Me.cbxFilterViewOwn = New System.Windows.Forms.CheckBox()
        Me.rbFilterViews = New System.Windows.Forms.RadioButton()
        Me.rbFilterDimensions = New System.Windows.Forms.RadioButton()
        Me.gbxFilterDimension = New System.Windows.Forms.GroupBox()
        Me.lblDimension = New System.Windows.Forms.Label()
        Me.drdnDimension = New System.Windows.Forms.ComboBox()
        Me.drdnReadMode = New System.Windows.Forms.ComboBox()
        Me.lblReadMode = New System.Windows.Forms.Label()
        Me.drdnTextType = New System.Windows.Forms.ComboBox()
        Me.lblTextType = New System.Windows.Forms.Label()
        Me.cbxDisplayLabel = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayAllEntry = New System.Windows.Forms.CheckBox()
        Me.lblDataProviderInfo = New System.Windows.Forms.Label()
        Me.tabTargetDP = New System.Windows.Forms.TabPage()
        Me.pTargetDataProviderDisplay = New BExTargetDataProviderDisplay()
        Me.ttpDropDownProperties = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnTechnicalNames = New System.Windows.Forms.Button()
        Me.hlpDropDown = New System.Windows.Forms.HelpProvider()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.pnlGeneralDisplay.SuspendLayout()
        Me.tabFilter.SuspendLayout()
        Me.pnlTabstrip.SuspendLayout()
        Me.pnlDisplay.SuspendLayout()
        CType(Me.nupDisplayValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxFilterView.SuspendLayout()
        Me.gbxFilterDimension.SuspendLayout()
        Me.tabTargetDP.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemName
        '
        Me.lblItemName.Location = New System.Drawing.Point(8, 8)
        Me.lblItemName.Name = "lblItemName"
        Me.lblItemName.Size = New System.Drawing.Size(300, 16)
        Me.lblItemName.TabIndex = 0
        Me.lblItemName.Text = "Dropdown Box Name"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(304, 536)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(216, 536)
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
        Me.tabCtrlProperties.Controls.Add(Me.tabFilter)
        Me.tabCtrlProperties.Controls.Add(Me.tabTargetDP)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(376, 472)
        Me.tabCtrlProperties.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.pnlGeneralDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(368, 446)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'pnlGeneralDisplay
        '
        Me.pnlGeneralDisplay.Controls.Add(Me.cbxKeepOnAxis)
        Me.pnlGeneralDisplay.Location = New System.Drawing.Point(0, 104)
        Me.pnlGeneralDisplay.Name = "pnlGeneralDisplay"
        Me.pnlGeneralDisplay.Size = New System.Drawing.Size(300, 40)
        Me.pnlGeneralDisplay.TabIndex = 3
        '
        'cbxKeepOnAxis
        '
        Me.cbxKeepOnAxis.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxKeepOnAxis.Location = New System.Drawing.Point(8, 8)
        Me.cbxKeepOnAxis.Name = "cbxKeepOnAxis"
        Me.cbxKeepOnAxis.Size = New System.Drawing.Size(250, 24)
        Me.cbxKeepOnAxis.TabIndex = 1
        Me.cbxKeepOnAxis.Text = "Keep On Axis"
        Me.cbxKeepOnAxis.Visible = False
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
        'tabFilter
        '
        Me.tabFilter.Controls.Add(Me.pnlTabstrip)
        Me.tabFilter.Controls.Add(Me.lblDataProviderInfo)
        Me.tabFilter.Location = New System.Drawing.Point(4, 22)
        Me.tabFilter.Name = "tabFilter"
        Me.tabFilter.Size = New System.Drawing.Size(368, 446)
        Me.tabFilter.TabIndex = 1
        Me.tabFilter.Text = "Filter"
        '
        'pnlTabstrip
        '
        Me.pnlTabstrip.Controls.Add(Me.pnlDisplay)
        Me.pnlTabstrip.Controls.Add(Me.gbxFilterView)
        Me.pnlTabstrip.Controls.Add(Me.rbFilterViews)
        Me.pnlTabstrip.Controls.Add(Me.rbFilterDimensions)
        Me.pnlTabstrip.Controls.Add(Me.gbxFilterDimension)
        Me.pnlTabstrip.Location = New System.Drawing.Point(0, 0)
        Me.pnlTabstrip.Name = "pnlTabstrip"
        Me.pnlTabstrip.Size = New System.Drawing.Size(368, 456)
        Me.pnlTabstrip.TabIndex = 39
        '
        'pnlDisplay
        '
        Me.pnlDisplay.Controls.Add(Me.drdnPresentation)
        Me.pnlDisplay.Controls.Add(Me.lblPresentation)
        Me.pnlDisplay.Controls.Add(Me.nupDisplayValues)
        Me.pnlDisplay.Controls.Add(Me.lblMaxDisplayValue)
        Me.pnlDisplay.Location = New System.Drawing.Point(0, 352)
        Me.pnlDisplay.Name = "pnlDisplay"
        Me.pnlDisplay.Size = New System.Drawing.Size(344, 95)
        Me.pnlDisplay.TabIndex = 38
        '
        'drdnPresentation
        '
        Me.drdnPresentation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnPresentation.Location = New System.Drawing.Point(8, 24)
        Me.drdnPresentation.Name = "drdnPresentation"
        Me.drdnPresentation.Size = New System.Drawing.Size(200, 21)
        Me.drdnPresentation.TabIndex = 3
        '
        'lblPresentation
        '
        Me.lblPresentation.Location = New System.Drawing.Point(8, 8)
        Me.lblPresentation.Name = "lblPresentation"
        Me.lblPresentation.Size = New System.Drawing.Size(200, 17)
        Me.lblPresentation.TabIndex = 0
        Me.lblPresentation.Text = "Display"
        '
        'nupDisplayValues
        '
        Me.nupDisplayValues.Location = New System.Drawing.Point(272, 64)
        Me.nupDisplayValues.Name = "nupDisplayValues"
        Me.nupDisplayValues.ReadOnly = True
        Me.nupDisplayValues.Size = New System.Drawing.Size(40, 20)
        Me.nupDisplayValues.TabIndex = 4
        '
        'lblMaxDisplayValue
        '
        Me.lblMaxDisplayValue.Location = New System.Drawing.Point(8, 64)
        Me.lblMaxDisplayValue.Name = "lblMaxDisplayValue"
        Me.lblMaxDisplayValue.Size = New System.Drawing.Size(250, 20)
        Me.lblMaxDisplayValue.TabIndex = 0
        Me.lblMaxDisplayValue.Text = "Maximum number of display values"
        '
        'gbxFilterView
        '
        Me.gbxFilterView.Controls.Add(Me.cbxFilterViewBookmarks)
        Me.gbxFilterView.Controls.Add(Me.cbxFilterViewOwn)
        Me.gbxFilterView.Location = New System.Drawing.Point(24, 296)
        Me.gbxFilterView.Name = "gbxFilterView"
        Me.gbxFilterView.Size = New System.Drawing.Size(250, 48)
        Me.gbxFilterView.TabIndex = 35
        Me.gbxFilterView.TabStop = False
        '
        'cbxFilterViewBookmarks
        '
        Me.cbxFilterViewBookmarks.Location = New System.Drawing.Point(8, 48)
        Me.cbxFilterViewBookmarks.Name = "cbxFilterViewBookmarks"
        Me.cbxFilterViewBookmarks.Size = New System.Drawing.Size(200, 24)
        Me.cbxFilterViewBookmarks.TabIndex = 1
        Me.cbxFilterViewBookmarks.Text = "Bookmarks"
        Me.cbxFilterViewBookmarks.Visible = False
        '
        'cbxFilterViewOwn
        '
        Me.cbxFilterViewOwn.Location = New System.Drawing.Point(8, 16)
        Me.cbxFilterViewOwn.Name = "cbxFilterViewOwn"
        Me.cbxFilterViewOwn.Size = New System.Drawing.Size(200, 24)
        Me.cbxFilterViewOwn.TabIndex = 1
        Me.cbxFilterViewOwn.Text = "Own Views"
        '
        'rbFilterViews
        '
        Me.rbFilterViews.Location = New System.Drawing.Point(8, 272)
        Me.rbFilterViews.Name = "rbFilterViews"
        Me.rbFilterViews.Size = New System.Drawing.Size(200, 24)
        Me.rbFilterViews.TabIndex = 2
        Me.rbFilterViews.Text = "Views"
        '
        'rbFilterDimensions
        '
        Me.rbFilterDimensions.Location = New System.Drawing.Point(8, 8)
        Me.rbFilterDimensions.Name = "rbFilterDimensions"
        Me.rbFilterDimensions.Size = New System.Drawing.Size(200, 24)
        Me.rbFilterDimensions.TabIndex = 1
        Me.rbFilterDimensions.Text = "Dimensions"
        '
        'gbxFilterDimension
        '
        Me.gbxFilterDimension.Controls.Add(Me.lblDimension)
        Me.gbxFilterDimension.Controls.Add(Me.drdnDimension)
        Me.gbxFilterDimension.Controls.Add(Me.drdnReadMode)
        Me.gbxFilterDimension.Controls.Add(Me.lblReadMode)
        Me.gbxFilterDimension.Controls.Add(Me.drdnTextType)
        Me.gbxFilterDimension.Controls.Add(Me.lblTextType)
        Me.gbxFilterDimension.Controls.Add(Me.cbxDisplayLabel)
        Me.gbxFilterDimension.Controls.Add(Me.cbxDisplayAllEntry)
        Me.gbxFilterDimension.Location = New System.Drawing.Point(24, 32)
        Me.gbxFilterDimension.Name = "gbxFilterDimension"
        Me.gbxFilterDimension.Size = New System.Drawing.Size(250, 224)
        Me.gbxFilterDimension.TabIndex = 33
        Me.gbxFilterDimension.TabStop = False
        '
        'lblDimension
        '
        Me.lblDimension.Location = New System.Drawing.Point(8, 16)
        Me.lblDimension.Name = "lblDimension"
        Me.lblDimension.Size = New System.Drawing.Size(200, 17)
        Me.lblDimension.TabIndex = 0
        Me.lblDimension.Text = "Dimension"
        '
        'drdnDimension
        '
        Me.drdnDimension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnDimension.Location = New System.Drawing.Point(8, 32)
        Me.drdnDimension.Name = "drdnDimension"
        Me.drdnDimension.Size = New System.Drawing.Size(200, 21)
        Me.drdnDimension.TabIndex = 1
        '
        'drdnReadMode
        '
        Me.drdnReadMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnReadMode.Location = New System.Drawing.Point(8, 80)
        Me.drdnReadMode.Name = "drdnReadMode"
        Me.drdnReadMode.Size = New System.Drawing.Size(200, 21)
        Me.drdnReadMode.TabIndex = 2
        '
        'lblReadMode
        '
        Me.lblReadMode.Location = New System.Drawing.Point(8, 64)
        Me.lblReadMode.Name = "lblReadMode"
        Me.lblReadMode.Size = New System.Drawing.Size(200, 18)
        Me.lblReadMode.TabIndex = 0
        Me.lblReadMode.Text = "Read Mode"
        '
        'drdnTextType
        '
        Me.drdnTextType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnTextType.Location = New System.Drawing.Point(8, 128)
        Me.drdnTextType.Name = "drdnTextType"
        Me.drdnTextType.Size = New System.Drawing.Size(200, 21)
        Me.drdnTextType.TabIndex = 3
        '
        'lblTextType
        '
        Me.lblTextType.Location = New System.Drawing.Point(8, 112)
        Me.lblTextType.Name = "lblTextType"
        Me.lblTextType.Size = New System.Drawing.Size(200, 17)
        Me.lblTextType.TabIndex = 0
        Me.lblTextType.Text = "Text Type"
        '
        'cbxDisplayLabel
        '
        Me.cbxDisplayLabel.Location = New System.Drawing.Point(8, 160)
        Me.cbxDisplayLabel.Name = "cbxDisplayLabel"
        Me.cbxDisplayLabel.Size = New System.Drawing.Size(200, 24)
        Me.cbxDisplayLabel.TabIndex = 4
        Me.cbxDisplayLabel.Text = "Display Label"
        '
        'cbxDisplayAllEntry
        '
        Me.cbxDisplayAllEntry.Location = New System.Drawing.Point(8, 192)
        Me.cbxDisplayAllEntry.Name = "cbxDisplayAllEntry"
        Me.cbxDisplayAllEntry.Size = New System.Drawing.Size(200, 24)
        Me.cbxDisplayAllEntry.TabIndex = 5
        Me.cbxDisplayAllEntry.Text = "Display ALL Entry"
        '
        'lblDataProviderInfo
        '
        Me.lblDataProviderInfo.Location = New System.Drawing.Point(8, 16)
        Me.lblDataProviderInfo.Name = "lblDataProviderInfo"
        Me.lblDataProviderInfo.Size = New System.Drawing.Size(352, 192)
        Me.lblDataProviderInfo.TabIndex = 25
        '
        'tabTargetDP
        '
        Me.tabTargetDP.Controls.Add(Me.pTargetDataProviderDisplay)
        Me.tabTargetDP.Location = New System.Drawing.Point(4, 22)
        Me.tabTargetDP.Name = "tabTargetDP"
        Me.tabTargetDP.Size = New System.Drawing.Size(368, 446)
        Me.tabTargetDP.TabIndex = 2
        Me.tabTargetDP.Text = "TargetDataProvider"
        '
        'pTargetDataProviderDisplay
        '
        Me.pTargetDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pTargetDataProviderDisplay.Name = "pTargetDataProviderDisplay"
        Me.pTargetDataProviderDisplay.Size = New System.Drawing.Size(350, 200)
        Me.pTargetDataProviderDisplay.TabIndex = 1
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 536)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 3
        '
        'BExItemDropDownBoxProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(394, 567)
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
        Me.Name = "BExItemDropDownBoxProperties"
        Me.Text = "Dropdown Box Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.pnlGeneralDisplay.ResumeLayout(False)
        Me.tabFilter.ResumeLayout(False)
        Me.pnlTabstrip.ResumeLayout(False)
        Me.pnlDisplay.ResumeLayout(False)
        CType(Me.nupDisplayValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxFilterView.ResumeLayout(False)
        Me.gbxFilterDimension.ResumeLayout(False)
        Me.tabTargetDP.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
