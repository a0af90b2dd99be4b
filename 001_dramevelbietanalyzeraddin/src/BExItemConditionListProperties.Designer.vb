Partial Class BExItemConditionListProperties
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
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
    Private WithEvents lblItemName As System.Windows.Forms.Label
    Private WithEvents pContextMenuDisplay As dramevel.bi.et.analyzer.addin.BExContextMenuDisplay
    Friend WithEvents ttpConditionListProperty As System.Windows.Forms.ToolTip
    Friend WithEvents hlpCondition As System.Windows.Forms.HelpProvider
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Private WithEvents tbxItemName As System.Windows.Forms.TextBox
    Friend WithEvents gbxProperties As System.Windows.Forms.GroupBox
    Friend WithEvents pRangeDisplay As BExRangeDisplay
	Friend WithEvents pDataProviderDisplay As BExDataProviderDisplay
  Friend WithEvents cbxAutoFit As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
	Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExItemConditionListProperties))
		Me.lblItemName=New System.Windows.Forms.Label()
		Me.btnCancel=New System.Windows.Forms.Button()
		Me.btnOkay=New System.Windows.Forms.Button()
		Me.tbxItemName=New System.Windows.Forms.TextBox()
		Me.ttpConditionListProperty=New System.Windows.Forms.ToolTip(Me.components)
		Me.hlpCondition=New System.Windows.Forms.HelpProvider()
		Me.gbxProperties=New System.Windows.Forms.GroupBox()
		Me.pRangeDisplay=New BExRangeDisplay()
		Me.pDataProviderDisplay=New BExDataProviderDisplay()
		Me.cbxAutoFit=New System.Windows.Forms.CheckBox()
		Me.gbxProperties.SuspendLayout
		Me.SuspendLayout
		'
		'lblItemName
		'
		Me.lblItemName.Location=New System.Drawing.Point(8, 8)
		Me.lblItemName.Name="lblItemName"
		Me.lblItemName.Size=New System.Drawing.Size(300, 16)
		Me.lblItemName.TabIndex=0
		Me.lblItemName.Text="Item Name"
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult=System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle=System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location=New System.Drawing.Point(240, 208)
		Me.btnCancel.Name="btnCancel"
		Me.btnCancel.Size=New System.Drawing.Size(80, 22)
		Me.btnCancel.TabIndex=4
		Me.btnCancel.Text="Cancel"
		'
		'btnOkay
		'
		Me.btnOkay.FlatStyle=System.Windows.Forms.FlatStyle.System
		Me.btnOkay.Location=New System.Drawing.Point(152, 208)
		Me.btnOkay.Name="btnOkay"
		Me.btnOkay.Size=New System.Drawing.Size(80, 22)
		Me.btnOkay.TabIndex=3
		Me.btnOkay.Text="OK"
		'
		'tbxItemName
		'
		Me.tbxItemName.Location=New System.Drawing.Point(8, 24)
		Me.tbxItemName.Name="tbxItemName"
		Me.tbxItemName.ReadOnly=true
		Me.tbxItemName.Size=New System.Drawing.Size(200, 20)
		Me.tbxItemName.TabIndex=999
		'
		'gbxProperties
		'
		Me.gbxProperties.Controls.Add(Me.pRangeDisplay)
		Me.gbxProperties.Controls.Add(Me.pDataProviderDisplay)
		Me.gbxProperties.Controls.Add(Me.cbxAutoFit)
		Me.gbxProperties.Location=New System.Drawing.Point(8, 56)
		Me.gbxProperties.Name="gbxProperties"
		Me.gbxProperties.Size=New System.Drawing.Size(310, 144)
		Me.gbxProperties.TabIndex=2
		Me.gbxProperties.TabStop=false
		'
		'pRangeDisplay
		'
		Me.pRangeDisplay.Location=New System.Drawing.Point(8, 64)
		Me.pRangeDisplay.Name="pRangeDisplay"
		Me.pRangeDisplay.Size=New System.Drawing.Size(250, 48)
		Me.pRangeDisplay.TabIndex=2
		'
		'pDataProviderDisplay
		'
		Me.pDataProviderDisplay.DataProviderLabel="Dataprovider"
		Me.pDataProviderDisplay.DataProviderName=""
		Me.pDataProviderDisplay.Location=New System.Drawing.Point(8, 16)
		Me.pDataProviderDisplay.Name="pDataProviderDisplay"
		Me.pDataProviderDisplay.Size=New System.Drawing.Size(300, 48)
		Me.pDataProviderDisplay.TabIndex=1
		'
		'cbxAutoFit
		'
		Me.cbxAutoFit.Location=New System.Drawing.Point(8, 112)
		Me.cbxAutoFit.Name="cbxAutoFit"
		Me.cbxAutoFit.Size=New System.Drawing.Size(200, 16)
		Me.cbxAutoFit.TabIndex=3
		Me.cbxAutoFit.Text="AutoFit"
		'
		'BExItemConditionListProperties
		'
		Me.AcceptButton = Me.btnOkay
		Me.AutoScaleBaseSize=New System.Drawing.Size(5, 13)
		Me.CancelButton=Me.btnCancel
		Me.ClientSize=New System.Drawing.Size(330, 239)
		Me.Controls.Add(Me.tbxItemName)
		Me.Controls.Add(Me.btnOkay)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.lblItemName)
		Me.Controls.Add(Me.gbxProperties)
		Me.Cursor=System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle=System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton=true
		Me.Icon=CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.MaximizeBox=false
		Me.MinimizeBox=false
		Me.Name="BExItemConditionListProperties"
		Me.Text="Item Properties"
		Me.gbxProperties.ResumeLayout(false)
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
#End Region
End Class
