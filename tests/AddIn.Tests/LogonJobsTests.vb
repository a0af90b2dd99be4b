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

    ''' <summary>The add-in as a macro reaches it: the macro workbook's public BEx (its BExConnect).</summary>
    Private Shared Function BEx() As Object
        Return BExAnalyzer.ThisWorkbook.BEx
    End Function

    Private Function Macro(ByVal iMacro As Func(Of Object)) As Object
        Return ToolsTests.UserAtExcel.Finished(pUser.RunMacro(iMacro))
    End Function

    <Fact>
    Public Sub Macro_LogsOnWithATicketHandedInTwoParts()
        Dim lTicket As String = "TICKET-BWD-001-DEMO-2F9C41A7D05E8B36"
        Assert.True(Macro(Function() BEx().ExcelInterface.LogOn("", "BWD", "localhost", 0, "EN", "001", "", "", lTicket.Substring(0, 20), "", False, lTicket.Substring(20))))
        Assert.Equal("DEMO", CommunicationFactory.SAPConnection.BWUser)
    End Sub

    <Fact>
    Public Sub LogonDialog_WrongPassword_ShowsTheErrorAndLetsTheUserTryAgain()
        Dim lAnswer As String = pUser.Connect("DEMO", "wrong") & pUser.Perform("form")
        Assert.Contains("Name or password is incorrect", lAnswer)
        Assert.False(CommunicationFactory.Connected)
        pUser.Perform("press butOk")
        Assert.Contains("dialog 'Logon BWD' waits", pUser.Perform("press OK"))
        pUser.Perform("fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        Assert.True(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub LogonDialog_InitialPassword_IsChangedBeforeTheLogon()
        Assert.Contains("dialog 'Change Password' waits", pUser.Connect("NEWUSER", "initial"))
        pUser.Perform("fill txtNewPassword secret7", "fill txtRepeatPassword secret7", "press butOK")
        Assert.Equal("NEWUSER", CommunicationFactory.SAPConnection.BWUser)
        pUser.Perform("menu BEx Analyzer/System Information", "press Disconnect")
        Assert.True(Macro(Function() BEx().ExcelInterface.LogOnFromVBA(False, "NEWUSER", "secret7", "BWD", "localhost", 0, "001", "EN", "", "")))
    End Sub

    <Fact>
    Public Sub Macro_ReadsTheConnectionAndTheAddInState()
        pUser.Connect()
        Dim lState As String = Macro(Function()
                                         Dim lBEx As Object = BEx()
                                         Dim lConnection As Object = lBEx.GetConnection()
                                         Return String.Join("|", lConnection.BWUser, lConnection.BWSystem, lBEx.ExcelInterface.IsNCo3, lBEx.IsPrecalculating, lBEx.IsViaRRMX,
                                                            New BExComUserSettings().LaunchLegacyVersion)
                                     End Function)
        Assert.Equal("DEMO|BWD|True|False|False|False", lState)
    End Sub

    <Fact>
    Public Sub BackendNotReached_ShowsTheServerError_AndLogsOff()
        Dim lLogOn As Threading.Tasks.Task(Of Object) = pUser.RunMacro(Function() BEx().ExcelInterface.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "bwhost.invalid", 0, "001", "EN", "", ""))
        Dim lAnswer As String = pUser.Perform("form")
        Assert.Contains("dialog 'BW Server Error'", lAnswer)
        Assert.Contains("Disconnected from back-end system", lAnswer)
        ' Each Excel started in this process has added the add-in's handler once: each shows the box.
        Do
            pUser.Perform("press OK")
        Loop While pUser.Perform("form").Contains("dialog 'BW Server Error'")
        Assert.Throws(Of AggregateException)(Function() ToolsTests.UserAtExcel.Finished(lLogOn))
        Assert.False(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub CriticalError_InDebugMode_TheUserMayKeepExcelRunning()
        pUser.Connect()
        Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\SAP\BEx\Analyzer")
        lKey.SetValue("DEBUG_FEATURE", "X")
        Try
            Dim lAnswer As String = pUser.Perform("menu BEx Analyzer/Tools/BEx Report Designer...", "form")
            Assert.Contains("A critical program error has occurred.", lAnswer)
            Assert.Contains("Kill Process?", lAnswer)
            Assert.Contains("no dialog is open", pUser.Perform("press No", "form"))
        Finally
            lKey.DeleteValue("DEBUG_FEATURE")
        End Try
        Assert.Contains("dialog 'System Information' waits", pUser.Perform("menu BEx Analyzer/System Information"))
        pUser.Perform("press Close")
    End Sub

End Class
