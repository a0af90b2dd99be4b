Partial Class BExMessagePopup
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
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents clhType As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhMsgClass As System.Windows.Forms.ColumnHeader
    Friend WithEvents clhNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ttpMessagePopup As System.Windows.Forms.ToolTip
    Friend WithEvents cbxShowAutomatically As System.Windows.Forms.CheckBox
    Friend WithEvents hlpError As System.Windows.Forms.HelpProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExMessagePopup))
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ttpMessagePopup = New System.Windows.Forms.ToolTip(Me.components)
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.clhType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clhMsgClass = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clhNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clhDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbxShowAutomatically = New System.Windows.Forms.CheckBox()
        Me.hlpError = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(456, 224)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 22)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "OK"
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
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clhType, Me.clhMsgClass, Me.clhNumber, Me.clhDescription})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.LargeImageList = Me.ImageList1
        Me.ListView1.Location = New System.Drawing.Point(8, 8)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(528, 208)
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
        If (dramevel.bi.et.common.BExRegistryServices.RegistryGet("Analyzer", "DEBUG_FEATURE", "") = "X") Then
            Me.clhMsgClass.Width = 50
        Else
            Me.clhMsgClass.Width = 1
        End If
        '
        'clhNumber
        '
        Me.clhNumber.Text = "Message Number"
        If (dramevel.bi.et.common.BExRegistryServices.RegistryGet("Analyzer", "DEBUG_FEATURE", "") = "X") Then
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
        'cbxShowAutomatically
        '
        Me.cbxShowAutomatically.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxShowAutomatically.Location = New System.Drawing.Point(12, 227)
        Me.cbxShowAutomatically.Name = "cbxShowAutomatically"
        Me.cbxShowAutomatically.Size = New System.Drawing.Size(425, 18)
        Me.cbxShowAutomatically.TabIndex = 13
        Me.cbxShowAutomatically.Text = "Show automatically"
        '
        'BExMessagePopup
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdOk
        Me.ClientSize = New System.Drawing.Size(546, 255)
        Me.Controls.Add(Me.cbxShowAutomatically)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.cmdOk)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExMessagePopup"
        Me.Text = "Analyzer Message Popup"
        Me.ResumeLayout(False)

    End Sub

End Class
