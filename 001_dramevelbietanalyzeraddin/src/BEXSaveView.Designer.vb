<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BEXSaveView
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents ttpGlobalSetting As System.Windows.Forms.ToolTip
    Friend WithEvents tbxViewName As System.Windows.Forms.TextBox
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents tbxText As System.Windows.Forms.TextBox
    Friend WithEvents cbxOverwriteExistingView As System.Windows.Forms.CheckBox
    Friend WithEvents lblViewName As System.Windows.Forms.Label
    Friend WithEvents pnlSaveView As System.Windows.Forms.Panel

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BEXSaveView))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOkay = New System.Windows.Forms.Button
        Me.cbxOverwriteExistingView = New System.Windows.Forms.CheckBox
        Me.tbxViewName = New System.Windows.Forms.TextBox
        Me.lblViewName = New System.Windows.Forms.Label
        Me.ttpGlobalSetting = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblText = New System.Windows.Forms.Label
        Me.tbxText = New System.Windows.Forms.TextBox
        Me.pnlSaveView = New System.Windows.Forms.Panel
        Me.pnlSaveView.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(208, 144)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(120, 144)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 2
        Me.btnOkay.Text = "OK"
        '
        'cbxOverwriteExistingView
        '
        Me.cbxOverwriteExistingView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxOverwriteExistingView.Location = New System.Drawing.Point(8, 104)
        Me.cbxOverwriteExistingView.Name = "cbxOverwriteExistingView"
        Me.cbxOverwriteExistingView.Size = New System.Drawing.Size(200, 16)
        Me.cbxOverwriteExistingView.TabIndex = 3
        Me.cbxOverwriteExistingView.Text = "Overwrite Existing View"
        '
        'tbxViewName
        '
        Me.tbxViewName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.tbxViewName.Location = New System.Drawing.Point(8, 24)
        Me.tbxViewName.Name = "tbxViewName"
        Me.tbxViewName.Size = New System.Drawing.Size(150, 20)
        Me.tbxViewName.TabIndex = 1
        Me.tbxViewName.Text = ""
        '
        'lblViewName
        '
        Me.lblViewName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblViewName.Location = New System.Drawing.Point(8, 8)
        Me.lblViewName.Name = "lblViewName"
        Me.lblViewName.Size = New System.Drawing.Size(200, 18)
        Me.lblViewName.TabIndex = 0
        Me.lblViewName.Text = "Technical Name"
        '
        'ttpGlobalSetting
        '
        '
        'lblText
        '
        Me.lblText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblText.Location = New System.Drawing.Point(8, 56)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(200, 16)
        Me.lblText.TabIndex = 0
        Me.lblText.Text = "Text"
        '
        'tbxText
        '
        Me.tbxText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.tbxText.Location = New System.Drawing.Point(8, 72)
        Me.tbxText.Name = "tbxText"
        Me.tbxText.Size = New System.Drawing.Size(150, 20)
        Me.tbxText.TabIndex = 2
        Me.tbxText.Text = ""
        '
        'pnlSaveView
        '
        Me.pnlSaveView.Controls.Add(Me.cbxOverwriteExistingView)
        Me.pnlSaveView.Controls.Add(Me.tbxText)
        Me.pnlSaveView.Controls.Add(Me.tbxViewName)
        Me.pnlSaveView.Controls.Add(Me.lblText)
        Me.pnlSaveView.Controls.Add(Me.lblViewName)
        Me.pnlSaveView.Location = New System.Drawing.Point(8, 8)
        Me.pnlSaveView.Name = "pnlSaveView"
        Me.pnlSaveView.Size = New System.Drawing.Size(280, 128)
        Me.pnlSaveView.TabIndex = 1
        '
        'BEXSaveView
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(298, 176)
        Me.Controls.Add(Me.pnlSaveView)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BEXSaveView"
        Me.Text = "Save View"
        Me.pnlSaveView.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
