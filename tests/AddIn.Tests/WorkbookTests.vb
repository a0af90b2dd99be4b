Imports System.Threading.Tasks

Public Class WorkbookTests
    Implements IDisposable

    Private ReadOnly pExcel As Excel.Application

    Public Sub New()
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        pExcel = Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Perform("quit")
    End Sub

    Private Shared Function Perform(ParamArray iActions() As String) As String
        Dim lRun As Task(Of String) = Task.Run(Function() String.Concat(iActions.Select(Function(a) Excel.Program.Perform(a))))
        Assert.True(lRun.Wait(60000), "no answer within a minute to: " & String.Join(" / ", iActions))
        Return lRun.Result
    End Function

    <Fact>
    Public Sub Debug_OpenQuery()
        Dim lL As New Diagnostics.TextWriterTraceListener("/tmp/scratch/trace.txt")
        Diagnostics.Trace.Listeners.Add(lL) : Diagnostics.Trace.AutoFlush = True
        Dim s As String = Perform("menu BEx Analyzer/Connect", "press OK", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        s &= Perform("menu BEx Analyzer/Open Query...", "fill txtTechName ZSALES_Q01", "press Open", "print")
        Dim lApp As BExExcelApplication = BExExcelApplication.BExApplication(pExcel.ActiveWorkbook.Name, False)
        s &= "items " & lApp.Items.Count & " dps " & lApp.DataProviders.Count & vbLf
        For Each dp As BExDataProvider In lApp.DataProviders
            s &= dp.Name & " q=" & dp.Query & " assigned=" & dp.IsAssigned & vbLf
            Dim g = dp.Result.Grid
            s &= "grid " & g.Rows & "x" & g.Columns & vbLf
        Next
        For Each m As BExMessage In lApp.Messages
            s &= "msg " & m.Text & vbLf
        Next
        IO.File.WriteAllText("/tmp/scratch/out.txt", s)
    End Sub
End Class
