Partial Class BExNumberInput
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

	Friend WithEvents tbxNumber As System.Windows.Forms.TextBox
	Friend WithEvents lblNumber As System.Windows.Forms.Label

	' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.  
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.tbxNumber = New System.Windows.Forms.TextBox
		Me.lblNumber = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'tbxNumber
		'
		Me.tbxNumber.Location = New System.Drawing.Point(54, 0)
		Me.tbxNumber.Name = "tbxNumber"
		Me.tbxNumber.Size = New System.Drawing.Size(50, 20)
		Me.tbxNumber.TabIndex = 1
		Me.tbxNumber.Text = "20"
		'
		'lblNumber
		'
		Me.lblNumber.Location = New System.Drawing.Point(0, 2)
		Me.lblNumber.Name = "lblNumber"
		Me.lblNumber.Size = New System.Drawing.Size(50, 16)
		Me.lblNumber.TabIndex = 0
		Me.lblNumber.Text = "Number"
		'
		'BExNumberInput
		'
		Me.Controls.Add(Me.lblNumber)
		Me.Controls.Add(Me.tbxNumber)
		Me.Name = "BExNumberInput"
		Me.Size = New System.Drawing.Size(112, 24)
		Me.ResumeLayout(False)

	End Sub

End Class
