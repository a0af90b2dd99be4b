Partial Class BExDPSpecificCommand
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents tbxQuery As System.Windows.Forms.TextBox
    Friend WithEvents tbxDataProvider As System.Windows.Forms.TextBox
    Friend WithEvents btnAssign As System.Windows.Forms.Button
    Friend WithEvents ttpBExDPSpecificCommand As System.Windows.Forms.ToolTip
    Friend WithEvents gbxDataProviderSpecificCommand As System.Windows.Forms.GroupBox
    Friend WithEvents rbAssign As System.Windows.Forms.RadioButton
    Friend WithEvents rbFilter As System.Windows.Forms.RadioButton
    Friend WithEvents rbEdit As System.Windows.Forms.RadioButton
    Friend WithEvents rbDisplay As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExDPSpecificCommand))
        Me.rbAssign = New System.Windows.Forms.RadioButton()
        Me.rbFilter = New System.Windows.Forms.RadioButton()
        Me.rbEdit = New System.Windows.Forms.RadioButton()
        Me.gbxDataProviderSpecificCommand = New System.Windows.Forms.GroupBox()
        Me.tbxDataProvider = New System.Windows.Forms.TextBox()
        Me.btnAssign = New System.Windows.Forms.Button()
        Me.tbxQuery = New System.Windows.Forms.TextBox()
        Me.rbDisplay = New System.Windows.Forms.RadioButton()
        Me.ttpBExDPSpecificCommand = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbxDataProviderSpecificCommand.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbAssign
        '
        Me.rbAssign.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAssign.Location = New System.Drawing.Point(8, 128)
        Me.rbAssign.Name = "rbAssign"
        Me.rbAssign.Size = New System.Drawing.Size(300, 24)
        Me.rbAssign.TabIndex = 5
        Me.rbAssign.Text = "Assign Query / Query View"
        '
        'rbFilter
        '
        Me.rbFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFilter.Location = New System.Drawing.Point(8, 104)
        Me.rbFilter.Name = "rbFilter"
        Me.rbFilter.Size = New System.Drawing.Size(300, 24)
        Me.rbFilter.TabIndex = 4
        Me.rbFilter.Text = "Filter Command"
        '
        'rbEdit
        '
        Me.rbEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbEdit.Location = New System.Drawing.Point(8, 56)
        Me.rbEdit.Name = "rbEdit"
        Me.rbEdit.Size = New System.Drawing.Size(300, 24)
        Me.rbEdit.TabIndex = 2
        Me.rbEdit.Text = "Edit"
        '
        'gbxDataProviderSpecificCommand
        '
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.tbxDataProvider)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.btnAssign)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.tbxQuery)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.rbAssign)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.rbFilter)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.rbEdit)
        Me.gbxDataProviderSpecificCommand.Controls.Add(Me.rbDisplay)
        Me.gbxDataProviderSpecificCommand.Location = New System.Drawing.Point(0, 0)
        Me.gbxDataProviderSpecificCommand.Name = "gbxDataProviderSpecificCommand"
        Me.gbxDataProviderSpecificCommand.Size = New System.Drawing.Size(345, 184)
        Me.gbxDataProviderSpecificCommand.TabIndex = 1
        Me.gbxDataProviderSpecificCommand.TabStop = False
        Me.gbxDataProviderSpecificCommand.Text = "Data Provider Specific Command"
        '
        'tbxDataProvider
        '
        Me.tbxDataProvider.Location = New System.Drawing.Point(8, 24)
        Me.tbxDataProvider.Name = "tbxDataProvider"
        Me.tbxDataProvider.ReadOnly = True
        Me.tbxDataProvider.Size = New System.Drawing.Size(300, 20)
        Me.tbxDataProvider.TabIndex = 1
        Me.tbxDataProvider.Text = ""
        '
        'btnAssign
        '
        Me.btnAssign.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAssign.Image = CType(resources.GetObject("btnAssign.Image"), System.Drawing.Image)
        Me.btnAssign.Location = New System.Drawing.Point(280, 152)
        Me.btnAssign.Name = "btnAssign"
        Me.btnAssign.Size = New System.Drawing.Size(24, 22)
        Me.btnAssign.TabIndex = 7
        '
        'tbxQuery
        '
        Me.tbxQuery.Location = New System.Drawing.Point(24, 152)
        Me.tbxQuery.Name = "tbxQuery"
        Me.tbxQuery.ReadOnly = True
        Me.tbxQuery.Size = New System.Drawing.Size(250, 20)
        Me.tbxQuery.TabIndex = 6
        Me.tbxQuery.Text = ""
        '
        'rbDisplay
        '
        Me.rbDisplay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDisplay.Location = New System.Drawing.Point(8, 80)
        Me.rbDisplay.Name = "rbDisplay"
        Me.rbDisplay.Size = New System.Drawing.Size(300, 24)
        Me.rbDisplay.TabIndex = 3
        Me.rbDisplay.Text = "Display"
        '
        'BExDPSpecificCommand
        '
        Me.Controls.Add(Me.gbxDataProviderSpecificCommand)
        Me.Name = "BExDPSpecificCommand"
        Me.Size = New System.Drawing.Size(350, 192)
        Me.gbxDataProviderSpecificCommand.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
