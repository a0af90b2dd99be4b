Imports System.Windows.Forms
Imports Microsoft.Win32
Imports dramevel.bi.et.Communication

''' <summary>
''' The tools, settings and support jobs: the user works the
''' add-in's menu in Excel (the stand-in) and its dialogs as the action lines of the stand-in do.
''' </summary>
Public Class ToolsTests
    Implements IDisposable

    ''' <summary>
    ''' Not ReadOnly, because the debug-mode test disposes this session and starts a new one;
    ''' Dispose ends whichever is current. The tests log on themselves.
    ''' </summary>
    Private pAt As New AtExcel()

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    ''' <summary>The add-in's registry key, where DEBUG_FEATURE = X switches its debug features on.</summary>
    Friend Shared Function AnalyzerKey() As RegistryKey
        ' CreateSubKey opens the key, or creates it if absent, so setting or deleting a value
        ' below it always has a key to work on.
        Return Registry.CurrentUser.CreateSubKey("Software\SAP\BEx\Analyzer")
    End Function

    ''' <summary>
    ''' Registers a browser as Windows keeps it (the open command of HTTP, in Mono's registry): a
    ''' script that writes the address it gets into its folder. Returns that folder.
    ''' </summary>
    Private Shared Function RegisterBrowser() As String
        ' Keeps the HTTP open command that is there now, or Nothing if none is set. BrowsedUrl
        ' puts it back, so the two must be called as a pair.
        pInstalledBrowser = Registry.GetValue("HKEY_CLASSES_ROOT\HTTP\shell\open\command", "", Nothing)
        ' The add-in reads the browser's path back in lower case (Windows' paths know no case).
        Dim lFolder As String = IO.Path.Combine(IO.Path.GetTempPath.ToLowerInvariant, "browser" & Guid.NewGuid.ToString("N"))
        Dim lBrowser As String = IO.Path.Combine(lFolder, "browser.exe")
        IO.Directory.CreateDirectory(lFolder)
        ' The script writes its first argument, the address, to a file named url in its own
        ' folder.
        IO.File.WriteAllText(lBrowser, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & lFolder & "/url""" & vbLf)
        ' The script must be executable before it is registered. WaitForExit makes sure chmod has
        ' finished.
        Process.Start("chmod", "+x " & lBrowser).WaitForExit()
        ' The command is quoted as Windows keeps it: the script's path, then the address as %1.
        Registry.ClassesRoot.CreateSubKey("HTTP\shell\open\command").SetValue("", """" & lBrowser & """ ""%1""")
        Return lFolder
    End Function

    ''' <summary>The browser that the install step registered, if any.</summary>
    Private Shared pInstalledBrowser As Object

    ''' <summary>The address the registered browser got; the installed browser comes back.</summary>
    Private Shared Function BrowsedUrl(ByVal iFolder As String) As String
        ' Restores the registry before waiting, so a browser that never runs still leaves the
        ' earlier command in place. If there was none, the whole HTTP key is removed.
        If pInstalledBrowser Is Nothing Then Registry.ClassesRoot.DeleteSubKeyTree("HTTP") Else Registry.ClassesRoot.CreateSubKey("HTTP\shell\open\command").SetValue("", pInstalledBrowser)
        Dim lFile As String = IO.Path.Combine(iFolder, "url")
        ' Polls up to 100 times at 100 ms, about 10 seconds. An empty file means the script has
        ' not finished writing.
        For i As Integer = 1 To 100
            If IO.File.Exists(lFile) AndAlso IO.File.ReadAllText(lFile) <> "" Then Return IO.File.ReadAllText(lFile).Trim()
            Threading.Thread.Sleep(100)
        Next
        ' A readable marker instead of an exception, so the failed Assert.Equal shows what went
        ' wrong.
        Return "(no browser started)"
    End Function

    <Fact>
    Public Sub CreateNewQuery_TheQueryDesignerIsNotInstalled_SaysSo()
        ' The logon's answer is joined to the menu's, so the failure message shows both.
        Dim lAnswer As String = pAt.Connect() & AtExcel.Perform("menu BEx Analyzer/Tools/Create New Query...", "form")
        Assert.True(lAnswer.Contains("Query Designer is not installed"), lAnswer)
        Assert.Contains("no dialog is open", AtExcel.Perform("press OK", "form"))
        Assert.True(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub EditQuery_NamesTheQueryOfTheActiveCell_TheDesignerIsNotInstalled()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_Q01")
        AtExcel.Perform("select B2")
        Dim lGrid As String = pAt.Print()
        Dim lAnswer As String = AtExcel.Perform("menu BEx Analyzer/Tools/Edit Query 'ZSALES_Q01'...", "form")
        Assert.True(lAnswer.Contains("Query Designer is not installed"), lAnswer)
        AtExcel.Perform("press OK")
        ' The refused edit leaves the grid as it was.
        Assert.Equal(lGrid, pAt.Print())
    End Sub

    <Fact>
    Public Sub ReportDesigner_IsHandedTheSavedViewOfTheActiveQuery()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_Q01")
        Dim lAnswer As String = ""
        Dim lTrace As String = AtExcel.Traced(Sub() lAnswer = AtExcel.Perform("select B2", "menu BEx Analyzer/Tools/BEx Report Designer...", "form"))
        ' Exactly one PDF_ view must have been saved, and its file name is the view's id expected
        ' in the trace.
        Dim lView As String = IO.Path.GetFileNameWithoutExtension(Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(pAt.Store, "views"), "PDF_*.xml")))
        Assert.Contains("no dialog is open", lAnswer)
        Assert.Contains("Report designer: query view " & lView, lTrace)
    End Sub

    <Fact>
    Public Sub WebAnalysis_HandsTheSavedViewToTheBrowser()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_Q01")
        Dim lBrowser As String = RegisterBrowser()
        Dim lAnswer As String = AtExcel.Perform("select B2", "menu BEx Analyzer/Tools/Web Analysis")
        Dim lUrl As String = BrowsedUrl(lBrowser)
        Dim lView As String = IO.Path.GetFileNameWithoutExtension(Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(pAt.Store, "views"), "PDF_*.xml")))
        Assert.DoesNotContain("waits", lAnswer)
        ' Beside the server address, the browser gets only the saved query view's id.
        Assert.Equal("http://localhost:50000/bi/runtime?OBJECT_TYPE=QUERYVIEW&OBJECT_ID=" & lView, lUrl)
    End Sub

    <Fact>
    Public Sub Broadcaster_ForAServerWorkbook_HandsItsIdToTheBrowser()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_Q01")
        ' The Broadcaster stays disabled until the workbook is saved on the server. After that,
        ' the address carries the saved workbook's id.
        Assert.Contains("'BEx Broadcaster...' is disabled", AtExcel.Perform("menu BEx Analyzer/Tools/BEx Broadcaster..."))
        AtExcel.Perform("menu BEx Analyzer/Save Workbook As...", "fill txtDescription Sales book", "press Save")
        Dim lBrowser As String = RegisterBrowser()
        AtExcel.Perform("menu BEx Analyzer/Tools/BEx Broadcaster...")
        Assert.Equal("http://localhost:50000/bi/runtime?CMD=BROADCASTER&OBJECT_TYPE=WORKBOOK&OBJECT_ID=" & pAt.Workbook.Properties.WorkbookId, BrowsedUrl(lBrowser))
    End Sub

    <Fact>
    Public Sub Statistics_CollectedFromTheLogon_OpenAsAQuery()
        ' The Statistic tab is read before the checkbox is set, so Finally can tell whether
        ' statistics were off.
        Dim lSettings As String = AtExcel.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "form")
        AtExcel.Perform("fill cbxKeepStatistic on", "press btnOkay")
        Try
            pAt.Connect()
            pAt.OpenQuery("ZSALES_Q01")
            AtExcel.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "press btnDisplayStatisticInfo")
            Dim lStatistics As String = AtExcel.Perform("press btnCancel", "print")
            Assert.Contains("0BWTC_STAT_Q01.xlsm Sheet1", lStatistics)
            Assert.Contains("1: Event | Number of Events", lStatistics)
        Finally
            ' Switches collection off again only if it was off before, leaving an earlier global
            ' setting as it was.
            If lSettings.Contains("'Collect Statistic Information' [off]") Then AtExcel.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Statistic", "fill cbxKeepStatistic off", "press btnOkay")
        End Try
    End Sub

    <Fact>
    Public Sub Help_BuildsTheDocumentationAddress_WhichMonoCannotOpen()
        pAt.Connect()
        Dim lAnswer As String = ""
        Dim lTrace As String = AtExcel.Traced(Sub() lAnswer = AtExcel.Perform("menu BEx Analyzer/Application Help...", "form"))
        Assert.Contains("no dialog is open", lAnswer)
        ' The address is built from topic and logon language. The trace shows it even though no
        ' browser opens.
        Assert.Contains("Url: http://localhost:50000/docu?TOPIC=eNavigation&LANGUAGE=EN", lTrace)
    End Sub

    <Fact>
    Public Sub TraceMode_ToggledByAMacro_RecordsTheAddInsSteps()
        Dim lToggle As Func(Of Object) = Function()
                                             Dim lInterface As Object = BExAnalyzer.ThisWorkbook.BEx.ExcelInterface
                                             lInterface.ProcessBExMenuCommand(lInterface.cCMDProcessToggleTraceMode)
                                             Return Nothing
                                         End Function
        Dim lSettings As Func(Of String) = Function() AtExcel.Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Trace", "form", "press btnCancel")
        ' If tracing is already on, it is switched off and on again. Otherwise it is switched on
        ' once. Either way, recording is on before the logon below.
        Dim lWasOn As Boolean = lSettings().Contains("'Record Trace' [on]")
        If lWasOn Then pAt.Macro(lToggle)
        pAt.Macro(lToggle)
        ' The trace file's name is read from the settings form's text field.
        Dim lFile As String = Text.RegularExpressions.Regex.Match(lSettings(), "tbxTraceFileName '([^']*)'").Groups(1).Value
        pAt.Connect()
        ' Tracing goes back to its earlier state. Trace.Flush pushes buffered lines to the file.
        If Not lWasOn Then pAt.Macro(lToggle)
        Trace.Flush()
        ' FileShare.ReadWrite lets the file be read while the trace listener still holds it open
        ' for writing.
        Using lReader As New IO.StreamReader(New IO.FileStream(lFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Assert.Contains("BExConnect.Logon: Logon to Server", lReader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub ObjectAndRequestBrowser_InDebugMode_ShowTheDataProvider()
        Dim lObjects, lRequest As String
        Dim lExcelNodes As Func(Of Integer) = Function() CType(System.Windows.Forms.Application.OpenForms.Cast(Of Form).Last().Controls.Find("ExcelTreeView", True).Single(), TreeView).GetNodeCount(True)
        Dim lNodes, lNodesAfterRefresh As Integer
        ' The running session is disposed first, because DEBUG_FEATURE is read only when a new
        ' session builds its menu.
        pAt.Dispose()
        AnalyzerKey().SetValue("DEBUG_FEATURE", "X")
        Try
            pAt = New AtExcel() ' the add-in reads DEBUG_FEATURE as it builds its menu
            pAt.Connect()
            pAt.OpenQuery("ZSALES_Q01")
            lObjects = AtExcel.Perform("menu BEx Analyzer/Tools/BEx Object Browser", "form")
            lNodes = lExcelNodes()
            AtExcel.Perform("press RefreshButton")
            lNodesAfterRefresh = lExcelNodes()
            AtExcel.Perform("press ExitButton")
            lRequest = AtExcel.Perform("menu BEx Analyzer/Tools/BEx Request Browser", "fill tableComboBox DIM", "form")
        Finally
            ' Finally removes the value even if a step fails, so later sessions start without
            ' debug features.
            AnalyzerKey().DeleteValue("DEBUG_FEATURE")
        End Try
        Assert.Contains("ActiveDataProvider", lObjects)
        Assert.Contains("'dramevel.bi.et.analyzer.api.BExDataProvider'", lObjects)
        ' Refresh in the object browser must give the same number of Excel nodes as before.
        Assert.Equal(lNodes, lNodesAfterRefresh)
        Assert.Contains("queryTextBox 'ZSALES_Q01 [ZSALES]'", lRequest)
        Dim lGrid As DataGridView = CType(System.Windows.Forms.Application.OpenForms.Cast(Of Form).Last().Controls.Find("dataGridView", True).Single(), DataGridView)
        ' The request browser is still the last open form, so its grid is read before exitButton
        ' closes it. Each row's cells are joined with "|".
        Dim lInfoObjects As String = String.Join(",", lGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))))
        AtExcel.Perform("press exitButton")
        Assert.Contains("ZPRODUCT", lInfoObjects)
    End Sub

    <Fact>
    Public Sub StatusBar_SaysTheAddInIsProcessing_UntilTheStepEnds()
        Assert.Contains("dialog 'Systems' waits", AtExcel.Perform("menu BEx Analyzer/Connect"))
        ' While the Systems dialog waits, the status bar says Processing. When the logon ends it
        ' is handed back to Excel (False).
        Assert.Equal("Processing...", pAt.Excel.StatusBar)
        AtExcel.Perform("press OK", "fill txtClient 001", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        Assert.Equal(False, pAt.Excel.StatusBar)
    End Sub

End Class
