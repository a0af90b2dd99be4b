Imports dramevel.bi.et.Communication

''' <summary>
''' Logon jobs: the logon dialog, an initial password, a macro that logs on
''' and reads the connection, and the add-in's handlers for crashes and lost connections.
''' </summary>
Public Class LogonJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Perform is shared, so AtExcel.Perform in these tests is the same call as pAt.Perform.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    ''' <summary>The add-in as a macro of the macro workbook reaches it: its public BEx (the BExConnect).</summary>
    Private Shared Function BEx() As Object
        ' Returned as Object, so every member called on it in these tests is late-bound and
        ' resolved at run time.
        Return BExAnalyzer.ThisWorkbook.BEx
    End Function

    <Fact>
    Public Sub Macro_LogsOnWithATicketHandedInTwoParts()
        Dim lTicket As String = "TICKET-BWD-001-DEMO-2F9C41A7D05E8B36"
        ' Substring(0, 20) and Substring(20) cut the ticket into its first 20 characters and the
        ' rest, which go in as two separate arguments; Assert.True expects the macro's result to
        ' be True.
        Assert.True(pAt.Macro(Function() BEx().ExcelInterface.LogOn("", "BWD", "localhost", 0, "EN", "001", "", "", lTicket.Substring(0, 20), "", False, lTicket.Substring(20))))
        Assert.Equal("DEMO", CommunicationFactory.SAPConnection.BWUser)
    End Sub

    <Fact>
    Public Sub LogonDialog_WrongPassword_ShowsTheErrorAndLetsTheUserTryAgain()
        ' The wrong password leaves an error box open, and "form" adds its text to Connect's
        ' answer.
        Dim lAnswer As String = pAt.Connect("DEMO", "wrong") & AtExcel.Perform("form")
        Assert.Contains("Name or password is incorrect", lAnswer)
        Assert.False(CommunicationFactory.Connected)
        ' Two presses, butOk and then OK, are needed before the logon dialog waits again for a
        ' second try.
        AtExcel.Perform("press butOk")
        Assert.Contains("dialog 'Logon BWD' waits", AtExcel.Perform("press OK"))
        AtExcel.Perform("fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        ' The retry succeeds in the same dialog flow, without calling Connect again.
        Assert.True(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub LogonDialog_InitialPassword_IsChangedBeforeTheLogon()
        ' An initial password leads to Change Password instead of connecting at once.
        Assert.Contains("dialog 'Change Password' waits", pAt.Connect("NEWUSER", "initial"))
        ' Both fields get the same new password, and butOK completes the logon as NEWUSER.
        AtExcel.Perform("fill txtNewPassword secret7", "fill txtRepeatPassword secret7", "press butOK")
        Assert.Equal("NEWUSER", CommunicationFactory.SAPConnection.BWUser)
        ' Logs off, so the next line can log on again from VBA with the new password, showing that
        ' the change was kept.
        AtExcel.Perform("menu BEx Analyzer/System Information", "press Disconnect")
        Assert.True(pAt.Macro(Function() BEx().ExcelInterface.LogOnFromVBA(False, "NEWUSER", "secret7", "BWD", "localhost", 0, "001", "EN", "", "")))
    End Sub

    <Fact>
    Public Sub Macro_ReadsTheConnectionAndTheAddInState()
        pAt.Connect()
        ' The lambda runs as a macro and joins six values with "|", in this order: user, system,
        ' IsNCo3, IsPrecalculating, IsViaRRMX and LaunchLegacyVersion; one Assert.Equal then
        ' checks them all.
        Dim lState As String = pAt.Macro(Function()
                                             Dim lBEx As Object = BEx()
                                             Dim lConnection As Object = lBEx.GetConnection()
                                             Return String.Join("|", lConnection.BWUser, lConnection.BWSystem, lBEx.ExcelInterface.IsNCo3, lBEx.IsPrecalculating, lBEx.IsViaRRMX,
                                                                New BExComUserSettings().LaunchLegacyVersion)
                                         End Function)
        Assert.Equal("DEMO|BWD|True|False|False|False", lState)
    End Sub

    <Fact>
    Public Sub BackendNotReached_ShowsTheServerError_AndLogsOff()
        ' RunMacro returns a Task, so the logon can sit behind its error box while the test
        ' answers it with Perform; bwhost.invalid uses the reserved .invalid domain, which never
        ' resolves.
        Dim lLogOn As Threading.Tasks.Task(Of Object) = pAt.RunMacro(Function() BEx().ExcelInterface.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "bwhost.invalid", 0, "001", "EN", "", ""))
        Dim lAnswer As String = AtExcel.Perform("form")
        Assert.Contains("dialog 'BW Server Error'", lAnswer)
        Assert.Contains("Disconnected from back-end system", lAnswer)
        Assert.Contains("no dialog is open", AtExcel.Perform("press OK", "form")) ' one box, however often the add-in was loaded before
        ' Wait throws AggregateException when the task faulted, so the logon has to end in an
        ' exception within 60 seconds; if it ends normally, Wait returns and Assert.Throws fails.
        Assert.Throws(Of AggregateException)(Function() lLogOn.Wait(60000))
        ' After the failed logon the add-in is logged off.
        Assert.False(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub CriticalError_InDebugMode_TheUserMayKeepExcelRunning()
        pAt.Connect()
        ' Finally removes DEBUG_FEATURE even when an assertion fails, so later tests do not run
        ' with it set.
        ToolsTests.AnalyzerKey().SetValue("DEBUG_FEATURE", "X")
        Try
            ' The macro workbook hands on Excel's close event without a workbook: the add-in fails.
            pAt.RunMacro(Function() BEx().ExcelInterface.WorkbookBeforeClose(Nothing, False))
            Dim lAnswer As String = AtExcel.Perform("form")
            Assert.Contains("A critical program error has occurred.", lAnswer)
            Assert.Contains("Kill Process?", lAnswer)
            ' Answering No to Kill Process leaves Excel running, with no dialog open.
            Assert.Contains("no dialog is open", AtExcel.Perform("press No", "form"))
        Finally
            ToolsTests.AnalyzerKey().DeleteValue("DEBUG_FEATURE")
        End Try
        ' System Information still opens after the error, so the add-in keeps working.
        Assert.Contains("dialog 'System Information' waits", AtExcel.Perform("menu BEx Analyzer/System Information"))
        AtExcel.Perform("press Close")
    End Sub

End Class
