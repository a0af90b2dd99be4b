Partial Class BExClippingDisplay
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

    Private WithEvents gbxXCoord As System.Windows.Forms.GroupBox
    Private WithEvents rbScrollX As System.Windows.Forms.RadioButton
    Private WithEvents rbFullsizeX As System.Windows.Forms.RadioButton
    Private WithEvents rbClipX As System.Windows.Forms.RadioButton
    Private WithEvents gbxYCoord As System.Windows.Forms.GroupBox
    Private WithEvents rbScrollY As System.Windows.Forms.RadioButton
    Private WithEvents rbFullsizeY As System.Windows.Forms.RadioButton
    Private WithEvents rbClipY As System.Windows.Forms.RadioButton
    Friend WithEvents rbScrollKeepLeadX As System.Windows.Forms.RadioButton
    Friend WithEvents rbScrollKeepLeadY As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbxXCoord = New System.Windows.Forms.GroupBox
        Me.rbScrollKeepLeadX = New System.Windows.Forms.RadioButton
        Me.rbScrollX = New System.Windows.Forms.RadioButton
        Me.rbFullsizeX = New System.Windows.Forms.RadioButton
        Me.rbClipX = New System.Windows.Forms.RadioButton
        Me.gbxYCoord = New System.Windows.Forms.GroupBox
        Me.rbScrollKeepLeadY = New System.Windows.Forms.RadioButton
        Me.rbScrollY = New System.Windows.Forms.RadioButton
        Me.rbFullsizeY = New System.Windows.Forms.RadioButton
        Me.rbClipY = New System.Windows.Forms.RadioButton
        Me.gbxXCoord.SuspendLayout()
        Me.gbxYCoord.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxXCoord
        '
        Me.gbxXCoord.Controls.Add(Me.rbScrollKeepLeadX)
        Me.gbxXCoord.Controls.Add(Me.rbScrollX)
        Me.gbxXCoord.Controls.Add(Me.rbFullsizeX)
        Me.gbxXCoord.Controls.Add(Me.rbClipX)
        Me.gbxXCoord.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxXCoord.Location = New System.Drawing.Point(0, 0)
        Me.gbxXCoord.Name = "gbxXCoord"
        Me.gbxXCoord.Size = New System.Drawing.Size(216, 120)
        Me.gbxXCoord.TabIndex = 1
        Me.gbxXCoord.TabStop = False
        Me.gbxXCoord.Text = "X Coordinate"
        '
        'rbScrollKeepLeadX
        '
        Me.rbScrollKeepLeadX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbScrollKeepLeadX.Location = New System.Drawing.Point(8, 88)
        Me.rbScrollKeepLeadX.Name = "rbScrollKeepLeadX"
        Me.rbScrollKeepLeadX.Size = New System.Drawing.Size(200, 24)
        Me.rbScrollKeepLeadX.TabIndex = 4
        Me.rbScrollKeepLeadX.Text = "ScrollKeepLead"
        '
        'rbScrollX
        '
        Me.rbScrollX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbScrollX.Location = New System.Drawing.Point(8, 64)
        Me.rbScrollX.Name = "rbScrollX"
        Me.rbScrollX.Size = New System.Drawing.Size(200, 24)
        Me.rbScrollX.TabIndex = 3
        Me.rbScrollX.Text = "Scroll"
        '
        'rbFullsizeX
        '
        Me.rbFullsizeX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFullsizeX.Location = New System.Drawing.Point(8, 40)
        Me.rbFullsizeX.Name = "rbFullsizeX"
        Me.rbFullsizeX.Size = New System.Drawing.Size(200, 24)
        Me.rbFullsizeX.TabIndex = 2
        Me.rbFullsizeX.Text = "Fullsize"
        '
        'rbClipX
        '
        Me.rbClipX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClipX.Location = New System.Drawing.Point(8, 16)
        Me.rbClipX.Name = "rbClipX"
        Me.rbClipX.Size = New System.Drawing.Size(200, 24)
        Me.rbClipX.TabIndex = 1
        Me.rbClipX.Text = "Clip"
        '
        'gbxYCoord
        '
        Me.gbxYCoord.Controls.Add(Me.rbScrollKeepLeadY)
        Me.gbxYCoord.Controls.Add(Me.rbScrollY)
        Me.gbxYCoord.Controls.Add(Me.rbFullsizeY)
        Me.gbxYCoord.Controls.Add(Me.rbClipY)
        Me.gbxYCoord.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxYCoord.Location = New System.Drawing.Point(224, 0)
        Me.gbxYCoord.Name = "gbxYCoord"
        Me.gbxYCoord.Size = New System.Drawing.Size(216, 120)
        Me.gbxYCoord.TabIndex = 2
        Me.gbxYCoord.TabStop = False
        Me.gbxYCoord.Text = "Y Coordinate"
        '
        'rbScrollKeepLeadY
        '
        Me.rbScrollKeepLeadY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbScrollKeepLeadY.Location = New System.Drawing.Point(8, 88)
        Me.rbScrollKeepLeadY.Name = "rbScrollKeepLeadY"
        Me.rbScrollKeepLeadY.Size = New System.Drawing.Size(200, 24)
        Me.rbScrollKeepLeadY.TabIndex = 4
        Me.rbScrollKeepLeadY.Text = "ScrollKeepLead"
        '
        'rbScrollY
        '
        Me.rbScrollY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbScrollY.Location = New System.Drawing.Point(8, 64)
        Me.rbScrollY.Name = "rbScrollY"
        Me.rbScrollY.Size = New System.Drawing.Size(200, 24)
        Me.rbScrollY.TabIndex = 3
        Me.rbScrollY.Text = "Scroll"
        '
        'rbFullsizeY
        '
        Me.rbFullsizeY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFullsizeY.Location = New System.Drawing.Point(8, 40)
        Me.rbFullsizeY.Name = "rbFullsizeY"
        Me.rbFullsizeY.Size = New System.Drawing.Size(200, 24)
        Me.rbFullsizeY.TabIndex = 2
        Me.rbFullsizeY.Text = "Fullsize"
        '
        'rbClipY
        '
        Me.rbClipY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClipY.Location = New System.Drawing.Point(8, 16)
        Me.rbClipY.Name = "rbClipY"
        Me.rbClipY.Size = New System.Drawing.Size(200, 24)
        Me.rbClipY.TabIndex = 1
        Me.rbClipY.Text = "Clip"
        '
        'BExClippingDisplay
        '
        Me.Controls.Add(Me.gbxYCoord)
        Me.Controls.Add(Me.gbxXCoord)
        Me.Name = "BExClippingDisplay"
        Me.Size = New System.Drawing.Size(448, 128)
        Me.gbxXCoord.ResumeLayout(False)
        Me.gbxYCoord.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


End Class
