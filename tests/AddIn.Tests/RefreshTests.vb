Imports System.Threading.Tasks
Imports System.Windows.Forms

''' <summary>
''' Refresh, variables and data access (jobs C1-C10): Excel (the stand-in) starts with the macro
''' workbook, the user logs on and opens a query (ZSALES_Q10: Country on the rows, Revenue and Cost,
''' the mandatory variable ZV_YEAR with the default 2024) and works the add-in's menus; a macro (a
''' workbook's, or of a program that drives Excel) calls the add-in on Excel's thread, as VBA does.
''' </summary>
Public Class RefreshTests

    ''' <summary>
    ''' Excel with the add-in, logged on as DEMO to the backend (iSwitches: switches of its property
    ''' bag that an administrator set), the query open in a new workbook.
    ''' </summary>
    Public Class QueryAtExcel
        Implements IDisposable

        Public ReadOnly Excel As Excel.Application
        Public ReadOnly Store As String = IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N"))

        Public Sub New(ByVal iQuery As String, ByVal ParamArray iSwitches() As String)
            Environment.SetEnvironmentVariable("BWSERVER_STORE", Store)
            IO.Directory.CreateDirectory(Store)
            IO.File.WriteAllLines(IO.Path.Combine(Store, "systeminfo.txt"), iSwitches.Select(Function(s) String.Join(vbTab, "00", "PROPERTY", s, "X")))
            Excel = Global.Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
            Perform("menu BEx Analyzer/Connect", "press OK", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk",
                    "menu BEx Analyzer/Open Query...", "fill txtTechName " & iQuery, "press Open")
        End Sub

        ''' <summary>Quits Excel, letting unsaved workbooks and plan values go.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dim lAnswer As String = Perform("quit")
            For i As Integer = 1 To 5
                If Not lAnswer.Contains(" waits") Then Exit For
                lAnswer = Perform(If(lAnswer.Contains("'Save Workbook Before Close'"), "press No", "press btnOkay"))
            Next
        End Sub

        ''' <summary>Performs the user's actions; a step that gets no answer within a minute fails the test.</summary>
        Public Function Perform(ByVal ParamArray iActions() As String) As String
            Dim lRun As Task(Of String) = Task.Run(Function() String.Concat(iActions.Select(Function(a) Global.Excel.Program.Perform(a))))
            Assert.True(lRun.Wait(60000), "no answer within a minute to: " & String.Join(" / ", iActions))
            Return lRun.Result
        End Function

        ''' <summary>The cells of the active sheet, row by row.</summary>
        Public Function Print() As String
            Return String.Join(vbLf, Perform("print").Split(ChrW(10)).Where(Function(l) Not l.StartsWith("shape ")))
        End Function

        ''' <summary>Runs a macro on Excel's thread and returns its result; it is to end within a minute.</summary>
        Public Function Macro(ByVal iMacro As Func(Of Object)) As Object
            Dim lDone As New TaskCompletionSource(Of Object)
            Control.FromHandle(New IntPtr(Excel.Hwnd)).BeginInvoke(New Action(Sub()
                                                                                  Try
                                                                                      lDone.SetResult(iMacro())
                                                                                  Catch ex As Exception
                                                                                      lDone.SetException(ex)
                                                                                  End Try
                                                                              End Sub))
            Assert.True(lDone.Task.Wait(60000), "the macro has not returned within a minute")
            Return lDone.Task.Result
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

        Public ReadOnly Property WorkbookName As String
            Get
                Return Excel.ActiveWorkbook.Name
            End Get
        End Property

        Public ReadOnly Property Workbook As BExExcelApplication
            Get
                Return BExExcelApplication.BExApplication(WorkbookName, False)
            End Get
        End Property

        Public Function Range(ByVal iAddress As String) As Object
            Return CType(Excel.ActiveSheet, Excel.Worksheet).Range(iAddress)
        End Function

        ''' <summary>Gives the variable ZV_YEAR the value iYear, as a macro does with a row of a variable table (VNAM, VARTYP, VPARSEL, SIGN, OPT, LOW, ...).</summary>
        Public Sub SetYear(ByVal iYear As String)
            Dim lRow As Object(,) = CType(Array.CreateInstance(GetType(Object), {1, 21}, {1, 1}), Object(,))
            For i As Integer = 1 To 21
                lRow(1, i) = ""
            Next
            lRow(1, 1) = "ZV_YEAR" : lRow(1, 4) = "I" : lRow(1, 5) = "EQ" : lRow(1, 6) = iYear
            Macro(Function() BEx().SetVariables(lRow, WorkbookName))
        End Sub

        ''' <summary>Plan data another user saved: 100 more revenue for DE, product P100, in 2024.</summary>
        Public Sub AddPlanRow()
            IO.Directory.CreateDirectory(IO.Path.Combine(Store, "plan"))
            IO.File.WriteAllLines(IO.Path.Combine(Store, "plan", "ZSALES.txt"), {String.Join(vbTab, "ZYEAR", "ZCOUNTRY", "ZPRODUCT", "ZCURRENCY", "ZREVENUE", "ZCOST", "ZQUANTITY"),
                                                                                String.Join(vbTab, "2024", "DE", "P100", "EUR", "100", "0", "0")})
        End Sub
    End Class

    <Fact>
    Public Sub Refresh_AWorkbookOpenedAgain_ReadsTheDataWithItsVariables()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            Dim lFile As String = IO.Path.Combine(lUser.Store, "sales.xlsm")
            lUser.Perform("save " & lFile, "close")
            lUser.AddPlanRow()
            lUser.Perform("open " & lFile, "menu BEx Analyzer/Refresh")
            Assert.Contains("2: DE | 1770 | 1002", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub PauseAutomaticRefresh_ThenActivate_DrawsTheQueryAgain()
        Using lUser As New QueryAtExcel("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU")
            lUser.Perform("choose Pause Automatic Refresh", "menu BEx Analyzer/Pause Automatic Refresh")
            Assert.False(lUser.Workbook.Synchronize)
            lUser.Perform("type B2 999", "choose Activate Automatic Refresh", "menu BEx Analyzer/Refresh")
            Assert.True(lUser.Workbook.Synchronize)
            Assert.Contains("2: DE | 1670 | 1002", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub FullRefresh_ReadsTheDataOfTheActiveQueryAgain()
        Using lUser As New QueryAtExcel("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU")
            lUser.AddPlanRow()
            lUser.Perform("select B2", "choose Full Refresh Of Active Queries", "menu BEx Analyzer/Pause Automatic Refresh")
            Assert.Contains("2: DE | 1770 | 1002", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub RefreshThisQuery_RefreshesOnlyTheDataProviderOfTheActiveCell()
        Using lUser As New QueryAtExcel("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU", "ANA_SINGLEDPREFR")
            Dim lFile As String = IO.Path.Combine(lUser.Store, "two.xlsm")
            lUser.Perform("select F1", "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate", "press btnAssignQuery",
                          "fill txtTechName ZSALES_Q01", "press btnOk", "press btnOkay", "press btnOkay", "button BEx Design Toolbox Workbook Settings",
                          "fill cbxSupportSingleDPRefresh on", "press btnOk", "button BEx Design Toolbox Exit Design Mode", "save " & lFile, "close")
            lUser.Perform("open " & lFile, "type B2 999", "type G2 999", "select A2", "choose Refresh This Query", "menu BEx Analyzer/Refresh")
            Assert.Contains("2: DE | 1670 | 1002 |  |  | P100 | 999 | 4550 | 45", lUser.Print())
            Assert.True(lUser.Workbook.DataProviders("DP_1").Online)
            Assert.False(lUser.Workbook.DataProviders("DP_2").Online)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeVariableValues_SubmitsTheEnteredValuesAndDrawsTheirData()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            lUser.SetYear("2023")
            Assert.Contains("2: DE | 1670 | 1002", lUser.Print())
            lUser.Perform("menu BEx Analyzer/Change Variable Values")
            Assert.Contains("2: DE | 1500 | 900", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub Precalculation_RefreshesTheWorkbookWithTheVariablesAndSavesIt()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            Dim lFile As String = IO.Path.Combine(lUser.Store, "precalc.xlsm")
            lUser.Perform("save " & lFile, "close", "menu BEx Analyzer/System Information", "press Disconnect")
            Dim lVariables As New DataTable
            For Each lColumn As String In {"VNAM", "SIGN", "OPT", "LOW", "HIGH"}
                lVariables.Columns.Add(lColumn)
            Next
            lVariables.Rows.Add("ZV_YEAR", "I", "EQ", "2023", "")
            Dim lTrace As String = ""
            ' The precalculation service drives Excel: it logs on with a ticket, opens the workbook by its
            ' (Windows) path and has the add-in's COM object refresh and save it.
            Assert.True(CBool(lUser.Macro(Function()
                                              Dim lBEx As Object = BExAnalyzer.ThisWorkbook.BEx
                                              lBEx.LogOn("", "BWD", "localhost", 0, "EN", "001", "", "", "TICKET-BWD-001-DEMO-2F9C41A7D05E8B36", "", True)
                                              lUser.Excel.Workbooks.Open(lFile.Replace("/", "\"))
                                              Return lBEx.MenuRefreshPrecalc(lVariables, lFile.Replace("/", "\"), lTrace)
                                          End Function)))
            Assert.Contains("BExConnect.MenuRefreshPrecalc: End", lTrace)
            lUser.Perform("close", "open " & lFile)
            Assert.Contains("2: DE | 1500 | 900", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub SetVariables_FromAMacro_GiveTheQueryItsValues()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            lUser.SetYear("2023")
            Assert.True(lUser.Workbook.VariableContainer.Submitted)
            Assert.Equal(1500.0, CDbl(lUser.Workbook.DataProviders("DP_1").Result.Grid.GetData({"DE", "REVENUE"})))
        End Using
    End Sub

    <Fact>
    Public Sub WorksheetFunctions_ReadTheQuerysCells_AndWritePlanValues()
        Using lUser As New QueryAtExcel("ZSALES_PLAN")
            lUser.Perform("type H1 =BExGetCellData(""REVENUE"","""",""DP_1"")", "type H2 =BExGetData(""DP_1"",""DE"",""P100"")",
                          "type H3 =BExSetData(999,""DP_1"",""DE"",""P100"")", "type H4 =BExGetData(""DP_9"",""DE"")")
            Assert.Equal({"Revenue", "1100", "999", "#NV"}, {"H1", "H2", "H3", "H4"}.Select(Function(c) CStr(lUser.Range(c).Value)))
            Assert.True(lUser.Workbook.DataProviders("DP_1").ChangeLog.PendingChange)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertToFormula_FillsTheGridThroughTheWorksheetFunctions()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            Dim lSheet As String = lUser.Print()
            lUser.Perform("choose Convert to Formula", "rightclick B2")
            Assert.Equal("X", BExExcelItem.CopyTo(lUser.Workbook.Items("GRID_1").Serialize).Item("FORMULA"))
            Assert.Equal(lSheet, lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub ExitMacro_OfTheWorkbook_RunsAfterTheRefresh()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            lUser.Excel.ActiveWorkbook.VBProject.VBComponents.Add(1).CodeModule.AddFromString(String.Join(vbLf,
                "Sub SAPBEXonRefresh(queryID As String, resultArea As Range)", "  Dim BEx1 As Object", "  Set BEx1 = Application.Run(""BExAnalyzer.xla!GetBEx"")",
                "  Set BExConnect = BEx1.Connect()", "  Call BExConnect.WriteToTrace(""SAPBEXonRefresh ran"")", "End Sub"))
            SetExitMacro(lUser, "SAPBEXonRefresh")
            Assert.Contains("XLA: " & vbTab & " SAPBEXonRefresh ran", QueryAtExcel.Traced(Sub() lUser.Perform("menu BEx Analyzer/Pause Automatic Refresh")))
        End Using
    End Sub

    <Fact>
    Public Sub ExitMacro_NotInTheWorkbook_IsReported()
        Using lUser As New QueryAtExcel("ZSALES_Q10")
            SetExitMacro(lUser, "NoSuchMacro")
            lUser.Perform("menu BEx Analyzer/Pause Automatic Refresh")
            Assert.Contains(lUser.Workbook.Messages.Cast(Of BExMessage), Function(m) m.Text.Contains("Specified Macro 'NoSuchMacro' is not found in the workbook"))
        End Using
    End Sub

    ''' <summary>The workbook's exit macro on refresh, set in the Exits tab of the workbook settings.</summary>
    Private Shared Sub SetExitMacro(ByVal iUser As QueryAtExcel, ByVal iMacro As String)
        iUser.Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Exits", "fill rbRefreshExit on", "fill tbxRefreshMacro " & iMacro, "press btnOk")
    End Sub

End Class
