''' <summary>
''' Refresh, variables and data access (and the 3.x drill state): Excel (the stand-in) starts with the macro
''' workbook, the user logs on and opens a query (ZSALES_Q10: Country on the rows, Revenue and Cost,
''' the mandatory variable ZV_YEAR with the default 2024) and works the add-in's menus; a macro (a
''' workbook's, or of a program that drives Excel) calls the add-in on Excel's thread, as VBA does.
''' </summary>
Public Class RefreshTests

    ''' <summary>Excel with the add-in (iSwitches: switches an administrator set), logged on as DEMO, the query open in a new workbook.</summary>
    Friend Shared Function WithQuery(ByVal iQuery As String, ByVal ParamArray iSwitches() As String) As AtExcel
        ' The caller owns the returned session and must dispose it, as every test here does with
        ' Using.
        Dim lUser As New AtExcel(iSwitches)
        lUser.Connect()
        lUser.OpenQuery(iQuery)
        Return lUser
    End Function

    ''' <summary>Gives the variable ZV_YEAR the value iYear, as a macro does with a row of a variable table (VNAM, VARTYP, VPARSEL, SIGN, OPT, LOW, ...).</summary>
    Private Shared Sub SetYear(ByVal iUser As AtExcel, ByVal iYear As String)
        ' Builds a 1×21 array with lower bounds 1, the shape of an Excel range's values. Every
        ' column starts as an empty string, not Nothing.
        Dim lRow As Object(,) = CType(Array.CreateInstance(GetType(Object), {1, 21}, {1, 1}), Object(,))
        For i As Integer = 1 To 21
            lRow(1, i) = ""
        Next
        ' Columns 1, 4, 5 and 6 are VNAM, SIGN, OPT and LOW. Inclusion "I" with "EQ" selects the
        ' single year iYear.
        lRow(1, 1) = "ZV_YEAR" : lRow(1, 4) = "I" : lRow(1, 5) = "EQ" : lRow(1, 6) = iYear
        ' The call runs on Excel's thread through Macro and names the active workbook, the one the
        ' query was opened into.
        iUser.Macro(Function() iUser.BEx().SetVariables(lRow, iUser.Excel.ActiveWorkbook.Name))
    End Sub

    ''' <summary>Plan data another user saved: 100 more revenue for DE, product P100, in 2024.</summary>
    Private Shared Sub AddPlanRow(ByVal iUser As AtExcel)
        ' CreateDirectory does nothing if the folder exists. WriteAllLines replaces any earlier
        ' plan file with the header and this single row.
        IO.Directory.CreateDirectory(IO.Path.Combine(iUser.Store, "plan"))
        IO.File.WriteAllLines(IO.Path.Combine(iUser.Store, "plan", "ZSALES.txt"), {String.Join(vbTab, "ZYEAR", "ZCOUNTRY", "ZPRODUCT", "ZCURRENCY", "ZREVENUE", "ZCOST", "ZQUANTITY"),
                                                                                    String.Join(vbTab, "2024", "DE", "P100", "EUR", "100", "0", "0")})
    End Sub

    <Fact>
    Public Sub Refresh_AWorkbookOpenedAgain_ReadsTheDataWithItsVariables()
        Using lUser As AtExcel = WithQuery("ZSALES_Q11") ' its variable is optional: no one enters it, its values are still handed over
            Dim lFile As String = IO.Path.Combine(lUser.Store, "sales.xlsm")
            ' The plan row is added while the workbook is closed. Reopening alone does not draw
            ' it; the Refresh menu reads the data again.
            lUser.Perform("save " & lFile, "close")
            AddPlanRow(lUser)
            lUser.Perform("open " & lFile, "menu BEx Analyzer/Refresh")
            Assert.Contains("2: P100 | 8750", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub PauseAutomaticRefresh_ThenActivate_DrawsTheQueryAgain()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU")
            ' The ANA_ENHANCE_REFRESH_MENU switch makes the Refresh menu offer these choices.
            ' After Pause, the workbook no longer synchronizes.
            lUser.Perform("choose Pause Automatic Refresh", "menu BEx Analyzer/Pause Automatic Refresh")
            Assert.False(lUser.Workbook.Synchronize)
            ' The 999 typed while paused is overwritten when refresh is activated. DE is drawn
            ' again with revenue 1670 and cost 1002.
            lUser.Perform("type B2 999", "choose Activate Automatic Refresh", "menu BEx Analyzer/Refresh")
            Assert.True(lUser.Workbook.Synchronize)
            Assert.Contains("2: DE | 1670 | 1002", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub FullRefresh_ReadsTheDataOfTheActiveQueryAgain()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU")
            AddPlanRow(lUser)
            ' The plan row written after opening is read by the full refresh: DE revenue 1670 +
            ' 100 = 1770.
            lUser.Perform("select B2", "choose Full Refresh Of Active Queries", "menu BEx Analyzer/Pause Automatic Refresh")
            Assert.Contains("2: DE | 1770 | 1002", lUser.Print())
        End Using
    End Sub

    ''' <summary>Q10's grid at A1 and Q01's at F1 (DP_2) with single data provider refresh, saved and opened again: neither has its data yet.</summary>
    Private Shared Function WithTwoQueriesOpenedAgain() As AtExcel
        Dim lUser As AtExcel = WithQuery("ZSALES_Q10", "ANA_ENHANCE_REFRESH_MENU", "ANA_SINGLEDPREFR")
        Dim lFile As String = IO.Path.Combine(lUser.Store, "two.xlsm")
        ' Calls the shared Perform, which acts on the current Excel. The Workbook Settings
        ' checkbox turns on single data provider refresh. Saving, closing and opening leave both
        ' grids without data.
        AtExcel.Perform("select F1", "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate", "press btnAssignQuery",
                        "fill txtTechName ZSALES_Q01", "press btnOk", "press btnOkay", "fill drdnDataProviderName DP_2", "press btnOkay", "button BEx Design Toolbox Workbook Settings",
                        "fill cbxSupportSingleDPRefresh on", "press btnOk", "button BEx Design Toolbox Exit Design Mode", "save " & lFile, "close", "open " & lFile)
        Return lUser
    End Function

    <Fact>
    Public Sub RefreshThisQuery_RefreshesOnlyTheDataProviderOfTheActiveCell()
        Using lUser As AtExcel = WithTwoQueriesOpenedAgain()
            ' With A2 in DP_1's grid, only DP_1 is read again. Its 999 becomes 1670, while G2 in
            ' DP_2 keeps the typed 999 and DP_2 stays offline.
            lUser.Perform("type B2 999", "type G2 999", "select A2", "choose Refresh This Query", "menu BEx Analyzer/Refresh")
            Assert.Contains("2: DE | 1670 | 1002 |  |  | P100 | 999 | 4550 | 45", lUser.Print())
            Assert.True(lUser.Workbook.DataProviders("DP_1").Online)
            Assert.False(lUser.Workbook.DataProviders("DP_2").Online)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeVariableValues_TakesTheValuesEnteredInTheVariableScreen()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            Assert.Contains("dialog 'Select Values: Calendar Year' waits", lUser.Perform("menu BEx Analyzer/Change Variable Values"))
            ' The default selection EQ 2024 is removed and 2023 entered. DE then shows the 2023
            ' figures, 1500 and 900.
            lUser.Perform("fill lstSelections EQ 2024", "press btnRemove", "fill txtLow 2023", "press btnOk")
            Assert.Contains("2: DE | 1500 | 900", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub IconOfAQueryWithoutData_RefreshesIt_AndTheWorkbookIsDrawnWithItsVariables()
        Using lUser As AtExcel = WithTwoQueriesOpenedAgain()
            ' Clicks the last shape whose top-left cell is H1, the icon beside the Q01 grid. Both
            ' grids are then drawn, and G2 shows the product text.
            lUser.Perform("click " & lUser.Sheet.Shapes.Cast(Of Object).Last(Function(s) s.TopLeftCell.Address = "$H$1").Name)
            Assert.Contains("2: DE | 1670 | 1002 |  |  | P100 | Laptop 14 | 4550 | 45", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub Precalculation_RefreshesTheWorkbookWithTheVariablesAndSavesIt()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            Dim lFile As String = IO.Path.Combine(lUser.Store, "precalc.xlsm")
            ' The workbook is saved and closed and the logon ended, so the macro below must log on
            ' itself.
            lUser.Perform("save " & lFile, "close", "menu BEx Analyzer/System Information", "press Disconnect")
            Dim lVariables As New DataTable
            For Each lColumn As String In {"VNAM", "SIGN", "OPT", "LOW", "HIGH"}
                lVariables.Columns.Add(lColumn)
            Next
            ' One selection row: ZV_YEAR, inclusion, EQ, 2023, with no upper value.
            lVariables.Rows.Add("ZV_YEAR", "I", "EQ", "2023", "")
            Dim lTrace As String = ""
            ' The precalculation service drives Excel: it logs on with a ticket, opens the workbook by its
            ' (Windows) path and has the add-in's COM object refresh and save it.
            Assert.True(CBool(lUser.Macro(Function()
                                              Dim lBEx As Object = BExAnalyzer.ThisWorkbook.BEx
                                              lBEx.LogOn("", "BWD", "localhost", 0, "EN", "001", "", "", "TICKET-BWD-001-DEMO-2F9C41A7D05E8B36", "", True)
                                              ' The workbook is opened with backslashes in its
                                              ' path, and MenuRefreshPrecalc is given the same
                                              ' path. lTrace is passed by reference and holds the
                                              ' trace the call returns.
                                              lUser.Excel.Workbooks.Open(lFile.Replace("/", "\"))
                                              Return lBEx.MenuRefreshPrecalc(lVariables, lFile.Replace("/", "\"), lTrace)
                                          End Function)))
            Assert.Contains("BExConnect.MenuRefreshPrecalc: End", lTrace)
            ' Opening the saved file again shows the 2023 figures. The refresh with the given
            ' variables was therefore stored in the file.
            lUser.Perform("close", "open " & lFile)
            Assert.Contains("2: DE | 1500 | 900", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub SetVariables_FromAMacro_GiveTheQueryItsValues()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            SetYear(lUser, "2023")
            ' A Submitted variable container and DE revenue 1500 show that the row from SetYear
            ' reached the query.
            Assert.True(lUser.Workbook.VariableContainer.Submitted)
            Assert.Equal(1500.0, CDbl(lUser.Workbook.DataProviders("DP_1").Result.Grid.GetData({"DE", "REVENUE"})))
        End Using
    End Sub

    <Fact>
    Public Sub WorksheetFunctions_ReadTheQuerysCells_AndWritePlanValues()
        Using lUser As AtExcel = WithQuery("ZSALES_PLAN")
            ' The formulas read the Revenue header, read DE/P100 (1100) and write 999 there. A
            ' data provider that does not exist, DP_9, gives #NV.
            lUser.Perform("type H1 =BExGetCellData(""REVENUE"","""",""DP_1"")", "type H2 =BExGetData(""DP_1"",""DE"",""P100"")",
                          "type H3 =BExSetData(999,""DP_1"",""DE"",""P100"")", "type H4 =BExGetData(""DP_9"",""DE"")")
            Assert.Equal({"Revenue", "1100", "999", "#NV"}, {"H1", "H2", "H3", "H4"}.Select(Function(c) CStr(lUser.Sheet.Range(c).Value)))
            ' BExSetData leaves its value as a pending change, like typing into the cell.
            Assert.True(lUser.Workbook.DataProviders("DP_1").ChangeLog.PendingChange)
        End Using
    End Sub

    <Fact>
    Public Sub WorksheetFunctions_InASecondWorkbook_ReadItsOwnQuery_AndEndThePrecalculation()
        Using lUser As AtExcel = WithQuery("ZSALES_Q01")
            lUser.Perform("type H2 =BExGetData(""DP_1"",""P100"")")
            lUser.OpenQuery("ZSALES_PLAN")
            ' H2 in the plan workbook reads that workbook's own DP_1 (1100), not the DP_1 of the
            ' Q01 workbook opened first.
            lUser.Perform("type H2 =BExGetData(""DP_1"",""DE"",""P100"")", "type H3 =BExGetCellData(""DE"",""REVENUE"",""DP_1"")")
            Assert.Equal("1100", CStr(lUser.Sheet.Range("H2").Value))
            Assert.False(BExConnect.IsPrecalculating)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertToFormula_FillsTheGridThroughTheWorksheetFunctions_AlsoAfterAVariableChange()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            Dim lSheet As String = lUser.Print()
            lUser.Perform("choose Convert to Formula", "rightclick B2")
            ' Serialize then CopyTo exposes the grid's settings. FORMULA = "X" marks the grid as
            ' converted, and the printout must not change.
            Assert.Equal("X", BExExcelItem.CopyTo(lUser.Workbook.Items("GRID_1").Serialize).Item("FORMULA"))
            Assert.Equal(lSheet, lUser.Print())
            lUser.Perform("menu BEx Analyzer/Change Variable Values", "fill lstSelections EQ 2024", "press btnRemove", "fill txtLow 2023", "press btnOk")
            Assert.Contains("2: DE | 1500 | 900", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub ExitMacro_OfTheWorkbook_RunsAfterTheRefresh()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            ' Component type 1 is a standard module. The macro gets the add-in through GetBEx and
            ' writes a line to its trace.
            lUser.Excel.ActiveWorkbook.VBProject.VBComponents.Add(1).CodeModule.AddFromString(String.Join(vbLf,
                "Sub SAPBEXonRefresh(queryID As String, resultArea As Range)", "  Dim BEx1 As Object", "  Set BEx1 = Application.Run(""BExAnalyzer.xla!GetBEx"")",
                "  Set BExConnect = BEx1.Connect()", "  Call BExConnect.WriteToTrace(""SAPBEXonRefresh ran"")", "End Sub"))
            SetExitMacro(lUser, "SAPBEXonRefresh")
            ' Traced returns the trace written during the refresh. The macro's line carries the
            ' XLA prefix.
            Assert.Contains("XLA: " & vbTab & " SAPBEXonRefresh ran", AtExcel.Traced(Sub() lUser.Perform("menu BEx Analyzer/Pause Automatic Refresh")))
        End Using
    End Sub

    <Fact>
    Public Sub ExitMacro_NotInTheWorkbook_IsReported()
        Using lUser As AtExcel = WithQuery("ZSALES_Q10")
            SetExitMacro(lUser, "NoSuchMacro")
            lUser.Perform("menu BEx Analyzer/Pause Automatic Refresh")
            ' A missing exit macro does not stop the refresh. It shows up as a message in the
            ' workbook's Messages.
            Assert.Contains(lUser.Workbook.Messages.Cast(Of BExMessage), Function(m) m.Text.Contains("Specified Macro 'NoSuchMacro' is not found in the workbook"))
        End Using
    End Sub

    <Fact>
    Public Sub DrillStateAndRange_OfA3xNavigationArea_AreReadAndSetByAMacro()
        Using lUser As New AtExcel()
            lUser.Connect()
            ' A 3.x workbook (as WorkbookTests' upgrade has it) with the navigation area of Product at G2: its upgrade names the pane after it.
            Dim lFile As String = IO.Path.Combine(lUser.Store, "old.xls")
            ' The hidden SAPBEXqueries sheet and the names describe one 3.x query at B2:E6, with
            ' the navigation area of ZPRODUCT at G2.
            IO.File.WriteAllText(lFile, "<workbook format='56' activeSheet='Sheet1'><name name='SAPBEXqueries!SAPBEXq0001' value='=Sheet1!$B$2:$E$6'/>" &
                "<name name='SAPBEXqueries!SAPBEXq0001fZPRODUCT' value='=Sheet1!$G$2'/><sheet name='SAPBEXqueries' visible='2'><cell r='4' c='3' value='ZSALES_Q01_0001'/>" &
                "<cell r='4' c='4' value='ZSALES'/><cell r='4' c='6' value='SAPBEXq0001'/><cell r='4' c='16' value='0001'/></sheet><sheet name='SAPBEXfilters' visible='2'/><sheet name='Sheet1'/></workbook>")
            ' OK and cmdOk answer the dialogs of the upgrade when the old file is opened. Refresh
            ' then draws the query.
            AtExcel.Perform("open " & lFile, "press OK", "press cmdOk", "button BEx Analysis Toolbox Refresh")
            Dim lState As Integer = -1
            Dim lWorkbook As String = lUser.Excel.ActiveWorkbook.Name
            ' The macro functions return 0 on success. lState is passed by reference, starts at −1
            ' and reads 0 before any change.
            Assert.Equal(0, lUser.Macro(Function() lUser.BEx.SAPBEXgetDrillState(lWorkbook, lState, lUser.Sheet.Range("G2"))))
            Assert.Equal(0, lState)
            ' Setting state 2 on G2 redraws the query. A second read returns 2, and the result
            ' range of ZPRODUCT grows to G2:H2.
            Assert.Equal(0, lUser.Macro(Function() lUser.BEx.SAPBEXsetDrillState(lWorkbook, 2, lUser.Sheet.Range("G2"))))
            Assert.Contains("3: 6830 | 171", lUser.Print())
            lUser.Macro(Function() lUser.BEx.SAPBEXgetDrillState(lWorkbook, lState, lUser.Sheet.Range("G2")))
            Assert.Equal(2, lState)
            Assert.Equal("$G$2:$H$2", lUser.Macro(Function() lUser.BEx.SAPBEXgetResultRangeByID(lWorkbook, "SAPBEXq0001", "ZPRODUCT").Address))
        End Using
    End Sub

    ''' <summary>The workbook's exit macro on refresh, set in the Exits tab of the workbook settings.</summary>
    Private Shared Sub SetExitMacro(ByVal iUser As AtExcel, ByVal iMacro As String)
        ' The Exits tab switches on the refresh exit and names the macro. btnOk stores it in the
        ' workbook settings.
        iUser.Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Exits", "fill rbRefreshExit on", "fill tbxRefreshMacro " & iMacro, "press btnOk")
    End Sub

End Class
