' Saves the workbook locally and, for workbooks that were loaded from the server, uploads the
' saved file bytes to the BW server, and sets the user's default workbook on the server.
' SaveWorkbook first runs checks that can abort or restart it (upgraded 3.x marker, server save
' permission, new-workbook save, transport/GUI reconnect). It then hides windows around the local
' Excel save, restores the sheet visibility recorded beforehand, and builds a BExParameter list of
' data provider IDs and views for the RSR_NET_INTERFACE call. A revision conflict reported by the
' server can re-enter SaveWorkbook recursively. SetDefaultWorkbook is shared and updates both the
' server setting and the cached default workbook state.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports dramevel.bi.et
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.parameter
Imports dramevel.bi.et.analyzer.api.result
Imports dramevel.bi.et.analyzer.api.CustomerExit
Imports dramevel.bi.et.analyzer.api.events
Imports dramevel.bi.et.analyzer.api.command
Imports dramevel.bi.et.analyzer.cat
Imports dramevel.bi.et.userexit
Imports Microsoft
Imports Microsoft.Office
Imports Microsoft.Office.Interop

Partial Public Class BExExcelApplication
    Inherits BExApplication

#Region "Members"

#End Region 'Members

#Region "Methods"
    ''' <summary>
    ''' In the parameter iPersonalized the Personalized flag will be transfer
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveWorkbook(Optional ByVal iPersonalize As Boolean = False)
        Dim lResponseDataString As String = ""

        Dim lExcelActiveSheet As String
        Dim lScreenUpdating As Boolean
        Dim lWorkBook As Object

        Dim lDataProvider As BExDataProvider


        Dim lWorkbookFileName As String
        Dim lResponseDataArray() As Byte
        Dim lWorkbookParams As BExParameter
        Dim lLastWorkbookRevision As Integer
        Dim lResult As MsgBoxResult

        Dim lResultList As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        ' An upgraded 3.x workbook is marked through its Comments document property; the user is
        ' asked to confirm overwriting only when Excel is visible, otherwise the save proceeds
        ' without asking.
        If (CType(Workbook, Object).BuiltInDocumentProperties("Comments").Value = "Upgraded 3.x Workbook") Then
            If (CType(Workbook, Object).Application.Visible) Then
                lResult = MsgBox(BExAddInTexts.OverwriteTheOld3xWorkbookWithThisUpgradedOne, MsgBoxStyle.OkCancel, BExAddInTexts.SaveUpgraded3xWorkbook)

                If (lResult = MsgBoxResult.Cancel) Then
                    Exit Sub
                End If
            End If

            ' Clearing the marker means the overwrite question is asked only on the first save
            ' after the upgrade.
            CType(Workbook, Object).BuiltInDocumentProperties("Comments") = ""
        End If

        ' If the server refuses the save, nothing has been changed yet, so the method can simply
        ' leave.
        If (Not CanWorkbookBeSavedInServer(False)) Then
            Exit Sub
        End If

        Dim lNewWorkbook As Boolean = False
        ' A workbook not loaded from the server goes through SaveNewWorkbook; if Excel still
        ' reports it unsaved the user did not complete that save, so the method aborts.
        ' lNewWorkbook = True later skips the whole server upload block.
        If (Not pLoadedFromServer) Then
            SaveNewWorkbook()
            If (Not CType(Workbook, Object).Saved()) Then
                Exit Sub
            End If
            lNewWorkbook = True
        End If

        'BCS-DPS
        If (CommunicationFactory.SAPConnection.CTODlgActive And Not CommunicationFactory.SAPConnection.IsGUIAttached) Then
            ' With the transport dialog active, saving needs an attached SAP GUI; on Yes the
            ' session is logged off, re-logged on with GUI attached, and the save restarts from
            ' the beginning if the connection succeeded. Both answers end this call.
            If (MsgBox(BExAddInTexts.TheStandardTransportSystemIsActive & ControlChars.Cr & _
                                 BExAddInTexts.AndYouAreNotConnectedWithAttachedSapgui & ControlChars.Cr & _
                                 BExAddInTexts.DoYouWantToReconnectWithSapGuiAttached, _
                                 MsgBoxStyle.YesNo, BExAddInTexts.BusinessExplorer) = MsgBoxResult.Yes) Then

                'disconnect
                'connect
                'save workbook again

                CommunicationFactory.LogOff()


                BExUserSettings.LogOnWithGUIAttached = True
                BExConnect.LogOn()


                If (CommunicationFactory.Connected) Then
                    ' The restarted call uses the default iPersonalize = False.
                    SaveWorkbook()
                End If

                Exit Sub
            Else
                Exit Sub
            End If
        End If
        'BCS-DPS

        If (Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.DESIGN_MODE) Then
            'Switch to Analysis Mode
            SwitchModeToAnalysisMode()
        End If

        ' The previous ScreenUpdating value is restored in the Finally block below, even if the
        ' save fails.
        lScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
        BExConnect.ExcelApplication.ScreenUpdating = False

        lWorkBook = Me.Workbook
        lExcelActiveSheet = CType(lWorkBook, Object).Activesheet.Name

        ' Snapshot of each sheet's visibility keyed by sheet name, used after the windows are
        ' toggled to put every sheet back in its recorded state.
        Dim lWorksheets As IDictionary = New Hashtable

        For Each lWorksheet As Object In CType(lWorkBook, Object).Sheets
            Dim lBExWorksheet As BExExcelApplication.Worksheet = New BExExcelApplication.Worksheet()
            lBExWorksheet.Name = lWorksheet.Name
            lBExWorksheet.Visible = lWorksheet.Visible
            lWorksheets.Add(lBExWorksheet.Name, lBExWorksheet)
        Next


        Try
            If (Not BExConnect.HideWorkSheet) Then
                'Need to activate all sheets
                For i As Integer = 1 To CType(lWorkBook, Object).Windows.Count
                    ' The For upper bound is evaluated only once, so this check leaves the loop if
                    ' the window count drops while windows are being hidden.
                    If (i > CType(lWorkBook, Object).Windows.Count) Then
                        Exit For
                    End If

                    CType(lWorkBook, Object).Windows(i).Visible = False
                Next

                'Need to Unprotect all sheets

                For Each lWorksheet As Object In CType(lWorkBook, Object).Sheets

                    Dim lBExWorksheet As BExExcelApplication.Worksheet = CType(lWorksheets.Item(lWorksheet.Name), BExExcelApplication.Worksheet)

                    lWorksheet.Visible = lBExWorksheet.Visible
                Next
            End If
        Catch e As COMException
            System.Diagnostics.Trace.WriteLine("BExExcelApplication.Unprotect: " & e.Message)
        End Try

        ' Re-selects the sheet that was active before the windows were hidden.
        SetActiveSheet(lExcelActiveSheet)

        Try
            ' The flag stays True only for the duration of the Excel save and is cleared in
            ' Finally, even if Save throws.
            pInsideServerSave = True

            ' CheckCompatibility exists only from Excel version 12 on; disabling it keeps the
            ' compatibility dialog from interrupting the save.
            If Not BExConnect.ExcelVersion < 12 Then
                lWorkBook.CheckCompatibility = False
            End If

            lWorkBook.Save()

        Finally
            pInsideServerSave = False

            ' Mirrors the earlier block: windows are made visible again and each sheet gets its
            ' recorded visibility back.
            Try
                If (Not BExConnect.HideWorkSheet) Then
                    'Need to Unprotect all sheets
                    For i As Integer = 1 To CType(lWorkBook, Object).Windows.Count
                        CType(lWorkBook, Object).Windows(i).Visible = True
                    Next

                    'Need to Unprotect all sheets
                    For Each lWorksheet As Object In CType(lWorkBook, Object).Sheets

                        Dim lBExWorksheet As Worksheet = CType(lWorksheets.Item(lWorksheet.Name), BExExcelApplication.Worksheet)

                        lWorksheet.Visible = lBExWorksheet.Visible
                    Next
                End If

            Catch e As COMException
                System.Diagnostics.Trace.WriteLine("BExExcelApplication.Unprotect: " & e.Message)
            End Try

            lWorkBook.Sheets(lExcelActiveSheet).Activate()


            pWorkbook = lWorkBook

            BExConnect.ExcelApplication.ScreenUpdating = lScreenUpdating
        End Try

        ' The file just written by Excel is read back from disk; these bytes are the payload
        ' uploaded to the server.
        lWorkbookFileName = Workbook.Path & "\" & Workbook.Name
        lResponseDataArray = GetBytesFromFile(lWorkbookFileName)

        lWorkbookParams = New BExParameter

        Dim lDataProviderNumber As Integer = 0
        Dim lViewNumber As Integer = 0
        ' In this mode IDs are numbered by data provider position; the GENUNIID and VIEWNM
        ' counters are independent, so a provider with a view but no ID advances only the view
        ' counter.
        If (BExUtil.isActiveANA_ALLOW_DP_SORT) Then
            For Each lDataProvider In DataProviders.GetDataProvidersSortedByPosition()
                If (lDataProvider.GenUniId <> "") Then
                    lWorkbookParams.Add("GENUNIID", lDataProviderNumber, lDataProvider.GenUniId)
                    lDataProviderNumber = lDataProviderNumber + 1
                End If
                If (lDataProvider.View <> "") Then
                    lWorkbookParams.Add("VIEWNM", lViewNumber, lDataProvider.View)
                    lViewNumber = lViewNumber + 1
                End If
            Next
        Else
            ' Otherwise SortedList orders entries by data provider name. Example: DP_2 with ID B
            ' and DP_1 with ID A give GENUNIID 0 = A and GENUNIID 1 = B. A duplicate provider name
            ' would make SortedList.Add throw.
            Dim lGenUniIds As New SortedList()
            Dim lViewNames As New SortedList()
            For Each lDataProvider In DataProviders
                If (lDataProvider.GenUniId <> "") Then
                    lGenUniIds.Add(lDataProvider.Name, lDataProvider.GenUniId)
                End If
                If (lDataProvider.View <> "") Then
                    lViewNames.Add(lDataProvider.Name, lDataProvider.View)
                End If
            Next
            For Each lDataProviderName As String In lGenUniIds.Keys
                lWorkbookParams.Add("GENUNIID", lDataProviderNumber, CType(lGenUniIds(lDataProviderName), String))
                lDataProviderNumber = lDataProviderNumber + 1
            Next

            If (lViewNames.Count > 0) Then
                For Each lDataProviderName As String In lViewNames.Keys
                    lWorkbookParams.Add("VIEWNM", lViewNumber, CType(lViewNames(lDataProviderName), String))
                    lViewNumber = lViewNumber + 1
                Next
            End If
        End If

        ' The workbook is in analysis mode from here on, whether or not it is uploaded.
        Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.ANALYSIS_MODE

        ' Only workbooks that already exist on the server are uploaded here; new workbooks were
        ' handled by SaveNewWorkbook.
        If (lNewWorkbook = False) Then
            lWorkbookParams.Add("APPLICATION", "SAVE_EXISTING_WORKBOOK")
            lWorkbookParams.Add("WORKBOOK_ID", pWorkbookID)
            lWorkbookParams.Add("SYSTEM_ID", CommunicationFactory.SAPConnection.BWSystem)
            lLastWorkbookRevision = WorkbookRevision
            ' A revision of 0 is sent unchanged; otherwise it is incremented. Example: revision 3
            ' is sent as 4, and lLastWorkbookRevision keeps 3 so it can be restored if the save is
            ' abandoned.
            If WorkbookRevision <> 0 Then
                WorkbookRevision = WorkbookRevision + 1
            End If

            lWorkbookParams.Add("WORKBOOK_REVISION", CStr(WorkbookRevision))
            lWorkbookParams.Add("FRONTEND_VERSION_INFO", FrontendVersionInfo)
            ' File extension and size are sent only when the server passes the version check for
            ' "70015".
            If CommunicationFactory.SAPConnection.CheckServerVersion("70015") = True Then
                lWorkbookParams.Add("WORKBOOK_FILE_EXT", GetWorkbookExtensionCode)
                lWorkbookParams.Add("WORKBOOK_FILE_SIZE", CStr(lResponseDataArray.Length))
            End If

            If (BExUtil.isActive700_ANA_02_GLOB_VARIANTS = True) Then
                lWorkbookParams.Add("PARENT_TYPE", CStr(ParentType))
                lWorkbookParams.Add("PARENT_NAME", ParentName)
            End If

            ' fix for image issue on server save
            If (iPersonalize) Then
                lWorkbookParams.Add("WORKBOOK_PERSONALIZE", "X")
            End If

            ' A non-empty response string means the server holds a newer workbook version; its
            ' revision number comes back in that string.
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lWorkbookParams.ToString(), lResponseDataString, lResponseDataArray, lResultList, api.BExApplication.StatisticInfo)

            If (lResponseDataString <> "") Then
                Dim lOutputMessage As String = Me.Description
                Dim lMessageTitle As String = BExAddInTexts.SaveWorkbook
                Dim lQuestion As String = BExAddInTexts.NewerWorkbookVersionExists & ControlChars.NewLine & BExAddInTexts.DoYouStillWantToSave(lOutputMessage)
                ' When overwriting is not allowed, the user is only informed. The workbook is
                ' marked saved and the revision rolled back, so the server copy stays as it is.
                If BExUtil.isActiveANA_DONT_OVERWRITEWB Then
                    Dim lMessageBoxResult As DialogResult
                    lMessageBoxResult = MessageBox.Show(BExAddInTexts.NewerWorkbookVersionExists, _
                                                        lMessageTitle, _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Exclamation)
                    CType(Workbook, Object).Saved = True
                    WorkbookRevision = lLastWorkbookRevision
                    Exit Sub
                Else
                    Dim lMessageBoxResult As DialogResult

                    lMessageBoxResult = MessageBox.Show(lQuestion, lMessageTitle, _
                                                        MessageBoxButtons.YesNo, _
                                                        MessageBoxIcon.Exclamation, _
                                                        MessageBoxDefaultButton.Button2)

                    If lMessageBoxResult = System.Windows.Forms.DialogResult.Yes Then
                        ' On Yes the revision is set to the server's number and the whole save is
                        ' repeated, so it is incremented again. Example: server returns 7, the
                        ' retry sends 8.
                        WorkbookRevision = CType(lResponseDataString, Integer)
                        SaveWorkbook()
                    ElseIf lMessageBoxResult = System.Windows.Forms.DialogResult.No Then
                        ' On No the local file keeps the save but the revision is rolled back, and
                        ' Excel is told the workbook is saved.
                        CType(Workbook, Object).Saved = True
                        WorkbookRevision = lLastWorkbookRevision
                        Exit Sub
                    End If
                End If
            End If
            'Show any messages..like already held by some other user.
            For Each lResultMessage As RSR_XLS_RFC.BICS_PROV_MESSAGE In lResultList
                ' Messages of type E, A or X open one popup showing the whole result list; the
                ' loop stops after the first such message.
                If (lResultMessage.Msgty = "E" Or lResultMessage.Msgty = "A" Or lResultMessage.Msgty = "X") Then
                    Dim lBExMessagePopup As BExMessagePopup = New BExMessagePopup(New BExMessages(lResultList))
                    lBExMessagePopup.Show()
                    Exit For
                End If
            Next

            ' Records the server save in the statistics, with the bytes transferred by this
            ' connection.
            api.BExApplication.AddStatisticInfo1(api.BExApplication.BExStatisticEventID.SAVE_WORKBOOK_SERVER, _
            api.BExApplication.BExStatisticHandleType.WORKBOOK, 0, _
            api.BExApplication.BExStatisticHandle.SAVE_WORKBOOK.ToString(), _
            0, CommunicationFactory.SAPConnection.BytesTransferred)
        End If

        ' Marks the workbook saved so Excel does not prompt again on close.
        CType(Workbook, Object).Saved = True
    End Sub

    ''' <summary>
    ''' Sends SET_DEFAULT_WORKBOOK for the given user, globally when iGlobal is set. It does nothing
    ''' when not connected, and it updates the shared psDefaultWorkbook and the connection's cached
    ''' default afterwards.
    ''' </summary>
    Friend Shared Sub SetDefaultWorkbook(ByVal iDefaultWorkbook As String, ByVal iGlobal As Boolean, _
                                         ByVal iDefaultWorkbookType As BExDefaultWorkbookType)

        Dim lDefaultWorkbookParams As New BExParameter
        Dim lResponseDataString As String = ""
        Dim lResponseData() As Byte = Nothing
        Dim lResultList As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
        If CommunicationFactory.Connected Then
            'Response List
            lDefaultWorkbookParams.Add("CMD", "SET_DEFAULT_WORKBOOK")


            'TECHNICAL NAME IS PASSED
            Select Case iDefaultWorkbookType
                ' Current sends the given technical name; SAP sends an empty name and clears the
                ' cached object; Standard sends no DEFAULT_WORKBOOK entry and only shows the
                ' standard text locally.
                Case BExDefaultWorkbookType.Current
                    lDefaultWorkbookParams.Add("DEFAULT_WORKBOOK", iDefaultWorkbook)
                Case BExDefaultWorkbookType.SAP
                    lDefaultWorkbookParams.Add("DEFAULT_WORKBOOK", "")
                    psDefaultWorkbook.ObjTechName = ""
                    psDefaultWorkbook.ObjText = ""
                Case BExDefaultWorkbookType.Standard
                    'Server has to return the technical name of the standard workbook.
                    psDefaultWorkbook.ObjTechName = ""
                    psDefaultWorkbook.ObjText = BExAddInTexts.SAPDefaultWorkbook
            End Select

            lDefaultWorkbookParams.Add("USER", CommunicationFactory.SAPConnection.BWUser)

            ' "X" is the flag value this interface uses for a true setting, as with
            ' WORKBOOK_PERSONALIZE above.
            If iGlobal Then
                lDefaultWorkbookParams.Add("GLOBAL", "X")
            End If

            'Response List
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lDefaultWorkbookParams.ToString(), lResponseDataString, lResponseData, lResultList, api.BExApplication.StatisticInfo)

            api.BExApplication.AddStatisticInfo1(api.BExApplication.BExStatisticEventID.SAVE_WORKBOOK_SERVER, _
                    api.BExApplication.BExStatisticHandleType.WORKBOOK, 0, _
                    api.BExApplication.BExStatisticHandle.SAVE_WORKBOOK.ToString(), _
                    0, CommunicationFactory.SAPConnection.BytesTransferred)
            ' Only Current and SAP change the connection's cached default; for Standard the
            ' connection keeps its previous values.
            If iDefaultWorkbookType = BExDefaultWorkbookType.Current Then
                CommunicationFactory.SAPConnection.DefaultWorkbook = iDefaultWorkbook
                psDefaultWorkbook.ObjTechName = iDefaultWorkbook
            ElseIf iDefaultWorkbookType = BExDefaultWorkbookType.SAP Then
                CommunicationFactory.SAPConnection.DefaultWorkbook = ""
                CommunicationFactory.SAPConnection.OriginalDefaultWorkbook = ""
            End If
        End If

    End Sub
#End Region 'Methods

End Class
