''' <summary>
''' Excel stand-in: a range of cells on one sheet, one or more rectangular areas. A new object
''' each time it is asked for, as in Excel; its Parent is the sheet's one object.
''' </summary>
Public Class Range
    Implements IEnumerable

    Private ReadOnly pSheet As Worksheet
    Private ReadOnly pMode As RangeMode
    Friend ReadOnly AreaList As List(Of Area)

    Friend Sub New(ByVal iSheet As Worksheet, ByVal iArea As Area)
        Me.New(iSheet, {iArea})
    End Sub

    Friend Sub New(ByVal iSheet As Worksheet, ByVal iAreas As IEnumerable(Of Area), Optional ByVal iMode As RangeMode = RangeMode.Cells)
        pSheet = iSheet
        AreaList = New List(Of Area)(iAreas)
        pMode = iMode
    End Sub

    Private ReadOnly Property First As Area
        Get
            Return AreaList(0)
        End Get
    End Property

    Public ReadOnly Property Worksheet As Worksheet
        Get
            Return pSheet
        End Get
    End Property

    Public ReadOnly Property Parent As Worksheet
        Get
            Return pSheet
        End Get
    End Property

    Private ReadOnly Property Application As Application
        Get
            Return pSheet.Application
        End Get
    End Property

#Region "Shape and parts"
    ''' <summary>
    ''' One index: the n-th cell (row by row), row or column as the range counts; two: the cell
    ''' at that row and column counted from the top left cell (it may lie outside the range).
    ''' </summary>
    Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
        Get
            Dim a As Area = First
            ' Both indexes go through CInt in this stub, so a column letter such as "B" cannot be
            ' given; Excel's Cells(1, "B") takes the letter as the column.
            If ColumnIndex IsNot Nothing Then Return Cell(a.R1 + CInt(RowIndex) - 1, a.C1 + CInt(ColumnIndex) - 1)
            Dim i As Integer = CInt(RowIndex) - 1
            Select Case pMode
                Case RangeMode.Rows : Return New Range(pSheet, {New Area(a.R1 + i, a.C1, a.R1 + i, a.C2)}, RangeMode.Rows)
                Case RangeMode.Columns : Return New Range(pSheet, {New Area(a.R1, a.C1 + i, a.R2, a.C1 + i)}, RangeMode.Columns)
            End Select
            Return Cell(a.R1 + i \ a.Columns, a.C1 + i Mod a.Columns)
        End Get
        Set(ByVal value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    Private Function Cell(ByVal iRow As Integer, ByVal iColumn As Integer) As Range
        If iRow < 1 OrElse iColumn < 1 OrElse iRow > Area.MaxRow OrElse iColumn > Area.MaxColumn Then Throw ExcelError.Com("Cell outside the sheet")
        Return New Range(pSheet, New Area(iRow, iColumn, iRow, iColumn))
    End Function

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(pSheet, AreaList)
        End Get
    End Property

    Public ReadOnly Property Rows As Range
        Get
            Return New Range(pSheet, AreaList, RangeMode.Rows)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(pSheet, AreaList, RangeMode.Columns)
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(pSheet, AreaList.Select(Function(a) New Area(1, a.C1, Area.MaxRow, a.C2)), RangeMode.Columns)
        End Get
    End Property

    Public ReadOnly Property Areas As Areas
        Get
            Return New Areas(AreaList.Select(Function(a) New Range(pSheet, a)))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Select Case pMode
                Case RangeMode.Rows : Return AreaList.Sum(Function(a) a.Rows)
                Case RangeMode.Columns : Return AreaList.Sum(Function(a) a.Columns)
            End Select
            Return CInt(AreaList.Sum(Function(a) CLng(a.Rows) * a.Columns))
        End Get
    End Property

    Public ReadOnly Property Row As Integer
        Get
            Return First.R1
        End Get
    End Property

    Public ReadOnly Property Column As Integer
        Get
            Return First.C1
        End Get
    End Property

    Public ReadOnly Property Address(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As Object = 1, Optional ByVal External As Object = False) As String
        Get
            ' ReferenceStyle is ignored in this stub, so the text is always in A1 style. Excel
            ' gives R1C1-style text, such as R1C1:R2C3, when xlR1C1 is asked for.
            Dim lText As String = String.Join(",", AreaList.Select(Function(a) a.ToA1(CBool(RowAbsolute), CBool(ColumnAbsolute))))
            If CBool(External) Then
                Dim lSheet As String = "[" & pSheet.Parent.Name & "]" & pSheet.Name
                If lSheet.Any(Function(ch) Not (Char.IsLetterOrDigit(ch) OrElse "[]._".Contains(ch))) Then lSheet = "'" & lSheet.Replace("'", "''") & "'"
                lText = lSheet & "!" & lText
            End If
            Return lText
        End Get
    End Property

    ''' <summary>The cells (row by row), rows or columns, as the range counts.</summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim lParts As New List(Of Range)
        For Each a In AreaList
            Select Case pMode
                Case RangeMode.Rows
                    For r As Integer = a.R1 To a.R2 : lParts.Add(New Range(pSheet, {New Area(r, a.C1, r, a.C2)}, RangeMode.Rows)) : Next
                Case RangeMode.Columns
                    For c As Integer = a.C1 To a.C2 : lParts.Add(New Range(pSheet, {New Area(a.R1, c, a.R2, c)}, RangeMode.Columns)) : Next
                Case Else
                    For r As Integer = a.R1 To a.R2
                        For c As Integer = a.C1 To a.C2 : lParts.Add(Cell(r, c)) : Next
                    Next
            End Select
        Next
        Return lParts.GetEnumerator()
    End Function

    ''' <summary>The stored cells inside the range.</summary>
    Private Function StoredCells() As List(Of KeyValuePair(Of Long, Cell))
        Return pSheet.CellStore.Where(Function(p) AreaList.Any(Function(a) a.Contains(Global.Excel.Worksheet.RowOf(p.Key), Global.Excel.Worksheet.ColumnOf(p.Key)))).ToList()
    End Function

    Private Iterator Function AllCells(ByVal iArea As Area) As IEnumerable(Of Cell)
        For r As Integer = iArea.R1 To iArea.R2
            For c As Integer = iArea.C1 To iArea.C2
                Yield pSheet.CellAt(r, c, True)
            Next
        Next
    End Function

    Private Function FirstCell() As Cell
        Return If(pSheet.CellAt(First.R1, First.C1), New Cell())
    End Function
#End Region

#Region "Geometry"
    Public ReadOnly Property Left As Double
        Get
            Return pSheet.LeftOf(First.C1)
        End Get
    End Property

    Public ReadOnly Property Top As Double
        Get
            Return pSheet.TopOf(First.R1)
        End Get
    End Property

    Public ReadOnly Property Width As Double
        Get
            Return pSheet.LeftOf(First.C2 + 1) - pSheet.LeftOf(First.C1)
        End Get
    End Property

    Public ReadOnly Property Height As Double
        Get
            Return pSheet.TopOf(First.R2 + 1) - pSheet.TopOf(First.R1)
        End Get
    End Property

    ''' <summary>Width in characters of the columns, or Nothing when they differ.</summary>
    Public Property ColumnWidth As Object
        Get
            Dim lWidths = Enumerable.Range(First.C1, First.Columns).Select(Function(c) pSheet.ColumnWidth(c)).Distinct().ToList()
            Return If(lWidths.Count = 1, CObj(lWidths(0)), Nothing)
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                For c As Integer = a.C1 To a.C2 : pSheet.ColumnWidths(c) = CDbl(value) : Next
            Next
        End Set
    End Property

    ''' <summary>Whether the rows (of a Rows range) or columns (of a Columns range) are hidden.</summary>
    Public Property Hidden As Boolean
        Get
            Select Case pMode
                Case RangeMode.Rows : Return Enumerable.Range(First.R1, First.Rows).All(Function(r) pSheet.HiddenRows.Contains(r))
                Case RangeMode.Columns : Return Enumerable.Range(First.C1, First.Columns).All(Function(c) pSheet.HiddenColumns.Contains(c))
            End Select
            Throw ExcelError.Com("Unable to get the Hidden property of the Range class")
        End Get
        Set(ByVal value As Boolean)
            For Each a In AreaList
                Select Case pMode
                    Case RangeMode.Rows
                        For r As Integer = a.R1 To a.R2
                            If value Then pSheet.HiddenRows.Add(r) Else pSheet.HiddenRows.Remove(r)
                        Next
                    Case RangeMode.Columns
                        For c As Integer = a.C1 To a.C2
                            If value Then pSheet.HiddenColumns.Add(c) Else pSheet.HiddenColumns.Remove(c)
                        Next
                    Case Else
                        Throw ExcelError.Com("Unable to set the Hidden property of the Range class")
                End Select
            Next
        End Set
    End Property

    ''' <summary>Fits the widths of columns or the heights of rows to their contents.</summary>
    Public Sub AutoFit()
        ' Column widths here are the longest line's character count, plus three per indent level,
        ' plus 0.71. Row heights are the greatest line count times the default row height. Excel
        ' measures the text in each cell's font instead.
        Dim lCells = StoredCells().Where(Function(p) p.Value.HasContent).ToList()
        For Each a In AreaList
            Select Case pMode
                Case RangeMode.Columns
                    For c As Integer = a.C1 To a.C2
                        Dim lColumn As Integer = c
                        Dim lTexts = lCells.Where(Function(p) Global.Excel.Worksheet.ColumnOf(p.Key) = lColumn).Select(Function(p) p.Value.Text.Split(ChrW(10)).Max(Function(t) t.Length + p.Value.IndentLevel * 3)).ToList()
                        If lTexts.Count > 0 Then pSheet.ColumnWidths(c) = lTexts.Max() + 0.71
                    Next
                Case RangeMode.Rows
                    For r As Integer = a.R1 To a.R2
                        Dim lRow As Integer = r
                        Dim lLines = lCells.Where(Function(p) Global.Excel.Worksheet.RowOf(p.Key) = lRow).Select(Function(p) p.Value.Text.Split(ChrW(10)).Length).ToList()
                        pSheet.RowHeights(r) = Global.Excel.Worksheet.DefaultRowHeight * If(lLines.Count > 0, lLines.Max(), 1)
                    Next
                Case Else
                    Throw ExcelError.Com("AutoFit method of Range class failed")
            End Select
        Next
    End Sub

    Public Property MergeCells As Object
        Get
            ' This stub gives True when some merged block holds the whole first area and False
            ' otherwise; Excel gives Null for a range that is only partly merged.
            Return pSheet.Merges.Any(Function(m) m.Contains(First))
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                Dim lArea As Area = a
                pSheet.Merges.RemoveAll(Function(m) m.Intersect(lArea).HasValue)
                If CBool(value) AndAlso (a.Rows > 1 OrElse a.Columns > 1) Then pSheet.Merges.Add(a)
            Next
        End Set
    End Property

    ''' <summary>The merged block the top left cell belongs to, or that cell.</summary>
    Public ReadOnly Property MergeArea As Range
        Get
            For Each m In pSheet.Merges
                If m.Contains(First.R1, First.C1) Then Return New Range(pSheet, m)
            Next
            Return Cell(First.R1, First.C1)
        End Get
    End Property
#End Region

#Region "Values"
    ''' <summary>
    ''' Reads: the top left cell's value, or a 1-based 2-D array for a block. Writes: one value
    ''' into every cell, or a 2-D (or 1-D: one row) array laid over each area. Text is taken
    ''' as typed: '… stays text, =… is a formula, numbers and TRUE/FALSE are converted.
    ''' </summary>
    Public Property Value As Object
        Get
            Return Read(Function(c) c.Value, Nothing)
        End Get
        Set(ByVal value As Object)
            Write(value)
        End Set
    End Property

    Public Property Value2 As Object
        Get
            ' This stub returns the same as Value. Excel's Value2 returns dates and currency as
            ' Double, where Value gives Date and Decimal.
            Return Value
        End Get
        Set(ByVal value As Object)
            Write(value)
        End Set
    End Property

    Public Property Formula As Object
        Get
            Return Read(Function(c) If(c.Formula, c.Text), "")
        End Get
        Set(ByVal value As Object)
            Write(value)
        End Set
    End Property

    Public ReadOnly Property Text As String
        Get
            Return FirstCell().Text
        End Get
    End Property

    Private Function Read(ByVal iRead As Func(Of Cell, Object), ByVal iEmpty As Object) As Object
        Dim a As Area = First
        If a.Rows = 1 AndAlso a.Columns = 1 Then Return iRead(FirstCell())
        Dim lUsed As Area = pSheet.UsedRange.First
        ' In this stub, a first area of more than 65536 rows or more than 1024 columns is cut in
        ' that direction to the used range, keeping at least one row and column. An entire column
        ' with data down to row 10 thus reads as 10 rows. Excel returns an array of the range's
        ' full size.
        Dim lRows As Integer = Math.Max(1, Math.Min(a.R2, lUsed.R2) - a.R1 + 1), lColumns As Integer = Math.Max(1, Math.Min(a.C2, lUsed.C2) - a.C1 + 1)
        If a.R2 - a.R1 < 65536 Then lRows = a.Rows
        If a.C2 - a.C1 < 1024 Then lColumns = a.Columns
        Dim lValues As Array = Array.CreateInstance(GetType(Object), {lRows, lColumns}, {1, 1})
        For Each p In pSheet.CellStore
            Dim r As Integer = Global.Excel.Worksheet.RowOf(p.Key) - a.R1 + 1, c As Integer = Global.Excel.Worksheet.ColumnOf(p.Key) - a.C1 + 1
            If r >= 1 AndAlso r <= lRows AndAlso c >= 1 AndAlso c <= lColumns Then lValues.SetValue(iRead(p.Value), r, c)
        Next
        For r As Integer = 1 To lRows
            For c As Integer = 1 To lColumns
                If lValues.GetValue(r, c) Is Nothing Then lValues.SetValue(iEmpty, r, c)
            Next
        Next
        Return lValues
    End Function

    Private Sub Write(ByVal iValue As Object)
        For Each a In AreaList : pSheet.CheckWritable(a) : Next
        Dim lArray As Array = TryCast(iValue, Array)
        For Each a In AreaList
            Dim r As Integer = 0
            For Each lRow In Enumerable.Range(a.R1, a.Rows)
                Dim c As Integer = 0
                For Each lColumn In Enumerable.Range(a.C1, a.Columns)
                    Dim v As Object = iValue
                    If lArray IsNot Nothing AndAlso lArray.Rank = 2 Then
                        If r < lArray.GetLength(0) AndAlso c < lArray.GetLength(1) Then v = lArray.GetValue(lArray.GetLowerBound(0) + r, lArray.GetLowerBound(1) + c) Else v = "#N/A"
                    ElseIf lArray IsNot Nothing Then
                        v = If(c < lArray.Length, lArray.GetValue(lArray.GetLowerBound(0) + c), "#N/A")
                    End If
                    Store(lRow, lColumn, v)
                    c += 1
                Next
                r += 1
            Next
        Next
        Changed()
    End Sub

    ''' <summary>Puts a value into a cell as Excel takes it when typed.</summary>
    Private Sub Store(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iValue As Object)
        Dim iCell As Cell = pSheet.CellAt(iRow, iColumn, True)
        iCell.Formula = Nothing
        If TypeOf iValue Is String Then
            Dim s As String = CStr(iValue)
            Dim d As Double
            If s.StartsWith("'") Then
                iValue = s.Substring(1)
            ElseIf s.StartsWith("=") AndAlso s.Length > 1 Then
                iCell.Formula = s
                iValue = Nothing
            ElseIf s = "" Then
                iValue = Nothing
            ElseIf Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d) Then
                iValue = d
            ElseIf String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase) Then
                iValue = String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase)
            End If
        ElseIf iValue IsNot Nothing AndAlso (TypeOf iValue Is Integer OrElse TypeOf iValue Is Long OrElse TypeOf iValue Is Short OrElse TypeOf iValue Is Single OrElse TypeOf iValue Is Decimal OrElse TypeOf iValue Is Byte) Then
            iValue = CDbl(iValue)
        ElseIf TypeOf iValue Is DBNull Then
            iValue = Nothing
        End If
        iCell.Value = iValue
        If iCell.Formula IsNot Nothing Then Calculator.Calculate(pSheet, CLng(iRow) * (Area.MaxColumn + 1) + iColumn, iCell)
    End Sub

    ''' <summary>Marks the workbook changed and raises SheetChange.</summary>
    Private Sub Changed()
        pSheet.Parent.Saved = False
        Application.OnSheetChange(pSheet, Me)
    End Sub

    Public Sub ClearContents()
        For Each a In AreaList : pSheet.CheckWritable(a) : Next
        For Each p In StoredCells()
            p.Value.Value = Nothing
            p.Value.Formula = Nothing
        Next
        Changed()
    End Sub

    Public Sub ClearFormats()
        ' This stub leaves borders unchanged; Excel's ClearFormats removes them as well.
        For Each p In StoredCells()
            p.Value.Style = "Normal"
            p.Value.NumberFormat = "General"
            p.Value.IndentLevel = 0
            p.Value.WrapText = False
        Next
        MergeCells = False
        pSheet.Parent.Saved = False
    End Sub

    Public Sub Clear()
        ClearContents()
        ClearFormats()
        For Each p In StoredCells() : p.Value.Comment = Nothing : Next
    End Sub

    ''' <summary>Recalculates the formulas of the range, unless calculation is manual.</summary>
    Public Sub Dirty()
        If Application.Calculation = -4135 Then Return
        For Each p In StoredCells()
            If p.Value.Formula IsNot Nothing Then Calculator.Calculate(pSheet, p.Key, p.Value)
        Next
    End Sub

    ''' <summary>Replaces text in the formulas and texts of the cells (any part, any case).</summary>
    Public Function Replace(ByVal What As String, ByVal Replacement As String) As Boolean
        For Each p In StoredCells()
            If p.Value.Formula IsNot Nothing Then
                p.Value.Formula = Microsoft.VisualBasic.Replace(p.Value.Formula, What, Replacement, Compare:=CompareMethod.Text)
                Calculator.Calculate(pSheet, p.Key, p.Value)
            ElseIf TypeOf p.Value.Value Is String Then
                p.Value.Value = Microsoft.VisualBasic.Replace(CStr(p.Value.Value), What, Replacement, Compare:=CompareMethod.Text)
            End If
        Next
        Changed()
        Return True
    End Function
#End Region

#Region "Formats"
    ''' <summary>The style of the top left cell; takes a style name or style of the workbook.</summary>
    Public Property Style As Object
        Get
            Return pSheet.Parent.Styles(FirstCell().Style)
        End Get
        Set(ByVal value As Object)
            Dim lName As String = If(TypeOf value Is Style, CType(value, Style).Name, CStr(value))
            Dim lStyle As Style = pSheet.Parent.Styles(lName)
            For Each a In AreaList
                For Each c In AllCells(a) : c.Style = lStyle.Name : Next
            Next
            pSheet.Parent.Saved = False
        End Set
    End Property

    Public Property NumberFormat As Object
        Get
            ' In this stub this and the IndentLevel, WrapText and Locked getters read the top left
            ' cell only. Excel gives Null when the cells of the range differ.
            Return FirstCell().NumberFormat
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                For Each c In AllCells(a) : c.NumberFormat = If(value Is Nothing, "General", CStr(value)) : Next
            Next
        End Set
    End Property

    Public Property IndentLevel As Object
        Get
            Return FirstCell().IndentLevel
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                For Each c In AllCells(a) : c.IndentLevel = Math.Min(15, Math.Max(0, CInt(value))) : Next
            Next
        End Set
    End Property

    Public Property WrapText As Object
        Get
            Return FirstCell().WrapText
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                For Each c In AllCells(a) : c.WrapText = CBool(value) : Next
            Next
        End Set
    End Property

    Public Property Locked As Object
        Get
            Return FirstCell().Locked
        End Get
        Set(ByVal value As Object)
            For Each a In AreaList
                For Each c In AllCells(a) : c.Locked = CBool(value) : Next
            Next
        End Set
    End Property

    ''' <summary>The borders of the cells.</summary>
    Public ReadOnly Property Borders As Borders
        Get
            Return New Borders(AreaList.SelectMany(Function(a) AllCells(a)).Select(Function(c) c.Borders).ToList())
        End Get
    End Property

    Public ReadOnly Property Comment As Comment
        Get
            Return pSheet.CellAt(First.R1, First.C1)?.Comment
        End Get
    End Property

    Public Function AddComment(Optional ByVal Text As Object = Nothing) As Comment
        Dim lCell As Cell = pSheet.CellAt(First.R1, First.C1, True)
        If lCell.Comment IsNot Nothing Then Throw ExcelError.Com("The cell already has a comment")
        lCell.Comment = New Comment(If(Text Is Nothing, "", CStr(Text)))
        Return lCell.Comment
    End Function
#End Region

#Region "Search and select"
    ''' <summary>
    ''' The first cell after After (by rows, wrapping round) whose formula (LookIn -4123) or
    ''' text (-4163) matches What whole (LookAt 1) or in part (2); Nothing when none does. The
    ''' settings are kept for FindNext.
    ''' </summary>
    Public Function Find(ByVal What As Object, Optional ByVal After As Object = Nothing, Optional ByVal LookIn As Object = Nothing, Optional ByVal LookAt As Object = Nothing, Optional ByVal SearchOrder As Object = Nothing, Optional ByVal SearchDirection As Object = Nothing, Optional ByVal MatchCase As Object = Nothing) As Range
        ' SearchOrder and SearchDirection are ignored in this stub, so FindNext always searches by
        ' rows, forwards; Excel honours both settings.
        Dim lOld() As Object = Application.FindSettings
        Application.FindSettings = {CStr(What), If(LookIn, lOld(1)), If(LookAt, lOld(2)), If(MatchCase, lOld(3))}
        Return FindNext(After)
    End Function

    Public Function FindNext(Optional ByVal After As Object = Nothing) As Range
        Dim lSettings() As Object = Application.FindSettings
        Dim lWhat As String = CStr(lSettings(0))
        Dim lCompare As StringComparison = If(CBool(lSettings(3)), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        Dim lStart As Area = If(After Is Nothing, First, CType(After, Range).First)
        Dim lMatches = StoredCells().Where(Function(p)
                                               Dim t As String = If(CInt(lSettings(1)) = -4123 AndAlso p.Value.Formula IsNot Nothing, p.Value.Formula, p.Value.Text)
                                               Return If(CInt(lSettings(2)) = 1, String.Equals(t, lWhat, lCompare), t.IndexOf(lWhat, lCompare) >= 0)
                                           End Function).Select(Function(p) p.Key).OrderBy(Function(k) k).ToList()
        If lMatches.Count = 0 Then Return Nothing
        Dim lAfter As Long = CLng(lStart.R1) * (Area.MaxColumn + 1) + lStart.C1
        Dim lKey As Long = lMatches.Where(Function(k) k > lAfter).DefaultIfEmpty(lMatches(0)).First()
        Return Cell(Global.Excel.Worksheet.RowOf(lKey), Global.Excel.Worksheet.ColumnOf(lKey))
    End Function

    ''' <summary>The cells with formulas (Type -4123) or with constants (2); none raises Excel's error.</summary>
    Public Function SpecialCells(ByVal Type As Integer, Optional ByVal Value As Object = Nothing) As Range
        ' In this stub Value is ignored and each found cell becomes an area of its own. Excel
        ' narrows constants and formulas by Value (numbers, text, logicals, errors) and joins
        ' neighbouring cells into larger areas. For a single-cell range, Excel searches the
        ' sheet's used range.
        Dim lKeys = StoredCells().Where(Function(p) If(Type = -4123, p.Value.Formula IsNot Nothing, p.Value.Formula Is Nothing AndAlso p.Value.Value IsNot Nothing)).Select(Function(p) p.Key).OrderBy(Function(k) k).ToList()
        If lKeys.Count = 0 Then Throw ExcelError.Com("No cells were found.")
        Return New Range(pSheet, lKeys.Select(Function(k) New Area(Global.Excel.Worksheet.RowOf(k), Global.Excel.Worksheet.ColumnOf(k), Global.Excel.Worksheet.RowOf(k), Global.Excel.Worksheet.ColumnOf(k))))
    End Function

    ''' <summary>Selects the range on the active sheet.</summary>
    Public Sub [Select]()
        If Application.ActiveSheet IsNot pSheet Then Throw ExcelError.Com("Select method of Range class failed")
        pSheet.SelectCells(Me)
    End Sub
#End Region

End Class
