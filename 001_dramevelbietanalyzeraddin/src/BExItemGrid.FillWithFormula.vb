' Fills the grid's worksheet range with formulas that read cells from its data provider or write
' them back, then turns those formulas into static values. FillGridWithFormulaFormatted builds a
' header row and first column from the visible structure members, with row members collected by
' EvaluateNode, and fills the body with formulas pointing at those headers.
' FillGridWithFormulaPivot walks the provider's result grid cell by cell. It writes header cells
' as text and data cells as get or set formulas. Their key arguments are literal keys or cell
' references built by GetDimensionAddress, which may point into the navigation pane found by
' getNavBlockForTheGrid. Both write the whole formula array in one assignment, retry cell by cell
' if the value conversion fails, and store the final address in RangeAddress.
#Const TRACE = True
Imports dramevel.bi.et.analyzer.common
Imports dramevel.bi.et.analyzer.api
Imports System.Globalization
Imports System.Security.Permissions
Imports System.Drawing
Imports System.Web.HttpUtility


Partial Public Class BExItemGrid
    Inherits BExExcelItem


#Region "New Formula Members"

#End Region

#Region "Old Formula members"

    'Indicates the list of items in the grid: 

#End Region

    'GridClipArea

#Region "FillGrid"

#Region "FillGridWithFormulaFormatted"

    Public Sub FillGridWithFormulaFormatted()

        Dim cellDataValue As Object
        Dim datarangeinternal As Object
        Dim sep As String = ","
        Dim firstDimRowNumber As String = ""

        Dim stmp As Double

        'List of Members for each column
        Dim members As ArrayList = New ArrayList()

        EvaluateNode(members)

        ' The array is one row and one column larger than the visible member counts, because index
        ' 0 holds the headers. For example, 3 visible rows and 4 visible columns give a 4 by 5
        ' array.
        Dim arrCommandsAll(0 To DataProvider.Request.Dimensions.StructureRows.Members.VisibleMemberCount, 0 To DataProvider.Request.Dimensions.StructureColumns.Members.VisibleMemberCount) As String


        arrCommandsAll.SetValue("", 0, 0)
        Dim m As BExMember
        Dim cellcount_k As Integer = 0
        ' Header formulas pass an empty row key. Each column is shifted left by the number of
        ' non-RightResult members met so far, so a member at Position 3 after one hidden member
        ' lands in array column 2.
        For Each m In DataProvider.Request.Dimensions.StructureColumns.Members
            If m.Visiblity = BExMember.BExVisibility.RightResult Then
                arrCommandsAll.SetValue("=BexGetCellData(""" & m.Member & """" & sep & """""" & sep & """" & CStr(DataProvider.Name) & """)", 0, m.Position - cellcount_k)
            Else
                cellcount_k += 1
            End If


        Next

        'add formulas for the first column
        cellcount_k = 0

        ' First-column formulas pass an empty column key and go to array row k+1, the row that the
        ' body loop below also uses for member k.
        For k As Integer = 0 To members.Count - 1
            If members(k).Visiblity = BExMember.BExVisibility.RightResult Then
                arrCommandsAll.SetValue("=BexGetCellData(""""" & sep & """" & members(k).Member & """" & sep & """" & DataProvider.Name & """" & ")", k + 1, 0)

            End If
        Next

        Dim leftPosition As Integer
        Dim cellcount_i As Integer = 0
        Dim cellcount_j As Integer = 1
        Dim formular_max_inputready_row As Integer = 0

        firstDimRowNumber = ""

        For k As Integer = 0 To members.Count - 1
            If members(k).Visiblity = BExMember.BExVisibility.RightResult Then

                leftPosition = 0
                ' cellcount_j is the sheet row of the current data row, starting at 2 under the
                ' header row. cellcount_i restarts at 1 and is raised before use, so the first
                ' visible column references sheet column 2.
                cellcount_j = cellcount_j + 1
                cellcount_i = 1
                For Each m In DataProvider.Request.Dimensions.StructureColumns.Members
                    If m.Visiblity = BExMember.BExVisibility.RightResult Then
                        cellcount_i = cellcount_i + 1

                        cellDataValue = DataProvider.GetCellDataFromXY(m.Member, members(k).Member)

                        ' With ReferenceKeys, both member keys are written into the formula as
                        ' literals. Otherwise the formula references the header cells, so it
                        ' follows any change to them.
                        If ReferenceKeys Then
                            arrCommandsAll.SetValue("=BexGetCellData(""" & m.Member & """" & sep & """" _
                                            & members(k).Member _
                                            & """" & sep & """" & DataProvider.Name & """)", k + 1, m.Position - leftPosition)
                        Else
                            If DataProvider.GetCellDataFromXYPlanning(m.Member, members(k).Member) Then
                                ' The value reaches TryParse as text in the user's culture, so it
                                ' is parsed with it. A value that fails to parse leaves stmp
                                ' at 0, so the formula writes 0.
                                Double.TryParse(cellDataValue, NumberStyles.Float, CultureInfo.CurrentCulture, stmp)

                                ' Address(True, False) fixes only the row, for example B$1, and
                                ' Address(False, True) fixes only the column, for example $A3.
                                ' Each formula therefore points at its column header in row 1 and
                                ' its row header in column 1.
                                arrCommandsAll.SetValue(("=BexSetData(" & stmp.ToString(CultureInfo.InvariantCulture) & sep _
                                    & """" & DataProvider.Name & """" & sep _
                                    & Range.cells(1, cellcount_i).Address(True, False) & sep _
                                                        & Range.cells(cellcount_j, 1).address(False, True) & ")"), k + 1, m.Position - leftPosition)

                            Else

                                arrCommandsAll.SetValue(("=BexGetData(""" & DataProvider.Name & """" & sep _
                                & Range.cells(1, cellcount_i).Address(True, False) & sep _
                                & Range.cells(cellcount_j, 1).address(False, True) & ")"), k + 1, m.Position - leftPosition)
                            End If
                        End If

                    Else
                        leftPosition = leftPosition + 1
                    End If
                Next


            Else
                formular_max_inputready_row = formular_max_inputready_row + 1
            End If
        Next

        'set the formula
        datarangeinternal = pGridClipArea.DataRange
        ' The whole two-dimensional array is assigned in a single call, one formula per cell.
        datarangeinternal.Formula = arrCommandsAll

        Try

            ' Assigning Value to itself replaces every formula with its computed result, leaving
            ' static values in the sheet.
            datarangeinternal.value = datarangeinternal.value
        Catch ex As Exception
            Trace.WriteLine("BExItemGrid.FillGridWithFormulaPivot: " & ex.Message)
            ' The fallback visits every cell of Range one at a time, so one failing cell does not
            ' stop the others. Each failure is logged with the cell's address and value.
            For Each c As Object In Range.Cells
                Try
                    c.value = c.value
                Catch ex2 As Exception
                    Trace.WriteLine("Cell: " & c.address & "  /  Cell Value: " & c.value)
                End Try
            Next
            Trace.Flush()
        End Try
        ' auto fit the columns
        If AutoFitEnabled() Then
            datarangeinternal.Columns.AutoFit()
        End If


        RangeAddress = datarangeinternal.Address

        list.Clear()

    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Collects, in row order, the row-axis member of each result row, reading the cell in column 1
    ''' and starting at row 1.
    ''' </summary>
    Private Sub EvaluateNode(pArraylist As ArrayList)

        Dim rowPoint As Point
        Dim member As BExMember = Nothing
        rowPoint = New Point()

        For i As Integer = 1 To CType(DataProvider.Result.Grid.Data, Object(,)).GetUpperBound(0)
            rowPoint.X = 1
            rowPoint.Y = i
            ' The axis settings do not change inside the loop. So either every row assigns member
            ' or none does, and with any other axis arrangement the list stays empty.
            If Me.DataProvider.Request.Dimensions.Structure1.Axis = BExDimension.BExAxis.asrows And DataProvider.Request.Dimensions.Structure2.Axis = BExDimension.BExAxis.ascolumns Then
                member = DataProvider.Result.Grid.Cell(rowPoint).Member2
            ElseIf DataProvider.Request.Dimensions.Structure1.Axis = BExDimension.BExAxis.ascolumns And _
                   DataProvider.Request.Dimensions.Structure2.Axis = BExDimension.BExAxis.asrows Then
                member = DataProvider.Result.Grid.Cell(rowPoint).Member1
            End If

            If Not member Is Nothing Then
                pArraylist.Add(member)
            End If

        Next
    End Sub

    ''' <summary>
    ''' The navigation pane that shows this grid's data provider, if the workbook has one.
    ''' </summary>
    Private Function getNavBlockForTheGrid() As BExItemNavBlock
        For Each lItem As BExItem In Application.Items
            ' Is compares references, so only a navigation pane holding this exact DataProvider
            ' instance matches, and the first one found is returned.
            If TypeOf lItem Is BExItemNavBlock AndAlso lItem.DataProvider Is DataProvider Then Return DirectCast(lItem, BExItemNavBlock)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The cell a formula reads a member key from: the grid's header cell (iRow, iColumn) in the
    ''' packed layout, that is less the iSkipped detail columns left out before it; for a
    ''' characteristic whose own column is left out (details on selection), its filter cell in the
    ''' navigation pane.
    ''' </summary>
    Private Function GetDimensionAddress(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iDimension As BExDimension, ByVal iNavBlock As BExItemNavBlock, ByVal iSkipped As Integer) As String
        If iDimension.DetailsOnSelection AndAlso iNavBlock IsNot Nothing AndAlso iNavBlock(iDimension.InfoObject) IsNot Nothing Then
            ' External:=True puts the workbook and sheet name in the address, so the reference
            ' still resolves from the grid's own sheet.
            Return iNavBlock(iDimension.InfoObject).Address(External:=True)
        End If
        ' Range.Cells is 1-based, hence the +1 on both indices. For example, iRow 0, iColumn 3 and
        ' iSkipped 1 give Cells(1, 3).
        Return Range.Cells(iRow + 1, iColumn - iSkipped + 1).Address
    End Function

    ''' <summary>
    ''' Builds one formula or text entry per result-grid cell, leaving out detail columns of
    ''' DetailsOnSelection dimensions, and writes them packed into the top-left of Range.
    ''' </summary>
    Private Sub FillGridWithFormulaPivot()

        Dim pDataRange As Object

        Dim bIsFirstColFormular As Boolean = False ' check if at least one cell in the first column contains a formular (necessary for comma separator handling) 
        Dim bIsFirstRowFormular As Boolean = False ' check if at least one cell in the first row contains a formular (necessary for comma separator handling) 

        Dim sFirstColumnFormular As String = ""
        Dim sFirstRowFormular As String = ""
        Dim sSeparator As String = ","
        Dim sStr As String
        Dim sCellValue As String
        Dim navBlock As BExItemNavBlock = getNavBlockForTheGrid()

        'save the column indices of all column dimensions
        Dim DimAxIdx As Hashtable = New Hashtable

        Dim iLeft As Integer = Range.column
        Dim firstCell As Point = DataProvider.Result.Grid.FirstDataCell

        ' If we leave out a detailed column, we need to reduce our array size
        Dim leftOffset As Integer

        ' Counts the columns that will be left out: those whose row-0 dimension is
        ' DetailsOnSelection, counted only when the grid has header rows (firstCell.Y > 0).
        For col As Integer = 0 To DataProvider.Result.Grid.Columns - 1
            Dim dimension As BExDimension = DataProvider.Result.Grid.CellDimension(New Point(col, 0))

            If Not dimension Is Nothing Then
                If firstCell.Y > 0 Then
                    If dimension.DetailsOnSelection Then
                        leftOffset += 1
                    End If
                End If
            End If
        Next

        ' The width is reduced by leftOffset, so the array has exactly as many columns as are
        ' written.
        Dim arrCommands(0 To DataProvider.Result.Grid.Rows - 1, 0 To DataProvider.Result.Grid.Columns - 1 - leftOffset) As String
        Dim iTop As Integer = Range.row
        Dim iCol As Integer = 0

        For col As Integer = 0 To DataProvider.Result.Grid.Columns - 1

            Dim dimension As BExDimension = DataProvider.Result.Grid.CellDimension(New Point(col, 0))

            If Not dimension Is Nothing Then
                ' For each dimension, at its first column, records how many columns were left out
                ' before it. This count is later passed as iSkipped when locating that dimension's
                ' header cell.
                If Not DimAxIdx.Contains(dimension) Then
                    DimAxIdx.Add(dimension, iCol)
                End If
            End If

            If Not dimension Is Nothing Then
                If firstCell.Y > 0 Then
                    ' A left-out column takes no array column. Raising iCol shifts every later
                    ' column one place left.
                    If dimension.DetailsOnSelection Then
                        iCol += 1
                        Continue For
                    End If
                End If
            End If

            For row As Integer = 0 To DataProvider.Result.Grid.Rows - 1

                Dim sCellDimension As String

                ' Cells above or left of the first data cell are header text, not formulas.
                If col < firstCell.X Or row < firstCell.Y Then

                    ' if the comma and the digit number separators are the same we need to add a "'" character
                    ' in order to get the correct value in the cell


                    sCellDimension = CStr(DataProvider.Result.Grid.Data(col, row))
                    If Not sCellDimension.StartsWith("'") Then
                        sCellDimension = "'" + sCellDimension

                    End If

                    sCellDimension = "'" + sCellDimension

                Else
                    Dim dimAdr As String

                    ' Without header rows there are no row-side keys to pass.
                    If firstCell.Y = 0 Then
                        sFirstColumnFormular = ""
                    Else
                        sFirstColumnFormular = ""

                        ' Keys are built only while the column is inside the sheet's column limit.
                        ' Each key must also sit above the sheet's row limit.
                        If (iLeft + col) < Application.MaxCol Then

                            For Each axisIndex As BExGrid.BExAxisIndexDimension In DataProvider.Result.Grid.RowDimensionIndices
                                If Not axisIndex.IsRepetition Then
                                    ' This flag is never reset. Once any data cell has a row-side
                                    ' key, every later formula includes that argument block.
                                    bIsFirstColFormular = True
                                    If (iTop + axisIndex.Index) < Application.MaxRow - 1 Then
                                        If ReferenceKeys Then
                                            ' The literal key is taken from that header row in the
                                            ' same grid column.
                                            dimAdr = """" + DataProvider.Result.Grid.CellValue(New Point(col, axisIndex.Index)) + """"
                                        Else
                                            ' iCol, the number of columns left out so far, turns
                                            ' the grid column into the packed sheet column.
                                            dimAdr = GetDimensionAddress(axisIndex.Index, col, axisIndex.Dimension, navBlock, iCol)
                                        End If
                                        If sFirstColumnFormular = "" Then
                                            sFirstColumnFormular = dimAdr
                                        Else
                                            sFirstColumnFormular = sFirstColumnFormular & sSeparator & dimAdr
                                        End If
                                    End If


                                End If
                            Next

                        End If

                        ' An empty string literal keeps the argument in place when no key was
                        ' added.
                        If sFirstColumnFormular = "" Then sFirstColumnFormular = """"""

                    End If

                    If firstCell.X = 0 Then
                        sFirstRowFormular = ""
                    Else
                        sFirstRowFormular = ""
                        If (iTop + row) < Application.MaxRow Then
                            For Each axisIndex As BExGrid.BExAxisIndexDimension In DataProvider.Result.Grid.ColumnDimensionIndices



                                ' Unlike the row-side flag, this one is set even for repetition
                                ' entries, before the limit and repetition checks.
                                bIsFirstRowFormular = True
                                If (iLeft + axisIndex.Index) < Application.MaxCol - 1 Then
                                    If Not axisIndex.IsRepetition Then
                                        If ReferenceKeys Then
                                            dimAdr = """" + DataProvider.Result.Grid.CellValue(New Point(axisIndex.Index, row)) + """"
                                        Else
                                            ' The skip count stored for this dimension's first
                                            ' column locates its header cell in the packed layout.
                                            dimAdr = GetDimensionAddress(row, axisIndex.Index, axisIndex.Dimension, navBlock, DimAxIdx(axisIndex.Dimension))
                                        End If
                                        If sFirstRowFormular = "" Then
                                            sFirstRowFormular = dimAdr
                                        Else
                                            sFirstRowFormular = sFirstRowFormular & sSeparator & dimAdr

                                        End If
                                    End If
                                End If


                            Next
                        End If

                        If sFirstRowFormular = "" Then
                            sFirstRowFormular = """"""
                        End If
                    End If

                    ' Inputable cells get the set-data prefix followed by the numeric value and a
                    ' separator. Other cells get the get-data prefix alone.
                    If DataProvider.Result.Grid.Inputable(col, row) Then
                        sStr = cSetData
                        ' The current culture's group separator is removed before parsing with
                        ' the current culture's symbols, e.g. "1,234.5" under en-US becomes 1234.5.
                        ' Empty or unparseable values pass an empty string literal instead.
                        sCellValue = DataProvider.Result.Grid.Data(col, row).ToString().Replace(CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
                        If sCellValue = "" Then
                            sStr = sStr & """""" & sSeparator
                        Else
                            Dim numericValue As Double = 0
                            If Double.TryParse(sCellValue, NumberStyles.Float, CultureInfo.CurrentCulture, numericValue) Then
                                ' The invariant culture writes the number with a period decimal,
                                ' independent of the user's locale.
                                sStr = sStr & numericValue.ToString(CultureInfo.InvariantCulture) & sSeparator
                            Else
                                sStr = sStr & """""" & sSeparator
                            End If
                        End If
                    Else
                        sStr = cGetData
                    End If

                    ' The argument list depends on which key blocks have been seen so far:
                    ' provider name, then row-side keys, then column-side keys, and finally a
                    ' closing parenthesis.
                    If bIsFirstRowFormular Then
                        If bIsFirstColFormular Then
                            sCellDimension = "=" + sStr & """" & DataProvider.Name & """" & sSeparator & sFirstColumnFormular & sSeparator & sFirstRowFormular & ")"
                        Else
                            sCellDimension = "=" + sStr & """" & DataProvider.Name & """" & sSeparator & sFirstRowFormular & ")"

                        End If
                    Else

                        If bIsFirstColFormular Then
                            sCellDimension = "=" + sStr & """" & DataProvider.Name & """" & sSeparator & sFirstColumnFormular & ")"
                        Else
                            sCellDimension = "=" + sStr & """" & DataProvider.Name & """)"
                        End If

                    End If

                End If

                ' Example: with grid column 1 left out, grid column 2 is written to array column
                ' 1, because col 2 minus iCol 1 is 1.
                arrCommands.SetValue(sCellDimension, row, col - iCol)

            Next

        Next

        ' The target range spans Rows by (Columns - leftOffset) from the grid's top-left cell,
        ' matching the array exactly.
        pDataRange = Worksheet.Range(Range.Cells(1, 1), Range.Cells(DataProvider.Result.Grid.Rows, DataProvider.Result.Grid.Columns - leftOffset))

        pDataRange.Formula = arrCommands

        Try
            ' Replaces the formulas with their results. On failure, the handler below retries each
            ' cell of Range separately and logs the cells that still fail.
            pDataRange.value = pDataRange.value
        Catch ex As Exception
            Trace.WriteLine("BExItemGrid.FillGridWithFormulaPivot: " & ex.Message)
            For Each c As Object In Range.Cells
                Try
                    c.value = c.value
                Catch ex2 As Exception
                    Trace.WriteLine("Cell: " & c.address & "  /  Cell Value: " & c.value)
                End Try
            Next
            Trace.Flush()
        End Try

        ' Stores the packed range's address, which is smaller than the full grid when detail
        ' columns were left out.
        RangeAddress = pDataRange.Address

    End Sub


End Class
