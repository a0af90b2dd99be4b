<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BExSafetyBeltSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbxNumber = New System.Windows.Forms.TextBox()
        Me.cbxSafetyBeltSelection = New System.Windows.Forms.ComboBox()
        Me.lblMaxNumberOfCells = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tbxNumber
        '
        Me.tbxNumber.Location = New System.Drawing.Point(239, 27)
        Me.tbxNumber.Name = "tbxNumber"
        Me.tbxNumber.Size = New System.Drawing.Size(96, 20)
        Me.tbxNumber.TabIndex = 16
        '
        'cbxSafetyBeltSelection
        '
        Me.cbxSafetyBeltSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSafetyBeltSelection.FormattingEnabled = True
        Me.cbxSafetyBeltSelection.Location = New System.Drawing.Point(7, 27)
        Me.cbxSafetyBeltSelection.Name = "cbxSafetyBeltSelection"
        Me.cbxSafetyBeltSelection.Size = New System.Drawing.Size(217, 21)
        Me.cbxSafetyBeltSelection.TabIndex = 15
        '
        'lblMaxNumberOfCells
        '
        Me.lblMaxNumberOfCells.AutoSize = True
        Me.lblMaxNumberOfCells.Location = New System.Drawing.Point(4, 6)
        Me.lblMaxNumberOfCells.Name = "lblMaxNumberOfCells"
        Me.lblMaxNumberOfCells.Size = New System.Drawing.Size(130, 13)
        Me.lblMaxNumberOfCells.TabIndex = 14
        Me.lblMaxNumberOfCells.Text = "Maximum Number Of Cells"
        '
        'BExSafetyBeltSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbxNumber)
        Me.Controls.Add(Me.cbxSafetyBeltSelection)
        Me.Controls.Add(Me.lblMaxNumberOfCells)
        Me.Name = "BExSafetyBeltSettings"
        Me.Size = New System.Drawing.Size(347, 61)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbxNumber As System.Windows.Forms.TextBox
    Friend WithEvents cbxSafetyBeltSelection As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaxNumberOfCells As System.Windows.Forms.Label
End Class
