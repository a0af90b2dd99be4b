<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BExDeltaPlanningSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblAggregationLevel = New System.Windows.Forms.Label()
        Me.tbxAggregationLevel = New System.Windows.Forms.TextBox()
        Me.cbxProcessChangedData = New System.Windows.Forms.CheckBox()
        Me.ttpBExDisplayDataProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAggregationLevelSelect = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbxSpecifyAggregationLevel = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblAggregationLevel
        '
        Me.lblAggregationLevel.AutoSize = True
        Me.lblAggregationLevel.Location = New System.Drawing.Point(3, 45)
        Me.lblAggregationLevel.Name = "lblAggregationLevel"
        Me.lblAggregationLevel.Size = New System.Drawing.Size(93, 13)
        Me.lblAggregationLevel.TabIndex = 26
        Me.lblAggregationLevel.Text = "Aggregation Level"
        '
        'tbxAggregationLevel
        '
        Me.tbxAggregationLevel.Location = New System.Drawing.Point(0, 62)
        Me.tbxAggregationLevel.Name = "tbxAggregationLevel"
        Me.tbxAggregationLevel.Size = New System.Drawing.Size(220, 20)
        Me.tbxAggregationLevel.TabIndex = 3
        '
        'cbxProcessChangedData
        '
        Me.cbxProcessChangedData.AutoSize = True
        Me.cbxProcessChangedData.Location = New System.Drawing.Point(6, 3)
        Me.cbxProcessChangedData.Name = "cbxProcessChangedData"
        Me.cbxProcessChangedData.Size = New System.Drawing.Size(136, 17)
        Me.cbxProcessChangedData.TabIndex = 1
        Me.cbxProcessChangedData.Text = "Process Changed Data"
        Me.cbxProcessChangedData.UseVisualStyleBackColor = True
        '
        'btnAggregationLevelSelect
        '
        Me.btnAggregationLevelSelect.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAggregationLevelSelect.ImageList = Me.ImageList1
        Me.btnAggregationLevelSelect.Location = New System.Drawing.Point(226, 60)
        Me.btnAggregationLevelSelect.Name = "btnAggregationLevelSelect"
        Me.btnAggregationLevelSelect.Size = New System.Drawing.Size(22, 22)
        Me.btnAggregationLevelSelect.TabIndex = 4
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Fuchsia
        '
        'cbxSpecifyAggregationLevel
        '
        Me.cbxSpecifyAggregationLevel.AutoSize = True
        Me.cbxSpecifyAggregationLevel.Location = New System.Drawing.Point(6, 24)
        Me.cbxSpecifyAggregationLevel.Name = "cbxSpecifyAggregationLevel"
        Me.cbxSpecifyAggregationLevel.Size = New System.Drawing.Size(150, 17)
        Me.cbxSpecifyAggregationLevel.TabIndex = 2
        Me.cbxSpecifyAggregationLevel.Text = "Specify Aggregation Level"
        Me.cbxSpecifyAggregationLevel.UseVisualStyleBackColor = True
        '
        'BExDeltaPlanningSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbxSpecifyAggregationLevel)
        Me.Controls.Add(Me.btnAggregationLevelSelect)
        Me.Controls.Add(Me.lblAggregationLevel)
        Me.Controls.Add(Me.tbxAggregationLevel)
        Me.Controls.Add(Me.cbxProcessChangedData)
        Me.Name = "BExDeltaPlanningSettings"
        Me.Size = New System.Drawing.Size(253, 88)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAggregationLevel As System.Windows.Forms.Label
    Friend WithEvents tbxAggregationLevel As System.Windows.Forms.TextBox
    Friend WithEvents cbxProcessChangedData As System.Windows.Forms.CheckBox
    Friend WithEvents ttpBExDisplayDataProvider As ToolTip
    Private WithEvents btnAggregationLevelSelect As System.Windows.Forms.Button
    Friend WithEvents cbxSpecifyAggregationLevel As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
End Class
