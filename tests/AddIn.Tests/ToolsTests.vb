Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports dramevel.bi.et.Communication

''' <summary>
''' The tools, settings and support jobs (I1, I2, I4, I5, I7, I8, I10-I12, I14): the user works the
''' add-in's menu in Excel (the stand-in) and its dialogs as the action lines of the stand-in do.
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
        Public ReadOnly Store As String = IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N"))

        Public Sub New()
            Environment.SetEnvironmentVariable("BWSERVER_STORE", Store)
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

        Public Function OpenQuery(ByVal iQuery As String) As String
            Return Perform("menu BEx Analyzer/Open Query...", "fill txtTechName " & iQuery, "press Open", "print")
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

        ''' <summary>The add-in's registry key, where DEBUG_FEATURE = X switches its debug features on.</summary>
        Public Shared Function AnalyzerKey() As RegistryKey
            Return Registry.CurrentUser.CreateSubKey("Software\SAP\BEx\Analyzer")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Dim lAnswer As String = Perform("quit")
            Do While lAnswer.Contains("'Save Workbook Before Close' waits")
                lAnswer = Perform("press No")
            Loop
        End Sub
    End Class

    Private pUser As New UserAtExcel()

    Public Sub Dispose() Implements IDisposable.Dispose
        pUser.Dispose()
    End Sub

    ''' <summary>
    ''' Registers a browser as Windows keeps it (the open command of HTTP, in Mono's registry): a
    ''' script that writes the address it gets into its folder. Returns that folder.
    ''' </summary>
    Private Shared Function RegisterBrowser() As String
        Dim lFolder As String = IO.Path.Combine(IO.Path.GetTempPath, "browser" & Guid.NewGuid.ToString("N"))
        Dim lBrowser As String = IO.Path.Combine(lFolder, "browser.exe")
        IO.Directory.CreateDirectory(lFolder)
        IO.File.WriteAllText(lBrowser, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & lFolder & "/url""" & vbLf)
        Process.Start("chmod", "+x " & lBrowser).WaitForExit()
        Registry.ClassesRoot.CreateSubKey("HTTP\shell\open\command").SetValue("", """" & lBrowser & """ ""%1""")
        Return lFolder
    End Function

    ''' <summary>The address the registered browser got; the browser entry is removed.</summary>
    Private Shared Function BrowsedUrl(ByVal iFolder As String) As String
        Registry.ClassesRoot.DeleteSubKeyTree("HTTP")
        Dim lFile As String = IO.Path.Combine(iFolder, "url")
        For i As Integer = 1 To 100
            If IO.File.Exists(lFile) AndAlso IO.File.ReadAllText(lFile) <> "" Then Return IO.File.ReadAllText(lFile).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return "(no browser started)"
    End Function

    Private Function WorkbookOf(ByVal iName As String) As BExExcelApplication
        Return BExExcelApplication.BExApplication(iName, False)
    End Function

    <Fact>
    Public Sub CreateNewQuery_TheQueryDesignerIsNotInstalled_SaysSo()
        Dim lAnswer As String = pUser.Connect() & pUser.Perform("menu BEx Analyzer/Tools/Create New Query...", "form")
        Assert.Contains("Query Designer is not installed", lAnswer)
        Assert.Contains("no dialog is open", pUser.Perform("press OK", "form"))
        Assert.True(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub EditQuery_NamesTheQueryOfTheActiveCell_TheDesignerIsNotInstalled()
        pUser.Connect()
        pUser.OpenQuery("ZSALES_Q01")
        Dim lGrid As String = pUser.Perform("select B2", "print")
        Dim lAnswer As String = pUser.Perform("menu BEx Analyzer/Tools/Edit Query 'ZSALES_Q01'...", "form")
        Assert.Contains("Query Designer is not installed", lAnswer)
        Assert.Equal(lGrid.Substring(lGrid.IndexOf("ZSALES_Q01.xlsm")), pUser.Perform("press OK", "select B2", "print").Substring(lGrid.IndexOf("ZSALES_Q01.xlsm")))
    End Sub

    <Fact>
    Public Sub WebAnalysis_HandsTheSavedViewToTheBrowser()
        pUser.Connect()
        pUser.OpenQuery("ZSALES_Q01")
        Dim lBrowser As String = RegisterBrowser()
        Dim lAnswer As String = pUser.Perform("select B2", "menu BEx Analyzer/Tools/Web Analysis")
        Dim lUrl As String = BrowsedUrl(lBrowser)
        Dim lView As String = IO.Path.GetFileNameWithoutExtension(Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(pUser.Store, "views"), "PDF_*.xml")))
        Assert.DoesNotContain("waits", lAnswer)
        Assert.Equal("http://localhost:50000/bi/runtime?OBJECT_TYPE=QUERYVIEW&OBJECT_ID=" & lView, lUrl)
    End Sub

    <Fact>
    Public Sub Broadcaster_ForAServerWorkbook_HandsItsIdToTheBrowser()
        pUser.Connect()
        pUser.OpenQuery("ZSALES_Q01")
        Assert.Contains("'BEx Broadcaster...' is disabled", pUser.Perform("menu BEx Analyzer/Tools/BEx Broadcaster..."))
        pUser.Perform("menu BEx Analyzer/Save Workbook As...", "fill txtDescription Sales book", "press Save")
        Dim lBrowser As String = RegisterBrowser()
        pUser.Perform("menu BEx Analyzer/Tools/BEx Broadcaster...")
        Dim lId As String = WorkbookOf(pUser.Excel.ActiveWorkbook.Name).Properties.WorkbookId
        Assert.Equal("http://localhost:50000/bi/runtime?CMD=BROADCASTER&OBJECT_TYPE=WORKBOOK&OBJECT_ID=" & lId, BrowsedUrl(lBrowser))
    End Sub

    <Fact>
    Public Sub Statistics_CollectedFromTheLogon_OpenAsAQuery()
        Dim lSettings As String = pUser.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "form")
        pUser.Perform("fill cbxKeepStatistic on", "press btnOkay")
        Try
            pUser.Connect()
            pUser.OpenQuery("ZSALES_Q01")
            pUser.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "press btnDisplayStatisticInfo")
            Dim lStatistics As String = pUser.Perform("press btnCancel", "print")
            Assert.Contains("0BWTC_STAT_Q01.xlsm Sheet1", lStatistics)
            Assert.Contains("1: Event | Number of Events", lStatistics)
        Finally
            If lSettings.Contains("'Collect Statistic Information' [off]") Then pUser.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "fill cbxKeepStatistic off", "press btnOkay")
        End Try
    End Sub

    <Fact>
    Public Sub Help_BuildsTheDocumentationAddress_WhichMonoCannotOpen()
        pUser.Connect()
        Dim lTrace As New IO.StringWriter()
        Dim lListener As New TextWriterTraceListener(lTrace)
        Trace.Listeners.Add(lListener)
        Try
            Assert.Contains("no dialog is open", pUser.Perform("menu BEx Analyzer/Application Help...", "form"))
        Finally
            Trace.Listeners.Remove(lListener)
        End Try
        Assert.Contains("Url: http://localhost:50000/docu?TOPIC=eNavigation&LANGUAGE=EN", lTrace.ToString())
    End Sub

    <Fact>
    Public Sub TraceMode_ToggledByAMacro_RecordsTheAddInsSteps()
        Dim lToggle As Func(Of Object) = Function()
                                             Dim lInterface As Object = BExAnalyzer.ThisWorkbook.BEx.ExcelInterface
                                             lInterface.ProcessBExMenuCommand(lInterface.cCMDProcessToggleTraceMode)
                                             Return Nothing
                                         End Function
        Dim lSettings As Func(Of String) = Function() pUser.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Trace", "form", "press btnCancel")
        Dim lWasOn As Boolean = lSettings().Contains("'Record Trace' [on]")
        If lWasOn Then UserAtExcel.Finished(pUser.RunMacro(lToggle))
        UserAtExcel.Finished(pUser.RunMacro(lToggle))
        Dim lFile As String = Text.RegularExpressions.Regex.Match(lSettings(), "tbxTraceFileName '([^']*)'").Groups(1).Value
        pUser.Connect()
        If Not lWasOn Then UserAtExcel.Finished(pUser.RunMacro(lToggle))
        Trace.Flush()
        Using lReader As New IO.StreamReader(New IO.FileStream(lFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Assert.Contains("BExConnect.Logon: Logon to Server", lReader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub ObjectAndRequestBrowser_InDebugMode_ShowTheDataProvider()
        Dim lKey As RegistryKey = UserAtExcel.AnalyzerKey()
        Dim lObjects, lRequest As String
        pUser.Dispose()
        lKey.SetValue("DEBUG_FEATURE", "X")
        Try
            pUser = New UserAtExcel() ' the add-in reads DEBUG_FEATURE as it builds its menu
            pUser.Connect()
            pUser.OpenQuery("ZSALES_Q01")
            lObjects = pUser.Perform("menu BEx Analyzer/Tools/BEx Object Browser", "form", "press ExitButton")
            lRequest = pUser.Perform("menu BEx Analyzer/Tools/BEx Request Browser", "fill tableComboBox DIM", "form")
        Finally
            lKey.DeleteValue("DEBUG_FEATURE")
        End Try
        Assert.Contains("ActiveDataProvider", lObjects)
        Assert.Contains("'dramevel.bi.et.analyzer.api.BExDataProvider'", lObjects)
        Assert.Contains("queryTextBox 'ZSALES_Q01 [ZSALES]'", lRequest)
        Dim lGrid As DataGridView = CType(System.Windows.Forms.Application.OpenForms.Cast(Of Form).Last().Controls.Find("dataGridView", True).Single(), DataGridView)
        Dim lInfoObjects As String = String.Join(",", lGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))))
        pUser.Perform("press exitButton")
        Assert.Contains("ZPRODUCT", lInfoObjects)
    End Sub

    <Fact>
    Public Sub StatusBar_SaysTheAddInIsProcessing_UntilTheStepEnds()
        Assert.Contains("dialog 'Systems' waits", pUser.Perform("menu BEx Analyzer/Connect"))
        Assert.Equal("Processing...", pUser.Excel.StatusBar)
        pUser.Perform("press OK", "fill txtClient 001", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        Assert.Equal(False, pUser.Excel.StatusBar)
    End Sub

End Class
