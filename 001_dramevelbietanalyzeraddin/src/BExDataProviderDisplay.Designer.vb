Option Explicit On
Partial Class BExDataProviderDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Private WithEvents lblDataProvider As System.Windows.Forms.Label
    Friend WithEvents pcbDeleteDataprovider As System.Windows.Forms.PictureBox
    Friend WithEvents pcbChangeDataProvider As System.Windows.Forms.PictureBox
    Friend WithEvents pcbCreateDataprovider As System.Windows.Forms.PictureBox
    Private WithEvents btnDataProviderDelete As System.Windows.Forms.Button
    Private WithEvents btnDataProviderChange As System.Windows.Forms.Button
    Private WithEvents btnDataProviderCreate As System.Windows.Forms.Button
    Private WithEvents drdnDataProviderName As System.Windows.Forms.ComboBox
    Friend WithEvents ttpBExDisplayDataProvider As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExDataProviderDisplay))
        Me.lblDataProvider = New System.Windows.Forms.Label()
        Me.drdnDataProviderName = New System.Windows.Forms.ComboBox()
        Me.btnDataProviderDelete = New System.Windows.Forms.Button()
        Me.btnDataProviderChange = New System.Windows.Forms.Button()
        Me.btnDataProviderCreate = New System.Windows.Forms.Button()
        Me.ttpBExDisplayDataProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblDataProvider
        '
        Me.lblDataProvider.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDataProvider.Location = New System.Drawing.Point(0, 0)
        Me.lblDataProvider.Name = "lblDataProvider"
        Me.lblDataProvider.Size = New System.Drawing.Size(300, 16)
        Me.lblDataProvider.TabIndex = 0
        Me.lblDataProvider.Text = "Dataprovider"
        '
        'drdnDataProviderName
        '
        Me.drdnDataProviderName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnDataProviderName.Location = New System.Drawing.Point(0, 16)
        Me.drdnDataProviderName.Name = "drdnDataProviderName"
        Me.drdnDataProviderName.Size = New System.Drawing.Size(200, 21)
        Me.drdnDataProviderName.TabIndex = 1
        '
        'btnDataProviderDelete
        '
        Me.btnDataProviderDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDataProviderDelete.Image = CType(resources.GetObject("btnDataProviderDelete.Image"), System.Drawing.Image)
        Me.btnDataProviderDelete.Location = New System.Drawing.Point(256, 16)
        Me.btnDataProviderDelete.Name = "btnDataProviderDelete"
        Me.btnDataProviderDelete.Size = New System.Drawing.Size(22, 22)
        Me.btnDataProviderDelete.TabIndex = 4
        '
        'btnDataProviderChange
        '
        Me.btnDataProviderChange.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDataProviderChange.Image = CType(resources.GetObject("btnDataProviderChange.Image"), System.Drawing.Image)
        Me.btnDataProviderChange.Location = New System.Drawing.Point(232, 16)
        Me.btnDataProviderChange.Name = "btnDataProviderChange"
        Me.btnDataProviderChange.Size = New System.Drawing.Size(22, 22)
        Me.btnDataProviderChange.TabIndex = 3
        '
        'btnDataProviderCreate
        '
        Me.btnDataProviderCreate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDataProviderCreate.Image = CType(resources.GetObject("btnDataProviderCreate.Image"), System.Drawing.Image)
        Me.btnDataProviderCreate.Location = New System.Drawing.Point(208, 16)
        Me.btnDataProviderCreate.Name = "btnDataProviderCreate"
        Me.btnDataProviderCreate.Size = New System.Drawing.Size(22, 22)
        Me.btnDataProviderCreate.TabIndex = 2
        '
        'BExDataProviderDisplay
        '
        Me.Controls.Add(Me.btnDataProviderDelete)
        Me.Controls.Add(Me.btnDataProviderChange)
        Me.Controls.Add(Me.btnDataProviderCreate)
        Me.Controls.Add(Me.lblDataProvider)
        Me.Controls.Add(Me.drdnDataProviderName)
        Me.Location = New System.Drawing.Point(4, 22)
        Me.Name = "BExDataProviderDisplay"
        Me.Size = New System.Drawing.Size(288, 48)
        Me.ResumeLayout(False)

    End Sub

End Class
