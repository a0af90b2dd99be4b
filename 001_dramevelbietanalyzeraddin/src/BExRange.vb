''' <summary>
''' Takes a snapshot of an Excel range, and can write that snapshot into another range. The
''' constructor reads each cell's value, style and indent level into a grid of BexCellContent and
''' records where the source range started. The Cell indexer grows that grid as cells are requested.
''' FillRange clears the target and writes all values in one assignment. It applies styles through
''' BExConnect when formats are wanted and sets indents. Then it moves each stored shape so it keeps
''' its offset from its anchor cell, and calls AdjustRange. GetRange builds quoted sheet references
''' on BExConnect.ExcelApplication.
''' </summary>
<CLSCompliant(False)> Public Class BExRange

    ''' <summary>
    ''' One cell of the snapshot. Value and Style hold whatever the range returned, and FillRange
    ''' later converts both to String.
    ''' </summary>
    Public Class BexCellContent

        Private pValue As Object
        Public Property Value() As Object
            Get
                Return pValue
            End Get
            Set(ByVal Value As Object)
                pValue = Value
            End Set
        End Property

        Private pStyle As Object
        Public Property Style() As Object
            Get
                Return pStyle
            End Get
            Set(ByVal Value As Object)
                pStyle = Value
            End Set
        End Property

        Private pIndentLevel As Integer
        Public Property IndentLevel() As Integer
            Get
                Return pIndentLevel
            End Get
            Set(ByVal Value As Integer)
                pIndentLevel = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The source range address. FillRange resolves it again to measure where shapes sat relative
    ''' to their cells.
    ''' </summary>
    Private pAddress As String = Nothing
    Private pRows As Integer = 1
    Private pColumns As Integer = 1
    ''' <summary>
    ''' Row and column of the source's top-left cell, subtracted from each shape's TopLeftCell to
    ''' find its cell offset.
    ''' </summary>
    Private pTopLeftCellRow As Integer = 0
    Private pTopLeftCellColumn As Integer = 0
    Private pBottomRightCellRow As Integer = 0
    Private pBottomRightCellColumn As Integer = 0
    ''' <summary>
    ''' BExShape objects to move along with the content; Nothing means none.
    ''' </summary>
    Private pShapes As IList = Nothing
    ''' <summary>
    ''' A list of rows, each an ArrayList of BexCellContent, both indexed from 0.
    ''' </summary>
    Private pRangeContent As IList = New ArrayList


    ReadOnly Property Rows() As Integer
        Get
            Return pRows
        End Get
    End Property

    ReadOnly Property Columns() As Integer
        Get
            Return pColumns
        End Get
    End Property

    Default ReadOnly Property Cell(ByVal iRow As Integer, ByVal iColumn As Integer) As BexCellContent
        Get
            ' Rows and columns are 1-based here, and asking for a cell beyond the current size
            ' widens Rows or Columns so FillRange's loops include it.
            If iRow > pRows Then
                pRows = iRow
            End If

            If iColumn > pColumns Then
                pColumns = iColumn
            End If

            Dim row As Integer = iRow - 1
            Dim column As Integer = iColumn - 1
            Dim rowList As IList = Nothing

            ' Insert at iRow - 1 only works when iRow is at most Count + 1, so new rows must be
            ' reached in order. With one row, Cell(2, 1) adds a row but Cell(3, 1) throws.
            If pRangeContent.Count < iRow Then
                rowList = New ArrayList
                pRangeContent.Insert(row, rowList)
            Else
                rowList = CType(pRangeContent(row), ArrayList)
            End If


            Dim cellContent As BexCellContent = Nothing

            ' The same ordering rule holds for columns within a row, which the constructor's
            ' row-by-row, column-by-column loops satisfy.
            If rowList.Count < iColumn Then
                cellContent = New BexCellContent
                rowList.Insert(column, cellContent)
            Else
                cellContent = CType(rowList(column), BexCellContent)
            End If

            Return cellContent

        End Get
    End Property

    Public Shared Sub FillRange(ByVal iExcelItem As BExExcelItem, ByVal iRange As Object, ByVal iContent As BExRange, ByVal iDisplayFormats As Boolean)

        If iExcelItem Is Nothing Then
            Return
        End If

        If iRange Is Nothing Then
            Return
        End If

        If iContent Is Nothing Then
            Return
        End If

        ' Clear before filling, this removes comments
        iExcelItem.ClearRange(iRange, True, iDisplayFormats)

        ' The array takes its size from the target range, so iContent must fit inside iRange in
        ' both directions.
        Dim bexRangeValues(,) As String = CType(Array.CreateInstance(GetType(String), iRange.rows.count, iRange.columns.count), String(,))

        ' Write values
        For i As Integer = 1 To iContent.Rows
            For j As Integer = 1 To iContent.Columns
                Dim Cell As BexCellContent = iContent.Cell(i, j)


                bexRangeValues(i - 1, j - 1) = CType(Cell.Value, String)


                If iDisplayFormats Then
                    ' Styles are applied one cell at a time, by the target cell's address.
                    BExConnect.AssignStyle(iExcelItem.WorkbookName, iExcelItem.WorksheetName, iRange(i, j).Address, CType(Cell.Style, String))
                End If

                ' Indent levels are written whether or not formats are displayed.
                iRange(i, j).IndentLevel = Cell.IndentLevel

            Next
        Next i

        ' Writing the whole array at once sets every value in a single call instead of one call
        ' per cell.
        iRange.Value = bexRangeValues

        ' The stored source address is resolved on the target item's workbook and worksheet. Its
        ' cells give the reference positions for measuring each shape's offset.
        Dim oColumnHeaderRange As Object = GetRange(iExcelItem.WorkbookName, iExcelItem.WorksheetName, iContent.pAddress)

        ' Write Charts
        If Not iContent.pShapes Is Nothing Then
            For Each anObj As BExShape In iContent.pShapes
                Try ' fails if chart is not in range
                    ' A shape anchored at row 12 in content whose source started at row 10 gives
                    ' delta_Row 2, so its anchor becomes iRange(3, ...).
                    Dim delta_Row As Integer = anObj.Control.TopLeftCell.Row - iContent.pTopLeftCellRow
                    Dim delta_Column As Integer = anObj.Control.TopLeftCell.Column - iContent.pTopLeftCellColumn

                    Dim anchorCell As Object = iRange(1 + delta_Row, 1 + delta_Column)

                    Dim deltaTop As Double = anObj.Control.Top - oColumnHeaderRange(1 + delta_Row, 1 + delta_Column).Top
                    Dim deltaLeft As Double = anObj.Control.Left - oColumnHeaderRange(1 + delta_Row, 1 + delta_Column).Left

                    ' The shape keeps the same offset from its new anchor cell as it had from the
                    ' matching reference cell.
                    anObj.Control.Top = anchorCell.Top + deltaTop
                    anObj.Control.Left = anchorCell.Left + deltaLeft

                Catch
                End Try
            Next
        End If

        iExcelItem.AdjustRange(iRange, iContent.Rows, iContent.Columns)

       
    End Sub

    Public Shared Sub FillRange(ByVal iExcelItem As BExExcelItem, ByVal iRangeAddress As String, ByVal iContent As BExRange, ByVal iDisplayFormats As Boolean)
        ' Catch error when target range does not exist
        Try
            ' Any exception from the fill itself is swallowed as well, so the caller gets no
            ' signal that the fill failed.
            Dim target As Object = GetRange(iExcelItem.WorkbookName, iExcelItem.WorksheetName, iRangeAddress)

            BExRange.FillRange(iExcelItem, target, iContent, iDisplayFormats)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal iRange As Object, Optional ByVal iShapes As IList = Nothing, Optional ByVal iRangeValue As String = Nothing)
        pAddress = iRange.Address
        pTopLeftCellRow = iRange.Row
        pTopLeftCellColumn = iRange.Column

        pRows = iRange.Rows.Count
        pColumns = iRange.Columns.Count

        pShapes = iShapes

        For i As Integer = 1 To pRows
            For j As Integer = 1 To pColumns
                ' Visiting cells in row order builds the grid, as the Cell indexer requires.
                Dim cellContent As BexCellContent = Cell(i, j)

                ' IIf evaluates both arguments, so the cell value is read even when iRangeValue is
                ' given. In that case every cell stores that same string.
                cellContent.Value = IIf(iRangeValue Is Nothing, iRange(i, j).Value, iRangeValue)

                cellContent.Style = iRange(i, j).Style.Value

                cellContent.IndentLevel = iRange(i, j).IndentLevel

            Next
        Next
    End Sub

    Public Shared Function GetRange(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iAddress As String) As Object

        ' Apostrophes are doubled inside the quoted name, so workbook Book1 with sheet Bob's gives
        ' '[Book1]Bob''s'!A1.
        Return BExConnect.ExcelApplication.Range("'[" & iWorkbookName.Replace("'", "''") & "]" & iWorksheetName.Replace("'", "''") & "'!" & iAddress)

    End Function

    Public Shared Function GetRange(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iX1 As Integer, ByVal iX2 As Integer, ByVal iY1 As Integer, ByVal iY2 As Integer) As Object

        ' X values are columns and Y values rows, passed as Cells(row, column). The cells come
        ' from ExcelApplication.Cells, so the workbook and worksheet arguments are not read.
        Return BExConnect.ExcelApplication.Range(BExConnect.ExcelApplication.Cells(iY1, iX1), BExConnect.ExcelApplication.Cells(iY2, iX2))

    End Function
End Class
