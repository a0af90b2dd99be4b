Partial Class BExCWCtrlValueHelp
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

    Friend WithEvents utlValueHelpDD As dramevel.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.utlValueHelpDD = New dramevel.bi.et.selector.BExSelectorDialog.SelUICtrlDDBox
        Me.SuspendLayout()
        '
        'utlValueHelpDD
        '
        Me.utlValueHelpDD.IsEditable = False
        Me.utlValueHelpDD.Location = New System.Drawing.Point(8, 8)
        Me.utlValueHelpDD.Name = "utlValueHelpDD"
        Me.utlValueHelpDD.Selections = Nothing
        Me.utlValueHelpDD.SelectorContext = Nothing
        Me.utlValueHelpDD.Size = New System.Drawing.Size(200, 21)
        Me.utlValueHelpDD.TabIndex = 0
        '
        'BExCWCtrlValueHelp
        '
        Me.Controls.Add(Me.utlValueHelpDD)
        Me.Name = "BExCWCtrlValueHelp"
        Me.Size = New System.Drawing.Size(224, 64)
        Me.ResumeLayout(False)

    End Sub

End Class
