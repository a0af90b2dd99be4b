Partial Class BExRangeDisplay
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

    Private WithEvents lblRange As System.Windows.Forms.Label
    Private WithEvents tbxRange As System.Windows.Forms.TextBox
    Friend WithEvents ttpRangeDisplay As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblRange = New System.Windows.Forms.Label()
        Me.tbxRange = New System.Windows.Forms.TextBox()
        Me.ttpRangeDisplay = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblRange
        '
        Me.lblRange.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblRange.Location = New System.Drawing.Point(0, 0)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(110, 16)
        Me.lblRange.TabIndex = 0
        Me.lblRange.Text = "Range"
        '
        'tbxRange
        '
        Me.tbxRange.Location = New System.Drawing.Point(0, 16)
        Me.tbxRange.Name = "tbxRange"
        Me.tbxRange.TabIndex = 1
        Me.tbxRange.Text = ""
        '
        'BExRangeDisplay
        '
        Me.Controls.Add(Me.lblRange)
        Me.Controls.Add(Me.tbxRange)
        Me.Location = New System.Drawing.Point(4, 22)
        Me.Name = "BExRangeDisplay"
        Me.Size = New System.Drawing.Size(120, 40)
        Me.ResumeLayout(False)

    End Sub

End Class
