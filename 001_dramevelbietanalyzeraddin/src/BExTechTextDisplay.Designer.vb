Partial Public Class BExTechTextDisplay
    Inherits System.Windows.Forms.UserControl

    'BExTechTextDisplay overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
    Friend WithEvents tlbTechName As System.Windows.Forms.ToolBar
    Friend WithEvents tblTechButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents imgTechText As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExTechTextDisplay))
        Me.tlbTechName = New System.Windows.Forms.ToolBar
        Me.tblTechButton = New System.Windows.Forms.ToolBarButton
        Me.imgTechText = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tlbTechName
        '
        Me.tlbTechName.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tlbTechName.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tblTechButton})
        Me.tlbTechName.ButtonSize = New System.Drawing.Size(21, 21)
        Me.tlbTechName.Divider = False
        Me.tlbTechName.Dock = System.Windows.Forms.DockStyle.None
        Me.tlbTechName.DropDownArrows = True
        Me.tlbTechName.ImageList = Me.imgTechText
        Me.tlbTechName.Location = New System.Drawing.Point(5, 2)
        Me.tlbTechName.Name = "tlbTechName"
        Me.tlbTechName.ShowToolTips = True
        Me.tlbTechName.Size = New System.Drawing.Size(40, 26)
        Me.tlbTechName.TabIndex = 40
        '
        'tblTechButton
        '
        Me.tblTechButton.ImageIndex = 0
        Me.tblTechButton.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        '
        'imgTechText
        '
        Me.imgTechText.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgTechText.ImageStream = CType(resources.GetObject("imgTechText.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTechText.TransparentColor = System.Drawing.Color.Fuchsia
        '
        'BExTechTextDisplay
        '
        Me.Controls.Add(Me.tlbTechName)
        Me.Name = "BExTechTextDisplay"
        Me.Size = New System.Drawing.Size(56, 40)
        Me.ResumeLayout(False)

    End Sub

End Class
