''' <summary>
''' The add-in's API for workbook macros: a macro reaches the add-in's COM object
''' through BExAnalyzer.xla!GetBEx and calls its public methods late-bound on Excel's thread, on the
''' query ZSALES_Q10 (its grid at A1:C5) with a navigation pane at E1 (Country, whose filter cell is F1).
''' </summary>
Public Class VbaApiTests

    ''' <summary>Excel with the add-in, logged on, the query ZSALES_Q10 open in a new workbook.</summary>
    Private Shared Function WithQuery() As AtExcel
        Dim lAt As New AtExcel()
        lAt.Connect()
        lAt.OpenQuery("ZSALES_Q10")
        Return lAt
    End Function

    Private Shared Function WithNavigationPane() As AtExcel
        Dim lUser As AtExcel = WithQuery()
        AtExcel.Perform("button BEx Design Toolbox Design Mode", "select E1", "button BEx Design Toolbox Insert Navigation Pane", "fill drdnDataProviderName DP_1",
                      "press btnOkay", "button BEx Design Toolbox Exit Design Mode")
        Return lUser
    End Function

    <Fact>
    Public Sub SAPBEXsetFilterValue_FiltersTheCellsCharacteristic_BracketsExcludeTheValue()
        Using lUser As AtExcel = WithNavigationPane()
            ' A return of 0 marks success; with the value DE only Germany's rows remain, so the
            ' overall result drops to 1670 | 1002.
            Assert.Equal(0, lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.Excel.ActiveWorkbook.Name, "DE", "", lUser.Sheet.Range("F1"))))
            Assert.Contains("3: Overall Result | 1670 | 1002", lUser.Print())
            ' Wrapping the value as ]DE[ excludes it instead, so Germany's rows are gone and the
            ' grid's first data row is FR.
            lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.Excel.ActiveWorkbook.Name, "]DE[", "", lUser.Sheet.Range("F1")))
            Assert.Contains("2: FR | 1290 | 774", lUser.Print())
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetFilterValue_ReadsTheFilterOfTheCell_OutsideAPaneOrWithoutACellFails()
        Using lUser As AtExcel = WithNavigationPane()
            lUser.Macro(Function() lUser.BEx.SAPBEXsetFilterValue(lUser.Excel.ActiveWorkbook.Name, "DE", "", lUser.Sheet.Range("F1")))
            ' lHierarchyNode starts as "?" so that the assertion below only passes if the
            ' late-bound call writes both variables back, the node as an empty string.
            Dim lValue As String = "", lHierarchyNode As String = "?"
            lUser.Macro(Function() lUser.BEx.SAPBEXgetFilterValue(lUser.Excel.ActiveWorkbook.Name, lValue, lHierarchyNode, lUser.Sheet.Range("F1")))
            Assert.Equal({"Germany", ""}, {lValue, lHierarchyNode})
            ' -1 signals failure: B2 lies in the grid rather than in the pane, and the next call
            ' leaves out the cell argument altogether.
            Assert.Equal(-1, lUser.Macro(Function() lUser.BEx.SAPBEXgetFilterValue(lUser.Excel.ActiveWorkbook.Name, lValue, lHierarchyNode, lUser.Sheet.Range("B2"))))
            Assert.Equal(-1, lUser.Macro(Function() lUser.BEx.SAPBEXgetFilterValue(lUser.Excel.ActiveWorkbook.Name, lValue, lHierarchyNode)))
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetResultRangeByID_IsTheGridOfTheDataProvider()
        Using lUser As AtExcel = WithQuery()
            ' DP_1 is the data provider of the opened query; an unknown provider id yields Nothing
            ' rather than an error.
            Assert.Equal("$A$1:$C$5", lUser.Macro(Function() lUser.BEx.SAPBEXgetResultRangeByID(lUser.Excel.ActiveWorkbook.Name, "DP_1").Address))
            Assert.Null(lUser.Macro(Function() lUser.BEx.SAPBEXgetResultRangeByID(lUser.Excel.ActiveWorkbook.Name, "DP_2")))
        End Using
    End Sub

    <Fact>
    Public Sub SAPBEXgetWorkbookID_IsTheIdOfTheSavedServerWorkbook()
        Using lUser As AtExcel = WithQuery()
            ' A query workbook that was never saved to the server has no id, so the result is
            ' empty until Save Workbook As assigns one.
            Assert.Equal("", lUser.Macro(Function() lUser.BEx.SAPBEXgetWorkbookID(lUser.Excel.ActiveWorkbook.Name)))
            AtExcel.Perform("menu BEx Analyzer/Save Workbook As...", "fill txtDescription Sales", "press btnOk")
            Assert.NotEqual("", lUser.Workbook.Properties.WorkbookId)
            Assert.Equal(lUser.Workbook.Properties.WorkbookId, lUser.Macro(Function() lUser.BEx.SAPBEXgetWorkbookID(lUser.Excel.ActiveWorkbook.Name)))
        End Using
    End Sub

    <Fact>
    Public Sub WriteToTrace_WritesTheMacrosLineWithTheTime()
        Using lUser As AtExcel = WithQuery()
            ' Traced captures the trace written while the action runs; the pattern checks for the
            ' XLA prefix and an hh:mm:ss time in front of the macro's text.
            Dim lTrace As String = AtExcel.Traced(Sub() lUser.Macro(Function() lUser.BEx.WriteToTrace("checked the sales", True)))
            Assert.Matches("XLA: \d\d:\d\d:\d\d checked the sales", lTrace)
        End Using
    End Sub

    <Fact>
    Public Sub HookStatusBar_RunsFromAMacro()
        Using lUser As AtExcel = WithQuery()
            ' The routine is run through Excel by its qualified macro name; a Null result means it
            ' returned nothing and raised no error.
            Assert.Null(lUser.Macro(Function() lUser.Excel.Run("BExAnalyzer.xla!HookStatusBar")))
        End Using
    End Sub

End Class
