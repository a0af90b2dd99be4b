Partial Class BExHWindAttrProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExHWindAttrProperties))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.ttpGlobalSetting = New System.Windows.Forms.ToolTip(Me.components)
        Me.drdnText = New System.Windows.Forms.ComboBox()
        Me.drdnPresentation = New System.Windows.Forms.ComboBox()
        Me.lblPresentation = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.hlpAttribute = New System.Windows.Forms.HelpProvider()
        Me.lblName = New System.Windows.Forms.Label()
        Me.tbxName = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(144, 168)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'btnOkay
        '
        Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(56, 168)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 2
        Me.btnOkay.Text = "OK"
        '
        'drdnText
        '
        Me.drdnText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnText.Items.AddRange(New Object() {"Deafult", "Short Text", "Middle Text", "Long Text"})
        Me.drdnText.Location = New System.Drawing.Point(8, 72)
        Me.drdnText.Name = "drdnText"
        Me.drdnText.Size = New System.Drawing.Size(200, 21)
        Me.drdnText.TabIndex = 2
        '
        'drdnPresentation
        '
        Me.drdnPresentation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdnPresentation.Location = New System.Drawing.Point(8, 120)
        Me.drdnPresentation.Name = "drdnPresentation"
        Me.drdnPresentation.Size = New System.Drawing.Size(200, 21)
        Me.drdnPresentation.TabIndex = 3
        '
        'lblPresentation
        '
        Me.lblPresentation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPresentation.Location = New System.Drawing.Point(8, 104)
        Me.lblPresentation.Name = "lblPresentation"
        Me.lblPresentation.Size = New System.Drawing.Size(200, 16)
        Me.lblPresentation.TabIndex = 0
        Me.lblPresentation.Text = "Presentation"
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
        'hlpAttribute
        '
        '
        'lblName
        '
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Location = New System.Drawing.Point(8, 8)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(200, 16)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name"
        '
        'tbxName
        '
        Me.tbxName.Location = New System.Drawing.Point(8, 24)
        Me.tbxName.Name = "tbxName"
        Me.tbxName.ReadOnly = True
        Me.tbxName.Size = New System.Drawing.Size(200, 20)
        Me.tbxName.TabIndex = 1
        Me.tbxName.Text = ""
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.drdnPresentation)
        Me.Panel1.Controls.Add(Me.lblPresentation)
        Me.Panel1.Controls.Add(Me.drdnText)
        Me.Panel1.Controls.Add(Me.lblName)
        Me.Panel1.Controls.Add(Me.tbxName)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(216, 152)
        Me.Panel1.TabIndex = 1
        '
        'BExHWindAttrProperties
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(234, 199)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExHWindAttrProperties"
        Me.Text = "Properties of Attribute "
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents hlpAttribute As System.Windows.Forms.HelpProvider
    Friend WithEvents lblPresentation As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents drdnText As System.Windows.Forms.ComboBox
    Friend WithEvents drdnPresentation As System.Windows.Forms.ComboBox
    Friend WithEvents tbxName As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
