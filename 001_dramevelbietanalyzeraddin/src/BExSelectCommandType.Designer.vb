Partial Class BExSelectCommandType
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents pDataProviderDisplay As BExDataProviderDisplay
    Friend WithEvents gbxCommandType As System.Windows.Forms.GroupBox
    Friend WithEvents rbPlanning As System.Windows.Forms.RadioButton
    Friend WithEvents rbWorkbook As System.Windows.Forms.RadioButton
    Friend WithEvents rbDataProvider As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.gbxCommandType = New System.Windows.Forms.GroupBox()
        Me.pDataProviderDisplay = New BExDataProviderDisplay()
        Me.rbPlanning = New System.Windows.Forms.RadioButton()
        Me.rbWorkbook = New System.Windows.Forms.RadioButton()
        Me.rbDataProvider = New System.Windows.Forms.RadioButton()
        Me.gbxCommandType.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxCommandType
        '
        Me.gbxCommandType.Controls.Add(Me.pDataProviderDisplay)
        Me.gbxCommandType.Controls.Add(Me.rbPlanning)
        Me.gbxCommandType.Controls.Add(Me.rbWorkbook)
        Me.gbxCommandType.Controls.Add(Me.rbDataProvider)
        Me.gbxCommandType.Location = New System.Drawing.Point(0, 0)
        Me.gbxCommandType.Name = "gbxCommandType"
        Me.gbxCommandType.Size = New System.Drawing.Size(345, 152)
        Me.gbxCommandType.TabIndex = 1
        Me.gbxCommandType.TabStop = False
        Me.gbxCommandType.Text = "Select the Command Type"
        '
        'pDataProviderDisplay
        '
        Me.pDataProviderDisplay.DataProviderLabel = "Dataprovider"
        Me.pDataProviderDisplay.DataProviderName = ""
        Me.pDataProviderDisplay.Location = New System.Drawing.Point(25, 96)
        Me.pDataProviderDisplay.Name = "pDataProviderDisplay"
        Me.pDataProviderDisplay.Size = New System.Drawing.Size(300, 40)
        Me.pDataProviderDisplay.TabIndex = 4
        '
        'rbPlanning
        '
        Me.rbPlanning.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbPlanning.Location = New System.Drawing.Point(8, 40)
        Me.rbPlanning.Name = "rbPlanning"
        Me.rbPlanning.Size = New System.Drawing.Size(300, 24)
        Me.rbPlanning.TabIndex = 2
        Me.rbPlanning.Text = "Planning specific Command"
        '
        'rbWorkbook
        '
        Me.rbWorkbook.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbWorkbook.Location = New System.Drawing.Point(8, 16)
        Me.rbWorkbook.Name = "rbWorkbook"
        Me.rbWorkbook.Size = New System.Drawing.Size(300, 24)
        Me.rbWorkbook.TabIndex = 1
        Me.rbWorkbook.Text = "Workbook Specific Command"
        '
        'rbDataProvider
        '
        Me.rbDataProvider.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDataProvider.Location = New System.Drawing.Point(8, 64)
        Me.rbDataProvider.Name = "rbDataProvider"
        Me.rbDataProvider.Size = New System.Drawing.Size(300, 24)
        Me.rbDataProvider.TabIndex = 3
        Me.rbDataProvider.Text = "Data Provider Specific Command"
        '
        'BExSelectCommandType
        '
        Me.Controls.Add(Me.gbxCommandType)
        Me.Name = "BExSelectCommandType"
        Me.Size = New System.Drawing.Size(350, 160)
        Me.gbxCommandType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
