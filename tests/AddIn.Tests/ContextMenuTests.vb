''' <summary>
''' Item context menus (shown through user32's TrackPopupMenu, the user32 stand-in) and drag and
''' drop (the window procedure that the add-in puts on the workbook's window), on a grid of the
''' query ZSALES_Q01 (Product on the rows, the key figures on the columns, Country free), opened
''' through the Excel stand-in as the user does it.
''' </summary>
Public Class ContextMenuTests
    Implements IClassFixture(Of ContextMenuTests.LoggedOnExcel)

    ''' <summary>Excel with the add-in, logged on to the backend stand-in as DEMO.</summary>
    Public Class LoggedOnExcel
        Implements IDisposable

        Public ReadOnly Application As Excel.Application

        Public Sub New()
            Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
            Application = Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
            Perform("menu BEx Analyzer/Connect", "press OK", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Excel.Program.Perform("quit")
        End Sub
    End Class

    Private ReadOnly pExcel As Excel.Application

    Public Sub New(ByVal iExcel As LoggedOnExcel)
        pExcel = iExcel.Application
        Perform("menu BEx Analyzer/Open Query...", "fill txtTechName ZSALES_Q01", "press btnOk")
    End Sub

    Private Shared Function Perform(ParamArray iActions() As String) As String
        Return String.Concat(iActions.Select(Function(a) Excel.Program.Perform(a)))
    End Function

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(pExcel.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    Private Function Cell(ByVal iText As String) As Excel.Range
        Dim lCell As Excel.Range = Sheet.Cells.Find(iText, LookIn:=-4163, LookAt:=1)
        Assert.True(lCell IsNot Nothing, "no cell '" & iText & "' on " & Perform("print"))
        Return lCell
    End Function

    <Fact>
    Public Sub ContextMenu_TheChosenEntryRunsItsCommand_NoneRunsNothing()
        Dim lGrid As String = Sheet.UsedRange.Address
        Perform("rightclick " & Cell("P100").Address)
        Assert.Equal(lGrid, Sheet.UsedRange.Address)

        Excel.Program.Choice = "Add Drilldown According To/Country"
        Dim lAnswer As String = Perform("rightclick " & Cell("P100").Address)
        Assert.Null(Excel.Program.Choice)
        Assert.True(lGrid <> Sheet.UsedRange.Address, "no drill-down by Country: " & lAnswer)

        Excel.Program.Choice = "Back One Navigation Step"
        Perform("rightclick " & Cell("P100").Address)
        Assert.Equal(lGrid, Sheet.UsedRange.Address)
    End Sub

    <Fact>
    Public Sub DragAndDrop_TheCharacteristicHeaderOntoTheColumns_MovesItThere()
        Assert.Equal(Cell("P100").Column, Cell("P200").Column)
        Dim lHeader As Excel.Range = Cell("P100")
        Do Until lHeader.Text = "Product" OrElse lHeader.Row = 1
            lHeader = Sheet.Cells(lHeader.Row - 1, lHeader.Column)
        Loop
        Dim lAnswer As String = Perform("drag " & lHeader.Address & " " & Cell("Revenue").Address)
        Assert.True(Cell("P100").Row = Cell("P200").Row, "Product is not on the columns: " & lAnswer)
    End Sub
End Class
