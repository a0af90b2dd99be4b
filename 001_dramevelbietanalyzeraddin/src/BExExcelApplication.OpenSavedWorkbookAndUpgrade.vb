' Opens a saved workbook, binds it to its BExExcelApplication object and prepares it for use. The
' workbook id is reconciled and the open time recorded before any data work. Then either a normal
' refresh and render runs, or a refresh with the connection's variable table. Window visibility is
' cycled with events off, and the saved active sheet is reactivated. Helper members skip the old
' add-in and .xla names, rebuild the application from its serialized string, and either upgrade an
' older workbook from its hidden sheets or close it when the upgrade is declined.
#Const TRACE = True

Imports dramevel.bi.et.analyzer.api
Imports System.Runtime.InteropServices
Imports BICS_PROV_TYPES = dramevel.bi.et.Communication.RSR_XLS_RFC

Partial Public Class BExExcelApplication
    Inherits BExApplication

#Region "Private Const"
#End Region

#Region "Private variables"

#End Region


#Region "Overridden"

    ''' <summary>
    ''' Each failure ends the method quietly or behind a popup or dialog; nothing is thrown to the
    ''' caller except errors outside the caught types.
    ''' </summary>
    Private Shared Sub OpenWorkbookOpenTheSavedWorkbook(ByVal iFilename As String, ByVal iExcelName As String, ByVal iWbid As String, ByVal iAddin As Boolean, Optional ByVal iDoNotRefresh As Boolean = False)
        'opens the last analyzed workbook 
        Dim w As Double = System.DateTime.Now.Ticks
        Dim excelapp As BExExcelApplication
        Dim wb As Object

        Dim lStartVisible As Boolean = BExConnect.ExcelApplication.visible()

        Try
            ' If the open fails while precalculating, the error is only traced and execution
            ' continues to the lookup; otherwise a corrupt-workbook popup is shown and the method
            ' stops.
            BExConnect.ExcelApplication.Workbooks.Open(iFilename)
        Catch COMEx As COMException
            If BExConnect.IsPrecalculating Then
                BExExcelTraceListener.WriteExceptionToTrace(COMEx)
            Else
                Dim BICS_ProvMessage As New BICS_PROV_TYPES.BICS_PROV_MESSAGE
                BICS_ProvMessage.Text = BExAddInTexts.TheWorkbookIsCorruptAndCouldNotBeLoaded ' Corrupted WB 
                BICS_ProvMessage.Msgid = "RSR_EXCEL_RUNTIME_DE"
                BICS_ProvMessage.Msgno = "021"
                BICS_ProvMessage.Msgty = "E"  '(ET_EXCEL_RUNTIME)
                Dim BICS_ProvTMessage As New BICS_PROV_TYPES.BICS_PROV_T_MESSAGE
                BICS_ProvTMessage.Add(BICS_ProvMessage)
                Dim BExMessages As New BExMessages(BICS_ProvTMessage)
                Dim BExMessagePopUp As New BExMessagePopup(BExMessages)

                BExMessagePopUp.Show()
                Exit Sub
            End If
        End Try


        ' If no application object comes back for the workbook name, nothing further is done.
        excelapp = BExExcelApplication.BExApplication(iExcelName, True)

        If excelapp Is Nothing Then
            Exit Sub
        End If

        ' An empty stored id adopts iWbid, but a different one is only traced and kept, even
        ' though pWorkbookID is set to iWbid further down.
        If excelapp.Properties.WorkbookId = "" Then
            excelapp.Properties.WorkbookId = iWbid
        Else
            If Not excelapp.Properties.WorkbookId.Equals(iWbid) Then
                Trace.WriteLine("Conflicting workbook ids: iWBid: " & iWbid & ", Property: " & _
                excelapp.Properties.WorkbookId)
            End If
        End If

        ' Ticks to seconds; for example, a difference of 25,000,000 ticks gives 2.5.
        Dim t As Decimal = (System.DateTime.Now.Ticks - w) / (10000000)
        BExExcelApplication.AddStatisticInfo1(draw_total.open_workbook, api.BExApplication.BExStatisticHandleType.undefined, t, _
                                             excelapp.Name, excelapp.Handle, 0)


        If Not excelapp Is Nothing Then


            ' Without a variable table, refresh only when not suppressed, the workbook asks for
            ' refresh on open, and this is not the add-in; plain And evaluates every operand.
            If BExConnect.Connect.VarTable Is Nothing Then
                If Not iDoNotRefresh And excelapp.Properties.RefreshWBOnOpen And Not iAddin Then
                    Try
                        excelapp.Refresh(True, False, False, Nothing, False, False)
                        excelapp.Render(Nothing, api.BExApplication.BExRenderMode.Normal, Nothing)
                    Catch ex As BExApplication.BExConnectionLostException
                        Dim BExServerError As New BExServerError(ex)
                        BExServerError.ShowDialog()
                        Exit Sub
                    End Try
                End If

            Else
                Try

                    ' Any exception in this block is swallowed, so RefreshWithVarTable runs
                    ' regardless; the registry value matches "TRUE" in any letter case.
                    ProcessQueryVar = BExConnect.Connect.ProcessRRMXQuerVar

                    If (BExUtil.IsRRMXQueryVariable Or BExConnect.RegistryGet("ANA_RRMX_VARIABLE").ToUpper() = "TRUE") And ProcessQueryVar Then
                        ProcessQueryVariable = BExConnect.Connect.VarTable
                        bRRMQyery = True
                    End If
                Catch ex As Exception
                End Try

                excelapp.RefreshWithVarTable(BExConnect.Connect.VarTable)
            End If

            excelapp.pLoadedFromServer = True

            wb = excelapp.Workbook()
            excelapp.pWorkbookID = iWbid
            ' This first capture is the value the COM handler restores if a failure comes before
            ' the loop.
            Dim lEventsStatus As Boolean = BExConnect.ExcelApplication.EnableEvents()

            Try
                If iAddin = False Then
                    Dim iUpperLimit As Integer = wb.Windows.Count
                    Dim iIndexWb As Integer

                    ' With events off, each window is hidden, or shown then hidden if it was
                    ' already hidden. Events are then restored and the window shown, so every
                    ' window ends visible and only that final show raises events.
                    For iIndexWb = 1 To iUpperLimit
                        lEventsStatus = BExConnect.ExcelApplication.EnableEvents()
                        BExConnect.ExcelApplication.EnableEvents = False


                        If wb.Windows(iIndexWb).Visible = True Then
                            wb.Windows(iIndexWb).Visible = False

                        Else
                            wb.Windows(iIndexWb).Visible = True
                            wb.Windows(iIndexWb).Visible = False
                        End If

                        BExConnect.ExcelApplication.EnableEvents = lEventsStatus
                        wb.Windows(iIndexWb).Visible = True

                    Next

                    Try
                        ' The sheet name comes from a custom document property; a missing property
                        ' or sheet is ignored.
                        wb.Sheets(wb.CustomDocumentProperties.Item("BExAnalyzer_ActiveSheet").Value).Activate()
                    Catch ex As ArgumentException
                    Catch COMEx As COMException
                    End Try
                End If

            Catch COMEx As COMException
                ' Restores events because the failure may have happened while the loop had them
                ' turned off.
                BExConnect.ExcelApplication.EnableEvents = lEventsStatus


                Dim BICS_ProvMessage As New BICS_PROV_TYPES.BICS_PROV_MESSAGE
                BICS_ProvMessage.Text = BExAddInTexts.TheWorkbookIsCorruptAndCouldNotBeLoaded ' Corrupted WB 
                BICS_ProvMessage.Msgid = "RSR_EXCEL_RUNTIME_DE"
                BICS_ProvMessage.Msgno = "021"
                BICS_ProvMessage.Msgty = "E"  '(ET_EXCEL_RUNTIME)
                Dim BICS_ProvTMessage As New BICS_PROV_TYPES.BICS_PROV_T_MESSAGE
                BICS_ProvTMessage.Add(BICS_ProvMessage)
                Dim BExMessages As New BExMessages(BICS_ProvTMessage)
                Dim BExMessagePopUp As New BExMessagePopup(BExMessages)

                BExMessagePopUp.Show()

                Exit Sub

            End Try
        End If

    End Sub


    ''' <summary>
    ''' Returns False for names ending in cXLA after upper-casing the name, and True otherwise; if
    ''' the name equals the old analyzer name, that workbook is closed first and close errors are
    ''' ignored.
    ''' </summary>
    Private Shared Function CheckName(ByVal iName As String) As Boolean
        'closes the BEx 2.x xla if that is open!!

        Try
            If iName = BExExcelApplication.cOldAnalyzerName Then
                BExConnect.ExcelApplication.workbooks(iName).close()
            End If

        Catch ex As System.NullReferenceException
        Catch COMEx As COMException
        End Try

        If iName.ToUpper.EndsWith(BExExcelApplication.cXLA) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Does nothing when the serialized string is Nothing or empty; the repository sheet is
    ''' attached first so SerString can be read.
    ''' </summary>
    Private Sub CreateFromScript()
        Dim ActiveSheetName As String = ""
        Dim ser_string As String

        If RepositorySheet Is Nothing Then

            AttachRepositorySheet(False)
        End If


        ser_string = SerString
        ActiveSheetName = ""
        If Not ser_string Is Nothing Then
            If ser_string <> "" Then
                Dim bOrigScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating()
                'to hide ActiveSheet Flickering
                Dim bEnableEvents As Boolean = BExConnect.EnableEvents
                ' The active sheet name is saved because deserializing can change the active
                ' sheet.
                If Workbook.ActiveSheet IsNot Nothing Then
                    ActiveSheetName = Workbook.ActiveSheet.Name
                End If

                ' Screen updating and events stay off only around the deserialization and are
                ' restored before the sheet is reactivated.
                BExConnect.ExcelApplication.ScreenUpdating = False
                BExConnect.EnableEvents = False

                MyBase.CreateFromDeSer(api.BExApplication.DeSerializeApplication(ser_string))

                BExConnect.EnableEvents = bEnableEvents

                BExConnect.ExcelApplication.ScreenUpdating = bOrigScreenUpdating

                'Activating the earlier sheet setting with new serail string sheet 
                If ActiveSheetName <> "" Then
                    Workbook.WorkSheets(ActiveSheetName).Activate()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' With iCancel False, the application is rebuilt from the hidden sheets and True is returned,
    ''' even if a COM error stopped the upgrade part way; with iCancel True, the workbook is closed
    ''' and False is returned.
    ''' </summary>
    Private Function DoUpgrade(Optional ByVal iCancel As Boolean = False) As Boolean

        If Not iCancel Then
            Dim bOrigScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating()

            Try

                ' The flag is set before any work and not cleared in this method.
                pUpgradeFlag = True
                BExConnect.Cursor = BExConnect.MousePointer.Wait

                Dim deserApp As BExDeSer_Page


                'for Upgrade
                BExConnect.ExcelApplication.ScreenUpdating = False

                ' After the page is built, the workbook is unprotected and the repository sheet
                ' attached, so that PersistApplication can write into it.
                deserApp = BExUpgradeService.GetDeserPageFromHiddenSheets(Workbook)

                MyBase.CreateFromDeSer(deserApp)

                'Preparing the BExApplication

                Unprotect()
                AttachRepositorySheet(True)
                PersistApplication()


                ' Screen state and cursor are restored here on success; the COM handler restores
                ' them on failure.
                BExConnect.ExcelApplication.ScreenUpdating = bOrigScreenUpdating


                BExConnect.Cursor = BExConnect.MousePointer.Default
                'Properties of WB 3.x which should take preference over 7.0 values
                Properties.AllowDragAndDrop = True
                Properties.MeltVariables = True


                Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Application


                ' Single data provider refresh replaces refresh on open only if the server
                ' supports it and the registry value is "TRUE" in any letter case.
                If BExUtil.CheckServerSingleDPRefresh() AndAlso BExConnect.RegistryGet("ApplySingleQueryRefreshOnUpgrade").ToUpper() = "TRUE" Then
                    Properties.RefreshWBOnOpen = False
                    Properties.SupportSingleDataProviderRefresh = True
                End If


            Catch ex As Runtime.InteropServices.COMException
                ' Properties set before the failure keep their values; only the screen and cursor
                ' state is reset.
                BExConnect.ExcelApplication.ScreenUpdating = bOrigScreenUpdating
                BExConnect.Cursor = BExConnect.MousePointer.Default
                Trace.WriteLine("BExExcelApplication.New: Upgrade failed")
            End Try

            Return True
        Else

            Try
                Trace.WriteLine("-----------------------------------------------------------------")
                ' The workbook name is read before closing, because the workbook object is closed
                ' afterwards.
                Trace.WriteLine("User chose not to upgrade 3.x : Workbook - " & pWorkbook.Name)
                Messages.AddRenderMessage("You chose NOT to upgrade 3.x Workbook: " & pWorkbook.Name() & ". ", BExMessage.MessageType.warning, "BExExcelApplication : New", "167", "RSR_EXCEL_RUNTIME", False, pWorkbook.Name(), "", "", "")
                Trace.WriteLine("-----------------------------------------------------------------")

                Dim wbTmp As Object = pWorkbook
                BExConnect.CloseWorkbook(pWorkbook.Name())

                Try
                    ' Closes without saving; pValid is cleared only if this direct close succeeds.
                    wbTmp.close(False)
                    pValid = False
                Catch COMEx As COMException
                End Try

                Return False
            Catch ex As Exception
                ' Exit Function here returns the default False.
                Trace.WriteLine("Workbook Closed")
                Exit Function
            End Try

        End If

    End Function

#End Region

End Class
