Partial Public Class BExCustomContextMenuDisplay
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
	Friend WithEvents pnlCustomContextMenu As System.Windows.Forms.Panel

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Private WithEvents btnAdd As System.Windows.Forms.Button
	Private WithEvents btnDelete As System.Windows.Forms.Button
	Private WithEvents btnUp As System.Windows.Forms.Button
	Private WithEvents btnDown As System.Windows.Forms.Button
	Private WithEvents DataGrid As System.Windows.Forms.DataGrid
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
      Me.DataGrid = New System.Windows.Forms.DataGrid
      Me.btnAdd = New System.Windows.Forms.Button
      Me.btnDelete = New System.Windows.Forms.Button
      Me.btnUp = New System.Windows.Forms.Button
      Me.btnDown = New System.Windows.Forms.Button
      Me.pnlCustomContextMenu = New System.Windows.Forms.Panel
      CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.pnlCustomContextMenu.SuspendLayout()
      Me.SuspendLayout()
      '
      'DataGrid
      '
      Me.DataGrid.DataMember = ""
      Me.DataGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
      Me.DataGrid.Location = New System.Drawing.Point(8, 8)
      Me.DataGrid.Name = "DataGrid"
      Me.DataGrid.Size = New System.Drawing.Size(300, 200)
      Me.DataGrid.TabIndex = 1
      '
      'btnAdd
      '
      Me.btnAdd.Location = New System.Drawing.Point(184, 216)
      Me.btnAdd.Name = "btnAdd"
      Me.btnAdd.Size = New System.Drawing.Size(60, 22)
      Me.btnAdd.TabIndex = 4
      Me.btnAdd.Text = "Add"
      '
      'btnDelete
      '
      Me.btnDelete.Location = New System.Drawing.Point(248, 216)
      Me.btnDelete.Name = "btnDelete"
      Me.btnDelete.Size = New System.Drawing.Size(60, 22)
      Me.btnDelete.TabIndex = 5
      Me.btnDelete.Text = "Delete"
      '
      'btnUp
      '
      Me.btnUp.Location = New System.Drawing.Point(8, 216)
      Me.btnUp.Name = "btnUp"
      Me.btnUp.Size = New System.Drawing.Size(60, 22)
      Me.btnUp.TabIndex = 2
      Me.btnUp.Text = "Up"
      '
      'btnDown
      '
      Me.btnDown.Location = New System.Drawing.Point(72, 216)
      Me.btnDown.Name = "btnDown"
      Me.btnDown.Size = New System.Drawing.Size(60, 22)
      Me.btnDown.TabIndex = 3
      Me.btnDown.Text = "Down"
      '
      'pnlCustomContextMenu
      '
      Me.pnlCustomContextMenu.Controls.Add(Me.btnAdd)
      Me.pnlCustomContextMenu.Controls.Add(Me.btnDelete)
      Me.pnlCustomContextMenu.Controls.Add(Me.btnUp)
      Me.pnlCustomContextMenu.Controls.Add(Me.btnDown)
      Me.pnlCustomContextMenu.Controls.Add(Me.DataGrid)
      Me.pnlCustomContextMenu.Dock = System.Windows.Forms.DockStyle.Fill
      Me.pnlCustomContextMenu.Location = New System.Drawing.Point(0, 0)
      Me.pnlCustomContextMenu.Name = "pnlCustomContextMenu"
      Me.pnlCustomContextMenu.Size = New System.Drawing.Size(320, 248)
      Me.pnlCustomContextMenu.TabIndex = 6
      '
      'BExCustomContextMenuDisplay
      '
      Me.Controls.Add(Me.pnlCustomContextMenu)
      Me.Name = "BExCustomContextMenuDisplay"
      Me.Size = New System.Drawing.Size(320, 248)
      CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
      Me.pnlCustomContextMenu.ResumeLayout(False)
      Me.ResumeLayout(False)

	End Sub

End Class
