Partial Class BExCWCtrlSingleSelection
    Inherits BExCWBaseParamSelection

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

    Friend WithEvents cmbSingleSelection As System.Windows.Forms.ComboBox
    Friend WithEvents lblParamName As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbSingleSelection = New System.Windows.Forms.ComboBox
        Me.lblParamName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmbSingleSelection
        '
        Me.cmbSingleSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSingleSelection.Location = New System.Drawing.Point(150, 0)
        Me.cmbSingleSelection.Name = "cmbSingleSelection"
        Me.cmbSingleSelection.Size = New System.Drawing.Size(152, 21)
        Me.cmbSingleSelection.TabIndex = 0
        '
        'lblParamName
        '
        Me.lblParamName.Location = New System.Drawing.Point(0, 0)
        Me.lblParamName.Name = "lblParamName"
        Me.lblParamName.Size = New System.Drawing.Size(150, 24)
        Me.lblParamName.TabIndex = 1
        Me.lblParamName.Text = "Param Name"
        Me.lblParamName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BExCWCtrlSingleSelection
        '
        Me.Controls.Add(Me.lblParamName)
        Me.Controls.Add(Me.cmbSingleSelection)
        Me.Name = "BExCWCtrlSingleSelection"
        Me.Size = New System.Drawing.Size(300, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
