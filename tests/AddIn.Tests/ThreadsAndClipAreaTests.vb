Imports System.Windows.Forms
Imports dramevel.bi.et.Communication

' Excel (the stand-in) runs once per process and the logon is process-wide: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in's steps (BExThreads) and its grid's clip area, in Excel with the macro workbook that
''' starts the add-in, on the backend stand-in's query ZSALES_Q01 (Product | Revenue | Quantity:
''' P100, P200, P300, Overall Result; see tests/Api.Tests). The add-in's code runs on Excel's thread.
''' </summary>
Public Class ThreadsAndClipAreaTests
    Implements IDisposable

    Private ReadOnly pExcel As Excel.Application
    Private ReadOnly pWindow As Control

    Public Sub New()
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        pExcel = Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", ""))
        pWindow = Control.FromHandle(New IntPtr(pExcel.Hwnd))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Excel.Program.Perform("quit").Contains("'Save Workbook Before Close' waits") Then Excel.Program.Perform("press No")
        CommunicationFactory.LogOff()
    End Sub

    Private Sub OnExcel(ByVal iAction As Action)
        pWindow.Invoke(iAction)
    End Sub

    ''' <summary>DP_1 on ZSALES_Q01 and a grid on it at iRange of the active sheet, placed by SET_ITEM as the design toolbox does.</summary>
    Private Function OpenGrid(ByVal iRange As String, ByVal iClipModeY As String) As BExExcelApplication
        Dim lApplication As BExExcelApplication = Nothing
        OnExcel(Sub()
                    lApplication = BExExcelApplication.BExApplication(pExcel.ActiveWorkbook.Name, True)
                    lApplication.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Analysis
                    Dim lDataProvider As New BExParameter
                    lDataProvider.Add("CMD", "SET_DATA_PROVIDER")
                    lDataProvider.Add("DATA_PROVIDER", "DP_1")
                    lDataProvider.Add("QUERY", "ZSALES_Q01")
                    lApplication.Process(lDataProvider)
                    Dim lGrid As New BExParameter
                    Dim lAttributes As String() = {"CMD", "SET_ITEM", "RENDER_ASSEMBLY", "BExAddin", "RENDER_CLASS", GetType(BExItemGrid).FullName,
                        "ITEM_NAME", "GRID_1", "DATA_PROVIDER", "DP_1", "WORKBOOK", pExcel.ActiveWorkbook.Name, "SHEET", pExcel.ActiveSheet.Name,
                        "RANGE", iRange, "FORMAT", "X", "NAVIGATION", "X", "CLIPMODEX", "FULLSIZE", "CLIPMODEY", iClipModeY}
                    For i As Integer = 0 To lAttributes.Length - 1 Step 2
                        lGrid.Add(lAttributes(i), 0, lAttributes(i + 1))
                    Next
                    BExThreads.Process(lGrid, True, True, "", True)
                End Sub)
        Return lApplication
    End Function

    Private Function Cell(ByVal iAddress As String) As String
        Return CStr(pExcel.ActiveSheet.Range(iAddress).Value)
    End Function

    ''' <summary>The name of the grid's scroll icon with that command, Nothing when none is drawn.</summary>
    Private Function ScrollIcon(ByVal iApplication As BExExcelApplication, ByVal iCommand As String) As String
        For Each lShape As Object In pExcel.ActiveSheet.Shapes
            Dim lIcon As BExShape = BExShape.Item(CStr(lShape.Name), iApplication)
            If lIcon IsNot Nothing AndAlso lIcon.Command = iCommand Then Return CStr(lShape.Name)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ExpandExecuter_ThroughProcess_DrillsDownAndDrawsTheNewResult()
        Dim lApplication As BExExcelApplication = OpenGrid("A1", "FULLSIZE")
        Assert.Equal("Product", Cell("A1"))
        Assert.Equal("Revenue", Cell("C1"))
        Dim lCountry As BExDimension = lApplication.DataProviders("DP_1").Request.Dimensions("ZCOUNTRY")

        OnExcel(Sub()
                    Dim lExecuter As New BExThreads.ProcessExpandExecuter(lCountry, BExDimension.BExAxis.ROW)
                    BExThreads.Process(AddressOf lExecuter.Execute, lApplication)
                End Sub)

        Assert.Equal(BExDimension.BExAxis.ROW, lCountry.Axis)
        Assert.Equal("Country", Cell("C1"))
        Assert.Equal("Canada", Cell("C2"))
        Assert.Equal("Revenue", Cell("D1"))
    End Sub

    <Fact>
    Public Sub ScrollKeepLead_ShowsTheRowsThatFit_AndScrollsBelowTheHeader()
        Dim lApplication As BExExcelApplication = OpenGrid("A1:D3", "SCROLLKEEPLEAD")
        ' Row 1 keeps the header, row 2 shows one result row, row 3 holds the scroll icons.
        Assert.Equal("Product", Cell("A1"))
        Assert.Equal("P100", Cell("A2"))
        Assert.Equal("", Cell("A3"))
        Assert.Null(ScrollIcon(lApplication, "ScrollUp"))

        Assert.DoesNotContain("error", Excel.Program.Perform("click " & ScrollIcon(lApplication, "ScrollDown")))

        Assert.Equal("Product", Cell("A1"))
        Assert.Equal("P200", Cell("A2"))
        Assert.NotNull(ScrollIcon(lApplication, "ScrollUp"))
    End Sub

End Class
