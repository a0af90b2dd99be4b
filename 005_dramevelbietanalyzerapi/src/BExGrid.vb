''' <summary>
''' The result as a table of cells, 0-based (x column, y row): lead columns (row characteristics),
''' lead rows (column characteristics and captions), then the data cells from FirstDataCell on.
''' Enumerating it gives every cell as a BExDeSer_GridS (1-based X, Y).
''' </summary>
Public Class BExGrid
    Implements IEnumerable

    Public Enum BExCellType
        NONE = 0
        TEXT = 1
        masterdataTextValue = 1
        KEY = 2
        CHA_KEY = 2
        KeyValue = 2
        masterdataKeyValue = 2
        TEXTKEY = 3
        Presentation = 3
        DATACELL_HIERARCHY = 4
        hierarchy = 4
        DATACELL_HIERARCHYLEAF = 5
        CHA_VALUE = 5
        CAPTION_VARIABLES = 6
        CHA_CAPTION = 6
        CAPTION_STRUCTURE = 7
        CHA_NAME = 7
        STRUCTURE_MEMBERS = 8
        STRUCTUREMEMBER = 8
        RESULT_MEMBER_TEXT = 9
        RESULT_MEMBER = 10
        DATACELL = 11
        DATA = 11
        valueData = 11
        Sum = 12
        Total = 13
        SubTotal = 14
        GROUP_CONTENT_STRUCTURE_MEMBER = 15
        attribute = 16
        attributeDescription = 17
    End Enum

    Public Enum BExColumnType
        bexcolumnDimension = 0
        bexcolumnStructure = 1
        bexcolumnKeyFigure = 2
        KEYFIGURE = 2
        KeyFigureColumn = 2
    End Enum

    Public Enum BExPresentation
        KEY = 0
        TEXT = 1
        Both = 2
    End Enum

    ''' <summary>A lead row or column and the dimension whose values it shows.</summary>
    Public Class BExAxisIndexDimension
        Private pDimension As BExDimension
        Private pIndex As Integer
        Private pIsRepetition As Boolean
        Private pPresentation As BExPresentation

        Friend Sub New(ByVal iDimension As BExDimension, ByVal iIndex As Integer, ByVal iIsRepetition As Boolean, ByVal iPresentation As BExPresentation)
            pDimension = iDimension
            pIndex = iIndex
            pIsRepetition = iIsRepetition
            pPresentation = iPresentation
        End Sub

        Public ReadOnly Property Dimension As BExDimension
            Get
                Return pDimension
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return pIndex
            End Get
        End Property

        ''' <summary>True for the second row or column of a dimension shown with key and text.</summary>
        Public ReadOnly Property IsRepetition As Boolean
            Get
                Return pIsRepetition
            End Get
        End Property

        Public ReadOnly Property Presentation As BExPresentation
            Get
                Return pPresentation
            End Get
        End Property
    End Class

    ''' <summary>What a grid column holds: a row characteristic, the structure on the rows, or data (with the column's query cell).</summary>
    Public Class BExColumnContext
        Private pType As BExColumnType
        Private pDimension As BExDimension
        Private pCell As BExCell

        Friend Sub New(ByVal iType As BExColumnType, ByVal iDimension As BExDimension, ByVal iCell As BExCell)
            pType = iType
            pDimension = iDimension
            pCell = iCell
        End Sub

        Public ReadOnly Property Type As BExColumnType
            Get
                Return pType
            End Get
        End Property

        Public ReadOnly Property Dimension As BExDimension
            Get
                Return pDimension
            End Get
        End Property

        Public ReadOnly Property Cell As BExCell
            Get
                Return pCell
            End Get
        End Property
    End Class

    Private pResult As BExResult
    Private pColumns As Integer
    Private pRows As Integer
    Private pFirstDataCell As Point
    Friend Values(,) As Object
    Friend Keys(,) As String
    Friend Types(,) As BExCellType
    Friend Dimensions(,) As BExDimension
    Friend QueryCells(,) As BExCell
    Friend TLevels(,) As Integer
    Friend NodeIobjnms(,) As String
    Friend InputReady(,) As Boolean
    Friend IsResult(,) As Boolean
    Friend RowTupleOf() As Integer
    Friend ColumnTupleOf() As Integer
    Friend ColumnContexts As New List(Of BExColumnContext)
    Friend RowIndices As New List(Of BExAxisIndexDimension)
    Friend ColumnIndices As New List(Of BExAxisIndexDimension)

    Friend Sub New(ByVal iResult As BExResult, ByVal iColumns As Integer, ByVal iRows As Integer, ByVal iFirstDataCell As Point)
        pResult = iResult
        pColumns = iColumns
        pRows = iRows
        pFirstDataCell = iFirstDataCell
        ReDim Values(iColumns - 1, iRows - 1)
        ReDim Keys(iColumns - 1, iRows - 1)
        ReDim Types(iColumns - 1, iRows - 1)
        ReDim Dimensions(iColumns - 1, iRows - 1)
        ReDim QueryCells(iColumns - 1, iRows - 1)
        ReDim TLevels(iColumns - 1, iRows - 1)
        ReDim NodeIobjnms(iColumns - 1, iRows - 1)
        ReDim InputReady(iColumns - 1, iRows - 1)
        ReDim IsResult(iColumns - 1, iRows - 1)
        ReDim RowTupleOf(iRows - 1)
        ReDim ColumnTupleOf(iColumns - 1)
        For lX As Integer = 0 To iColumns - 1
            ColumnTupleOf(lX) = -1
            For lY As Integer = 0 To iRows - 1
                Values(lX, lY) = ""
            Next
        Next
        For lY As Integer = 0 To iRows - 1
            RowTupleOf(lY) = -1
        Next
    End Sub

#Region "Size"
    Public ReadOnly Property Columns As Integer
        Get
            Return pColumns
        End Get
    End Property

    Public ReadOnly Property Rows As Integer
        Get
            Return pRows
        End Get
    End Property

    ''' <summary>The first data cell (0-based); (-1, -1) when the grid has no data cells.</summary>
    Public ReadOnly Property FirstDataCell As Point
        Get
            Return pFirstDataCell
        End Get
    End Property

    Public Function isCellInBounds(ByVal iPoint As Point) As Boolean
        Return iPoint.X >= 0 AndAlso iPoint.Y >= 0 AndAlso iPoint.X < pColumns AndAlso iPoint.Y < pRows
    End Function
#End Region

#Region "Values"
    ''' <summary>All cell values, indexed (x, y).</summary>
    Public ReadOnly Property Data As Object(,)
        Get
            Return Values
        End Get
    End Property

    Public ReadOnly Property Data(ByVal iX As Integer, ByVal iY As Integer) As Object
        Get
            Return Values(iX, iY)
        End Get
    End Property

    ''' <summary>The values of the block (iX1, iY1)-(iX2, iY2), indexed (row, column) as a sheet range takes them.</summary>
    Public ReadOnly Property Data(ByVal iY1 As Integer, ByVal iX1 As Integer, ByVal iY2 As Integer, ByVal iX2 As Integer) As Object(,)
        Get
            Dim lBlock(iY2 - iY1, iX2 - iX1) As Object
            For lY As Integer = iY1 To iY2
                For lX As Integer = iX1 To iX2
                    lBlock(lY - iY1, lX - iX1) = Values(lX, lY)
                Next
            Next
            Return lBlock
        End Get
    End Property

    ''' <summary>The key of what a cell shows: the characteristic value, hierarchy node or structure member; else its value as text.</summary>
    Public Function CellValue(ByVal iPoint As Point) As String
        If Not isCellInBounds(iPoint) Then Return ""
        If Keys(iPoint.X, iPoint.Y) IsNot Nothing Then Return Keys(iPoint.X, iPoint.Y)
        Return CStr(Values(iPoint.X, iPoint.Y))
    End Function

    Public Function CellType(ByVal iPoint As Point) As BExCellType
        If Not isCellInBounds(iPoint) Then Return BExCellType.NONE
        Return Types(iPoint.X, iPoint.Y)
    End Function

    ''' <summary>The dimension a header cell belongs to (for a data cell: the dimension of the innermost row characteristic).</summary>
    Public Function CellDimension(ByVal iPoint As Point) As BExDimension
        If Not isCellInBounds(iPoint) Then Return Nothing
        Return Dimensions(iPoint.X, iPoint.Y)
    End Function

    ''' <summary>The query cell of a data cell (or a structure member's header cell).</summary>
    Public Function Cell(ByVal iPoint As Point) As BExCell
        If Not isCellInBounds(iPoint) Then Return Nothing
        Return QueryCells(iPoint.X, iPoint.Y)
    End Function

    ''' <summary>The InfoObject of the hierarchy node a cell shows (0HIER_NODE for a text node), else "".</summary>
    Public Function CellNodeIObjnm(ByVal iX As Integer, ByVal iY As Integer) As String
        If Not isCellInBounds(New Point(iX, iY)) Then Return ""
        Return If(NodeIobjnms(iX, iY), "")
    End Function

    ''' <summary>1-based row of the result a cell belongs to; 0 for a header row.</summary>
    Public Function CellRow(ByVal iX As Integer, ByVal iY As Integer) As Integer
        If iY < 0 OrElse iY >= pRows Then Return 0
        Return RowTupleOf(iY) + 1
    End Function

    ''' <summary>1-based column of the result a cell belongs to; 0 for a lead column.</summary>
    Public Function CellColumn(ByVal iX As Integer, ByVal iY As Integer) As Integer
        If iX < 0 OrElse iX >= pColumns Then Return 0
        Return ColumnTupleOf(iX) + 1
    End Function

    Public Function CellRowStruct(ByVal iX As Integer, ByVal iY As Integer) As Integer
        Return CellRow(iX, iY)
    End Function

    Public Function CellColumnStruct(ByVal iX As Integer, ByVal iY As Integer) As Integer
        Return CellColumn(iX, iY)
    End Function

    ''' <summary>The hierarchy level a header cell is indented by (0: none).</summary>
    Public Function TLevel(ByVal iX As Integer, ByVal iY As Integer, ByVal iDisplaySortIcons As Boolean) As Integer
        If Not isCellInBounds(New Point(iX, iY)) Then Return 0
        Return TLevels(iX, iY)
    End Function

    Public Function Inputable(ByVal iX As Integer, Optional ByVal iY As Integer = 0) As Boolean
        If Not isCellInBounds(New Point(iX, iY)) Then Return False
        Return InputReady(iX, iY)
    End Function

    ''' <summary>N for a number, C for text, a blank for an empty cell.</summary>
    Public Function ValueType(ByVal iX As Integer, ByVal iY As Integer) As Char
        If Not isCellInBounds(New Point(iX, iY)) Then Return " "c
        Dim lValue As Object = Values(iX, iY)
        If TypeOf lValue Is Double Then Return "N"c
        If lValue Is Nothing OrElse CStr(lValue) = "" Then Return " "c
        Return "C"c
    End Function

    Public Function Column(ByVal iX As Integer) As BExColumnContext
        Return ColumnContexts(iX)
    End Function

    ''' <summary>The lead rows that show column characteristics (Index: the row).</summary>
    Public ReadOnly Property RowDimensionIndices As BExAxisIndexDimension()
        Get
            Return RowIndices.ToArray
        End Get
    End Property

    ''' <summary>The lead columns that show row characteristics (Index: the column).</summary>
    Public ReadOnly Property ColumnDimensionIndices As BExAxisIndexDimension()
        Get
            Return ColumnIndices.ToArray
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim lCells As New List(Of BExDeSer_GridS)
        For lY As Integer = 0 To pRows - 1
            For lX As Integer = 0 To pColumns - 1
                Dim lCell As New BExDeSer_GridS
                lCell.X = lX + 1
                lCell.Y = lY + 1
                lCell.DATA = If(TypeOf Values(lX, lY) Is Double, CDbl(Values(lX, lY)).ToString(Globalization.CultureInfo.InvariantCulture), CStr(Values(lX, lY)))
                lCell.VALTYPE = ValueType(lX, lY)
                lCell.DATACELLTYPE = Types(lX, lY)
                lCell.Cell = QueryCells(lX, lY)
                lCells.Add(lCell)
            Next
        Next
        Return lCells.GetEnumerator()
    End Function
#End Region

#Region "Lookups"
    ''' <summary>The data cell of structure member iMember1 (and iMember2 of the second structure); (-1, -1) if none.</summary>
    Friend Function FindCell(ByVal iMember1 As String, ByVal iMember2 As String) As Point
        For lY As Integer = 0 To pRows - 1
            For lX As Integer = 0 To pColumns - 1
                Dim lCell As BExCell = QueryCells(lX, lY)
                If Types(lX, lY) = BExCellType.DATACELL AndAlso lCell IsNot Nothing AndAlso _
                   (lCell.Eltuid1 = iMember1 AndAlso lCell.Eltuid2 = If(iMember2, "") OrElse lCell.Eltuid1 = iMember2 AndAlso lCell.Eltuid2 = If(iMember1, "")) Then Return New Point(lX, lY)
            Next
        Next
        Return New Point(-1, -1)
    End Function

    ''' <summary>The keys (and for results "SUMME") that head a data cell's row and column.</summary>
    Private Function Coordinates(ByVal iX As Integer, ByVal iY As Integer) As HashSet(Of String)
        Dim lCoordinates As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For lLeadX As Integer = 0 To pFirstDataCell.X - 1
            AddCoordinate(lCoordinates, lLeadX, iY)
        Next
        For lLeadY As Integer = 0 To pFirstDataCell.Y - 1
            AddCoordinate(lCoordinates, iX, lLeadY)
        Next
        If IsResult(iX, iY) Then lCoordinates.Add("SUMME")
        Return lCoordinates
    End Function

    Private Sub AddCoordinate(ByVal cCoordinates As HashSet(Of String), ByVal iX As Integer, ByVal iY As Integer)
        If Keys(iX, iY) IsNot Nothing Then cCoordinates.Add(Keys(iX, iY))
        If CStr(Values(iX, iY)) <> "" Then cCoordinates.Add(CStr(Values(iX, iY)))
    End Sub

    ''' <summary>The data cell whose row and column headers hold every one of the given keys or texts ("SUMME": a result); (-1, -1) if none.</summary>
    Private Function FindData(ByVal iCoordinates As IEnumerable) As Point
        If pFirstDataCell.X < 0 Then Return New Point(-1, -1)
        For lY As Integer = pFirstDataCell.Y To pRows - 1
            For lX As Integer = pFirstDataCell.X To pColumns - 1
                Dim lCoordinates As HashSet(Of String) = Coordinates(lX, lY)
                Dim lAll As Boolean = True
                For Each lCoordinate As Object In iCoordinates
                    If Not lCoordinates.Contains(CStr(lCoordinate)) Then lAll = False : Exit For
                Next
                If lAll Then Return New Point(lX, lY)
            Next
        Next
        Return New Point(-1, -1)
    End Function

    ''' <summary>The value of the data cell headed by the given keys or texts (cell formulas); "#NV" if there is none.</summary>
    Public Function GetData(ByVal iCoordinates As String()) As Object
        Dim lPoint As Point = FindData(iCoordinates)
        If lPoint.X < 0 Then Return "#NV"
        Return Values(lPoint.X, lPoint.Y)
    End Function

    ''' <summary>Enters a plan value into the input-ready data cell headed by the given keys or texts.</summary>
    Public Function SetData(ByVal iValue As Double, ByVal iCoordinates As Array) As Object
        Dim lPoint As Point = FindData(iCoordinates)
        If lPoint.X < 0 OrElse Not InputReady(lPoint.X, lPoint.Y) Then Return "#NV"
        pResult.Request.DataProvider.ChangeLog.AddChange(iValue, Values(lPoint.X, lPoint.Y), Values(lPoint.X, lPoint.Y), CellColumn(lPoint.X, lPoint.Y), CellRow(lPoint.X, lPoint.Y), ValueType(lPoint.X, lPoint.Y))
        Return iValue
    End Function

    ''' <summary>Whether a data cell (0-based) is a results cell.</summary>
    Public Function SetXXSumPosition(ByVal iX As Integer, ByVal iY As Integer) As Boolean
        Return isCellInBounds(New Point(iX, iY)) AndAlso IsResult(iX, iY)
    End Function

    ''' <summary>
    ''' From the data cell of member iFrom in column iX (0-based), the 1-based column of the cell of
    ''' member iTo with the same characteristic values; 0 if there is none.
    ''' </summary>
    Public Function SetXxColumnPosition(ByVal iFrom As String, ByVal iTo As String, ByVal iX As Integer) As Integer
        Return Partner(pResult.ColumnTuples, ColumnTupleOf, iX, {iFrom}, {iTo}, pFirstDataCell.X)
    End Function

    Public Function SetXxRowPosition(ByVal iFrom As String, ByVal iTo As String, ByVal iY As Integer) As Integer
        Return Partner(pResult.RowTuples, RowTupleOf, iY, {iFrom}, {iTo}, pFirstDataCell.Y)
    End Function

    ''' <summary>As SetXxColumnPosition with both structures on the columns: from members (iFrom1, iFrom2) to (iTo1, iTo2).</summary>
    Public Function SetXxColumnStructPosition(ByVal iFrom1 As String, ByVal iFrom2 As String, ByVal iTo1 As String, ByVal iTo2 As String, ByVal iX As Integer) As Integer
        Return Partner(pResult.ColumnTuples, ColumnTupleOf, iX, {iFrom1, iFrom2}, {iTo1, iTo2}, pFirstDataCell.X)
    End Function

    Public Function SetXxRowStructPosition(ByVal iFrom1 As String, ByVal iFrom2 As String, ByVal iTo1 As String, ByVal iTo2 As String, ByVal iY As Integer) As Integer
        Return Partner(pResult.RowTuples, RowTupleOf, iY, {iFrom1, iFrom2}, {iTo1, iTo2}, pFirstDataCell.Y)
    End Function

    Private Function Partner(ByVal iTuples As List(Of BExResult.BExTuple), ByVal iTupleOf() As Integer, ByVal iIndex As Integer, ByVal iFrom() As String, ByVal iTo() As String, ByVal iFirst As Integer) As Integer
        If iIndex < 0 OrElse iIndex >= iTupleOf.Length OrElse iTupleOf(iIndex) < 0 Then Return 0
        Dim lKeys() As String = CType(iTuples(iTupleOf(iIndex)).Keys.Clone, String())
        Dim lReplaced As Integer = 0
        For lIndex As Integer = 0 To lKeys.Length - 1
            If lReplaced < iFrom.Length AndAlso lKeys(lIndex) = iFrom(lReplaced) Then
                lKeys(lIndex) = iTo(lReplaced)
                lReplaced += 1
            End If
        Next
        For lIndex As Integer = 0 To iTupleOf.Length - 1
            If iTupleOf(lIndex) >= 0 AndAlso iTuples(iTupleOf(lIndex)).Keys.SequenceEqual(lKeys) Then Return lIndex + 1
        Next
        Return 0
    End Function
#End Region

End Class
