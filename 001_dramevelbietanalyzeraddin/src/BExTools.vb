' Launches the external designer tools and the broadcaster, and shows the dialog for a lost server
' connection. The designer launchers first call BExConnect.LogOn and return quietly if
' CommunicationFactory is still not connected. The query and report designers load from the
' add-in's own folder, unless the designer DLL exists at the Q:\ root. Around a designer run the
' connection's debug level is raised and later restored, so every exit path must put it back. The
' query designer also switches the thread culture and the Excel cursor, and restores both
' afterwards.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Globalization

Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api.BExApplication

''' <summary>
''' Holds only shared members, and the private constructor prevents instances.
''' </summary>
Friend NotInheritable Class BExTools

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Traces the exception and shows the error dialog unless a precalculation is running. It then
    ''' logs off in every case, so callers end up disconnected.
    ''' </summary>
    Friend Shared Sub ShowServerErrorBox(ByVal iException As BExConnectionLostException)
        BExExcelTraceListener.WriteExceptionToTrace(iException)
        If Not BExConnect.IsPrecalculating Then
            ' BICS is called during precalculation of workbook, so the application should not call ShowDialog in this case !
            Dim ServerError As Form = New BExServerError(iException)
            ServerError.ShowDialog()
            ServerError.Dispose()
        End If
        CommunicationFactory.LogOff()
    End Sub

    ''' <summary>
    ''' An iQueryName starting with "!" opens the designer on an InfoProvider instead of a query. A
    ''' "!!I" or "!!A" prefix strips three characters and any other "!" prefix strips one, so
    ''' "!!IABC" gives "ABC" and "!XYZ" gives "XYZ".
    ''' </summary>
    Friend Shared Sub StartQueryDesigner(Optional ByVal iQueryName As String = "", Optional ByVal iGenUniId As String = "")
        BExConnect.LogOn()
        If Not CommunicationFactory.Connected Then Return
        Dim Msg As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim Msgs As New BExMessages(Msg)
        ' PlanValuesExist fills Msgs. When it returns True, those messages are shown and the
        ' designer does not start.
        If BExExcelApplication.PlanValuesExist(Msgs) Then
            Dim BICSError As New BExMessagePopup(Msgs)
            BICSError.ShowDialog()
        Else
            If CommunicationFactory.SAPConnection.CTODlgActive And Not CommunicationFactory.SAPConnection.IsGUIAttached Then
                ' a transport request should be created, but the user is logged on without SAPGui
                If MsgBox( _
                    BExAddInTexts.TheStandardTransportSystemIsActive + Chr(13) + _
                    BExAddInTexts.AndYouAreNotConnectedWithAttachedSapgui + Chr(13) + _
                    BExAddInTexts.DoYouWantToReconnectWithSapGuiAttached, _
                    MsgBoxStyle.YesNo, _
                    BExAddInTexts.BusinessExplorer) _
                    = MsgBoxResult.Yes Then
                    CommunicationFactory.LogOff()
                    ' The GUI-attached flag stays True after this call, so the following logon and
                    ' any later ones use it.
                    BExUserSettings.LogOnWithGUIAttached = True
                    BExConnect.LogOn()
                    If Not CommunicationFactory.Connected Then Return
                Else
                    Return
                End If
            End If

            ' The query designer is started:
            Dim Path As String = IO.Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly().Location)
            If File.Exists("Q:\BExQueryDesigner.dll") Then
                Path = "Q:\"
            End If
            ' Only FileNotFoundException is caught here. It leaves QueryDesigner as Nothing, which
            ' is reported as not installed, and other exceptions propagate.
            Dim QueryDesigner As Global.dramevel.bi.et.common.BExTools.IQueryDesigner = Nothing
            Try
                QueryDesigner = Global.dramevel.bi.et.common.BExTools.QueryDesigner(Path)
            Catch ex As System.IO.FileNotFoundException
                System.Diagnostics.Trace.WriteLine("BExTools.StartQUeryDEsigner: " & ex.Message)
            End Try
            If QueryDesigner Is Nothing Then
                MsgBox(BExAddInTexts.TheQueryDesignerIsNotInstalled, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Else
                If iQueryName.StartsWith("!") Then
                    ' Clearing the query identifiers leaves only the InfoProvider name for the
                    ' designer to work from.
                    QueryDesigner.QueryGenUniId = ""
                    QueryDesigner.QueryUid = ""
                    QueryDesigner.QueryName = ""
                    If iQueryName.StartsWith("!!I") OrElse iQueryName.StartsWith("!!A") Then
                        QueryDesigner.InfoProviderName = iQueryName.Substring(3)
                    Else
                        QueryDesigner.InfoProviderName = iQueryName.Substring(1)
                    End If
                Else
                    QueryDesigner.QueryName = iQueryName
                    If iGenUniId <> "" Then
                        QueryDesigner.QueryGenUniId = iGenUniId
                    End If
                End If
                ' OldDebugLevel is captured and restored only under the same version check, so
                ' that check must stay identical at every site.
                Dim OldDebugLevel As BExSAPConnection.BExDebugLevel
                If BExUtil.CheckServerVersion("70016") Then
                    OldDebugLevel = CommunicationFactory.SAPConnection.CurrentDebugSetting
                    CommunicationFactory.SAPConnection.SetDebugLevel(BExSAPConnection.BExDebugLevel.ALL_MESSAGES) ' max debugging
                End If
                SendProcessDialogStartEvent(BExEnumerations.BExAddInProcessDialogs.QUERY_DESIGNER)
                BExConnect.ExcelApplication.Cursor = 2 ' xlWait
                Dim tempCultureInfo As CultureInfo = Thread.CurrentThread.CurrentCulture
                ' The designer runs under BExApiSession.OriginalCultureInfo, and the add-in's
                ' culture is put back on every path.
                Thread.CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                Dim RunResult As Boolean
                Try
                    RunResult = QueryDesigner.Run
                Catch
                    SendProcessDialogEndEvent()
                    Thread.CurrentThread.CurrentCulture = tempCultureInfo
                    If BExUtil.CheckServerVersion("70016") Then
                        CommunicationFactory.SAPConnection.SetDebugLevel(OldDebugLevel)
                    End If
                    BExConnect.ExcelApplication.Cursor = -4143 ' xlDefault
                    Throw
                End Try
                If RunResult Then
                    SendProcessDialogEndEvent()
                    Thread.CurrentThread.CurrentCulture = tempCultureInfo
                    If BExUtil.CheckServerVersion("70016") Then
                        CommunicationFactory.SAPConnection.SetDebugLevel(OldDebugLevel)
                    End If
                    ' Only a successful run reports the changed definition. It passes the
                    ' designer's final query and InfoProvider names together with the original
                    ' argument.
                    BExExcelApplication.QueryDefChanged(QueryDesigner.QueryName, iQueryName, QueryDesigner.InfoProviderName)
                Else
                    SendProcessDialogEndEvent()
                    Thread.CurrentThread.CurrentCulture = tempCultureInfo
                    If BExUtil.CheckServerVersion("70016") Then
                        CommunicationFactory.SAPConnection.SetDebugLevel(OldDebugLevel)
                    End If
                End If
                BExConnect.ExcelApplication.Cursor = -4143 ' xlDefault
            End If
        End If
    End Sub

    Friend Shared Sub StartReportDesigner(Optional ByVal iQueryViewName As String = "")

        BExConnect.LogOn()
        If Not CommunicationFactory.Connected Then Return
        Dim OldDebugLevel As BExSAPConnection.BExDebugLevel
        If BExUtil.CheckServerVersion("70016") Then
            OldDebugLevel = CommunicationFactory.SAPConnection.CurrentDebugSetting
            CommunicationFactory.SAPConnection.SetDebugLevel(BExSAPConnection.BExDebugLevel.ALL_MESSAGES) ' max debugging
        End If
        ' Uses the same location rule as the query designer.
        Dim Path As String = IO.Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly().Location)
        If File.Exists("Q:\BExReportDesigner.dll") Then
            Path = "Q:\"
        End If
        Try
            ' The inner Finally restores the debug level even when the run fails. The outer Catch
            ' then wraps any exception, including one from the restore, in a
            ' "CriticalProgramError" exception that keeps the original as its inner exception.
            Try
                Global.dramevel.bi.et.common.BExTools.ReportDesigner(Path).Run(iQueryViewName)
            Finally
                If BExUtil.CheckServerVersion("70016") Then
                    CommunicationFactory.SAPConnection.SetDebugLevel(OldDebugLevel)
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Friend Shared Sub StartWebApplicationDesigner()
        ' Started by file name alone, with no logon or connection check before it.
        System.Diagnostics.Process.Start("BExWebApplicationDesigner.exe")
    End Sub

    ''' <summary>
    ''' Start broadcaster
    ''' </summary>
    ''' <param name="iWorbookID">Workbook ID</param>
    Friend Shared Sub StartBroadcaster(ByVal iWorbookID As String)

        ' Unlike the designers, this does not try to log on. When there is no connection it
        ' returns without any message.
        If Not CommunicationFactory.Connected Then Return

        BExURLServices.LaunchBroadcasterForObjectInBrowser(BExObjects.BExObjectType.BRS_WORKBOOK, _
            iWorbookID, _
            "", _
            Nothing, _
            "", _
            Nothing, _
            Nothing)

    End Sub

End Class
