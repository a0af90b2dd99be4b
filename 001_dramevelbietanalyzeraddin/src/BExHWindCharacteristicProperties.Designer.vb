Partial Class BExHWindCharacteristicProperties
	Inherits Form

	'Die Überschreibung des Formulars dient zum Bereinigen der Komponentenliste
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Kann mit dem Windows Form-Designer geändert werden.
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExHWindCharacteristicProperties))
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnOkay = New System.Windows.Forms.Button
		Me.tabCtrlProperties = New System.Windows.Forms.TabControl
		Me.tabGeneral = New System.Windows.Forms.TabPage
		Me.cbxCumulation = New System.Windows.Forms.CheckBox
		Me.cbxDetailsOnSelection = New System.Windows.Forms.CheckBox
		Me.drdnResultAccess = New System.Windows.Forms.ComboBox
		Me.lblResultAcess = New System.Windows.Forms.Label
		Me.lblTextType = New System.Windows.Forms.Label
		Me.drdnSuppressResultRow = New System.Windows.Forms.ComboBox
		Me.drdnSortDirection = New System.Windows.Forms.ComboBox
		Me.drdnSortObject = New System.Windows.Forms.ComboBox
		Me.drdnSortType = New System.Windows.Forms.ComboBox
		Me.drdnTextType = New System.Windows.Forms.ComboBox
		Me.drdnPresentation = New System.Windows.Forms.ComboBox
		Me.lblSuppressResultRows = New System.Windows.Forms.Label
		Me.lblSortDirection = New System.Windows.Forms.Label
		Me.lblSortAccordingTo = New System.Windows.Forms.Label
		Me.lblPresentation = New System.Windows.Forms.Label
		Me.tabAttributes = New System.Windows.Forms.TabPage
		Me.lbxDisplayedAttributes = New System.Windows.Forms.ListBox
		Me.ctmCha = New System.Windows.Forms.ContextMenu
		Me.lblChangeOrder = New System.Windows.Forms.Label
		Me.btnMoveUp = New System.Windows.Forms.Button
		Me.btnMoveDown = New System.Windows.Forms.Button
		Me.lblDisplayedAttributes = New System.Windows.Forms.Label
		Me.lblAttributePool = New System.Windows.Forms.Label
		Me.lbxAttributePool = New System.Windows.Forms.ListBox
		Me.btnMoveUpTotal = New System.Windows.Forms.Button
		Me.btnMoveDownTotal = New System.Windows.Forms.Button
		Me.btnMoveLeft = New System.Windows.Forms.Button
		Me.btnMoveRight = New System.Windows.Forms.Button
		Me.tabHierarchy = New System.Windows.Forms.TabPage
		Me.lbxNodeTypes = New System.Windows.Forms.ListBox
		Me.ctmNode = New System.Windows.Forms.ContextMenu
		Me.drdnHierarchies = New System.Windows.Forms.ComboBox
		Me.lblHierarchyName = New System.Windows.Forms.Label
		Me.cbxHierarchyActive = New System.Windows.Forms.CheckBox
		Me.btnTechnicalNames = New System.Windows.Forms.Button
		Me.ttpChaProp = New System.Windows.Forms.ToolTip(Me.components)
		Me.hlpChaProperties = New System.Windows.Forms.HelpProvider
		Me.tabCtrlProperties.SuspendLayout()
		Me.tabGeneral.SuspendLayout()
		Me.tabAttributes.SuspendLayout()
		Me.tabHierarchy.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(432, 280)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(80, 22)
		Me.btnCancel.TabIndex = 4
		Me.btnCancel.Text = "Cancel"
		'
		'btnOkay
		'
		Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOkay.Location = New System.Drawing.Point(344, 280)
		Me.btnOkay.Name = "btnOkay"
		Me.btnOkay.Size = New System.Drawing.Size(80, 22)
		Me.btnOkay.TabIndex = 3
		Me.btnOkay.Text = "OK"
		'
		'tabCtrlProperties
		'
		Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
		Me.tabCtrlProperties.Controls.Add(Me.tabAttributes)
		Me.tabCtrlProperties.Controls.Add(Me.tabHierarchy)
		Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 8)
		Me.tabCtrlProperties.Name = "tabCtrlProperties"
		Me.tabCtrlProperties.SelectedIndex = 0
		Me.tabCtrlProperties.Size = New System.Drawing.Size(504, 264)
		Me.tabCtrlProperties.TabIndex = 1
		'
		'tabGeneral
		'
		Me.tabGeneral.BackColor = System.Drawing.SystemColors.Control
		Me.tabGeneral.Controls.Add(Me.cbxCumulation)
		Me.tabGeneral.Controls.Add(Me.cbxDetailsOnSelection)
		Me.tabGeneral.Controls.Add(Me.drdnResultAccess)
		Me.tabGeneral.Controls.Add(Me.lblResultAcess)
		Me.tabGeneral.Controls.Add(Me.lblTextType)
		Me.tabGeneral.Controls.Add(Me.drdnSuppressResultRow)
		Me.tabGeneral.Controls.Add(Me.drdnSortDirection)
		Me.tabGeneral.Controls.Add(Me.drdnSortObject)
		Me.tabGeneral.Controls.Add(Me.drdnSortType)
		Me.tabGeneral.Controls.Add(Me.drdnTextType)
		Me.tabGeneral.Controls.Add(Me.drdnPresentation)
		Me.tabGeneral.Controls.Add(Me.lblSuppressResultRows)
		Me.tabGeneral.Controls.Add(Me.lblSortDirection)
		Me.tabGeneral.Controls.Add(Me.lblSortAccordingTo)
		Me.tabGeneral.Controls.Add(Me.lblPresentation)
		Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
		Me.tabGeneral.Name = "tabGeneral"
		Me.tabGeneral.Size = New System.Drawing.Size(496, 238)
		Me.tabGeneral.TabIndex = 0
		Me.tabGeneral.Text = "General"
		'
		'cbxCumulation
		'
		Me.cbxCumulation.Location = New System.Drawing.Point(8, 200)
		Me.cbxCumulation.Name = "cbxCumulation"
		Me.cbxCumulation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbxCumulation.Size = New System.Drawing.Size(206, 24)
		Me.cbxCumulation.TabIndex = 8
		Me.cbxCumulation.Text = "Cumulation"
		'
		'cbxDetailsOnSelection
		'
		Me.cbxDetailsOnSelection.Location = New System.Drawing.Point(220, 200)
		Me.cbxDetailsOnSelection.Name = "cbxDetailsOnSelection"
		Me.cbxDetailsOnSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbxDetailsOnSelection.Size = New System.Drawing.Size(273, 24)
		Me.cbxDetailsOnSelection.TabIndex = 9
		Me.cbxDetailsOnSelection.Text = "Provide Details Only  On Selection"
		'
		'drdnResultAccess
		'
		Me.drdnResultAccess.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnResultAccess.Location = New System.Drawing.Point(8, 168)
		Me.drdnResultAccess.Name = "drdnResultAccess"
		Me.drdnResultAccess.Size = New System.Drawing.Size(250, 21)
		Me.drdnResultAccess.TabIndex = 7
		'
		'lblResultAcess
		'
		Me.lblResultAcess.Location = New System.Drawing.Point(8, 152)
		Me.lblResultAcess.Name = "lblResultAcess"
		Me.lblResultAcess.Size = New System.Drawing.Size(300, 16)
		Me.lblResultAcess.TabIndex = 0
		Me.lblResultAcess.Text = "Result Acess"
		'
		'lblTextType
		'
		Me.lblTextType.Location = New System.Drawing.Point(168, 8)
		Me.lblTextType.Name = "lblTextType"
		Me.lblTextType.Size = New System.Drawing.Size(150, 16)
		Me.lblTextType.TabIndex = 0
		Me.lblTextType.Text = "Text Type"
		'
		'drdnSuppressResultRow
		'
		Me.drdnSuppressResultRow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnSuppressResultRow.Location = New System.Drawing.Point(8, 120)
		Me.drdnSuppressResultRow.Name = "drdnSuppressResultRow"
		Me.drdnSuppressResultRow.Size = New System.Drawing.Size(250, 21)
		Me.drdnSuppressResultRow.TabIndex = 6
		'
		'drdnSortDirection
		'
		Me.drdnSortDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnSortDirection.Location = New System.Drawing.Point(328, 72)
		Me.drdnSortDirection.Name = "drdnSortDirection"
		Me.drdnSortDirection.Size = New System.Drawing.Size(150, 21)
		Me.drdnSortDirection.TabIndex = 5
		'
		'drdnSortObject
		'
		Me.drdnSortObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnSortObject.Location = New System.Drawing.Point(168, 72)
		Me.drdnSortObject.Name = "drdnSortObject"
		Me.drdnSortObject.Size = New System.Drawing.Size(150, 21)
		Me.drdnSortObject.TabIndex = 4
		'
		'drdnSortType
		'
		Me.drdnSortType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnSortType.Location = New System.Drawing.Point(8, 72)
		Me.drdnSortType.Name = "drdnSortType"
		Me.drdnSortType.Size = New System.Drawing.Size(150, 21)
		Me.drdnSortType.TabIndex = 3
		'
		'drdnTextType
		'
		Me.drdnTextType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnTextType.Location = New System.Drawing.Point(168, 24)
		Me.drdnTextType.Name = "drdnTextType"
		Me.drdnTextType.Size = New System.Drawing.Size(150, 21)
		Me.drdnTextType.TabIndex = 2
		'
		'drdnPresentation
		'
		Me.drdnPresentation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnPresentation.Location = New System.Drawing.Point(8, 24)
		Me.drdnPresentation.Name = "drdnPresentation"
		Me.drdnPresentation.Size = New System.Drawing.Size(150, 21)
		Me.drdnPresentation.TabIndex = 1
		'
		'lblSuppressResultRows
		'
		Me.lblSuppressResultRows.Location = New System.Drawing.Point(8, 104)
		Me.lblSuppressResultRows.Name = "lblSuppressResultRows"
		Me.lblSuppressResultRows.Size = New System.Drawing.Size(300, 16)
		Me.lblSuppressResultRows.TabIndex = 0
		Me.lblSuppressResultRows.Text = "Suppress result rows"
		'
		'lblSortDirection
		'
		Me.lblSortDirection.Location = New System.Drawing.Point(328, 56)
		Me.lblSortDirection.Name = "lblSortDirection"
		Me.lblSortDirection.Size = New System.Drawing.Size(150, 16)
		Me.lblSortDirection.TabIndex = 0
		Me.lblSortDirection.Text = "Sort direcetion"
		'
		'lblSortAccordingTo
		'
		Me.lblSortAccordingTo.Location = New System.Drawing.Point(8, 56)
		Me.lblSortAccordingTo.Name = "lblSortAccordingTo"
		Me.lblSortAccordingTo.Size = New System.Drawing.Size(150, 16)
		Me.lblSortAccordingTo.TabIndex = 0
		Me.lblSortAccordingTo.Text = "Sort according to"
		'
		'lblPresentation
		'
		Me.lblPresentation.Location = New System.Drawing.Point(8, 8)
		Me.lblPresentation.Name = "lblPresentation"
		Me.lblPresentation.Size = New System.Drawing.Size(150, 16)
		Me.lblPresentation.TabIndex = 0
		Me.lblPresentation.Text = "Presentation"
		'
		'tabAttributes
		'
		Me.tabAttributes.Controls.Add(Me.lbxDisplayedAttributes)
		Me.tabAttributes.Controls.Add(Me.lblChangeOrder)
		Me.tabAttributes.Controls.Add(Me.btnMoveUp)
		Me.tabAttributes.Controls.Add(Me.btnMoveDown)
		Me.tabAttributes.Controls.Add(Me.lblDisplayedAttributes)
		Me.tabAttributes.Controls.Add(Me.lblAttributePool)
		Me.tabAttributes.Controls.Add(Me.lbxAttributePool)
		Me.tabAttributes.Controls.Add(Me.btnMoveUpTotal)
		Me.tabAttributes.Controls.Add(Me.btnMoveDownTotal)
		Me.tabAttributes.Controls.Add(Me.btnMoveLeft)
		Me.tabAttributes.Controls.Add(Me.btnMoveRight)
		Me.tabAttributes.Location = New System.Drawing.Point(4, 22)
		Me.tabAttributes.Name = "tabAttributes"
		Me.tabAttributes.Size = New System.Drawing.Size(496, 238)
		Me.tabAttributes.TabIndex = 1
		Me.tabAttributes.Text = "Attributes"
		'
		'lbxDisplayedAttributes
		'
		Me.lbxDisplayedAttributes.AllowDrop = True
		Me.lbxDisplayedAttributes.ContextMenu = Me.ctmCha
		Me.lbxDisplayedAttributes.Location = New System.Drawing.Point(258, 24)
		Me.lbxDisplayedAttributes.Name = "lbxDisplayedAttributes"
		Me.lbxDisplayedAttributes.Size = New System.Drawing.Size(220, 160)
		Me.lbxDisplayedAttributes.TabIndex = 4
		'
		'lblChangeOrder
		'
		Me.lblChangeOrder.Location = New System.Drawing.Point(292, 192)
		Me.lblChangeOrder.Name = "lblChangeOrder"
		Me.lblChangeOrder.Size = New System.Drawing.Size(152, 16)
		Me.lblChangeOrder.TabIndex = 0
		Me.lblChangeOrder.Text = "Change Order"
		Me.lblChangeOrder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'btnMoveUp
		'
		Me.btnMoveUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveUp.Image = CType(resources.GetObject("btnMoveUp.Image"), System.Drawing.Image)
		Me.btnMoveUp.Location = New System.Drawing.Point(277, 192)
		Me.btnMoveUp.Name = "btnMoveUp"
		Me.btnMoveUp.Size = New System.Drawing.Size(15, 15)
		Me.btnMoveUp.TabIndex = 6
		'
		'btnMoveDown
		'
		Me.btnMoveDown.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveDown.Image = CType(resources.GetObject("btnMoveDown.Image"), System.Drawing.Image)
		Me.btnMoveDown.Location = New System.Drawing.Point(444, 192)
		Me.btnMoveDown.Name = "btnMoveDown"
		Me.btnMoveDown.Size = New System.Drawing.Size(15, 15)
		Me.btnMoveDown.TabIndex = 7
		'
		'lblDisplayedAttributes
		'
		Me.lblDisplayedAttributes.Location = New System.Drawing.Point(258, 8)
		Me.lblDisplayedAttributes.Name = "lblDisplayedAttributes"
		Me.lblDisplayedAttributes.Size = New System.Drawing.Size(220, 16)
		Me.lblDisplayedAttributes.TabIndex = 0
		Me.lblDisplayedAttributes.Text = "Displayed Attributes"
		'
		'lblAttributePool
		'
		Me.lblAttributePool.Location = New System.Drawing.Point(8, 8)
		Me.lblAttributePool.Name = "lblAttributePool"
		Me.lblAttributePool.Size = New System.Drawing.Size(220, 16)
		Me.lblAttributePool.TabIndex = 0
		Me.lblAttributePool.Text = "Pool of Attributes"
		'
		'lbxAttributePool
		'
		Me.lbxAttributePool.AllowDrop = True
		Me.lbxAttributePool.ContextMenu = Me.ctmCha
		Me.lbxAttributePool.Location = New System.Drawing.Point(8, 24)
		Me.lbxAttributePool.Name = "lbxAttributePool"
		Me.lbxAttributePool.Size = New System.Drawing.Size(220, 160)
		Me.lbxAttributePool.TabIndex = 1
		'
		'btnMoveUpTotal
		'
		Me.btnMoveUpTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveUpTotal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveUpTotal.Image = CType(resources.GetObject("btnMoveUpTotal.Image"), System.Drawing.Image)
		Me.btnMoveUpTotal.Location = New System.Drawing.Point(258, 192)
		Me.btnMoveUpTotal.Name = "btnMoveUpTotal"
		Me.btnMoveUpTotal.Size = New System.Drawing.Size(15, 15)
		Me.btnMoveUpTotal.TabIndex = 5
		'
		'btnMoveDownTotal
		'
		Me.btnMoveDownTotal.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveDownTotal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveDownTotal.Image = CType(resources.GetObject("btnMoveDownTotal.Image"), System.Drawing.Image)
		Me.btnMoveDownTotal.Location = New System.Drawing.Point(463, 192)
		Me.btnMoveDownTotal.Name = "btnMoveDownTotal"
		Me.btnMoveDownTotal.Size = New System.Drawing.Size(15, 15)
		Me.btnMoveDownTotal.TabIndex = 8
		Me.btnMoveDownTotal.TextAlign = System.Drawing.ContentAlignment.TopLeft
		'
		'btnMoveLeft
		'
		Me.btnMoveLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveLeft.Image = CType(resources.GetObject("btnMoveLeft.Image"), System.Drawing.Image)
		Me.btnMoveLeft.Location = New System.Drawing.Point(232, 108)
		Me.btnMoveLeft.Name = "btnMoveLeft"
		Me.btnMoveLeft.Size = New System.Drawing.Size(22, 22)
		Me.btnMoveLeft.TabIndex = 3
		Me.btnMoveLeft.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'btnMoveRight
		'
		Me.btnMoveRight.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnMoveRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMoveRight.Image = CType(resources.GetObject("btnMoveRight.Image"), System.Drawing.Image)
		Me.btnMoveRight.Location = New System.Drawing.Point(232, 78)
		Me.btnMoveRight.Name = "btnMoveRight"
		Me.btnMoveRight.Size = New System.Drawing.Size(22, 22)
		Me.btnMoveRight.TabIndex = 2
		'
		'tabHierarchy
		'
		Me.tabHierarchy.Controls.Add(Me.lbxNodeTypes)
		Me.tabHierarchy.Controls.Add(Me.drdnHierarchies)
		Me.tabHierarchy.Controls.Add(Me.lblHierarchyName)
		Me.tabHierarchy.Controls.Add(Me.cbxHierarchyActive)
		Me.tabHierarchy.Location = New System.Drawing.Point(4, 22)
		Me.tabHierarchy.Name = "tabHierarchy"
		Me.tabHierarchy.Size = New System.Drawing.Size(496, 238)
		Me.tabHierarchy.TabIndex = 2
		Me.tabHierarchy.Text = "Hierarchy"
		'
		'lbxNodeTypes
		'
		Me.lbxNodeTypes.ContextMenu = Me.ctmNode
		Me.lbxNodeTypes.Location = New System.Drawing.Point(8, 88)
		Me.lbxNodeTypes.Name = "lbxNodeTypes"
		Me.lbxNodeTypes.Size = New System.Drawing.Size(400, 134)
		Me.lbxNodeTypes.TabIndex = 4
		'
		'drdnHierarchies
		'
		Me.drdnHierarchies.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.drdnHierarchies.Location = New System.Drawing.Point(8, 24)
		Me.drdnHierarchies.Name = "drdnHierarchies"
		Me.drdnHierarchies.Size = New System.Drawing.Size(400, 21)
		Me.drdnHierarchies.TabIndex = 1
		'
		'lblHierarchyName
		'
		Me.lblHierarchyName.Location = New System.Drawing.Point(8, 8)
		Me.lblHierarchyName.Name = "lblHierarchyName"
		Me.lblHierarchyName.Size = New System.Drawing.Size(400, 16)
		Me.lblHierarchyName.TabIndex = 0
		Me.lblHierarchyName.Text = "Hierarchy Name"
		'
		'cbxHierarchyActive
		'
		Me.cbxHierarchyActive.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cbxHierarchyActive.Location = New System.Drawing.Point(8, 56)
		Me.cbxHierarchyActive.Name = "cbxHierarchyActive"
		Me.cbxHierarchyActive.Size = New System.Drawing.Size(400, 24)
		Me.cbxHierarchyActive.TabIndex = 2
		Me.cbxHierarchyActive.Text = "active"
		'
		'btnTechnicalNames
		'
		Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnTechnicalNames.Image = CType(resources.GetObject("btnTechnicalNames.Image"), System.Drawing.Image)
		Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 280)
		Me.btnTechnicalNames.Name = "btnTechnicalNames"
		Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
		Me.btnTechnicalNames.TabIndex = 2
		'
		'BExHWindCharacteristicProperties
		'
		Me.AcceptButton = Me.btnOkay
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(522, 311)
		Me.Controls.Add(Me.btnTechnicalNames)
		Me.Controls.Add(Me.tabCtrlProperties)
		Me.Controls.Add(Me.btnOkay)
		Me.Controls.Add(Me.btnCancel)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "BExHWindCharacteristicProperties"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Properties of characteristic"
		Me.tabCtrlProperties.ResumeLayout(False)
		Me.tabGeneral.ResumeLayout(False)
		Me.tabAttributes.ResumeLayout(False)
		Me.tabHierarchy.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

	Private WithEvents drdnHierarchies As System.Windows.Forms.ComboBox
	Private WithEvents btnMoveLeft As System.Windows.Forms.Button
	Private WithEvents btnMoveRight As System.Windows.Forms.Button
	Private WithEvents btnTechnicalNames As System.Windows.Forms.Button
	Private WithEvents lblHierarchyName As System.Windows.Forms.Label
	Private WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents ttpChaProp As System.Windows.Forms.ToolTip
	Friend WithEvents hlpChaProperties As System.Windows.Forms.HelpProvider
	Friend WithEvents lbxAttributePool As System.Windows.Forms.ListBox
	Friend WithEvents lblAttributePool As System.Windows.Forms.Label
	Friend WithEvents lblDisplayedAttributes As System.Windows.Forms.Label
	Friend WithEvents lblChangeOrder As System.Windows.Forms.Label
	Friend WithEvents lbxDisplayedAttributes As System.Windows.Forms.ListBox
	Friend WithEvents btnMoveUp As System.Windows.Forms.Button
	Friend WithEvents btnMoveDown As System.Windows.Forms.Button
	Private WithEvents btnMoveUpTotal As System.Windows.Forms.Button
	Private WithEvents btnMoveDownTotal As System.Windows.Forms.Button
	Friend WithEvents lbxNodeTypes As System.Windows.Forms.ListBox
	Friend WithEvents ctmCha As System.Windows.Forms.ContextMenu
	Friend WithEvents ctmNode As System.Windows.Forms.ContextMenu
	Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
	Private WithEvents tabGeneral As System.Windows.Forms.TabPage
	Private WithEvents tabAttributes As System.Windows.Forms.TabPage
	Private WithEvents tabHierarchy As System.Windows.Forms.TabPage
	Friend WithEvents cbxDetailsOnSelection As System.Windows.Forms.CheckBox
	Friend WithEvents lblResultAcess As System.Windows.Forms.Label
	Friend WithEvents lblTextType As System.Windows.Forms.Label
	Private WithEvents drdnSortDirection As System.Windows.Forms.ComboBox
	Private WithEvents drdnSortObject As System.Windows.Forms.ComboBox
	Private WithEvents drdnSortType As System.Windows.Forms.ComboBox
	Private WithEvents lblSuppressResultRows As System.Windows.Forms.Label
	Private WithEvents lblSortDirection As System.Windows.Forms.Label
	Private WithEvents lblSortAccordingTo As System.Windows.Forms.Label
	Private WithEvents lblPresentation As System.Windows.Forms.Label
	Private WithEvents drdnTextType As System.Windows.Forms.ComboBox
	Private WithEvents drdnPresentation As System.Windows.Forms.ComboBox
	Friend WithEvents drdnResultAccess As System.Windows.Forms.ComboBox
	Private WithEvents drdnSuppressResultRow As System.Windows.Forms.ComboBox
	Private WithEvents cbxHierarchyActive As System.Windows.Forms.CheckBox
	Friend WithEvents cbxCumulation As System.Windows.Forms.CheckBox
	Private WithEvents btnOkay As System.Windows.Forms.Button
End Class
