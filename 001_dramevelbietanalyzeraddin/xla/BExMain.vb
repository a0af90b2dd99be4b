''' <summary>
''' The macros the add-in runs by name (Application.Run "BExAnalyzer.xla!...", OnTime, the
''' OnAction of its shapes) and the worksheet functions its formulas call.
''' </summary>
Public Module BExMain

#Region "Calls back into the add-in"
    ''' <summary>OnAction of the add-in's icons and Forms controls: the clicked shape's name goes to the add-in.</summary>
    Public Sub DesignIconClicked()
        BEx.ExcelInterface.IconClicked(Application.Caller)
    End Sub

    ''' <summary>The add-in's application of a workbook (the active one when none is given): the workbook's own macros call it.</summary>
    Public Function GetBEx(Optional ByVal iWorkbook As Object = Nothing) As Object
        Return dramevel.bi.et.analyzer.addin.BExExcelApplication.BExApplication(If(iWorkbook, Application.ActiveWorkbook).Name, False)
    End Function

    Public Sub HookStatusBar()
        BEx.ExcelInterface.HookStatusBar()
    End Sub

    Public Sub ReSaveWorkbook()
        BEx.ExcelInterface.ReSaveWorkbook()
    End Sub

    Public Sub AdaptCaption()
        BEx.ExcelInterface.AdaptCaption()
    End Sub

    Public Function BExGetCellData(ByVal iMemberX As String, ByVal iMemberY As String, ByVal iDataprovider As String) As Object
        Return BEx.ExcelInterface.BExGetCellData(iMemberX, iMemberY, iDataprovider)
    End Function

    Public Function BExGetData(ByVal iDataprovider As String, ByVal ParamArray iArray() As Object) As Object
        Return BEx.ExcelInterface.BExGetData(iDataprovider, iArray)
    End Function

    Public Function BExSetData(ByVal iValue As Double, ByVal iDataprovider As String, ByVal ParamArray iArray() As Object) As Object
        Return BEx.ExcelInterface.BExSetData(iValue, iDataprovider, iArray)
    End Function
#End Region

#Region "Formatting"
    ''' <summary>A style of the workbook, added under that name when the workbook has none yet.</summary>
    Private Function StyleOf(ByVal iWorkbook As Object, ByVal iName As String) As Object
        For Each lStyle As Object In iWorkbook.Styles
            If lStyle.Name = iName Then Return lStyle
        Next
        Return iWorkbook.Styles.Add(iName)
    End Function

    Public Sub AssignStyle(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String, ByVal iStyleName As String)
        Dim lWorkbook As Object = Application.Workbooks(iWorkbookName)
        lWorkbook.Worksheets(iWorksheetName).Range(iRangeAddress).Style = StyleOf(lWorkbook, iStyleName).Name
    End Sub

    ''' <summary>Each format gives a block of cells (X1..X2 columns, Y1..Y2 rows, counted from the anchor cell) its style and number format.</summary>
    Public Sub FormatRanges(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String, ByVal itFormats As Object)
        Dim lWorkbook As Object = Application.Workbooks(iWorkbookName)
        Dim lAnchor As Object = lWorkbook.Worksheets(iWorksheetName).Range(iRangeAddress)
        For Each lFormat As Object In itFormats
            Dim lRange As Object = lAnchor.Worksheet.Range(lAnchor.Cells(lFormat.Y1, lFormat.X1), lAnchor.Cells(lFormat.Y2, lFormat.X2))
            lRange.Style = StyleOf(lWorkbook, lFormat.Style).Name
            If lFormat.VBFormat IsNot Nothing AndAlso CStr(lFormat.VBFormat) <> "" Then lRange.NumberFormat = lFormat.VBFormat
        Next
    End Sub

    ''' <summary>The ranges given by address take the style and number format at the same position.</summary>
    Public Sub FormatRanges1(ByVal iWorksheet As Object, ByVal itAddress() As String, ByVal itFormats() As String, ByVal itVBFormats() As String)
        For i As Integer = 0 To itAddress.Length - 1
            Dim lRange As Object = iWorksheet.Range(itAddress(i))
            If itFormats(i) <> "" Then lRange.Style = StyleOf(iWorksheet.Parent, itFormats(i)).Name
            If itVBFormats(i) <> "" Then lRange.NumberFormat = itVBFormats(i)
        Next
    End Sub

    ''' <summary>Draws a continuous line round every cell of the ranges.</summary>
    Public Sub RenderBorders(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iAddress() As String)
        For Each lAddress In iAddress
            Application.Workbooks(iWorkbookName).Worksheets(iWorksheetName).Range(lAddress).Borders.LineStyle = 1
        Next
    End Sub

    ''' <summary>Fits the column widths of the ranges, whose addresses are joined by the list separator.</summary>
    Public Sub AutoFitRanges(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String, ByVal iSeparator As String)
        For Each lAddress In iRangeAddress.Split({iSeparator}, StringSplitOptions.RemoveEmptyEntries)
            Application.Workbooks(iWorkbookName).Worksheets(iSheetName).Range(lAddress).Columns.AutoFit()
        Next
    End Sub

    Public Sub SetColor(ByVal iWorkbookName As String, ByVal iColorIndex As Integer, ByVal iColor As Integer)
        Application.Workbooks(iWorkbookName).Colors(iColorIndex) = iColor
    End Sub

    Public Sub SetRange(ByVal iRange As Object, ByVal iValue As Object)
        iRange.Value = iValue
    End Sub

    Public Function RangeEmpty(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String) As String
        For Each lCell As Object In Application.Workbooks(iWorkbookName).Worksheets(iWorksheetName).Range(iRangeAddress)
            If lCell.Value IsNot Nothing AndAlso CStr(lCell.Value) <> "" Then Return CStr(False)
        Next
        Return CStr(True)
    End Function

    ''' <summary>The first cell of the range whose text holds a line feed.</summary>
    Public Sub FindLF(ByVal iRange As Object, ByRef eRange As Object)
        eRange = iRange.Find(What:=vbLf, LookIn:=-4163, LookAt:=2, MatchCase:=False)
    End Sub

    Public Sub FindNextLF(ByVal iRange As Object, ByRef eRange As Object)
        eRange = iRange.FindNext(eRange)
    End Sub
#End Region

#Region "Workbooks, shapes, command bars"
    Public Sub CloseWorkbook(ByVal iWorkbookName As String)
        Application.Workbooks(iWorkbookName).Close()
    End Sub

    Public Sub SelectPicture(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iShapeName As String)
        Application.Workbooks(iWorkbookName).Worksheets(iSheetName).Shapes(iShapeName).Select()
    End Sub

    Public Sub SetCommandBarButtonPicture(ByVal iButton As Object, ByVal iPicture As Object)
        iButton.Picture = iPicture
    End Sub

    Public Sub SetCommandBarButtonMask(ByVal iButton As Object, ByVal iMask As Object)
        iButton.Mask = iMask
    End Sub

    ''' <summary>The help texts for the selected cells, shown in the status bar.</summary>
    Public Sub SetBalloonText(ByVal iLabel1 As String, ByVal iLabel2 As String, ByVal iLabel3 As String, ByVal iHeading As String)
        Application.StatusBar = iHeading & ": " & String.Join(" ", {iLabel1, iLabel2, iLabel3}.Where(Function(t) t <> ""))
    End Sub

    ''' <summary>Installs or uninstalls this workbook as an add-in.</summary>
    Public Sub MakeAddin(ByVal iInstall As Boolean)
        Application.AddIns.Add(Application.Workbooks("BExAnalyzer.xla").FullName).Installed = iInstall
    End Sub

    ''' <summary>An array of iCount entries.</summary>
    Public Sub CreateArray(ByVal iCount As Integer, ByRef eArray As Object)
        eArray = New Object(iCount - 1) {}
    End Sub

    Public Function GetPlotBy(ByVal iChart As Object) As Integer
        Return iChart.PlotBy
    End Function
#End Region

End Module
