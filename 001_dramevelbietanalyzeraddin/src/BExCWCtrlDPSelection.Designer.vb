Partial Class BExCWCtrlDPSelection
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

    Friend WithEvents utlDataProviderDisplay As dramevel.bi.et.analyzer.addin.BExDataProviderDisplay

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.utlDataProviderDisplay = New dramevel.bi.et.analyzer.addin.BExDataProviderDisplay
        Me.SuspendLayout()
        '
        'utlDataProviderDisplay
        '
        Me.utlDataProviderDisplay.DataProviderName = ""
        Me.utlDataProviderDisplay.Location = New System.Drawing.Point(8, 8)
        Me.utlDataProviderDisplay.Name = "utlDataProviderDisplay"
        Me.utlDataProviderDisplay.Size = New System.Drawing.Size(200, 40)
        Me.utlDataProviderDisplay.TabIndex = 0
        '
        'BExCWCtrlDPSelection
        '
        Me.Controls.Add(Me.utlDataProviderDisplay)
        Me.Name = "BExCWCtrlDPSelection"
        Me.Size = New System.Drawing.Size(224, 64)
        Me.ResumeLayout(False)

    End Sub

End Class
