Partial Class BExClippingYDisplay
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents rbScrollY As System.Windows.Forms.RadioButton
    Private WithEvents rbFullSizeY As System.Windows.Forms.RadioButton
    Private WithEvents rbClipY As System.Windows.Forms.RadioButton
    Private WithEvents gbxYCoord As System.Windows.Forms.GroupBox
    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbScrollY = New System.Windows.Forms.RadioButton
        Me.rbFullSizeY = New System.Windows.Forms.RadioButton
        Me.rbClipY = New System.Windows.Forms.RadioButton
        Me.gbxYCoord = New System.Windows.Forms.GroupBox
        Me.gbxYCoord.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbScrollY
        '
        Me.rbScrollY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbScrollY.Location = New System.Drawing.Point(8, 64)
        Me.rbScrollY.Name = "rbScrollY"
        Me.rbScrollY.Size = New System.Drawing.Size(200, 24)
        Me.rbScrollY.TabIndex = 2
        Me.rbScrollY.Text = "Scroll"
        '
        'rbFullSizeY
        '
        Me.rbFullSizeY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbFullSizeY.Location = New System.Drawing.Point(8, 40)
        Me.rbFullSizeY.Name = "rbFullSizeY"
        Me.rbFullSizeY.Size = New System.Drawing.Size(200, 24)
        Me.rbFullSizeY.TabIndex = 1
        Me.rbFullSizeY.Text = "Fullsize"
        '
        'rbClipY
        '
        Me.rbClipY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClipY.Location = New System.Drawing.Point(8, 16)
        Me.rbClipY.Name = "rbClipY"
        Me.rbClipY.Size = New System.Drawing.Size(200, 24)
        Me.rbClipY.TabIndex = 0
        Me.rbClipY.Text = "Clip"
        '
        'gbxYCoord
        '
        Me.gbxYCoord.Controls.Add(Me.rbClipY)
        Me.gbxYCoord.Controls.Add(Me.rbFullSizeY)
        Me.gbxYCoord.Controls.Add(Me.rbScrollY)
        Me.gbxYCoord.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbxYCoord.Location = New System.Drawing.Point(0, 0)
        Me.gbxYCoord.Name = "gbxYCoord"
        Me.gbxYCoord.Size = New System.Drawing.Size(216, 96)
        Me.gbxYCoord.TabIndex = 3
        Me.gbxYCoord.TabStop = False
        Me.gbxYCoord.Text = "Y-Coordinate"
        '
        'BExClippingYDisplay
        '
        Me.Controls.Add(Me.gbxYCoord)
        Me.Name = "BExClippingYDisplay"
        Me.Size = New System.Drawing.Size(224, 104)
        Me.gbxYCoord.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
