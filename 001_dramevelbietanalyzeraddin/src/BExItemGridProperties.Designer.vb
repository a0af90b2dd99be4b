Partial Class BExItemGridProperties
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Private WithEvents cbxFormula As System.Windows.Forms.CheckBox
    Private WithEvents cbxFormat As System.Windows.Forms.CheckBox
    Private WithEvents cbxCellProtection As System.Windows.Forms.CheckBox
    Private WithEvents cbxNavigation As System.Windows.Forms.CheckBox
    Private WithEvents cbxAutoFit As System.Windows.Forms.CheckBox
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents tabCharts As System.Windows.Forms.TabPage
    Private WithEvents tabCustomContextMenu As System.Windows.Forms.TabPage
    Private WithEvents tabClipping As System.Windows.Forms.TabPage
    Private WithEvents tabTargetDP As System.Windows.Forms.TabPage
    Private WithEvents tabContextMenu As System.Windows.Forms.TabPage
    Friend WithEvents ttpGridProperty As System.Windows.Forms.ToolTip
    Friend WithEvents cbxDisplaySortIcons As System.Windows.Forms.CheckBox
    Friend WithEvents hlpGrid As System.Windows.Forms.HelpProvider
    Friend WithEvents cbxSuppressNewLines As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDoNotDeleteNumberFormat As System.Windows.Forms.CheckBox
    Friend WithEvents gbxBehaviour As System.Windows.Forms.GroupBox
    Friend WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Private WithEvents pRangeDisplay As BExRangeDisplay
    Private WithEvents tabCtrlProperties As System.Windows.Forms.TabControl
    Private WithEvents pClippingDisplay As BExClippingDisplay
    Private WithEvents pTargetDataProviderDisplay As BExTargetDataProviderDisplay
    Private WithEvents pCustomContextMenuDisplay As BExCustomContextMenuDisplay
    Private WithEvents pAssociatedChartsDisplay As BExAssociatedChartsDisplay
    Friend WithEvents pContextMenuDisplay As BExContextMenuDisplay
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents cbxAdjustPrintArea As CheckBox
    Friend WithEvents cbxDrillDownWhenConvertToFormula As CheckBox
    Friend WithEvents rdNone As RadioButton
    Friend WithEvents gbxHierarchyDisplay As GroupBox
    Friend WithEvents rdText As RadioButton
    Friend WithEvents rdIcon As RadioButton
    Friend WithEvents cbxShowCommentsAsExcelComments As CheckBox
    Friend WithEvents cbxHighlightStructureMembers As CheckBox
    Friend WithEvents cbxReferenceKeys As CheckBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemGridProperties))
        Me.lblItemName = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.tbxItemName = New System.Windows.Forms.TextBox()
        Me.tabCtrlProperties = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.gbxBehaviour = New System.Windows.Forms.GroupBox()
        Me.gbxHierarchyDisplay = New System.Windows.Forms.GroupBox()
        Me.pDataProviderDisplay = New BExDataProviderDisplay()
        Me.pRangeDisplay = New BExRangeDisplay()
        Me.rdNone = New System.Windows.Forms.RadioButton()
        Me.rdText = New System.Windows.Forms.RadioButton()
        Me.rdIcon = New System.Windows.Forms.RadioButton()
        Me.pAssociatedChartsDisplay = New BExAssociatedChartsDisplay()
        Me.pCustomContextMenuDisplay = New BExCustomContextMenuDisplay()
        Me.pClippingDisplay = New BExClippingDisplay()
        Me.pContextMenuDisplay = New BExContextMenuDisplay()
        Me.cbxReferenceKeys = New System.Windows.Forms.CheckBox()
        Me.cbxDrillDownWhenConvertToFormula = New System.Windows.Forms.CheckBox()
        Me.cbxDoNotDeleteNumberFormat = New System.Windows.Forms.CheckBox()
        Me.cbxSuppressNewLines = New System.Windows.Forms.CheckBox()
        Me.cbxDisplaySortIcons = New System.Windows.Forms.CheckBox()
        Me.cbxFormula = New System.Windows.Forms.CheckBox()
        Me.cbxAdjustPrintArea = New System.Windows.Forms.CheckBox()
        Me.cbxCellProtection = New System.Windows.Forms.CheckBox()
        Me.cbxFormat = New System.Windows.Forms.CheckBox()
        Me.cbxNavigation = New System.Windows.Forms.CheckBox()
        Me.cbxAutoFit = New System.Windows.Forms.CheckBox()
        Me.tabCharts = New System.Windows.Forms.TabPage()
        Me.tabCustomContextMenu = New System.Windows.Forms.TabPage()
        Me.tabTargetDP = New System.Windows.Forms.TabPage()
        Me.pTargetDataProviderDisplay = New BExTargetDataProviderDisplay()
        Me.tabClipping = New System.Windows.Forms.TabPage()
        Me.tabContextMenu = New System.Windows.Forms.TabPage()
        Me.ttpGridProperty = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpGrid = New System.Windows.Forms.HelpProvider()
        Me.cbxShowCommentsAsExcelComments = New System.Windows.Forms.CheckBox()
        Me.cbxHighlightStructureMembers = New System.Windows.Forms.CheckBox()
        Me.tabCtrlProperties.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.gbxBehaviour.SuspendLayout()
        Me.gbxHierarchyDisplay.SuspendLayout()
        Me.tabCharts.SuspendLayout()
        Me.tabCustomContextMenu.SuspendLayout()
        Me.tabTargetDP.SuspendLayout()
        Me.tabClipping.SuspendLayout()
        Me.tabContextMenu.SuspendLayout()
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
        Me.btnCancel.Location = New System.Drawing.Point(648, 392)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(560, 392)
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
        Me.tbxItemName.TabIndex = 1
        '
        'tabCtrlProperties
        '
        Me.tabCtrlProperties.Controls.Add(Me.tabGeneral)
        Me.tabCtrlProperties.Controls.Add(Me.tabCharts)
        Me.tabCtrlProperties.Controls.Add(Me.tabCustomContextMenu)
        Me.tabCtrlProperties.Controls.Add(Me.tabTargetDP)
        Me.tabCtrlProperties.Controls.Add(Me.tabClipping)
        Me.tabCtrlProperties.Controls.Add(Me.tabContextMenu)
        Me.tabCtrlProperties.Location = New System.Drawing.Point(8, 56)
        Me.tabCtrlProperties.Name = "tabCtrlProperties"
        Me.tabCtrlProperties.SelectedIndex = 0
        Me.tabCtrlProperties.Size = New System.Drawing.Size(720, 324)
        Me.tabCtrlProperties.TabIndex = 1
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.gbxBehaviour)
        Me.tabGeneral.Controls.Add(Me.pDataProviderDisplay)
        Me.tabGeneral.Controls.Add(Me.pRangeDisplay)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(712, 298)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'gbxBehaviour
        '
        Me.gbxBehaviour.Controls.Add(Me.cbxHighlightStructureMembers)
        Me.gbxBehaviour.Controls.Add(Me.cbxShowCommentsAsExcelComments)
        Me.gbxBehaviour.Controls.Add(Me.gbxHierarchyDisplay)
        Me.gbxBehaviour.Controls.Add(Me.cbxReferenceKeys)
        Me.gbxBehaviour.Controls.Add(Me.cbxDrillDownWhenConvertToFormula)
        Me.gbxBehaviour.Controls.Add(Me.cbxDoNotDeleteNumberFormat)
        Me.gbxBehaviour.Controls.Add(Me.cbxSuppressNewLines)
        Me.gbxBehaviour.Controls.Add(Me.cbxDisplaySortIcons)
        Me.gbxBehaviour.Controls.Add(Me.cbxFormula)
        Me.gbxBehaviour.Controls.Add(Me.cbxAdjustPrintArea)
        Me.gbxBehaviour.Controls.Add(Me.cbxCellProtection)
        Me.gbxBehaviour.Controls.Add(Me.cbxFormat)
        Me.gbxBehaviour.Controls.Add(Me.cbxNavigation)
        Me.gbxBehaviour.Controls.Add(Me.cbxAutoFit)
        Me.gbxBehaviour.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxBehaviour.Location = New System.Drawing.Point(8, 104)
        Me.gbxBehaviour.Name = "gbxBehaviour"
        Me.gbxBehaviour.Size = New System.Drawing.Size(696, 193)
        Me.gbxBehaviour.TabIndex = 3
        Me.gbxBehaviour.TabStop = False
        Me.gbxBehaviour.Text = "Behavior"
        '
        'cbxShowCommentsAsExcelComments
        '
        Me.cbxShowCommentsAsExcelComments.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxShowCommentsAsExcelComments.Location = New System.Drawing.Point(8, 136)
        Me.cbxShowCommentsAsExcelComments.Name = "cbxShowCommentsAsExcelComments"
        Me.cbxShowCommentsAsExcelComments.Size = New System.Drawing.Size(260, 24)
        Me.cbxShowCommentsAsExcelComments.TabIndex = 6
        Me.cbxShowCommentsAsExcelComments.Text = "Show Comments As Excel Comments"
        '
        'gbxHierarchyDisplay
        '
        Me.gbxHierarchyDisplay.Controls.Add(Me.rdNone)
        Me.gbxHierarchyDisplay.Controls.Add(Me.rdText)
        Me.gbxHierarchyDisplay.Controls.Add(Me.rdIcon)
        Me.gbxHierarchyDisplay.Location = New System.Drawing.Point(288, 88)
        Me.gbxHierarchyDisplay.Name = "gbxHierarchyDisplay"
        Me.gbxHierarchyDisplay.Size = New System.Drawing.Size(402, 48)
        Me.gbxHierarchyDisplay.TabIndex = 11
        Me.gbxHierarchyDisplay.TabStop = False
        Me.gbxHierarchyDisplay.Text = "Display Hierarchy Icons"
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
        'pRangeDisplay
        '
        Me.pRangeDisplay.Location = New System.Drawing.Point(8, 56)
        Me.pRangeDisplay.Name = "pRangeDisplay"
        Me.pRangeDisplay.Range = ""
        Me.pRangeDisplay.Size = New System.Drawing.Size(300, 48)
        Me.pRangeDisplay.TabIndex = 2
        '
        'rdNone
        '
        Me.rdNone.Location = New System.Drawing.Point(6, 16)
        Me.rdNone.Name = "rdNone"
        Me.rdNone.Size = New System.Drawing.Size(127, 23)
        Me.rdNone.TabIndex = 1
        Me.rdNone.TabStop = True
        Me.rdNone.Text = "None"
        Me.rdNone.UseVisualStyleBackColor = True
        '
        'rdText
        '
        Me.rdText.Location = New System.Drawing.Point(273, 19)
        Me.rdText.Name = "rdText"
        Me.rdText.Size = New System.Drawing.Size(123, 17)
        Me.rdText.TabIndex = 3
        Me.rdText.TabStop = True
        Me.rdText.Text = "+/-"
        Me.rdText.UseVisualStyleBackColor = True
        '
        'rdIcon
        '
        Me.rdIcon.Location = New System.Drawing.Point(139, 19)
        Me.rdIcon.Name = "rdIcon"
        Me.rdIcon.Size = New System.Drawing.Size(122, 17)
        Me.rdIcon.TabIndex = 2
        Me.rdIcon.TabStop = True
        Me.rdIcon.Text = "Display Icons"
        Me.rdIcon.UseVisualStyleBackColor = True
        '
        'tabCharts
        '
        Me.tabCharts.Controls.Add(Me.pAssociatedChartsDisplay)
        Me.tabCharts.Location = New System.Drawing.Point(4, 22)
        Me.tabCharts.Name = "tabCharts"
        Me.tabCharts.Size = New System.Drawing.Size(712, 298)
        Me.tabCharts.TabIndex = 3
        Me.tabCharts.Text = "Associated Charts"
        '
        'pAssociatedChartsDisplay
        '
        Me.pAssociatedChartsDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pAssociatedChartsDisplay.Name = "pAssociatedChartsDisplay"
        Me.pAssociatedChartsDisplay.Size = New System.Drawing.Size(620, 304)
        Me.pAssociatedChartsDisplay.TabIndex = 0
        '
        'tabCustomContextMenu
        '
        Me.tabCustomContextMenu.Controls.Add(Me.pCustomContextMenuDisplay)
        Me.tabCustomContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabCustomContextMenu.Name = "tabCustomContextMenu"
        Me.tabCustomContextMenu.Size = New System.Drawing.Size(712, 298)
        Me.tabCustomContextMenu.TabIndex = 4
        Me.tabCustomContextMenu.Text = "CustomContextMenu"
        '
        'pCustomContextMenuDisplay
        '
        Me.pCustomContextMenuDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pCustomContextMenuDisplay.Name = "pCustomContextMenuDisplay"
        Me.pCustomContextMenuDisplay.Size = New System.Drawing.Size(696, 304)
        Me.pCustomContextMenuDisplay.TabIndex = 1
        '
        'tabTargetDP
        '
        Me.tabTargetDP.Controls.Add(Me.pTargetDataProviderDisplay)
        Me.tabTargetDP.Location = New System.Drawing.Point(4, 22)
        Me.tabTargetDP.Name = "tabTargetDP"
        Me.tabTargetDP.Size = New System.Drawing.Size(712, 298)
        Me.tabTargetDP.TabIndex = 2
        Me.tabTargetDP.Text = "Target DataProvider"
        '
        'pTargetDataProviderDisplay
        '
        Me.pTargetDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pTargetDataProviderDisplay.Name = "pTargetDataProviderDisplay"
        Me.pTargetDataProviderDisplay.Size = New System.Drawing.Size(696, 304)
        Me.pTargetDataProviderDisplay.TabIndex = 1
        '
        'tabClipping
        '
        Me.tabClipping.Controls.Add(Me.pClippingDisplay)
        Me.tabClipping.Location = New System.Drawing.Point(4, 22)
        Me.tabClipping.Name = "tabClipping"
        Me.tabClipping.Size = New System.Drawing.Size(712, 298)
        Me.tabClipping.TabIndex = 5
        Me.tabClipping.Text = "Clipping"
        '
        'pClippingDisplay
        '
        Me.pClippingDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pClippingDisplay.Name = "pClippingDisplay"
        Me.pClippingDisplay.Size = New System.Drawing.Size(620, 120)
        Me.pClippingDisplay.TabIndex = 1
        '
        'tabContextMenu
        '
        Me.tabContextMenu.Controls.Add(Me.pContextMenuDisplay)
        Me.tabContextMenu.Location = New System.Drawing.Point(4, 22)
        Me.tabContextMenu.Name = "tabContextMenu"
        Me.tabContextMenu.Size = New System.Drawing.Size(712, 298)
        Me.tabContextMenu.TabIndex = 1
        Me.tabContextMenu.Text = "ContextMenu"
        '
        'pContextMenuDisplay
        '
        Me.pContextMenuDisplay.Location = New System.Drawing.Point(8, 8)
        Me.pContextMenuDisplay.Name = "pContextMenuDisplay"
        Me.pContextMenuDisplay.Size = New System.Drawing.Size(300, 200)
        Me.pContextMenuDisplay.TabIndex = 1
        '
        'cbxReferenceKeys
        '
        Me.cbxReferenceKeys.Enabled = False
        Me.cbxReferenceKeys.Location = New System.Drawing.Point(136, 16)
        Me.cbxReferenceKeys.Name = "cbxReferenceKeys"
        Me.cbxReferenceKeys.Size = New System.Drawing.Size(144, 24)
        Me.cbxReferenceKeys.TabIndex = 12
        Me.cbxReferenceKeys.Text = "Reference Keys"
        '
        'cbxDrillDownWhenConvertToFormula
        '
        Me.cbxDrillDownWhenConvertToFormula.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDrillDownWhenConvertToFormula.Location = New System.Drawing.Point(8, 159)
        Me.cbxDrillDownWhenConvertToFormula.Name = "cbxDrillDownWhenConvertToFormula"
        Me.cbxDrillDownWhenConvertToFormula.Size = New System.Drawing.Size(260, 24)
        Me.cbxDrillDownWhenConvertToFormula.TabIndex = 7
        Me.cbxDrillDownWhenConvertToFormula.Text = "Drill Dow On Convert To Formula"
        '
        'cbxDoNotDeleteNumberFormat
        '
        Me.cbxDoNotDeleteNumberFormat.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDoNotDeleteNumberFormat.Location = New System.Drawing.Point(288, 136)
        Me.cbxDoNotDeleteNumberFormat.Name = "cbxDoNotDeleteNumberFormat"
        Me.cbxDoNotDeleteNumberFormat.Size = New System.Drawing.Size(400, 24)
        Me.cbxDoNotDeleteNumberFormat.TabIndex = 12
        Me.cbxDoNotDeleteNumberFormat.Text = "Do Not Delete Number Format When Converting to Formula"
        '
        'cbxSuppressNewLines
        '
        Me.cbxSuppressNewLines.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxSuppressNewLines.Location = New System.Drawing.Point(8, 112)
        Me.cbxSuppressNewLines.Name = "cbxSuppressNewLines"
        Me.cbxSuppressNewLines.Size = New System.Drawing.Size(260, 24)
        Me.cbxSuppressNewLines.TabIndex = 5
        Me.cbxSuppressNewLines.Text = "Suppress New Lines"
        '
        'cbxDisplaySortIcons
        '
        Me.cbxDisplaySortIcons.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplaySortIcons.Location = New System.Drawing.Point(8, 88)
        Me.cbxDisplaySortIcons.Name = "cbxDisplaySortIcons"
        Me.cbxDisplaySortIcons.Size = New System.Drawing.Size(260, 24)
        Me.cbxDisplaySortIcons.TabIndex = 4
        Me.cbxDisplaySortIcons.Text = "Display Sort Icons"
        '
        'cbxFormula
        '
        Me.cbxFormula.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxFormula.Location = New System.Drawing.Point(8, 16)
        Me.cbxFormula.Name = "cbxFormula"
        Me.cbxFormula.Size = New System.Drawing.Size(260, 24)
        Me.cbxFormula.TabIndex = 1
        Me.cbxFormula.Text = "Formula"
        '
        'cbxAdjustPrintArea
        '
        Me.cbxAdjustPrintArea.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAdjustPrintArea.Location = New System.Drawing.Point(8, 40)
        Me.cbxAdjustPrintArea.Name = "cbxAdjustPrintArea"
        Me.cbxAdjustPrintArea.Size = New System.Drawing.Size(260, 24)
        Me.cbxAdjustPrintArea.TabIndex = 2
        Me.cbxAdjustPrintArea.Text = "Adjust Print Area"
        '
        'cbxCellProtection
        '
        Me.cbxCellProtection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxCellProtection.Location = New System.Drawing.Point(8, 64)
        Me.cbxCellProtection.Name = "cbxCellProtection"
        Me.cbxCellProtection.Size = New System.Drawing.Size(260, 24)
        Me.cbxCellProtection.TabIndex = 3
        Me.cbxCellProtection.Text = "Cell Protection"
        '
        'cbxFormat
        '
        Me.cbxFormat.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxFormat.Location = New System.Drawing.Point(288, 16)
        Me.cbxFormat.Name = "cbxFormat"
        Me.cbxFormat.Size = New System.Drawing.Size(400, 24)
        Me.cbxFormat.TabIndex = 8
        Me.cbxFormat.Text = "Format"
        '
        'cbxNavigation
        '
        Me.cbxNavigation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxNavigation.Location = New System.Drawing.Point(288, 40)
        Me.cbxNavigation.Name = "cbxNavigation"
        Me.cbxNavigation.Size = New System.Drawing.Size(400, 24)
        Me.cbxNavigation.TabIndex = 9
        Me.cbxNavigation.Text = "Navigation"
        '
        'cbxAutoFit
        '
        Me.cbxAutoFit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoFit.Location = New System.Drawing.Point(288, 64)
        Me.cbxAutoFit.Name = "cbxAutoFit"
        Me.cbxAutoFit.Size = New System.Drawing.Size(400, 24)
        Me.cbxAutoFit.TabIndex = 10
        Me.cbxAutoFit.Text = "Autofit"
        '
        'cbxHighlightStructureMembers
        '
        Me.cbxHighlightStructureMembers.AutoSize = True
        Me.cbxHighlightStructureMembers.Location = New System.Drawing.Point(288, 163)
        Me.cbxHighlightStructureMembers.Name = "cbxHighlightStructureMembers"
        Me.cbxHighlightStructureMembers.Size = New System.Drawing.Size(159, 17)
        Me.cbxHighlightStructureMembers.TabIndex = 13
        Me.cbxHighlightStructureMembers.Text = "Highlight Structure Members"
        Me.cbxHighlightStructureMembers.UseVisualStyleBackColor = True
        '
        'BExItemGridProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(744, 421)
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
        Me.Name = "BExItemGridProperties"
        Me.Text = "Item Properties"
        Me.tabCtrlProperties.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.gbxBehaviour.ResumeLayout(False)
        Me.gbxBehaviour.PerformLayout()
        Me.gbxHierarchyDisplay.ResumeLayout(False)
        Me.tabCharts.ResumeLayout(False)
        Me.tabCustomContextMenu.ResumeLayout(False)
        Me.tabTargetDP.ResumeLayout(False)
        Me.tabClipping.ResumeLayout(False)
        Me.tabContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
