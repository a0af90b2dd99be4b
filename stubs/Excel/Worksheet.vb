''' <summary>
''' Excel stand-in: a worksheet (one object per sheet) with its cells, row and column layout,
''' shapes and Forms controls, selection and protection.
''' </summary>
Public Class Worksheet
    Private ReadOnly pWorkbook As Workbook
    Private pName As String
    Private pPassword As String
    Friend ReadOnly CellStore As New Dictionary(Of Long, Cell)
    Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
    Friend ReadOnly RowHeights As New Dictionary(Of Integer, Double)
    Friend ReadOnly HiddenColumns As New HashSet(Of Integer)
    Friend ReadOnly HiddenRows As New HashSet(Of Integer)
    Friend ReadOnly Merges As New List(Of Area)
    Friend ReadOnly ShapeList As New List(Of Shape)
    Friend ReadOnly ScriptList As New List(Of Script)
    Friend ReadOnly HyperlinkList As New List(Of String())
    Friend SelectionAreas As New List(Of Area) From {New Area(1, 1, 1, 1)}
    Friend ActiveRow As Integer = 1
    Friend ActiveColumn As Integer = 1
    Friend SelectedShape As Shape
    ''' <summary>How many shapes the sheet has numbered, for the next shape's name.</summary>
    Friend ShapeCount As Integer

    ''' <summary>
    ''' Both defaults are fixed here, whereas Excel derives the standard column width and row height
    ''' from the font of the workbook's Normal style.
    ''' </summary>
    Friend Const DefaultColumnWidth As Double = 8.43
    Friend Const DefaultRowHeight As Double = 15

    Friend Sub New(ByVal iWorkbook As Workbook, ByVal iName As String)
        pWorkbook = iWorkbook
        pName = iName
        CodeName = iName
        PageSetup = New PageSetup()
    End Sub

    Public ReadOnly Property Parent As Workbook
        Get
            Return pWorkbook
        End Get
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return pWorkbook.Application
        End Get
    End Property

    Public Property Name As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            Dim lOther = pWorkbook.SheetList.FirstOrDefault(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase))
            ' Unlike Excel, which also rejects a sheet name longer than 31 characters, this stub
            ' checks only for a duplicate, an empty name and the listed characters.
            If lOther IsNot Nothing OrElse String.IsNullOrEmpty(value) OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 Then
                Throw ExcelError.Com("Cannot rename a sheet to " & value)
            End If
            pName = value
            pWorkbook.Saved = False
        End Set
    End Property

    Public Property CodeName As String
    Public Property DisplayRightToLeft As Boolean
    ''' <summary>-1 visible, 0 hidden, 2 very hidden.</summary>
    Public Property Visible As Integer = -1
    Public ReadOnly Property PageSetup As PageSetup

    Public ReadOnly Property Index As Integer
        Get
            Return pWorkbook.SheetList.IndexOf(Me) + 1
        End Get
    End Property

#Region "Cells"
    Friend Function CellAt(ByVal iRow As Integer, ByVal iColumn As Integer, Optional ByVal iCreate As Boolean = False) As Cell
        Dim lKey As Long = CLng(iRow) * (Area.MaxColumn + 1) + iColumn
        Dim lCell As Cell = Nothing
        If Not CellStore.TryGetValue(lKey, lCell) AndAlso iCreate Then
            lCell = New Cell()
            CellStore(lKey) = lCell
        End If
        Return lCell
    End Function

    Friend Shared Function RowOf(ByVal iKey As Long) As Integer
        Return CInt(iKey \ (Area.MaxColumn + 1))
    End Function

    Friend Shared Function ColumnOf(ByVal iKey As Long) As Integer
        Return CInt(iKey Mod (Area.MaxColumn + 1))
    End Function

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me, New Area(1, 1, Area.MaxRow, Area.MaxColumn))
        End Get
    End Property

    Public ReadOnly Property Rows As Range
        Get
            Return New Range(Me, {New Area(1, 1, Area.MaxRow, Area.MaxColumn)}, RangeMode.Rows)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(Me, {New Area(1, 1, Area.MaxRow, Area.MaxColumn)}, RangeMode.Columns)
        End Get
    End Property

    ''' <summary>A range by A1 text (areas separated by commas) or name, or the block spanned by two ranges or cells.</summary>
    Public Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Object
        Get
            Dim lFirst As Range = ToRange(Cell1)
            If Cell2 Is Nothing Then Return lFirst
            Dim lSecond As Range = ToRange(Cell2)
            Dim a = lFirst.AreaList(0), b = lSecond.AreaList(0)
            Return New Range(Me, New Area(Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2)))
        End Get
        Set(ByVal value As Object)
            CType(Range(Cell1, Cell2), Range).Value = value
        End Set
    End Property

    Private Function ToRange(ByVal iCell As Object) As Range
        If TypeOf iCell Is Range Then Return CType(iCell, Range)
        Dim lText As String = CStr(iCell)
        Dim lSheet As Worksheet = Nothing
        lText = Application.ResolveSheet(lText, lSheet, pWorkbook)
        If lSheet IsNot Nothing AndAlso lSheet IsNot Me Then Return lSheet.ToRange(lText)
        Dim lAreas As New List(Of Area)
        For Each lPart In lText.Split(","c)
            Dim a As Area? = Area.Parse(lPart)
            If a.HasValue Then
                lAreas.Add(a.Value)
            Else
                Dim lName As Name = pWorkbook.Names.Find(lPart.Trim())
                If lName Is Nothing Then lName = pWorkbook.Names.Find(pName & "!" & lPart.Trim())
                If lName Is Nothing Then Throw ExcelError.Com("Method 'Range' of object '_Worksheet' failed: " & lText)
                lAreas.AddRange(lName.RefersToRange.AreaList)
            End If
        Next
        Return New Range(Me, lAreas)
    End Function

    ''' <summary>The block from the first to the last cell that holds something (A1 on an empty sheet).</summary>
    Public ReadOnly Property UsedRange As Range
        Get
            Dim lKeys = CellStore.Where(Function(p) Not p.Value.IsEmpty).Select(Function(p) p.Key).ToList()
            If lKeys.Count = 0 Then Return New Range(Me, New Area(1, 1, 1, 1))
            Return New Range(Me, New Area(lKeys.Min(Function(k) RowOf(k)), lKeys.Min(Function(k) ColumnOf(k)), lKeys.Max(Function(k) RowOf(k)), lKeys.Max(Function(k) ColumnOf(k))))
        End Get
    End Property

    Friend Function ColumnWidth(ByVal iColumn As Integer) As Double
        If HiddenColumns.Contains(iColumn) Then Return 0
        Return If(ColumnWidths.ContainsKey(iColumn), ColumnWidths(iColumn), DefaultColumnWidth)
    End Function

    ''' <summary>Column width in points, from the width in characters.</summary>
    Friend Function ColumnPoints(ByVal iColumn As Integer) As Double
        Dim lWidth As Double = ColumnWidth(iColumn)
        ' The conversion is fixed at 7 pixels per character plus 5 pixels of padding, at 0.75
        ' points per pixel, whereas Excel's depends on the Normal style's font; for example, a
        ' width of 8.43 gives (59.01 + 5) * 0.75 = 48.0075 points.
        Return If(lWidth = 0, 0, (lWidth * 7 + 5) * 0.75)
    End Function

    Friend Function RowPoints(ByVal iRow As Integer) As Double
        If HiddenRows.Contains(iRow) Then Return 0
        Return If(RowHeights.ContainsKey(iRow), RowHeights(iRow), DefaultRowHeight)
    End Function

    Friend Function LeftOf(ByVal iColumn As Integer) As Double
        Dim lLeft As Double = 0
        For c As Integer = 1 To iColumn - 1 : lLeft += ColumnPoints(c) : Next
        Return lLeft
    End Function

    Friend Function TopOf(ByVal iRow As Integer) As Double
        Dim lTop As Double = 0
        For r As Integer = 1 To iRow - 1 : lTop += RowPoints(r) : Next
        Return lTop
    End Function

    ''' <summary>The cell under a point given in points from the sheet's top left corner.</summary>
    Friend Function CellAtPoint(ByVal iLeft As Double, ByVal iTop As Double) As Range
        Dim r As Integer = 1, c As Integer = 1
        Dim lTop As Double = RowPoints(1), lLeft As Double = ColumnPoints(1)
        Do While lTop <= iTop AndAlso r < Area.MaxRow : r += 1 : lTop += RowPoints(r) : Loop
        Do While lLeft <= iLeft AndAlso c < Area.MaxColumn : c += 1 : lLeft += ColumnPoints(c) : Loop
        Return New Range(Me, New Area(r, c, r, c))
    End Function
#End Region

#Region "Selection and activation"
    Friend ReadOnly Property SelectionRange As Range
        Get
            Return New Range(Me, SelectionAreas)
        End Get
    End Property

    Friend ReadOnly Property ActiveCellRange As Range
        Get
            Return New Range(Me, New Area(ActiveRow, ActiveColumn, ActiveRow, ActiveColumn))
        End Get
    End Property

    ''' <summary>Selects cells (raising SheetSelectionChange when the selection changes).</summary>
    Friend Sub SelectCells(ByVal iRange As Range)
        SelectedShape = Nothing
        Dim lChanged As Boolean = Not SelectionAreas.SequenceEqual(iRange.AreaList)
        SelectionAreas = New List(Of Area)(iRange.AreaList)
        If Not SelectionAreas(0).Contains(ActiveRow, ActiveColumn) Then
            ActiveRow = SelectionAreas(0).R1
            ActiveColumn = SelectionAreas(0).C1
        End If
        If lChanged AndAlso pWorkbook.Application.ActiveSheet Is Me Then Application.OnSheetSelectionChange(Me, SelectionRange)
    End Sub

    Public Sub Activate()
        If Visible <> -1 Then Throw ExcelError.Com("Activate method of Worksheet class failed")
        If pWorkbook.Application.ActiveWorkbook IsNot pWorkbook Then pWorkbook.Activate()
        If pWorkbook.ActiveWorksheet Is Me Then Return
        pWorkbook.ActiveWorksheet = Me
        If pWorkbook.Application.ActiveWorkbook Is pWorkbook Then Application.OnSheetActivate(Me)
    End Sub
#End Region

#Region "Protection"
    Public ReadOnly Property ProtectContents As Boolean
    Public ReadOnly Property ProtectDrawingObjects As Boolean

    ''' <summary>
    ''' Excel's Protect also takes Scenarios, UserInterfaceOnly and the Allow options, which this
    ''' stub does not accept.
    ''' </summary>
    Public Sub Protect(Optional ByVal Password As Object = Nothing, Optional ByVal DrawingObjects As Object = Nothing, Optional ByVal Contents As Object = Nothing)
        If ProtectContents OrElse ProtectDrawingObjects Then Return
        pPassword = If(Password Is Nothing, "", CStr(Password))
        _ProtectContents = If(Contents Is Nothing, True, CBool(Contents))
        _ProtectDrawingObjects = If(DrawingObjects Is Nothing, True, CBool(DrawingObjects))
    End Sub

    Public Sub Unprotect(Optional ByVal Password As Object = Nothing)
        If Not (ProtectContents OrElse ProtectDrawingObjects) Then Return
        If pPassword <> If(Password Is Nothing, "", CStr(Password)) Then Throw ExcelError.Com("The password you supplied is not correct.")
        _ProtectContents = False
        _ProtectDrawingObjects = False
    End Sub

    Friend Sub CheckWritable(ByVal iArea As Area)
        If Not ProtectContents Then Return
        ' Only the first 10,001 rows and 1,001 columns of the area are checked, so a locked cell
        ' beyond them does not stop the write, whereas Excel refuses a change to any locked cell
        ' in the range.
        For r As Integer = iArea.R1 To Math.Min(iArea.R2, iArea.R1 + 10000)
            For c As Integer = iArea.C1 To Math.Min(iArea.C2, iArea.C1 + 1000)
                Dim lCell As Cell = CellAt(r, c)
                If lCell Is Nothing OrElse lCell.Locked Then Throw ExcelError.Com("The cell or chart you are trying to change is protected.")
            Next
        Next
    End Sub

    Friend Sub CheckDrawingWritable()
        If ProtectDrawingObjects Then Throw ExcelError.Com("The drawing objects of the sheet are protected.")
    End Sub

    Friend Property Password As String
        Get
            Return pPassword
        End Get
        Set(ByVal value As String)
            pPassword = value
        End Set
    End Property
#End Region

#Region "Drawing layer"
    Public ReadOnly Property Shapes As Shapes
        Get
            Return New Shapes(Me)
        End Get
    End Property

    Public Function Buttons(Optional ByVal Index As Object = Nothing) As Object
        Return Controls(ShapeKind.Button, Index)
    End Function

    Public Function DropDowns(Optional ByVal Index As Object = Nothing) As Object
        Return Controls(ShapeKind.DropDown, Index)
    End Function

    Public Function CheckBoxes(Optional ByVal Index As Object = Nothing) As Object
        Return Controls(ShapeKind.CheckBox, Index)
    End Function

    Public Function OptionButtons(Optional ByVal Index As Object = Nothing) As Object
        Return Controls(ShapeKind.OptionButton, Index)
    End Function

    Public Function GroupBoxes(Optional ByVal Index As Object = Nothing) As Object
        Return Controls(ShapeKind.GroupBox, Index)
    End Function

    Private Function Controls(ByVal iKind As ShapeKind, ByVal iIndex As Object) As Object
        Dim lControls As New DrawingObjects(Me, iKind)
        If iIndex Is Nothing Then Return lControls
        Return lControls(iIndex)
    End Function

    ''' <summary>ActiveX controls: the stand-in makes none.</summary>
    Public Function OLEObjects(Optional ByVal Index As Object = Nothing) As Object
        Return ChartObjects(Index)
    End Function

    ''' <summary>Embedded charts: the stand-in makes none.</summary>
    Public Function ChartObjects(Optional ByVal Index As Object = Nothing) As Object
        Dim lNone As New Charts()
        If Index Is Nothing Then Return lNone
        Return lNone(Index)
    End Function

    Public ReadOnly Property Scripts As Scripts
        Get
            Return New Scripts(Me)
        End Get
    End Property

    Public ReadOnly Property Hyperlinks As Hyperlinks
        Get
            Return New Hyperlinks(Me)
        End Get
    End Property
#End Region

    ''' <summary>The names that belong to this sheet (Sheet!Name).</summary>
    Public ReadOnly Property Names As Names
        Get
            Return New Names(pWorkbook, Me)
        End Get
    End Property

    ''' <summary>Copies the sheet, with its cells, layout and shapes, before or after another sheet; the copy becomes active.</summary>
    Public Sub Copy(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        ' When neither Before nor After is given, Excel puts the copy into a new workbook; here it
        ' is added at the end of this same workbook.
        Dim lTarget As Worksheet = If(Before, After)
        Dim lBook As Workbook = If(lTarget Is Nothing, pWorkbook, lTarget.Parent)
        Dim lName As String = pName
        Dim n As Integer = 2
        Do While lBook.SheetList.Any(Function(s) String.Equals(s.Name, lName, StringComparison.OrdinalIgnoreCase))
            lName = pName & " (" & n & ")"
            n += 1
        Loop
        Dim lCopy As New Worksheet(lBook, lName)
        lCopy.CodeName = pName & n
        For Each p In CellStore : lCopy.CellStore(p.Key) = p.Value.Clone() : Next
        For Each p In ColumnWidths : lCopy.ColumnWidths(p.Key) = p.Value : Next
        For Each p In RowHeights : lCopy.RowHeights(p.Key) = p.Value : Next
        lCopy.HiddenColumns.UnionWith(HiddenColumns)
        lCopy.HiddenRows.UnionWith(HiddenRows)
        lCopy.Merges.AddRange(Merges)
        ' Page setup, scripts, hyperlinks, sheet-level names, protection and selection are not
        ' carried over to the copy, whereas Excel's copy keeps its page setup, hyperlinks and
        ' sheet-level names.
        For Each lShape In ShapeList : lCopy.ShapeList.Add(lShape.CopyTo(lCopy)) : Next
        lCopy.DisplayRightToLeft = DisplayRightToLeft
        Dim lIndex As Integer = If(lTarget Is Nothing, lBook.SheetList.Count, lBook.SheetList.IndexOf(lTarget) + If(After Is Nothing, 0, 1))
        lBook.SheetList.Insert(lIndex, lCopy)
        lBook.Saved = False
        lCopy.Activate()
    End Sub

    Public Sub Delete()
        ' Excel asks the user to confirm a sheet deletion unless DisplayAlerts is False; this stub
        ' deletes without asking.
        If Not pWorkbook.SheetList.Any(Function(s) s.Visible = -1 AndAlso s IsNot Me) Then Throw ExcelError.Com("A workbook must contain at least one visible worksheet.")
        Dim i As Integer = pWorkbook.SheetList.IndexOf(Me)
        pWorkbook.SheetList.Remove(Me)
        pWorkbook.Saved = False
        If pWorkbook.ActiveWorksheet Is Me Then
            pWorkbook.ActiveWorksheet = Nothing
            pWorkbook.SheetList.Skip(Math.Max(0, i - 1)).Concat(pWorkbook.SheetList).First(Function(s) s.Visible = -1).Activate()
        End If
    End Sub
End Class
