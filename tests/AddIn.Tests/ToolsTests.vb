Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports dramevel.bi.et.Communication

''' <summary>
''' The tools, settings and support jobs (I1-I5, I7, I8, I10-I12, I14): the user works the add-in's
''' menu in Excel (the stand-in) and its dialogs as the action lines of the stand-in do.
''' </summary>
Public Class ToolsTests
    Implements IDisposable

    ''' <summary>
    ''' The user at Excel: Excel starts with the macro workbook and quits at the end; actions are
    ''' the stand-in's action lines, a macro runs on Excel's thread as VBA does.
    ''' </summary>
    Public Class UserAtExcel
        Implements IDisposable

        Public ReadOnly Excel As Excel.Application

        Public Sub New()
            Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
            Excel = Global.Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
        End Sub

        ''' <summary>Performs the actions; one that gets no answer within a minute fails the test.</summary>
        Public Function Perform(ParamArray iActions() As String) As String
            Dim lRun As Task(Of String) = Task.Run(Function() String.Concat(iActions.Select(Function(a) Global.Excel.Program.Perform(a))))
            Assert.True(lRun.Wait(60000), "no answer within a minute to: " & String.Join(" / ", iActions))
            Return lRun.Result
        End Function

        Public Function Connect(Optional ByVal iUser As String = "DEMO", Optional ByVal iPassword As String = "welcome") As String
            Return Perform("menu BEx Analyzer/Connect", "press OK", "fill txtClient 001", "fill txtUser " & iUser, "fill txtPassword " & iPassword, "press butOk")
        End Function

        ''' <summary>Starts a macro on Excel's thread; a dialog it opens waits for Perform, the task ends when the macro returns.</summary>
        Public Function RunMacro(ByVal iMacro As Func(Of Object)) As Task(Of Object)
            Dim lDone As New TaskCompletionSource(Of Object)
            Control.FromHandle(New IntPtr(Excel.Hwnd)).BeginInvoke(New Action(Sub()
                                                                                  Try
                                                                                      lDone.SetResult(iMacro())
                                                                                  Catch ex As Exception
                                                                                      lDone.SetException(ex)
                                                                                  End Try
                                                                              End Sub))
            Return lDone.Task
        End Function

        ''' <summary>The result of a macro that is to end within a minute.</summary>
        Public Shared Function Finished(ByVal iMacro As Task(Of Object)) As Object
            Assert.True(iMacro.Wait(60000), "the macro has not returned within a minute")
            Return iMacro.Result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Perform("quit")
        End Sub
    End Class

    Private ReadOnly pUser As New UserAtExcel()

    Public Sub Dispose() Implements IDisposable.Dispose
        pUser.Dispose()
    End Sub

    <Fact>
    Public Sub CreateNewQuery_TheQueryDesignerIsNotInstalled_SaysSo()
        pUser.Connect()
        Dim lAnswer As String = pUser.Perform("menu BEx Analyzer/Tools/Create New Query...", "form")
        Assert.Contains("Query Designer is not installed", lAnswer)
        Assert.Contains("no dialog is open", pUser.Perform("press OK", "form"))
        Assert.True(CommunicationFactory.Connected)
    End Sub

End Class
