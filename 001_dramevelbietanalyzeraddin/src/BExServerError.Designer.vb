Imports dramevel.bi.et.common

Partial Public Class BExServerError

    Inherits System.Windows.Forms.Form
    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents tbxErrorText As System.Windows.Forms.TextBox
    Friend WithEvents lblServerError As System.Windows.Forms.Label
    Friend WithEvents lblConnectionClosed As System.Windows.Forms.Label
    Friend WithEvents lblDetailedDescription As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ttpServerError As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExServerError))
        Me.tbxErrorText = New System.Windows.Forms.TextBox
        Me.lblServerError = New System.Windows.Forms.Label
        Me.lblConnectionClosed = New System.Windows.Forms.Label
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblDetailedDescription = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.ttpServerError = New System.Windows.Forms.ToolTip(Me.components)
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.clhType = New System.Windows.Forms.ColumnHeader
        Me.clhMsgClass = New System.Windows.Forms.ColumnHeader
        Me.clhNumber = New System.Windows.Forms.ColumnHeader
        Me.clhDescription = New System.Windows.Forms.ColumnHeader
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tbxErrorText
        '
        Me.tbxErrorText.Location = New System.Drawing.Point(8, 80)
        Me.tbxErrorText.Multiline = True
        Me.tbxErrorText.Name = "tbxErrorText"
        Me.tbxErrorText.ReadOnly = True
        Me.tbxErrorText.Size = New System.Drawing.Size(528, 128)
        Me.tbxErrorText.TabIndex = 0
        '
        'lblServerError
        '
        Me.lblServerError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerError.Location = New System.Drawing.Point(8, 8)
        Me.lblServerError.Name = "lblServerError"
        Me.lblServerError.Size = New System.Drawing.Size(320, 24)
        Me.lblServerError.TabIndex = 1
        Me.lblServerError.Text = "An error occurred in the communication with the BW server."
        '
        'lblConnectionClosed
        '
        Me.lblConnectionClosed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionClosed.Location = New System.Drawing.Point(8, 32)
        Me.lblConnectionClosed.Name = "lblConnectionClosed"
        Me.lblConnectionClosed.Size = New System.Drawing.Size(280, 24)
        Me.lblConnectionClosed.TabIndex = 2
        Me.lblConnectionClosed.Text = "Due to this, the connection had to be closed."
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(464, 224)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 22)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "OK"
        '
        'lblDetailedDescription
        '
        Me.lblDetailedDescription.Location = New System.Drawing.Point(8, 56)
        Me.lblDetailedDescription.Name = "lblDetailedDescription"
        Me.lblDetailedDescription.Size = New System.Drawing.Size(128, 24)
        Me.lblDetailedDescription.TabIndex = 10
        Me.lblDetailedDescription.Text = "Detailed Description:"
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.IntegralHeight = False
        Me.ListBox1.Location = New System.Drawing.Point(8, 80)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(352, 96)
        Me.ListBox1.Sorted = True
        Me.ListBox1.TabIndex = 11
        Me.ListBox1.Visible = False
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clhType, Me.clhMsgClass, Me.clhNumber, Me.clhDescription})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.LargeImageList = Me.ImageList1
        Me.ListView1.Location = New System.Drawing.Point(8, 80)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(536, 136)
        Me.ListView1.SmallImageList = Me.ImageList1
        Me.ListView1.TabIndex = 12
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'clhType
        '
        Me.clhType.Text = "Type"
        Me.clhType.Width = 41
        '
        'clhMsgClass
        '
        Me.clhMsgClass.Text = "Message Class"
        If BExRegistryServices.RegistryGet("Analyzer", "DEBUG_FEATURE", "") = "X" Then
            Me.clhMsgClass.Width = 50
        Else
            Me.clhMsgClass.Width = 1
        End If
        '
        'clhNumber
        '
        Me.clhNumber.Text = "Message Number"
        If BExRegistryServices.RegistryGet("Analyzer", "DEBUG_FEATURE", "") = "X" Then
            Me.clhNumber.Width = 40
        Else
            Me.clhNumber.Width = 1
        End If
        '
        'clhDescription
        '
        Me.clhDescription.Text = "Description"
        Me.clhDescription.Width = 484
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        '
        'BExServerError
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdOk
        Me.ClientSize = New System.Drawing.Size(546, 255)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.lblDetailedDescription)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblConnectionClosed)
        Me.Controls.Add(Me.lblServerError)
        Me.Controls.Add(Me.tbxErrorText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExServerError"
        Me.Text = "BW Server Error"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents clhType As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhMsgClass As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhNumber As System.Windows.Forms.ColumnHeader

End Class
