Partial Public Class BExChangeDataProvider
    Inherits System.Windows.Forms.Form

#Region "Components"
    ''' <summary> Required designer variable. </summary>
    Private components As System.ComponentModel.IContainer
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents lblInfocube As System.Windows.Forms.Label
    Private WithEvents lblDataProvider As System.Windows.Forms.Label
    Private WithEvents lblQueryView As System.Windows.Forms.Label
    Private WithEvents tbxDataProviderName As System.Windows.Forms.TextBox
    Private WithEvents tbxInfoCube As System.Windows.Forms.TextBox
    Private WithEvents tbxQueryView As System.Windows.Forms.TextBox
    Friend WithEvents cbxProvideResultOffline As System.Windows.Forms.CheckBox
    Friend WithEvents btnTechnicalNames As System.Windows.Forms.Button
    Friend WithEvents cbxReferenceView As System.Windows.Forms.CheckBox
    Friend WithEvents hlpDataProv As System.Windows.Forms.HelpProvider
    Private WithEvents btnOkay As System.Windows.Forms.Button
    Private WithEvents btnAssignQuery As System.Windows.Forms.Button
    Friend WithEvents btnDeleteAssignment As System.Windows.Forms.Button
    Friend WithEvents BExSafetyBeltSettings1 As BExSafetyBeltSettings
    Friend WithEvents ttpBExChangeDataProvider As System.Windows.Forms.ToolTip
#End Region

#Region "Methods of Controls"
    ' Overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Windows Form Designer generated code "
    ''' <summary>
    '''   Windows Form Designer generated code 
    '''   Required method for Designer support - do not modify!
    '''   The contents of this method cannot be modified by any editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BExChangeDataProvider))
        Me.tbxDataProviderName = New System.Windows.Forms.TextBox()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tbxInfoCube = New System.Windows.Forms.TextBox()
        Me.lblInfocube = New System.Windows.Forms.Label()
        Me.lblDataProvider = New System.Windows.Forms.Label()
        Me.btnAssignQuery = New System.Windows.Forms.Button()
        Me.tbxQueryView = New System.Windows.Forms.TextBox()
        Me.lblQueryView = New System.Windows.Forms.Label()
        Me.btnDeleteAssignment = New System.Windows.Forms.Button()
        Me.cbxProvideResultOffline = New System.Windows.Forms.CheckBox()
        Me.btnTechnicalNames = New System.Windows.Forms.Button()
        Me.ttpBExChangeDataProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbxReferenceView = New System.Windows.Forms.CheckBox()
        Me.hlpDataProv = New System.Windows.Forms.HelpProvider()
        Me.BExSafetyBeltSettings1 = New dramevel.bi.et.analyzer.addin.BExSafetyBeltSettings()
        Me.SuspendLayout()
        '
        'tbxDataProviderName
        '
        Me.tbxDataProviderName.Location = New System.Drawing.Point(8, 24)
        Me.tbxDataProviderName.Name = "tbxDataProviderName"
        Me.tbxDataProviderName.ReadOnly = True
        Me.tbxDataProviderName.Size = New System.Drawing.Size(300, 20)
        Me.tbxDataProviderName.TabIndex = 1
        '
        'btnOkay
        '
        Me.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOkay.Location = New System.Drawing.Point(192, 279)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(80, 22)
        Me.btnOkay.TabIndex = 10
        Me.btnOkay.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(280, 279)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        '
        'tbxInfoCube
        '
        Me.tbxInfoCube.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        Me.tbxInfoCube.Location = New System.Drawing.Point(8, 120)
        Me.tbxInfoCube.Name = "tbxInfoCube"
        Me.tbxInfoCube.ReadOnly = True
        Me.tbxInfoCube.Size = New System.Drawing.Size(300, 20)
        Me.tbxInfoCube.TabIndex = 5
        '
        'lblInfocube
        '
        Me.lblInfocube.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInfocube.Location = New System.Drawing.Point(8, 104)
        Me.lblInfocube.Name = "lblInfocube"
        Me.lblInfocube.Size = New System.Drawing.Size(300, 16)
        Me.lblInfocube.TabIndex = 0
        Me.lblInfocube.Text = "InfoCube"
        '
        'lblDataProvider
        '
        Me.lblDataProvider.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDataProvider.Location = New System.Drawing.Point(8, 8)
        Me.lblDataProvider.Name = "lblDataProvider"
        Me.lblDataProvider.Size = New System.Drawing.Size(300, 16)
        Me.lblDataProvider.TabIndex = 0
        Me.lblDataProvider.Text = "Data Provider"
        '
        'btnAssignQuery
        '
        Me.btnAssignQuery.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnAssignQuery.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAssignQuery.Image = CType(resources.GetObject("btnAssignQuery.Image"), System.Drawing.Image)
        Me.btnAssignQuery.Location = New System.Drawing.Point(312, 72)
        Me.btnAssignQuery.Name = "btnAssignQuery"
        Me.btnAssignQuery.Size = New System.Drawing.Size(22, 22)
        Me.btnAssignQuery.TabIndex = 3
        '
        'tbxQueryView
        '
        Me.tbxQueryView.Location = New System.Drawing.Point(8, 72)
        Me.tbxQueryView.Name = "tbxQueryView"
        Me.tbxQueryView.ReadOnly = True
        Me.tbxQueryView.Size = New System.Drawing.Size(300, 20)
        Me.tbxQueryView.TabIndex = 2
        '
        'lblQueryView
        '
        Me.lblQueryView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblQueryView.Location = New System.Drawing.Point(8, 56)
        Me.lblQueryView.Name = "lblQueryView"
        Me.lblQueryView.Size = New System.Drawing.Size(300, 16)
        Me.lblQueryView.TabIndex = 0
        Me.lblQueryView.Text = "Query / Query View"
        '
        'btnDeleteAssignment
        '
        Me.btnDeleteAssignment.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDeleteAssignment.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDeleteAssignment.Image = CType(resources.GetObject("btnDeleteAssignment.Image"), System.Drawing.Image)
        Me.btnDeleteAssignment.Location = New System.Drawing.Point(336, 72)
        Me.btnDeleteAssignment.Name = "btnDeleteAssignment"
        Me.btnDeleteAssignment.Size = New System.Drawing.Size(22, 22)
        Me.btnDeleteAssignment.TabIndex = 4
        '
        'cbxProvideResultOffline
        '
        Me.cbxProvideResultOffline.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxProvideResultOffline.Location = New System.Drawing.Point(8, 152)
        Me.cbxProvideResultOffline.Name = "cbxProvideResultOffline"
        Me.cbxProvideResultOffline.Size = New System.Drawing.Size(300, 24)
        Me.cbxProvideResultOffline.TabIndex = 6
        Me.cbxProvideResultOffline.Text = "Provide the Result Offline"
        '
        'btnTechnicalNames
        '
        Me.btnTechnicalNames.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnTechnicalNames.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnTechnicalNames.Image = CType(resources.GetObject("btnTechnicalNames.Image"), System.Drawing.Image)
        Me.btnTechnicalNames.Location = New System.Drawing.Point(8, 279)
        Me.btnTechnicalNames.Name = "btnTechnicalNames"
        Me.btnTechnicalNames.Size = New System.Drawing.Size(22, 22)
        Me.btnTechnicalNames.TabIndex = 9
        '
        'cbxReferenceView
        '
        Me.cbxReferenceView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxReferenceView.Location = New System.Drawing.Point(8, 176)
        Me.cbxReferenceView.Name = "cbxReferenceView"
        Me.cbxReferenceView.Size = New System.Drawing.Size(300, 24)
        Me.cbxReferenceView.TabIndex = 7
        Me.cbxReferenceView.Text = "Reference the View"
        '
        'BExSafetyBeltSettings1
        '
        Me.BExSafetyBeltSettings1.Location = New System.Drawing.Point(7, 210)
        Me.BExSafetyBeltSettings1.Name = "BExSafetyBeltSettings1"
        Me.BExSafetyBeltSettings1.Size = New System.Drawing.Size(347, 61)
        Me.BExSafetyBeltSettings1.TabIndex = 8
        '
        'BExChangeDataProvider
        '
        Me.AcceptButton = Me.btnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(370, 311)
        Me.Controls.Add(Me.BExSafetyBeltSettings1)
        Me.Controls.Add(Me.cbxReferenceView)
        Me.Controls.Add(Me.btnTechnicalNames)
        Me.Controls.Add(Me.cbxProvideResultOffline)
        Me.Controls.Add(Me.btnDeleteAssignment)
        Me.Controls.Add(Me.tbxDataProviderName)
        Me.Controls.Add(Me.tbxInfoCube)
        Me.Controls.Add(Me.tbxQueryView)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblInfocube)
        Me.Controls.Add(Me.lblDataProvider)
        Me.Controls.Add(Me.btnAssignQuery)
        Me.Controls.Add(Me.lblQueryView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BExChangeDataProvider"
        Me.Text = "Change Data Provider"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
