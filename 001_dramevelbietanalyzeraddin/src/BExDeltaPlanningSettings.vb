' Shows the delta planning options: a "process changed data" check box reveals the
' aggregation-level controls, and a second check box enables the text box and a select button that
' fills it. The select button opens a data provider picker and writes the chosen object's
' technical name into the text box. Load, both check boxes and nothing else route through
' HandleCheckedChanged, which re-applies visibility and enabled state and then raises
' CheckedState_Changed. Load sets texts and the button image before the first HandleCheckedChanged
' call, so the initial state is applied and announced once at load.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects

Public Class BExDeltaPlanningSettings

    ''' <summary>
    ''' Carries whether changed-data processing is checked; it is raised at load and on every change
    ''' of either check box.
    ''' </summary>
    Public Event CheckedState_Changed(ByVal iValue As Boolean)

    Private Sub BExDeltaPlanningSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.cbxProcessChangedData.Text = BExAddInTexts.ProcessChangedData
        Me.cbxSpecifyAggregationLevel.Text = BExAddInTexts.SpecifyAggregationLevel
        Me.lblAggregationLevel.Text = BExAddInTexts.AggregationLevel
        Me.ImageList1.Images.Add(BExSharedImageList.Image(BExSharedImageList.BExImage.Filter_Setting_16))
        Me.btnAggregationLevelSelect.ImageIndex = 0
        HandleCheckedChanged()
    End Sub

    Private Sub cbxProcessChangedData_CheckedChanged(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) Handles cbxProcessChangedData.CheckedChanged
        HandleCheckedChanged()
    End Sub

    Private Sub btnAggregationLevelSelect_Click(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) Handles btnAggregationLevelSelect.Click
        Dim openResult As BExOpenSaveServices.OSOpenResult = Nothing
        Dim OSServicesProvider As BExOpenSaveServices.IOSServicesProvider
        OSServicesProvider = BExOpenSaveServices.OSServicesFactory.GetOpenSaveServicesProvider( _
                                BExOpenSaveServices.OSDataProvType.BExAddin)
        ' Any nonzero B4HANA mode counts as on; the flag is set before OpenObject so the picker
        ' opens in the matching mode.
        OSServicesProvider.B4HANA = (Communication.CommunicationFactory.SAPConnection.B4HanaMode <> 0)
        openResult = OSServicesProvider.OpenObject(BExObjectType.Dataprovider, Nothing, Nothing, "", Nothing)
        ' A Nothing result leaves the current aggregation level text as it was.
        If Not openResult Is Nothing Then
            tbxAggregationLevel.Text = openResult.SelectedObjectInfo.ObjTechName
        End If
    End Sub

    Private Sub cbxSpecifyAggregationLevel_CheckedChanged(ByVal sender As System.Object, _
                                                          ByVal e As System.EventArgs) Handles cbxSpecifyAggregationLevel.CheckedChanged
        HandleCheckedChanged()
    End Sub

    Private Sub HandleCheckedChanged()
        ' Visibility follows only the outer check box, while enabled state follows only the inner
        ' one, so hidden controls keep their enabled state.
        If (Not Me.cbxProcessChangedData.Checked) Then
            Me.cbxSpecifyAggregationLevel.Visible = False
            Me.lblAggregationLevel.Visible = False
            Me.tbxAggregationLevel.Visible = False
            Me.btnAggregationLevelSelect.Visible = False
        Else
            Me.cbxSpecifyAggregationLevel.Visible = True
            Me.lblAggregationLevel.Visible = True
            Me.tbxAggregationLevel.Visible = True
            Me.btnAggregationLevelSelect.Visible = True
        End If

        If (Me.cbxSpecifyAggregationLevel.Checked = True) Then
            Me.tbxAggregationLevel.Enabled = True
            Me.btnAggregationLevelSelect.Enabled = True
        Else
            Me.tbxAggregationLevel.Enabled = False
            Me.btnAggregationLevelSelect.Enabled = False
            ' Unchecking discards a previously chosen aggregation level instead of keeping it
            ' disabled.
            Me.tbxAggregationLevel.Text = ""
        End If

        ' Raised on every call, so changing only the inner check box repeats the same value to
        ' listeners.
        RaiseEvent CheckedState_Changed(Me.cbxProcessChangedData.Checked)

    End Sub
End Class
