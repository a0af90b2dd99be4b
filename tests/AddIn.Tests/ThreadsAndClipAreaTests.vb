' Excel (the stand-in) runs once per process and the logon is process-wide: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in's steps (BExThreads inside a user interaction: wait cursor, status bar) and its grid's
''' clip area, in Excel with the macro workbook that starts the add-in: the user logs on and opens the
''' backend stand-in's query ZSALES_Q01 (Product | Revenue | Quantity: P100, P200, P300, Overall
''' Result) into a new workbook, its analysis grid GRID_1 at A1.
''' </summary>
Public Class ThreadsAndClipAreaTests
    Implements IDisposable

    Private ReadOnly pAt As New AtExcel()

    Public Sub New()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_Q01")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    Private Function Cell(ByVal iAddress As String) As String
        Return CStr(pAt.Sheet.Range(iAddress).Value)
    End Function

    ''' <summary>The name of the grid's scroll icon with that command, Nothing when none is drawn.</summary>
    Private Function ScrollIcon(ByVal iCommand As String) As String
        For Each lShape As Object In pAt.Sheet.Shapes
            Dim lIcon As BExShape = BExShape.Item(CStr(lShape.Name), pAt.Workbook)
            If lIcon IsNot Nothing AndAlso lIcon.Command = iCommand Then Return CStr(lShape.Name)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub DrillDownStep_DrawsTheNewResult_ThenGivesBackCursorAndStatusBar()
        pAt.Perform("choose Add Drilldown According To/Country", "rightclick B2")
        Assert.Equal("Country", Cell("C1"))
        Assert.Equal("Canada", Cell("C2"))
        Assert.Equal("Revenue", Cell("D1"))
        Assert.Equal(-4143, pAt.Excel.Cursor) ' Excel's default pointer
        Assert.Equal(False, pAt.Excel.StatusBar)
    End Sub

    <Fact>
    Public Sub ScrollKeepLead_ShowsTheRowsThatFit_AndScrollsBelowTheHeader()
        pAt.Perform("button BEx Design Toolbox Design Mode", "choose Properties...", "rightclick A2", "fill tabCtrlProperties Clipping", "fill rbScrollKeepLeadY on",
                    "fill tabCtrlProperties General", "fill tbxRange $A$1:$D$3", "press btnOkay", "button BEx Design Toolbox Exit Design Mode")
        ' Row 1 keeps the header, row 2 shows one result row, row 3 holds the scroll icons.
        Assert.Equal("Product", Cell("A1"))
        Assert.Equal("P100", Cell("A2"))
        Assert.True(String.IsNullOrEmpty(Cell("A3")))
        Assert.Null(ScrollIcon("ScrollUp"))

        Assert.DoesNotContain("error", pAt.Perform("click " & ScrollIcon("ScrollDown")))

        Assert.Equal("Product", Cell("A1"))
        Assert.Equal("P200", Cell("A2"))
        Assert.NotNull(ScrollIcon("ScrollUp"))
    End Sub

    <Fact>
    Public Sub NewNavigationPane_ScrollingInItsRange_KeepsTheRangeTheUserGave()
        pAt.Perform("button BEx Design Toolbox Design Mode", "select H2", "button BEx Design Toolbox Insert Navigation Pane", "fill drdnDataProviderName DP_1",
                    "fill tabCtrlProperties Clipping", "fill rbScrollY on", "fill tabCtrlProperties General", "fill tbxRange $H$2:$I$4", "press OK",
                    "button BEx Design Toolbox Exit Design Mode")
        ' Rows 2 and 3 show the first two of the four characteristics, row 4 holds the scroll icons.
        Assert.Equal("Key Figures", Cell("H3"))
        pAt.Perform("click " & ScrollIcon("ScrollDown"))
        Assert.Equal("Key Figures", Cell("H2"))
        Assert.Equal("Calendar Year", Cell("H3"))
    End Sub

End Class
