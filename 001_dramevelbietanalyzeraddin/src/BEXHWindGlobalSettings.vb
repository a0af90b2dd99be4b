' A modal settings form that loads the add-in's user settings into its controls, lets the user
' edit them, and writes them back only when OK is pressed. The constructor fills the controls in a
' fixed order: Init captures the current default workbook and localised texts, then SetProperties
' copies stored values into the controls and enables or disables options based on connection
' state, Excel version and authorisation. The three default-workbook buttons only change the two
' private fields and the display text. ApplyProperties later turns those fields into one
' SetDefaultWorkbook call. The launch-with-Excel checkbox is the exception: it is written through
' as soon as it changes.
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices
Friend Class BEXHWindGlobalSettings
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
        SetProperties()
    End Sub

#End Region
    ''' <summary>
    ''' Working copy of the default workbook's description, edited by the default-workbook buttons;
    ''' ObjTechName is empty when the SAP standard workbook is chosen.
    ''' </summary>
    Private pWorkbookDescription As OSObjectInformation
    ''' <summary>
    ''' Records which default-workbook choice the user made; ApplyProperties compares it with
    ''' Unchanged to decide whether to store a new default workbook.
    ''' </summary>
    Private pDefaultWorkbookType As BExExcelApplication.BExDefaultWorkbookType

#Region " Methods "

    ''' <summary>
    ''' Copies every control back into BExUserSettings and related objects; called only from the OK
    ''' handler.
    ''' </summary>
    Private Sub ApplyProperties()
        Dim lExcelApp As BExExcelApplication

        ' NumericUpDown.Value is a Decimal, so Convert.ToInt32 rounds it to an integer before it
        ' is stored.
        BExUserSettings.MaximumHistoryEntries = Convert.ToInt32(nudMaxNumberOfObjects.Value)
        BExUserSettings.DisplaySystemNameInLocalHistory = cbxDisplaySystemName.Checked
        BExUserSettings.LogOnWithGUIAttached = cbxLogOnWithGuiAttached.Checked
        BExUserSettings.LaunchLegacyVersion = cbxLaunchLegacyVersion.Checked
        ' The checkbox covers only two levels. A stored level between None and Details shows as
        ' unchecked and is saved as None after OK.
        If cbxDebugLevel.Checked Then
            BExUserSettings.DebugLevel = BExSAPConnection.BExDebugLevel.Details
        Else
            BExUserSettings.DebugLevel = BExSAPConnection.BExDebugLevel.None
        End If
        BExUserSettings.DisplayMessagesAutomatically = cbxDisplayMsgAutomatically.Checked
        BExUserSettings.CancelPopupDelay = Convert.ToInt32(nudDelayCancelPopup.Value)
        BExUserSettings.GlobalSingleDPRefresh = cbxGlobalSingleDPRefresh.Checked

        ' The flag is pushed to every open Excel application only when it is being switched on, a
        ' connection exists and the server reports support. Unchecking changes only the user
        ' setting.
        If cbxGlobalSingleDPRefresh.Checked Then
            If CommunicationFactory.Connected AndAlso BExUtil.CheckServerSingleDPRefresh() Then
                For Each lExcelApp In BExExcelApplication.Applications
                    lExcelApp.Properties.SupportSingleDataProviderRefresh = cbxGlobalSingleDPRefresh.Checked
                Next
            End If
        End If

        ' SetDefaultWorkbook runs only when a button, or SetProperties finding no technical name,
        ' assigned a type other than Unchanged. For the SAP type the technical name passed is
        ' empty.
        If pDefaultWorkbookType <> BExExcelApplication.BExDefaultWorkbookType.Unchanged Then
            BExExcelApplication.SetDefaultWorkbook(pWorkbookDescription.ObjTechName, cbxGlobalDefaultWorkbook.Checked, pDefaultWorkbookType)
        End If

        ' Same version gate as in SetProperties: on Excel versions below 12 the XLS checkbox was
        ' never loaded, so its state is not saved.
        If BExConnect.ExcelVersion >= 12 Then
            BExUserSettings.UseXLSFileFormat = cbxUseXLSFileFormat.Checked
        End If

        BExUserSettings.TraceActive = cbxRecordTrace.Checked
        BExExcelTraceListener.TraceActive = cbxRecordTrace.Checked

        BExUserSettings.CollectStatisticInformation = cbxKeepStatistic.Checked

        'do not allow changing the multiple thread processing which is
        'currently used with Excel2003
        BExUserSettings.AllowMultipleThreadProcessing = False

        BExUserSettings.DoNotRunExitMacros = cbxNoExitMacros.Checked
        BExUserSettings.RepairMode = cbxRepairMode.Checked
        ' These two calls run after every setting above has been written.
        BExUserSettings.RemoveFromHistory()
        BExConnect.CopyManifest()

    End Sub


    ''' <summary>
    ''' Takes the description from BExExcelApplication.DefaultWorkbook into the field the buttons
    ''' later modify.
    ''' </summary>
    Private Sub Init()
        pWorkbookDescription = BExExcelApplication.DefaultWorkbook
        InitAccessibility()
        InitHelpInfo()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
        tbxCurrentDefaultWorkbook.AccessibleName = BExAddInTexts.CurrentDefaultWorkbook
        tbxTraceFileName.AccessibleName = BExAddInTexts.TraceFileName
        nudMaxNumberOfObjects.AccessibleName = BExAddInTexts.MaximumNumberofObjectsinLocalHistory
        nudDelayCancelPopup.AccessibleName = BExAddInTexts.CancelPopupDelay
    End Sub

    Private Sub InitHelpInfo()
        ' The help namespace comes from a documentation URL service, so it is set only while
        ' connected; otherwise the form has no help link.
        If CommunicationFactory.Connected Then
            hlpGlobalSettings.HelpNamespace = BExURLServices.GetDocuUrl(BExTopic.Analyzer, "", Nothing)
            hlpGlobalSettings.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.GlobalSettings
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok
        tabBehaviour.Text = BExAddInTexts.Behaviour
        tabDefaultWorkbook.Text = BExAddInTexts.DefaultWorkbook
        tabTrace.Text = BExAddInTexts.Trace
        tabStatistic.Text = BExAddInTexts.Statistic
        lblMaxNumberOfObjects.Text = BExAddInTexts.MaximumNumberofObjectsinLocalHistory
        cbxDisplaySystemName.Text = BExAddInTexts.DisplaySystemNameInLocalHistory
        cbxLogOnWithGuiAttached.Text = BExAddInTexts.LogonwithAttachedSAPGUI
        cbxLaunchLegacyVersion.Text = BExAddInTexts.LaunchLegacyVersion
        cbxLaunchAddinWithExcel.Text = BExAddInTexts.LaunchAnalyerWheneverExcelStarts
        cbxDisplayMsgAutomatically.Text = BExAddInTexts.DisplayMessagesAutomatically
        cbxDebugLevel.Text = BExAddInTexts.ShowMessagesForProblemAnalysis
        lblDelayCancelPopup.Text = BExAddInTexts.CancelPopupDelay
        cbxGlobalSingleDPRefresh.Text = BExAddInTexts.GlobalSingleDPRefresh
        lblCurrentDefaultWorkbook.Text = BExAddInTexts.CurrentDefaultWorkbook
        btnUseCurrentAsDefaultWorkbook.Text = BExAddInTexts.UseCurrent
        btnUseDefaultAsDefaultWorkbook.Text = BExAddInTexts.UseDefault
        btnUseSAPAsDefaultWorkbook.Text = BExAddInTexts.UseSAPStandard
        cbxGlobalDefaultWorkbook.Text = BExAddInTexts.GlobalDefaultWorkbook
        cbxUseXLSFileFormat.Text = BExAddInTexts.UseXLSFileFormat
        lblTraceFileName.Text = BExAddInTexts.TraceFileName
        ' The trace file name comes from the trace listener, not from a text resource; SetTooltips
        ' later copies it into the tooltip.
        tbxTraceFileName.Text = BExExcelTraceListener.TraceFileName
        cbxRecordTrace.Text = BExAddInTexts.RecordTrace
        btnDisplayTrace.Text = BExAddInTexts.DisplayTrace
        cbxKeepStatistic.Text = BExAddInTexts.CollectStatisticInformation
        btnDisplayStatisticInfo.Text = BExAddInTexts.DisplayStatisticInformation
    End Sub

    ''' <summary>
    ''' Loads stored values into the controls and decides which options can be changed in the
    ''' current environment.
    ''' </summary>
    Private Sub SetProperties()
        nudMaxNumberOfObjects.Value = BExUserSettings.MaximumHistoryEntries
        cbxDisplaySystemName.Checked = BExUserSettings.DisplaySystemNameInLocalHistory
        cbxLogOnWithGuiAttached.Checked = BExUserSettings.LogOnWithGUIAttached
        cbxLaunchLegacyVersion.Checked = BExUserSettings.LaunchLegacyVersion

        ' when legacy version is selected in shell, no change is possible in regedit
        Dim lRegValue As String
        lRegValue = BExConnect.RegistryGet("LAUNCH_VERSION")
        ' Any non-empty registry value locks the checkbox. "legacy" in any letter case checks it,
        ' and every other value unchecks it, overriding the user setting loaded just above.
        If lRegValue <> "" Then
            cbxLaunchLegacyVersion.Enabled = False
            If lRegValue.ToUpper = "LEGACY" Then
                cbxLaunchLegacyVersion.Checked = True
            Else
                cbxLaunchLegacyVersion.Checked = False
            End If
        End If

        cbxLaunchAddinWithExcel.Checked = BExConnect.IsAddinCurrently

        If BExUserSettings.DebugLevel < BExSAPConnection.BExDebugLevel.Details Then
            cbxDebugLevel.Checked = False
        Else
            cbxDebugLevel.Checked = True
        End If

        cbxDisplayMsgAutomatically.Checked = BExUserSettings.DisplayMessagesAutomatically
        nudDelayCancelPopup.Value = BExUserSettings.CancelPopupDelay
        cbxGlobalSingleDPRefresh.Checked = BExUserSettings.GlobalSingleDPRefresh
        ' Example: ObjText "Sales" and ObjTechName "WB1" show "Sales [WB1]". With an empty ObjText
        ' only "WB1" is shown.
        If (pWorkbookDescription.ObjTechName <> "" And pWorkbookDescription.ObjText <> "") Then
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjText & " [" & pWorkbookDescription.ObjTechName & "]"
        Else
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjTechName
        End If

        ' An empty technical name means the SAP standard workbook. The type is assigned before the
        ' text so that the TextChanged handler already sees SAP when it decides whether to enable
        ' the XLS checkbox.
        If pWorkbookDescription.ObjTechName = "" Then
            pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.SAP
            tbxCurrentDefaultWorkbook.Text = "[" + BExAddInTexts.SAPDefaultWorkbook + "]"
        End If

        ' The Use Current handler reads Properties.WorkbookId from this same lookup without
        ' checking for Nothing. The button is disabled here when the active workbook has no BEx
        ' application or no workbook id.
        If BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True) Is Nothing OrElse BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True).Properties.WorkbookId = "" Then
            btnUseCurrentAsDefaultWorkbook.Enabled = False
        End If

        ' The default-workbook buttons and the XLS option need a connection, so they are all
        ' disabled offline.
        If Not CommunicationFactory.Connected Then
            btnUseCurrentAsDefaultWorkbook.Enabled = False
            btnUseSAPAsDefaultWorkbook.Enabled = False
            btnUseDefaultAsDefaultWorkbook.Enabled = False
            cbxUseXLSFileFormat.Enabled = False
        End If

        If Not BExThemes.Authorized Then
            cbxGlobalDefaultWorkbook.Enabled = False
        End If

        If BExConnect.ExcelVersion >= 12 Then
            cbxUseXLSFileFormat.Checked = BExUserSettings.UseXLSFileFormat
        End If

        ' Setting Checked on cbxKeepStatistic below can raise its CheckedChanged handler. The
        ' statistic message controls are hidden afterwards so the form always opens with them
        ' invisible.
        cbxRecordTrace.Checked = BExExcelTraceListener.TraceActive
        cbxKeepStatistic.Checked = BExUserSettings.CollectStatisticInformation

        ' Displaying statistics sends a server request, so the button requires both a connection
        ' and statistics collection on the communication side.
        If CommunicationFactory.KeepStatisticInfo And CommunicationFactory.Connected Then
            btnDisplayStatisticInfo.Enabled = True
        Else
            btnDisplayStatisticInfo.Enabled = False
        End If
        lblStatisticInfo.Visible = False
        txtStatisticInfoForAccessibility.Visible = False
        ' Runs after the text boxes are filled, so the tooltips show the full, possibly truncated,
        ' texts.
        SetTooltips()
        cbxNoExitMacros.Text = BExAddInTexts.DoNotRunExitMacros
        cbxNoExitMacros.Checked = BExUserSettings.DoNotRunExitMacros
        cbxRepairMode.Checked = BExUserSettings.RepairMode
        cbxRepairMode.Text = BExAddInTexts.RunInRepairMode

    End Sub

    ''' <summary>
    ''' Re-run after every change to the default workbook text so the tooltip stays in step with the
    ''' box.
    ''' </summary>
    Private Sub SetTooltips()
        ttpGlobalSetting.SetToolTip(tbxCurrentDefaultWorkbook, tbxCurrentDefaultWorkbook.Text)
        ttpGlobalSetting.SetToolTip(tbxTraceFileName, tbxTraceFileName.Text)
    End Sub

    ''' <summary>
    ''' Asks the server to prepare statistics for the current session, then opens the query that the
    ''' server reports as a new query in the Analyzer.
    ''' </summary>
    Private Sub btnDisplayStatInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisplayStatisticInfo.Click
        Dim lStats As RSBOLAP_BICS.RSSTA_S_STATOLAPTable = New RSBOLAP_BICS.RSSTA_S_STATOLAPTable
        Dim lStatsDM As RSBOLAP_BICS.RSDDSTATDMTable = New RSBOLAP_BICS.RSDDSTATDMTable
        Dim lStatsDMLine As RSBOLAP_BICS.RSDDSTATDM = New RSBOLAP_BICS.RSDDSTATDM
        Dim lParaBuffer As BExParameter = New BExParameter
        Dim lQueryName As String = ""
        ' One-element placeholder byte array passed to the interface call; nothing in this method
        ' reads it afterwards.
        Dim lQueryVariables() As Byte = New Byte(0) {}
        Dim lMessages As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        'Update the Cursor 
        Me.Cursor = Cursors.WaitCursor
        Try
            BExConnect.Cursor = BExConnect.MousePointer.Wait

            ' The parameter buffer selects the services application and the STAT_PREPARE command.
            ' Its string form is the first argument of the interface call.
            lParaBuffer.Add("APPLICATION", "SERVICES")
            lParaBuffer.Add("CMD", "STAT_PREPARE")

            'create statistic information for the BEx Analyzer
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE( _
                lParaBuffer.ToString(), _
                lQueryName, _
                lQueryVariables, _
                lMessages, _
                BExApplication.StatisticInfo)

            'Now you have the name of the query of the statistic information
            ' Open the Query in the Analyzer.
            BExExcelApplication.OpenQuery(New OSObjectInformation() With {.ObjType = BExObjectType.Query, .ObjTechName = lQueryName}, _
                                          "", _
                                          "")

        Catch lExcp As BExApplication.BExConnectionLostException
            ' Only a lost connection is caught here; the server error dialog shows that exception
            ' to the user.
            Dim lErrorForm As BExServerError = New BExServerError(lExcp)
            lErrorForm.ShowDialog()
        End Try

        'Change the Cursor back to the default cursor
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub btnDisplayTrace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisplayTrace.Click
        ' write and flush all trace messages before trace display 
        System.Diagnostics.Trace.Flush()
        BExExcelTraceListener.DisplayTrace()
    End Sub

    ''' <summary>
    ''' The settings from this form are saved only here; closing the form any other way skips
    ''' ApplyProperties.
    ''' </summary>
    Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOkay.Click
        ApplyProperties()
        Close()
    End Sub

    ''' <summary>
    ''' Uses the active workbook's name as display text and its workbook id as technical name.
    ''' Enabling of this button in SetProperties guarantees the lookup below finds an application.
    ''' </summary>
    Private Sub btnCurrentDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUseCurrentAsDefaultWorkbook.Click
        Dim lWorkbook As BExExcelApplication
        pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.Current
        pWorkbookDescription.ObjText = BExConnect.ActiveWorkbookName
        lWorkbook = BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True)
        pWorkbookDescription.ObjTechName = lWorkbook.Properties.WorkbookId
        If pWorkbookDescription.ObjText <> "" Then
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjText & " [" & pWorkbookDescription.ObjTechName & "]"
        Else
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjTechName
        End If
        SetTooltips()
    End Sub

    ''' <summary>
    ''' Online, the technical name is the connection's original default workbook, and the display
    ''' text is that name in double quotes. For example, "WB1" shows as "WB1" [WB1]. Offline, the
    ''' description is reloaded from the application's current default workbook.
    ''' </summary>
    Private Sub btnUseDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUseDefaultAsDefaultWorkbook.Click
        If CommunicationFactory.Connected Then
            pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.Standard
            pWorkbookDescription.ObjTechName = CommunicationFactory.SAPConnection.OriginalDefaultWorkbook
            pWorkbookDescription.ObjText = Chr(34) + CommunicationFactory.SAPConnection.OriginalDefaultWorkbook + Chr(34)
            tbxCurrentDefaultWorkbook.Text = CommunicationFactory.SAPConnection.DefaultWorkbook
        Else
            pWorkbookDescription = BExExcelApplication.DefaultWorkbook
            pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.Standard
        End If
        If pWorkbookDescription.ObjText <> "" Then
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjText + " [" + pWorkbookDescription.ObjTechName + "]"
        Else
            tbxCurrentDefaultWorkbook.Text = pWorkbookDescription.ObjTechName
        End If
        SetTooltips()
    End Sub

    ''' <summary>
    ''' Clears both names so ApplyProperties passes an empty technical name with the SAP type. The
    ''' type is set before the text so the TextChanged handler enables the XLS option.
    ''' </summary>
    Private Sub btnSAP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUseSAPAsDefaultWorkbook.Click
        pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.SAP
        If CommunicationFactory.Connected Then
            pWorkbookDescription.ObjTechName = ""
            pWorkbookDescription.ObjText = ""
            tbxCurrentDefaultWorkbook.Text = "[" + BExAddInTexts.SAPDefaultWorkbook + "]"
        Else
            pWorkbookDescription.ObjTechName = ""
            pWorkbookDescription.ObjText = ""
            tbxCurrentDefaultWorkbook.Text = "[" + BExAddInTexts.SAPDefaultWorkbook + "]"
        End If
        SetTooltips()
    End Sub

    Private Sub cbxKeepStatistic_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxKeepStatistic.CheckedChanged
        ' VB evaluates this as (saved value = checkbox) = False, so the logon notice appears only
        ' while the checkbox differs from the saved setting. Example: saved True and box unchecked
        ' gives False = False, which is True.
        If BExUserSettings.CollectStatisticInformation = cbxKeepStatistic.Checked = False Then
            lblStatisticInfo.Visible = True
            txtStatisticInfoForAccessibility.Visible = True
            lblStatisticInfo.Text = BExAddInTexts.NewLogonRequiredForChangesToTakePlace
            txtStatisticInfoForAccessibility.AccessibleName = BExAddInTexts.NewLogonRequiredForChangesToTakePlace
        Else
            lblStatisticInfo.Visible = False
            txtStatisticInfoForAccessibility.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Written through immediately rather than on OK. Reading the property back keeps the checkbox
    ''' on whatever state the property reports after the assignment.
    ''' </summary>
    Private Sub cbxLaunchAddinWithExcel_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxLaunchAddinWithExcel.CheckedChanged
        BExConnect.IsAddinCurrently = cbxLaunchAddinWithExcel.Checked
        cbxLaunchAddinWithExcel.Checked = BExConnect.IsAddinCurrently
    End Sub

    ''' <summary>
    ''' Runs on every change to the display text. On Excel 12 or later the XLS option is enabled
    ''' only when the SAP standard workbook is selected and its button is enabled, which is not the
    ''' case offline.
    ''' </summary>
    Private Sub tbxCurrentDefaultWorkbook_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbxCurrentDefaultWorkbook.TextChanged
        If BExConnect.ExcelVersion < 12 Then
            cbxUseXLSFileFormat.Enabled = False
        Else
            If pDefaultWorkbookType = BExExcelApplication.BExDefaultWorkbookType.SAP And btnUseSAPAsDefaultWorkbook.Enabled = True Then
                cbxUseXLSFileFormat.Enabled = True
            Else
                cbxUseXLSFileFormat.Enabled = False
            End If
        End If
    End Sub

#End Region

End Class
