Partial Class BExPFuncCommand
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Public Events"
#End Region

#Region "Required by the Windows Form Designer"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExPFuncCommand))
        Me.lblPlaningFunctionName = New System.Windows.Forms.Label
        Me.tbxPlanningFunctionName = New System.Windows.Forms.TextBox
        Me.btnAssignPlanningFunction = New System.Windows.Forms.Button
        Me.dgrVariables = New System.Windows.Forms.DataGrid
        Me.gbxPlanningFunctionCommand = New System.Windows.Forms.GroupBox
        Me.pDeltaPlanningSettings = New dramevel.bi.et.analyzer.addin.BExDeltaPlanningSettings
        Me.pDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
        Me.btnCreatePlanningFunction = New System.Windows.Forms.Button
        Me.btnChangePlanningFunction = New System.Windows.Forms.Button
        Me.btnDeletePlanningFunction = New System.Windows.Forms.Button
        Me.ttpBExPFuncCommand = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dgrVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxPlanningFunctionCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPlaningFunctionName
        '
        Me.lblPlaningFunctionName.Location = New System.Drawing.Point(8, 16)
        Me.lblPlaningFunctionName.Name = "lblPlaningFunctionName"
        Me.lblPlaningFunctionName.Size = New System.Drawing.Size(296, 16)
        Me.lblPlaningFunctionName.TabIndex = 0
        Me.lblPlaningFunctionName.Text = "Name of the Planning Function"
        '
        'tbxPlanningFunctionName
        '
        Me.tbxPlanningFunctionName.Location = New System.Drawing.Point(8, 32)
        Me.tbxPlanningFunctionName.Name = "tbxPlanningFunctionName"
        Me.tbxPlanningFunctionName.ReadOnly = True
        Me.tbxPlanningFunctionName.Size = New System.Drawing.Size(220, 20)
        Me.tbxPlanningFunctionName.TabIndex = 1
        '
        'btnAssignPlanningFunction
        '
        Me.btnAssignPlanningFunction.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAssignPlanningFunction.Image = CType(resources.GetObject("btnAssignPlanningFunction.Image"), System.Drawing.Image)
        Me.btnAssignPlanningFunction.Location = New System.Drawing.Point(232, 32)
        Me.btnAssignPlanningFunction.Name = "btnAssignPlanningFunction"
        Me.btnAssignPlanningFunction.Size = New System.Drawing.Size(22, 22)
        Me.btnAssignPlanningFunction.TabIndex = 2
        '
        'dgrVariables
        '
        Me.dgrVariables.DataMember = ""
        Me.dgrVariables.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgrVariables.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgrVariables.Location = New System.Drawing.Point(3, 198)
        Me.dgrVariables.Name = "dgrVariables"
        Me.dgrVariables.ReadOnly = True
        Me.dgrVariables.Size = New System.Drawing.Size(341, 140)
        Me.dgrVariables.TabIndex = 8
        '
        'gbxPlanningFunctionCommand
        '
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.pDeltaPlanningSettings)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.pDataProviderDisplay)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.btnCreatePlanningFunction)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.btnChangePlanningFunction)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.dgrVariables)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.tbxPlanningFunctionName)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.btnAssignPlanningFunction)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.lblPlaningFunctionName)
        Me.gbxPlanningFunctionCommand.Controls.Add(Me.btnDeletePlanningFunction)
        Me.gbxPlanningFunctionCommand.Location = New System.Drawing.Point(0, 0)
        Me.gbxPlanningFunctionCommand.Name = "gbxPlanningFunctionCommand"
        Me.gbxPlanningFunctionCommand.Size = New System.Drawing.Size(347, 341)
        Me.gbxPlanningFunctionCommand.TabIndex = 1
        Me.gbxPlanningFunctionCommand.TabStop = False
        Me.gbxPlanningFunctionCommand.Text = "Create Command: Execute Planning Function"
        '
        'pDeltaPlanningSettings
        '
        Me.pDeltaPlanningSettings.Location = New System.Drawing.Point(9, 110)
        Me.pDeltaPlanningSettings.Name = "pDeltaPlanningSettings"
        Me.pDeltaPlanningSettings.Size = New System.Drawing.Size(269, 82)
        Me.pDeltaPlanningSettings.TabIndex = 7
        '
        'pDataProviderDisplay
        '
        Me.pDataProviderDisplay.DataProviderLabel = "Dataprovider"
        Me.pDataProviderDisplay.DataProviderName = ""
        Me.pDataProviderDisplay.Location = New System.Drawing.Point(8, 64)
        Me.pDataProviderDisplay.Name = "pDataProviderDisplay"
        Me.pDataProviderDisplay.Size = New System.Drawing.Size(300, 40)
        Me.pDataProviderDisplay.TabIndex = 6
        '
        'btnCreatePlanningFunction
        '
        Me.btnCreatePlanningFunction.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCreatePlanningFunction.Image = CType(resources.GetObject("btnCreatePlanningFunction.Image"), System.Drawing.Image)
        Me.btnCreatePlanningFunction.Location = New System.Drawing.Point(256, 32)
        Me.btnCreatePlanningFunction.Name = "btnCreatePlanningFunction"
        Me.btnCreatePlanningFunction.Size = New System.Drawing.Size(22, 22)
        Me.btnCreatePlanningFunction.TabIndex = 3
        '
        'btnChangePlanningFunction
        '
        Me.btnChangePlanningFunction.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnChangePlanningFunction.Image = CType(resources.GetObject("btnChangePlanningFunction.Image"), System.Drawing.Image)
        Me.btnChangePlanningFunction.Location = New System.Drawing.Point(280, 32)
        Me.btnChangePlanningFunction.Name = "btnChangePlanningFunction"
        Me.btnChangePlanningFunction.Size = New System.Drawing.Size(22, 22)
        Me.btnChangePlanningFunction.TabIndex = 4
        '
        'btnDeletePlanningFunction
        '
        Me.btnDeletePlanningFunction.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDeletePlanningFunction.Image = CType(resources.GetObject("btnDeletePlanningFunction.Image"), System.Drawing.Image)
        Me.btnDeletePlanningFunction.Location = New System.Drawing.Point(304, 32)
        Me.btnDeletePlanningFunction.Name = "btnDeletePlanningFunction"
        Me.btnDeletePlanningFunction.Size = New System.Drawing.Size(22, 22)
        Me.btnDeletePlanningFunction.TabIndex = 5
        '
        'BExPFuncCommand
        '
        Me.Controls.Add(Me.gbxPlanningFunctionCommand)
        Me.Name = "BExPFuncCommand"
        Me.Size = New System.Drawing.Size(350, 344)
        CType(Me.dgrVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxPlanningFunctionCommand.ResumeLayout(False)
        Me.gbxPlanningFunctionCommand.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region


#Region "Local GUI Items used in Code"
    Friend WithEvents lblPlaningFunctionName As System.Windows.Forms.Label
    Friend WithEvents btnAssignPlanningFunction As System.Windows.Forms.Button
    Friend WithEvents dgrVariables As System.Windows.Forms.DataGrid
    Friend WithEvents tbxPlanningFunctionName As System.Windows.Forms.TextBox
    Friend WithEvents btnCreatePlanningFunction As System.Windows.Forms.Button
    Friend WithEvents btnChangePlanningFunction As System.Windows.Forms.Button
    Friend WithEvents btnDeletePlanningFunction As System.Windows.Forms.Button

#End Region

#Region "Externals GUI Items used in Code"
    Friend WithEvents pDataProviderDisplay As dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
    Friend WithEvents ttpBExPFuncCommand As System.Windows.Forms.ToolTip
    Friend WithEvents pDeltaPlanningSettings As dramevel.bi.et.analyzer.addin.BExDeltaPlanningSettings
#End Region

#Region "Local GUI Items not used in Code"
    Friend WithEvents gbxPlanningFunctionCommand As System.Windows.Forms.GroupBox

#End Region

End Class
