Imports System.Threading.Tasks
Imports System.Windows.Forms

''' <summary>
''' The user at Excel, for every test of the jobs: Excel (the stand-in) starts in-process with the
''' macro workbook, which loads the add-in, on a fresh store of the backend stand-in (iSwitches:
''' switches of its property bag that an administrator set); actions are the stand-in's action
''' lines, a macro runs on Excel's thread as VBA does; at the end every dialog that still waits is
''' answered (No to saving) until Excel has quit.
''' </summary>
Public Class AtExcel
    Implements IDisposable

    Public ReadOnly Excel As Excel.Application
    Public ReadOnly Store As String = IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N"))

    Public Sub New(ByVal ParamArray iSwitches() As String)
        Environment.SetEnvironmentVariable("BWSERVER_STORE", Store)
        IO.Directory.CreateDirectory(Store)
        If iSwitches.Length > 0 Then IO.File.WriteAllLines(IO.Path.Combine(Store, "systeminfo.txt"), iSwitches.Select(Function(s) String.Join(vbTab, "00", "PROPERTY", s, "X")))
        Dim lStart As Task(Of Excel.Application) = Task.Run(Function() Global.Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll")))
        Assert.True(lStart.Wait(60000), "Excel has not started within a minute")
        Excel = lStart.Result
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 1 To 10
            Dim lAnswer As String = Perform("form")
            If lAnswer.Contains("no dialog is open") Then lAnswer = Perform("quit")
            If Not lAnswer.Contains(" waits") OrElse lAnswer.Contains("critical program error") Then Exit For
            Perform(If(lAnswer.Contains("'No'"), "press No", If(lAnswer.Contains("'Cancel'"), "press Cancel", If(lAnswer.Contains("'btnOkay'"), "press btnOkay", "press OK"))))
        Next
        ' The add-in's list of workbooks ends with Excel's process; this test host goes on.
        CType(GetType(BExExcelApplication).GetField("psDic", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), IDictionary).Clear()
        ' So do its shared flags (unset in a new process); they are reset once Excel has quit, as touching the add-in's type before
        ' Excel runs would initialize it without Excel's TEMP folder.
        For Each lFlag As String In {"pIsprecalculating", "pViaRRMX"}
            GetType(BExConnect).GetField(lFlag, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        Next
    End Sub

    ''' <summary>Performs the user's actions; a step that gets no answer within a minute fails the test.</summary>
    Public Shared Function Perform(ByVal ParamArray iActions() As String) As String
        Dim lRun As Task(Of String) = Task.Run(Function() String.Concat(iActions.Select(Function(a) Global.Excel.Program.Perform(a))))
        Assert.True(lRun.Wait(60000), "no answer within a minute to: " & String.Join(" / ", iActions))
        Return lRun.Result
    End Function

    ''' <summary>Logs on through the menu and the logon dialog.</summary>
    Public Function Connect(Optional ByVal iUser As String = "DEMO", Optional ByVal iPassword As String = "welcome") As String
        Return Perform("menu BEx Analyzer/Connect", "press OK", "fill txtClient 001", "fill txtUser " & iUser, "fill txtPassword " & iPassword, "press butOk")
    End Function

    ''' <summary>Opens the query in a new workbook (its open dialog by technical name).</summary>
    Public Function OpenQuery(ByVal iQuery As String) As String
        Return Perform("menu BEx Analyzer/Open Query...", "fill txtTechName " & iQuery, "press Open")
    End Function

    ''' <summary>The cells of the active sheet, row by row.</summary>
    Public Function Print() As String
        Return String.Join(vbLf, Perform("print").Split(ChrW(10)).Where(Function(l) Not l.StartsWith("shape ")))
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

    ''' <summary>Runs a macro on Excel's thread and returns its result; it is to end within a minute.</summary>
    Public Function Macro(ByVal iMacro As Func(Of Object)) As Object
        Dim lRun As Task(Of Object) = RunMacro(iMacro)
        Assert.True(lRun.Wait(60000), "the macro has not returned within a minute")
        Return lRun.Result
    End Function

    ''' <summary>What a workbook's macro reaches through BExAnalyzer.xla!GetBEx: the add-in's COM object (BExConnect).</summary>
    Public Function BEx() As Object
        Return Excel.Run("BExAnalyzer.xla!GetBEx").Connect
    End Function

    ''' <summary>The lines the add-in writes to its trace while iAction runs.</summary>
    Public Shared Function Traced(ByVal iAction As Action) As String
        Using lText As New IO.StringWriter, lListener As New TextWriterTraceListener(lText)
            Trace.Listeners.Add(lListener)
            Try
                iAction()
            Finally
                Trace.Listeners.Remove(lListener)
            End Try
            lListener.Flush()
            Return lText.ToString
        End Using
    End Function

    ''' <summary>The add-in's application of the active workbook.</summary>
    Public ReadOnly Property Workbook As BExExcelApplication
        Get
            Return BExExcelApplication.BExApplication(Excel.ActiveWorkbook.Name, False)
        End Get
    End Property

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(Excel.ActiveSheet, Excel.Worksheet)
        End Get
    End Property
End Class
