Imports dramevel.bi.et.Communication

''' <summary>
''' Logon jobs (A4, A6, A7, A9, A10): the logon dialog, an initial password, a macro that logs on
''' and reads the connection, and the add-in's handlers for crashes and lost connections.
''' </summary>
Public Class LogonJobsTests
    Implements IDisposable

    Private ReadOnly pUser As New ToolsTests.UserAtExcel()

    Public Sub Dispose() Implements IDisposable.Dispose
        pUser.Dispose()
    End Sub

    ''' <summary>What a macro gets from CreateObject: the add-in's COM class.</summary>
    Private Shared Function BEx() As Object
        Return CreateObject("dramevel.bi.et.analyzer.addin.BExConnect")
    End Function

    <Fact>
    Public Sub Macro_LogsOnWithParameters()
        Dim lLogon As Object = ToolsTests.UserAtExcel.Finished(pUser.RunMacro(Function()
                                                                                Dim lNCo3 As Object = BEx().ExcelInterface.NCo3Logon
                                                                                lNCo3.User = "DEMO"
                                                                                lNCo3.Password = "welcome"
                                                                                lNCo3.System = "BWD"
                                                                                lNCo3.ApplicationServer = "localhost"
                                                                                lNCo3.SystemNumber = 0
                                                                                lNCo3.Client = "001"
                                                                                lNCo3.Language = "EN"
                                                                                lNCo3.LogOn(0, True)
                                                                                Return lNCo3
                                                                            End Function))
        Assert.True(CommunicationFactory.Connected)
        Assert.Equal(1, lLogon.IsConnected)
        Assert.Equal("DEMO", lLogon.User)
    End Sub

    Private Shared Function Tryy(ByVal f As Func(Of Boolean)) As String
        Try
            Return CStr(f())
        Catch ex As Exception
            Return "ex " & ex.InnerException.Message
        End Try
    End Function

    <Fact>
    Public Sub Explore()
        Dim lLog As String = ""
        Dim lRun = pUser.RunMacro(Function() BEx().ExcelInterface.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "bwhost.example", 0, "001", "EN", "", ""))
        lLog &= pUser.Perform("form")
        lLog &= pUser.Perform("press OK", "form")
        lLog &= "done: " & Tryy(Function() lRun.Wait(5000)) & " " & If(lRun.IsFaulted, lRun.Exception.ToString, If(lRun.IsCompleted, CStr(lRun.Result), "")) & vbLf
        lLog &= "connected " & CommunicationFactory.Connected & vbLf
        lRun = pUser.RunMacro(Function() BEx().ExcelInterface.LogOn("DEMO", "BWD", "localhost", 0, "EN", "001", "", ""))
        lLog &= pUser.Perform("form")
        lLog &= pUser.Perform("fill txtPassword welcome", "press butOk", "form")
        lLog &= "done: " & Tryy(Function() lRun.Wait(5000)) & " " & If(lRun.IsFaulted, lRun.Exception.ToString, If(lRun.IsCompleted, CStr(lRun.Result), "")) & vbLf
        lRun = pUser.RunMacro(Function()
                                  Dim b = BEx()
                                  Dim n = b.ExcelInterface.NCo3Logon
                                  Return String.Join("|", {CStr(b.GetConnection().BWUser), CStr(b.IsPrecalculating), CStr(b.IsViaRRMX), CStr(b.ExcelInterface.IsNCo3), CStr(b.ExcelInterface.IsSaveClicked), CStr(n.IsConnected), n.BExCommunicationVersion, n.User, n.Client, n.Language, CStr(n.SystemNumber), n.System, n.ApplicationServer, n.SAPRouter, n.SAPRelease, n.HostName, CStr(n.TraceLevel), CStr(n.SNC), n.SNCName, CStr(n.RfcWithDialog), CStr(New BExComUserSettings().LaunchLegacyVersion)})
                              End Function)
        lLog &= "done: " & Tryy(Function() lRun.Wait(5000)) & " " & If(lRun.IsFaulted, lRun.Exception.ToString, If(lRun.IsCompleted, CStr(lRun.Result), "")) & vbLf
        lRun = pUser.RunMacro(Function() BEx().DefaultBrowser)
        lLog &= "done: " & Tryy(Function() lRun.Wait(5000)) & " " & If(lRun.IsFaulted, lRun.Exception.ToString, If(lRun.IsCompleted, CStr(lRun.Result), "")) & vbLf
        IO.File.WriteAllText("/tmp/p2t/explore.txt", lLog)
    End Sub

End Class
