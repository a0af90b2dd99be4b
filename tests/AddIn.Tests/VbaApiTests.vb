''' <summary>
''' The add-in's API for workbook macros (jobs D1-D8): a macro reaches the add-in's COM object
''' through BExAnalyzer.xla!GetBEx and calls its public methods late-bound on Excel's thread, on the
''' query ZSALES_Q10 (its grid at A1:C5) with a navigation pane at E1 (Country, whose filter cell is F1).
''' </summary>
Public Class VbaApiTests

    Private Shared Function WithNavigationPane() As RefreshTests.QueryAtExcel
        Dim lUser As New RefreshTests.QueryAtExcel("ZSALES_Q10")
        lUser.Perform("button BEx Design Toolbox Design Mode", "select E1", "button BEx Design Toolbox Insert Navigation Pane", "fill drdnDataProviderName DP_1",
                      "press btnOkay", "button BEx Design Toolbox Exit Design Mode")
        Return lUser
    End Function

    <Fact>
    Public Sub SAPBEXsetFilterValue_FiltersTheCellsCharacteristic_BracketsExcludeTheValue()
        Using lUser As RefreshTests.QueryAtExcel = WithNavigationPane()
            Assert.Equal(0, lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.WorkbookName, "DE", "", lUser.Range("F1"))))
            Assert.Contains("3: Overall Result | 1670 | 1002", lUser.Print())
            lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.WorkbookName, "]DE[", "", lUser.Range("F1")))
            Assert.Contains("2: FR | 1290 | 774", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetFilterValue_ReadsTheFilterOfTheCell_OutsideAPaneFails()
        Using lUser As RefreshTests.QueryAtExcel = WithNavigationPane()
            lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.WorkbookName, "DE", "", lUser.Range("F1")))
            Dim lValue As String = "", lHierarchyNode As String = "?"
            lUser.Macro(Function() lUser.BEx.SAPBEXgetFilterValue(lUser.WorkbookName, lValue, lHierarchyNode, lUser.Range("F1")))
            Assert.Equal({"Germany", ""}, {lValue, lHierarchyNode})
            Assert.Equal(-1, lUser.Macro(Function() lUser.BEx.SAPBEXgetFilterValue(lUser.WorkbookName, lValue, lHierarchyNode, lUser.Range("B2"))))
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetResultRangeByID_IsTheGridOfTheDataProvider()
        Using lUser As New RefreshTests.QueryAtExcel("ZSALES_Q10")
            Assert.Equal("$A$1:$C$5", lUser.Macro(Function() lUser.BEx.SAPBEXgetResultRangeByID(lUser.WorkbookName, "DP_1").Address))
            Assert.Null(lUser.Macro(Function() lUser.BEx.SAPBEXgetResultRangeByID(lUser.WorkbookName, "DP_2")))
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetWorkbookID_IsTheIdOfTheSavedServerWorkbook()
        Using lUser As New RefreshTests.QueryAtExcel("ZSALES_Q10")
            Assert.Equal("", lUser.Macro(Function() lUser.BEx.SAPBEXgetWorkbookID(lUser.WorkbookName)))
            lUser.Perform("menu BEx Analyzer/Save Workbook As...", "fill txtDescription Sales", "press btnOk")
            Assert.NotEqual("", lUser.Workbook.Properties.WorkbookId)
            Assert.Equal(lUser.Workbook.Properties.WorkbookId, lUser.Macro(Function() lUser.BEx.SAPBEXgetWorkbookID(lUser.WorkbookName)))
        End Using
    End Sub

    <Fact>
    Public Sub WriteToTrace_WritesTheMacrosLineWithTheTime()
        Using lUser As New RefreshTests.QueryAtExcel("ZSALES_Q10")
            Dim lTrace As String = RefreshTests.QueryAtExcel.Traced(Sub() lUser.Macro(Function() lUser.BEx.WriteToTrace("checked the sales", True)))
            Assert.Matches("XLA: \d\d:\d\d:\d\d checked the sales", lTrace)
        End Using
    End Sub

    <Fact>
    Public Sub HookStatusBar_RunsFromAMacro()
        Using lUser As New RefreshTests.QueryAtExcel("ZSALES_Q10")
            Assert.Null(lUser.Macro(Function() lUser.Excel.Run("BExAnalyzer.xla!HookStatusBar")))
        End Using
    End Sub

End Class
