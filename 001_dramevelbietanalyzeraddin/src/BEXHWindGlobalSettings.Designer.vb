<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BEXHWindGlobalSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    Friend WithEvents cbxRecordTrace As System.Windows.Forms.CheckBox
    Friend WithEvents btnDisplayTrace As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents ttpGlobalSetting As System.Windows.Forms.ToolTip
    Friend WithEvents cbxKeepStatistic As System.Windows.Forms.CheckBox
    Friend WithEvents tbxCurrentDefaultWorkbook As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrentDefaultWorkbook As System.Windows.Forms.Label
    Friend WithEvents tbxTraceFileName As System.Windows.Forms.TextBox
    Friend WithEvents lblTraceFileName As System.Windows.Forms.Label
    Friend WithEvents cbxLaunchLegacyVersion As System.Windows.Forms.CheckBox
    Friend WithEvents cbxLogOnWithGuiAttached As System.Windows.Forms.CheckBox
    Friend WithEvents hlpGlobalSettings As System.Windows.Forms.HelpProvider
    Friend WithEvents lblDelayCancelPopup As System.Windows.Forms.Label
    Friend WithEvents nudDelayCancelPopup As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxDebugLevel As System.Windows.Forms.CheckBox
    Friend WithEvents tabCtrlGlobalSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabBehaviour As System.Windows.Forms.TabPage
    Friend WithEvents cbxDisplaySystemName As System.Windows.Forms.CheckBox
    Friend WithEvents nudMaxNumberOfObjects As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxNumberOfObjects As System.Windows.Forms.Label
    Friend WithEvents tabDefaultWorkbook As System.Windows.Forms.TabPage
    Friend WithEvents cbxGlobalDefaultWorkbook As System.Windows.Forms.CheckBox
    Friend WithEvents btnUseSAPAsDefaultWorkbook As System.Windows.Forms.Button
    Friend WithEvents btnUseDefaultAsDefaultWorkbook As System.Windows.Forms.Button
    Friend WithEvents btnUseCurrentAsDefaultWorkbook As System.Windows.Forms.Button
    Friend WithEvents tabTrace As System.Windows.Forms.TabPage
    Friend WithEvents tabStatistic As System.Windows.Forms.TabPage
    Friend WithEvents btnDisplayStatisticInfo As System.Windows.Forms.Button
    Friend WithEvents cbxLaunchAddinWithExcel As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatisticInfo As System.Windows.Forms.Label
    Friend WithEvents cbxNoExitMacros As System.Windows.Forms.CheckBox
    Friend WithEvents cbxRepairMode As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDisplayMsgAutomatically As System.Windows.Forms.CheckBox
    Friend WithEvents cbxUseXLSFileFormat As System.Windows.Forms.CheckBox
    Friend WithEvents cbxGlobalSingleDPRefresh As System.Windows.Forms.CheckBox
    Friend WithEvents txtStatisticInfoForAccessibility As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BEXHWindGlobalSettings))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.btnDisplayTrace = New System.Windows.Forms.Button()
        Me.cbxRecordTrace = New System.Windows.Forms.CheckBox()
        Me.ttpGlobalSetting = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabCtrlGlobalSettings = New System.Windows.Forms.TabControl()
        Me.tabBehaviour = New System.Windows.Forms.TabPage()
        Me.cbxGlobalSingleDPRefresh = New System.Windows.Forms.CheckBox()
        Me.cbxDisplayMsgAutomatically = New System.Windows.Forms.CheckBox()
        Me.cbxRepairMode = New System.Windows.Forms.CheckBox()
        Me.cbxNoExitMacros = New System.Windows.Forms.CheckBox()
        Me.cbxDebugLevel = New System.Windows.Forms.CheckBox()
        Me.lblDelayCancelPopup = New System.Windows.Forms.Label()
        Me.nudDelayCancelPopup = New System.Windows.Forms.NumericUpDown()
        Me.cbxLaunchAddinWithExcel = New System.Windows.Forms.CheckBox()
        Me.cbxDisplaySystemName = New System.Windows.Forms.CheckBox()
        Me.cbxLaunchLegacyVersion = New System.Windows.Forms.CheckBox()
        Me.nudMaxNumberOfObjects = New System.Windows.Forms.NumericUpDown()
        Me.cbxLogOnWithGuiAttached = New System.Windows.Forms.CheckBox()
        Me.lblMaxNumberOfObjects = New System.Windows.Forms.Label()
        Me.tabDefaultWorkbook = New System.Windows.Forms.TabPage()
        Me.cbxUseXLSFileFormat = New System.Windows.Forms.CheckBox()
        Me.cbxGlobalDefaultWorkbook = New System.Windows.Forms.CheckBox()
        Me.lblCurrentDefaultWorkbook = New System.Windows.Forms.Label()
        Me.tbxCurrentDefaultWorkbook = New System.Windows.Forms.TextBox()
        Me.btnUseSAPAsDefaultWorkbook = New System.Windows.Forms.Button()
        Me.btnUseDefaultAsDefaultWorkbook = New System.Windows.Forms.Button()
        Me.btnUseCurrentAsDefaultWorkbook = New System.Windows.Forms.Button()
        Me.tabTrace = New System.Windows.Forms.TabPage()
        Me.lblTraceFileName = New System.Windows.Forms.Label()
        Me.tbxTraceFileName = New System.Windows.Forms.TextBox()
        Me.tabStatistic = New System.Windows.Forms.TabPage()
        Me.txtStatisticInfoForAccessibility = New System.Windows.Forms.TextBox()
        Me.lblStatisticInfo = New System.Windows.Forms.Label()
        Me.cbxKeepStatistic = New System.Windows.Forms.CheckBox()
        Me.btnDisplayStatisticInfo = New System.Windows.Forms.Button()
        Me.hlpGlobalSettings = New System.Windows.Forms.HelpProvider()
        Me.tabCtrlGlobalSettings.SuspendLayout()
        Me.tabBehaviour.SuspendLayout()
        CType(Me.nudDelayCancelPopup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxNumberOfObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDefaultWorkbook.SuspendLayout()
        Me.tabTrace.SuspendLayout()
        Me.tabStatistic.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(398, 317)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(308, 317)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 11
        Me.btnOkay.Text = "OK"
        '
        'btnDisplayTrace
        '
        Me.btnDisplayTrace.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDisplayTrace.Location = New System.Drawing.Point(8, 88)
        Me.btnDisplayTrace.Name = "btnDisplayTrace"
        Me.btnDisplayTrace.Size = New System.Drawing.Size(140, 22)
        Me.btnDisplayTrace.TabIndex = 3
        Me.btnDisplayTrace.Text = "Display Trace"
        '
        'cbxRecordTrace
        '
        Me.cbxRecordTrace.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxRecordTrace.Location = New System.Drawing.Point(8, 56)
        Me.cbxRecordTrace.Name = "cbxRecordTrace"
        Me.cbxRecordTrace.Size = New System.Drawing.Size(400, 24)
        Me.cbxRecordTrace.TabIndex = 2
        Me.cbxRecordTrace.Text = "Record Trace"
        '
        'tabCtrlGlobalSettings
        '
        Me.tabCtrlGlobalSettings.Controls.Add(Me.tabBehaviour)
        Me.tabCtrlGlobalSettings.Controls.Add(Me.tabDefaultWorkbook)
        Me.tabCtrlGlobalSettings.Controls.Add(Me.tabTrace)
        Me.tabCtrlGlobalSettings.Controls.Add(Me.tabStatistic)
        Me.tabCtrlGlobalSettings.Location = New System.Drawing.Point(8, 8)
        Me.tabCtrlGlobalSettings.Name = "tabCtrlGlobalSettings"
        Me.tabCtrlGlobalSettings.SelectedIndex = 0
        Me.tabCtrlGlobalSettings.Size = New System.Drawing.Size(472, 303)
        Me.tabCtrlGlobalSettings.TabIndex = 10
        '
        'tabBehaviour
        '
        Me.tabBehaviour.Controls.Add(Me.cbxGlobalSingleDPRefresh)
        Me.tabBehaviour.Controls.Add(Me.cbxDisplayMsgAutomatically)
        Me.tabBehaviour.Controls.Add(Me.cbxRepairMode)
        Me.tabBehaviour.Controls.Add(Me.cbxNoExitMacros)
        Me.tabBehaviour.Controls.Add(Me.cbxDebugLevel)
        Me.tabBehaviour.Controls.Add(Me.lblDelayCancelPopup)
        Me.tabBehaviour.Controls.Add(Me.nudDelayCancelPopup)
        Me.tabBehaviour.Controls.Add(Me.cbxLaunchAddinWithExcel)
        Me.tabBehaviour.Controls.Add(Me.cbxDisplaySystemName)
        Me.tabBehaviour.Controls.Add(Me.cbxLaunchLegacyVersion)
        Me.tabBehaviour.Controls.Add(Me.nudMaxNumberOfObjects)
        Me.tabBehaviour.Controls.Add(Me.cbxLogOnWithGuiAttached)
        Me.tabBehaviour.Controls.Add(Me.lblMaxNumberOfObjects)
        Me.tabBehaviour.Location = New System.Drawing.Point(4, 22)
        Me.tabBehaviour.Name = "tabBehaviour"
        Me.tabBehaviour.Size = New System.Drawing.Size(464, 277)
        Me.tabBehaviour.TabIndex = 2
        Me.tabBehaviour.Text = "Behaviour"
        '
        'cbxGlobalSingleDPRefresh
        '
        Me.cbxGlobalSingleDPRefresh.AutoSize = True
        Me.cbxGlobalSingleDPRefresh.Location = New System.Drawing.Point(8, 255)
        Me.cbxGlobalSingleDPRefresh.Name = "cbxGlobalSingleDPRefresh"
        Me.cbxGlobalSingleDPRefresh.Size = New System.Drawing.Size(322, 17)
        Me.cbxGlobalSingleDPRefresh.TabIndex = 11
        Me.cbxGlobalSingleDPRefresh.Text = "Allow Refresh on Individual Queries for all Running Workbooks"
        Me.cbxGlobalSingleDPRefresh.UseVisualStyleBackColor = True
        '
        'cbxDisplayMsgAutomatically
        '
        Me.cbxDisplayMsgAutomatically.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplayMsgAutomatically.Location = New System.Drawing.Point(8, 127)
        Me.cbxDisplayMsgAutomatically.Name = "cbxDisplayMsgAutomatically"
        Me.cbxDisplayMsgAutomatically.Size = New System.Drawing.Size(400, 24)
        Me.cbxDisplayMsgAutomatically.TabIndex = 6
        Me.cbxDisplayMsgAutomatically.Text = "Display Messages Automatically"
        '
        'cbxRepairMode
        '
        Me.cbxRepairMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxRepairMode.Location = New System.Drawing.Point(8, 228)
        Me.cbxRepairMode.Name = "cbxRepairMode"
        Me.cbxRepairMode.Size = New System.Drawing.Size(400, 24)
        Me.cbxRepairMode.TabIndex = 10
        Me.cbxRepairMode.Text = "Run in Repair Mode"
        '
        'cbxNoExitMacros
        '
        Me.cbxNoExitMacros.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxNoExitMacros.Location = New System.Drawing.Point(8, 204)
        Me.cbxNoExitMacros.Name = "cbxNoExitMacros"
        Me.cbxNoExitMacros.Size = New System.Drawing.Size(400, 24)
        Me.cbxNoExitMacros.TabIndex = 9
        Me.cbxNoExitMacros.Text = "Do not run Exit Macros"
        '
        'cbxDebugLevel
        '
        Me.cbxDebugLevel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDebugLevel.Location = New System.Drawing.Point(8, 151)
        Me.cbxDebugLevel.Name = "cbxDebugLevel"
        Me.cbxDebugLevel.Size = New System.Drawing.Size(400, 24)
        Me.cbxDebugLevel.TabIndex = 7
        Me.cbxDebugLevel.Text = "Show messages for problem analysis"
        '
        'lblDelayCancelPopup
        '
        Me.lblDelayCancelPopup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDelayCancelPopup.Location = New System.Drawing.Point(8, 182)
        Me.lblDelayCancelPopup.Name = "lblDelayCancelPopup"
        Me.lblDelayCancelPopup.Size = New System.Drawing.Size(344, 16)
        Me.lblDelayCancelPopup.TabIndex = 0
        Me.lblDelayCancelPopup.Text = "Number of Seconds Until Cancel Popup Is Displayed"
        '
        'nudDelayCancelPopup
        '
        Me.nudDelayCancelPopup.Location = New System.Drawing.Point(360, 179)
        Me.nudDelayCancelPopup.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudDelayCancelPopup.Name = "nudDelayCancelPopup"
        Me.nudDelayCancelPopup.Size = New System.Drawing.Size(40, 20)
        Me.nudDelayCancelPopup.TabIndex = 8
        '
        'cbxLaunchAddinWithExcel
        '
        Me.cbxLaunchAddinWithExcel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxLaunchAddinWithExcel.Location = New System.Drawing.Point(8, 104)
        Me.cbxLaunchAddinWithExcel.Name = "cbxLaunchAddinWithExcel"
        Me.cbxLaunchAddinWithExcel.Size = New System.Drawing.Size(400, 24)
        Me.cbxLaunchAddinWithExcel.TabIndex = 5
        Me.cbxLaunchAddinWithExcel.Text = "Launch BExAnalyzer automatically with Excel"
        '
        'cbxDisplaySystemName
        '
        Me.cbxDisplaySystemName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDisplaySystemName.Location = New System.Drawing.Point(8, 32)
        Me.cbxDisplaySystemName.Name = "cbxDisplaySystemName"
        Me.cbxDisplaySystemName.Size = New System.Drawing.Size(400, 24)
        Me.cbxDisplaySystemName.TabIndex = 2
        Me.cbxDisplaySystemName.Text = "Display System Name in Local History"
        '
        'cbxLaunchLegacyVersion
        '
        Me.cbxLaunchLegacyVersion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxLaunchLegacyVersion.Location = New System.Drawing.Point(8, 80)
        Me.cbxLaunchLegacyVersion.Name = "cbxLaunchLegacyVersion"
        Me.cbxLaunchLegacyVersion.Size = New System.Drawing.Size(400, 24)
        Me.cbxLaunchLegacyVersion.TabIndex = 4
        Me.cbxLaunchLegacyVersion.Text = "Launch legacy version from RRMX"
        '
        'nudMaxNumberOfObjects
        '
        Me.nudMaxNumberOfObjects.Location = New System.Drawing.Point(360, 6)
        Me.nudMaxNumberOfObjects.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudMaxNumberOfObjects.Name = "nudMaxNumberOfObjects"
        Me.nudMaxNumberOfObjects.Size = New System.Drawing.Size(40, 20)
        Me.nudMaxNumberOfObjects.TabIndex = 1
        '
        'cbxLogOnWithGuiAttached
        '
        Me.cbxLogOnWithGuiAttached.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxLogOnWithGuiAttached.Location = New System.Drawing.Point(8, 56)
        Me.cbxLogOnWithGuiAttached.Name = "cbxLogOnWithGuiAttached"
        Me.cbxLogOnWithGuiAttached.Size = New System.Drawing.Size(400, 24)
        Me.cbxLogOnWithGuiAttached.TabIndex = 3
        Me.cbxLogOnWithGuiAttached.Text = "Log on with Attached SAP GUI"
        '
        'lblMaxNumberOfObjects
        '
        Me.lblMaxNumberOfObjects.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMaxNumberOfObjects.Location = New System.Drawing.Point(8, 8)
        Me.lblMaxNumberOfObjects.Name = "lblMaxNumberOfObjects"
        Me.lblMaxNumberOfObjects.Size = New System.Drawing.Size(352, 18)
        Me.lblMaxNumberOfObjects.TabIndex = 0
        Me.lblMaxNumberOfObjects.Text = "Maximum Number of Objects in Local History"
        '
        'tabDefaultWorkbook
        '
        Me.tabDefaultWorkbook.Controls.Add(Me.cbxUseXLSFileFormat)
        Me.tabDefaultWorkbook.Controls.Add(Me.cbxGlobalDefaultWorkbook)
        Me.tabDefaultWorkbook.Controls.Add(Me.lblCurrentDefaultWorkbook)
        Me.tabDefaultWorkbook.Controls.Add(Me.tbxCurrentDefaultWorkbook)
        Me.tabDefaultWorkbook.Controls.Add(Me.btnUseSAPAsDefaultWorkbook)
        Me.tabDefaultWorkbook.Controls.Add(Me.btnUseDefaultAsDefaultWorkbook)
        Me.tabDefaultWorkbook.Controls.Add(Me.btnUseCurrentAsDefaultWorkbook)
        Me.tabDefaultWorkbook.Location = New System.Drawing.Point(4, 22)
        Me.tabDefaultWorkbook.Name = "tabDefaultWorkbook"
        Me.tabDefaultWorkbook.Size = New System.Drawing.Size(464, 277)
        Me.tabDefaultWorkbook.TabIndex = 1
        Me.tabDefaultWorkbook.Text = "Default Workbook"
        '
        'cbxUseXLSFileFormat
        '
        Me.cbxUseXLSFileFormat.Location = New System.Drawing.Point(8, 79)
        Me.cbxUseXLSFileFormat.Name = "cbxUseXLSFileFormat"
        Me.cbxUseXLSFileFormat.Size = New System.Drawing.Size(400, 24)
        Me.cbxUseXLSFileFormat.TabIndex = 5
        Me.cbxUseXLSFileFormat.Text = "Use XLS File Format"
        '
        'cbxGlobalDefaultWorkbook
        '
        Me.cbxGlobalDefaultWorkbook.Location = New System.Drawing.Point(8, 102)
        Me.cbxGlobalDefaultWorkbook.Name = "cbxGlobalDefaultWorkbook"
        Me.cbxGlobalDefaultWorkbook.Size = New System.Drawing.Size(400, 24)
        Me.cbxGlobalDefaultWorkbook.TabIndex = 6
        Me.cbxGlobalDefaultWorkbook.Text = "Global default workbook"
        '
        'lblCurrentDefaultWorkbook
        '
        Me.lblCurrentDefaultWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCurrentDefaultWorkbook.Location = New System.Drawing.Point(8, 8)
        Me.lblCurrentDefaultWorkbook.Name = "lblCurrentDefaultWorkbook"
        Me.lblCurrentDefaultWorkbook.Size = New System.Drawing.Size(400, 16)
        Me.lblCurrentDefaultWorkbook.TabIndex = 0
        Me.lblCurrentDefaultWorkbook.Text = "Current Default Workbook"
        '
        'tbxCurrentDefaultWorkbook
        '
        Me.tbxCurrentDefaultWorkbook.Location = New System.Drawing.Point(8, 24)
        Me.tbxCurrentDefaultWorkbook.Name = "tbxCurrentDefaultWorkbook"
        Me.tbxCurrentDefaultWorkbook.ReadOnly = True
        Me.tbxCurrentDefaultWorkbook.Size = New System.Drawing.Size(432, 20)
        Me.tbxCurrentDefaultWorkbook.TabIndex = 1
        '
        'btnUseSAPAsDefaultWorkbook
        '
        Me.btnUseSAPAsDefaultWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUseSAPAsDefaultWorkbook.Location = New System.Drawing.Point(296, 48)
        Me.btnUseSAPAsDefaultWorkbook.Name = "btnUseSAPAsDefaultWorkbook"
        Me.btnUseSAPAsDefaultWorkbook.Size = New System.Drawing.Size(140, 22)
        Me.btnUseSAPAsDefaultWorkbook.TabIndex = 4
        Me.btnUseSAPAsDefaultWorkbook.Text = "Use SAP Standard"
        '
        'btnUseDefaultAsDefaultWorkbook
        '
        Me.btnUseDefaultAsDefaultWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUseDefaultAsDefaultWorkbook.Location = New System.Drawing.Point(152, 48)
        Me.btnUseDefaultAsDefaultWorkbook.Name = "btnUseDefaultAsDefaultWorkbook"
        Me.btnUseDefaultAsDefaultWorkbook.Size = New System.Drawing.Size(140, 22)
        Me.btnUseDefaultAsDefaultWorkbook.TabIndex = 3
        Me.btnUseDefaultAsDefaultWorkbook.Text = "Use Default"
        '
        'btnUseCurrentAsDefaultWorkbook
        '
        Me.btnUseCurrentAsDefaultWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUseCurrentAsDefaultWorkbook.Location = New System.Drawing.Point(8, 48)
        Me.btnUseCurrentAsDefaultWorkbook.Name = "btnUseCurrentAsDefaultWorkbook"
        Me.btnUseCurrentAsDefaultWorkbook.Size = New System.Drawing.Size(140, 22)
        Me.btnUseCurrentAsDefaultWorkbook.TabIndex = 2
        Me.btnUseCurrentAsDefaultWorkbook.Text = "Use Current"
        '
        'tabTrace
        '
        Me.tabTrace.Controls.Add(Me.lblTraceFileName)
        Me.tabTrace.Controls.Add(Me.tbxTraceFileName)
        Me.tabTrace.Controls.Add(Me.cbxRecordTrace)
        Me.tabTrace.Controls.Add(Me.btnDisplayTrace)
        Me.tabTrace.Location = New System.Drawing.Point(4, 22)
        Me.tabTrace.Name = "tabTrace"
        Me.tabTrace.Size = New System.Drawing.Size(464, 277)
        Me.tabTrace.TabIndex = 0
        Me.tabTrace.Text = "Trace"
        '
        'lblTraceFileName
        '
        Me.lblTraceFileName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTraceFileName.Location = New System.Drawing.Point(8, 8)
        Me.lblTraceFileName.Name = "lblTraceFileName"
        Me.lblTraceFileName.Size = New System.Drawing.Size(400, 16)
        Me.lblTraceFileName.TabIndex = 0
        Me.lblTraceFileName.Text = "Trace File Name"
        '
        'tbxTraceFileName
        '
        Me.tbxTraceFileName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.tbxTraceFileName.Location = New System.Drawing.Point(8, 24)
        Me.tbxTraceFileName.Name = "tbxTraceFileName"
        Me.tbxTraceFileName.ReadOnly = True
        Me.tbxTraceFileName.Size = New System.Drawing.Size(400, 20)
        Me.tbxTraceFileName.TabIndex = 1
        '
        'tabStatistic
        '
        Me.tabStatistic.Controls.Add(Me.txtStatisticInfoForAccessibility)
        Me.tabStatistic.Controls.Add(Me.lblStatisticInfo)
        Me.tabStatistic.Controls.Add(Me.cbxKeepStatistic)
        Me.tabStatistic.Controls.Add(Me.btnDisplayStatisticInfo)
        Me.tabStatistic.Location = New System.Drawing.Point(4, 22)
        Me.tabStatistic.Name = "tabStatistic"
        Me.tabStatistic.Size = New System.Drawing.Size(464, 277)
        Me.tabStatistic.TabIndex = 3
        Me.tabStatistic.Text = "Statistic"
        '
        'txtStatisticInfoForAccessibility
        '
        Me.txtStatisticInfoForAccessibility.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.txtStatisticInfoForAccessibility.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatisticInfoForAccessibility.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtStatisticInfoForAccessibility.Font = New System.Drawing.Font("Microsoft Sans Serif", 1.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatisticInfoForAccessibility.Location = New System.Drawing.Point(8, 80)
        Me.txtStatisticInfoForAccessibility.Name = "txtStatisticInfoForAccessibility"
        Me.txtStatisticInfoForAccessibility.ReadOnly = True
        Me.txtStatisticInfoForAccessibility.Size = New System.Drawing.Size(1, 3)
        Me.txtStatisticInfoForAccessibility.TabIndex = 4
        '
        'lblStatisticInfo
        '
        Me.lblStatisticInfo.Location = New System.Drawing.Point(8, 80)
        Me.lblStatisticInfo.Name = "lblStatisticInfo"
        Me.lblStatisticInfo.Size = New System.Drawing.Size(448, 104)
        Me.lblStatisticInfo.TabIndex = 3
        '
        'cbxKeepStatistic
        '
        Me.cbxKeepStatistic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxKeepStatistic.Location = New System.Drawing.Point(8, 8)
        Me.cbxKeepStatistic.Name = "cbxKeepStatistic"
        Me.cbxKeepStatistic.Size = New System.Drawing.Size(400, 24)
        Me.cbxKeepStatistic.TabIndex = 1
        Me.cbxKeepStatistic.Text = "Collect Statistic Information"
        '
        'btnDisplayStatisticInfo
        '
        Me.btnDisplayStatisticInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDisplayStatisticInfo.Location = New System.Drawing.Point(8, 40)
        Me.btnDisplayStatisticInfo.Name = "btnDisplayStatisticInfo"
        Me.btnDisplayStatisticInfo.Size = New System.Drawing.Size(200, 22)
        Me.btnDisplayStatisticInfo.TabIndex = 2
        Me.btnDisplayStatisticInfo.Text = "Display Statistic Information"
        '
        'BEXHWindGlobalSettings
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(490, 353)
        Me.Controls.Add(Me.tabCtrlGlobalSettings)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BEXHWindGlobalSettings"
        Me.Text = "Global Settings"
        Me.tabCtrlGlobalSettings.ResumeLayout(False)
        Me.tabBehaviour.ResumeLayout(False)
        Me.tabBehaviour.PerformLayout()
        CType(Me.nudDelayCancelPopup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxNumberOfObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDefaultWorkbook.ResumeLayout(False)
        Me.tabDefaultWorkbook.PerformLayout()
        Me.tabTrace.ResumeLayout(False)
        Me.tabTrace.PerformLayout()
        Me.tabStatistic.ResumeLayout(False)
        Me.tabStatistic.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
