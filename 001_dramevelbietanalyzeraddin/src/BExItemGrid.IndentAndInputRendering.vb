' Applies hierarchy indentation and input formatting to the Excel cells of a grid item.
' PrepareRender first flags which header cells carry hierarchy or sort icons. RenderIndentAndInput
' then walks every clip part of pGridClipArea, sets indent levels or line-feed prefixes from the
' result grid's hierarchy levels, and locks cells that take no input when protection is on. When
' pFormat is set, it then styles the new-lines row and merges inputable key-figure cells into
' rectangles that are sent as one batch of formats. Clip-part coordinates are 1-based, while calls
' into DataProvider.Result.Grid take 0-based ones.
Option Strict Off
Option Explicit On
Imports BExBuf = dramevel.bi.et.analyzer.buffer.api
Imports BExAPI = dramevel.bi.et.analyzer.api
Imports BExGeneratedAll = dramevel.bi.et.analyzer.generated.all
Imports System
Imports System.Diagnostics
Imports dramevel.bi.et.analyzer
Partial Public Class BExItemGrid
    Inherits dramevel.bi.et.analyzer.addin.BExExcelItem

#Region " Private Member "

#End Region

    ''' <summary>
    ''' Reads the icon flag arrays filled by PrepareRender, so that method has to run first for the
    ''' current result. An index past those arrays raises IndexOutOfRangeException, which the inner
    ''' catch only logs.
    ''' </summary>
    Private Sub RenderIndentAndInput(ByVal iSheet As Object)
        Dim iElemX, iElemY As Integer
        Dim cClipPart As BExGridClipPart
        Dim oCell As Object
        Dim oRange As Object
        Dim iStartRow, iStartCol As Integer
        Dim iFormula As Boolean
        Dim iTLevel As Integer
        Dim pHasInput As Boolean
        Dim vStartCoordinatesInClip As System.Drawing.Point
        Dim iFirstClipX As Integer, iFirstClipY As Integer
        Dim pCellCoordinate As System.Drawing.Point = New System.Drawing.Point
        Dim cellType As BExAPI.BExGrid.BExCellType
        Dim formats As BExAPI.BExFormat()

        oRange = pGridClipArea.ItemRange
        iStartCol = oRange.row
        iStartRow = oRange.Column
        ' Cell locking further down happens only when the item is protected.
        iFormula = pProtection


        For Each cClipPart In pGridClipArea.GetClipParts
            ' Maps the clip part's top-left grid element to its position inside the item range, so
            ' sheet cells can be addressed relative to that corner.
            vStartCoordinatesInClip = pGridClipArea.GetCoordinatesInRange(cClipPart.P1.X, cClipPart.P1.Y)

            ' Sheet column of the clip part's first element: range offset plus the clip area's
            ' left edge, minus one because both are 1-based. For example, an offset of 3 with X1 =
            ' 2 gives column 4.
            iFirstClipX = vStartCoordinatesInClip.X + pGridClipArea.X1 - 1
            iFirstClipY = vStartCoordinatesInClip.Y + pGridClipArea.Y1 - 1

            For iElemY = cClipPart.P1.Y To cClipPart.P2.Y
                For iElemX = cClipPart.P1.X To cClipPart.P2.X

                    ' The result grid is 0-based, so the 1-based element index is shifted down by
                    ' one.
                    pCellCoordinate.X = iElemX - 1
                    pCellCoordinate.Y = iElemY - 1

                    ' Reset for each cell so the locking step below knows whether the cell still
                    ' has to be fetched.
                    oCell = Nothing
                    Try
                        ' A level of 0 means the cell gets no indent handling at all.
                        iTLevel = DataProvider.Result.Grid.TLevel(pCellCoordinate.X, pCellCoordinate.Y, pDisplaySortIcons)
                        If iTLevel <> 0 Then

                            oCell = iSheet.Cells(iFirstClipY + iElemY - cClipPart.P1.Y, iFirstClipX + iElemX - cClipPart.P1.X)

                            ' Every cell with a nonzero level is indented at least once; the
                            ' row-axis branch below may still overwrite this, down to 0.
                            If oCell.IndentLevel < 1 Then
                                oCell.IndentLevel = 1
                            End If

                            If Not DataProvider.Result.Grid.CellDimension(pCellCoordinate) Is Nothing Then

                                If DataProvider.Result.Grid.CellDimension(pCellCoordinate).Axis = BExAPI.BExDimension.BExAxis.COLUMN Then
                                    If iTLevel > 1 AndAlso _
                                           (DataProvider.Result.Grid.CellDimension(pCellCoordinate).HierarchyActive OrElse _
                                             DataProvider.Request.Properties.UniversalHierarchyOnColumns) Then

                                        ' The indent is skipped when the server flag
                                        ' ANA_HORHIER_NOINDENT is set to "X".
                                        If Not BExAPI.BExUtil.CheckServerFlag("ANA_HORHIER_NOINDENT", "X", True) Then

                                            ' Column headers cannot use IndentLevel for vertical
                                            ' depth, so the level is shown as leading line feeds.
                                            ' For example, level 3 adds two Chr(10) characters.
                                            ' The apostrophe keeps Excel from reading the value as
                                            ' a number or formula, and WrapText is turned off.
                                            oCell.Value = "'" & New String(Chr(10), iTLevel - 1) & oCell.Value
                                            oCell.WrapText = False
                                        End If
                                    End If

                                    ' A column header showing both a hierarchy icon and a sort
                                    ' icon is indented to 2 to leave room for them.
                                    If pCellContainsHierIconArray(pCellCoordinate.X, pCellCoordinate.Y) AndAlso _
                                        pCellContainsSortIconArray(pCellCoordinate.X, pCellCoordinate.Y) Then

                                        oCell.IndentLevel = 2
                                    End If
                                Else  ' BExAPI.BExDimension.BExAxis.ROW
                                    cellType = DataProvider.Result.Grid.CellType(pCellCoordinate)

                                    If DataProvider.Result.Grid.CellDimension(pCellCoordinate).HierarchyActive OrElse _
                                             DataProvider.Request.Properties.UniversalHierarchyOnRows Then

                                        ' With an active hierarchy, data, sum, total and subtotal
                                        ' cells on rows go one level deeper than their level
                                        ' reports.
                                        If cellType = BExAPI.BExGrid.BExCellType.DataCell _
                                            Or cellType = BExAPI.BExGrid.BExCellType.Sum _
                                            Or cellType = BExAPI.BExGrid.BExCellType.Total _
                                            Or cellType = BExAPI.BExGrid.BExCellType.SubTotal Then
                                            iTLevel += 1
                                        End If
                                    End If

                                    If Not DataProvider.Result.Grid.CellDimension(pCellCoordinate).CurrentHierarchy Is Nothing Then
                                        Try
                                            ' Only this single cell's formats are read. Any
                                            ' failure is ignored and leaves the level unchanged.
                                            formats = DataProvider.Result.Formats.SubSet(pCellCoordinate.X, pCellCoordinate.Y, pCellCoordinate.X, pCellCoordinate.Y)

                                            For Each format As BExAPI.BExFormat In formats
                                                ' A cell styled SAPBEXaggItem gets indent 0,
                                                ' overriding the minimum of 1 set above.
                                                If format.Style = "SAPBEXaggItem" Then iTLevel = 0
                                            Next
                                        Catch ex As Exception
                                        End Try
                                    End If

                                    ' Levels up to 14 are used as they are. From 15 up, the level
                                    ' is kept only when BExConnect reports at least the version in
                                    ' cExcel2007Version; otherwise it is capped at 15, so level 20
                                    ' becomes 15.
                                    If iTLevel < 15 Then
                                        oCell.IndentLevel = iTLevel
                                    Else
                                        oCell.IndentLevel = IIf(BExConnect.ExcelVersion >= BExExcelApplication.cExcel2007Version, iTLevel, 15)
                                    End If
                                End If
                            End If
                        End If
                    Catch e As System.Runtime.InteropServices.COMException
                        ' COM failures on one cell are logged and the loop moves on to the next
                        ' cell.
                        Trace.WriteLine("BExItemGrid.RenderIndentAndInput 01: " & e.Message)
                    Catch ioor As IndexOutOfRangeException
                        Trace.WriteLine("BExItemGrid.RenderIndentAndInput: " & ioor.Message)
                    End Try

                    ' Input capability is read for every cell, including those with level 0 that
                    ' skipped the indent block.
                    pHasInput = DataProvider.Result.Grid.Inputable(iElemX - 1, iElemY - 1)
                    If iFormula Then
                        Try
                            If oCell Is Nothing Then
                                ' The cell is fetched here when the indent step never did, either
                                ' because the level was 0 or because an exception came before the
                                ' fetch.
                                oCell = iSheet.Cells(iFirstClipY + iElemY - cClipPart.P1.Y, iFirstClipX + iElemX - cClipPart.P1.X)
                            End If

                            If iFormula Then
                                ' On a protected sheet, inputable cells are unlocked and all other
                                ' cells are locked.
                                oCell.locked = Not pHasInput
                            End If
                        Catch e As System.Runtime.InteropServices.COMException
                            Trace.WriteLine("BExItemGrid.RenderIndentAndInput: " _
                                                & "Couldn't set lock propertye iSheet.Cells(: " & iFirstClipX + iElemY - 1 &
                            ", " & iFirstClipY + iElemX - 1 & ")")
                        End Try
                    End If
                Next
            Next
        Next
        ' Input styling runs only after all clip parts are indented and locked.
        If pFormat Then
            RenderInputLineValid()
            RenderBuildInputBorderRectangles()
        End If
    End Sub

    ''' <summary>
    ''' Grows a rectangle from 1-based element (iX, iY): its width is the run of inputable cells in
    ''' that row, and its height is the number of following rows that are inputable across that
    ''' whole width. Its X and Y are sheet coordinates, but Width and Height count grid cells.
    ''' </summary>
    Private Function RenderBordersBuildRectangle(ByVal iY As Integer, ByVal iX As Integer, ByRef cCellArray As System.Array, ByVal iMaxX As Integer, ByVal iMaxY As Integer) As System.Drawing.Rectangle
        Dim iYY, iXX, iRectangleWidth As Integer, iEqualoutputRow As Integer
        Dim oRectStart As System.Drawing.Point
        Dim Product As System.Drawing.Rectangle
        Dim pCellCoord As System.Drawing.Point = New System.Drawing.Point
        Dim pEqual As Boolean
        Dim pCellCoordList As ArrayList 'of Point

        ' The position comes from the sheet mapping, while the extent below is counted in grid
        ' elements.
        oRectStart = pGridClipArea.GetCoordinatesInSheet(iX, iY)

        'Align rectangle
        Product.X = oRectStart.X
        Product.Y = oRectStart.Y

        'First determine the number of equal cells in X direction
        For iXX = iX To iMaxX
            ' Counts consecutive inputable cells to the right, stopping at the first non-input
            ' cell or at iMaxX.
            If DataProvider.Result.Grid.Inputable(iXX - 1, iY - 1) Then iRectangleWidth += 1 Else Exit For
        Next

        ' Returns an empty rectangle (width 0), which the caller drops.
        If iRectangleWidth = 0 Then Exit Function
        pEqual = True
        pCellCoordList = New ArrayList

        'Then check if the rest rows have equal number of equal cells
        For iYY = iY To iMaxY
            pCellCoordList.Clear()

            ' The first row always passes, because the width was measured on it.
            For iXX = iX To iX + iRectangleWidth - 1
                If Not DataProvider.Result.Grid.Inputable(iXX - 1, iYY - 1) Then
                    pEqual = False
                Else
                    pCellCoord.X = iXX - 1
                    pCellCoord.Y = iYY - 1
                    pCellCoordList.Add(pCellCoord)
                End If
            Next

            ' A row that is not fully inputable ends the rectangle, and its cells stay unmarked so
            ' a later rectangle can start there.
            If Not pEqual Then Exit For

            'Set cellMap fields for all added cells in this row
            For Each pCellCoord In pCellCoordList
                ' Marks the covered cells in the caller's shared array (0-based), so the caller
                ' starts no second rectangle on them.
                If Not cCellArray(pCellCoord.X, pCellCoord.Y) Then cCellArray(pCellCoord.X, pCellCoord.Y) = True
            Next

            iEqualoutputRow += 1
        Next

        ' For example, inputable columns 2–4 in rows 1 and 2, with column 3 not inputable in row
        ' 3, give width 3 and height 2.
        Product.Width = iRectangleWidth
        Product.Height = iEqualoutputRow

        Return Product
    End Function

    ''' <summary>
    ''' Styles the cells where new lines can be typed as input cells: the row under the grid when
    ''' new lines are entered below it (remembered so the next render clears it), otherwise the
    ''' clip area's own new-lines range.
    ''' </summary>
    Private Sub RenderInputLineValid()
        Dim lNewLines As Object = Nothing
        If pGridClipArea.areNewLinesExternRequested Then
            lNewLines = pGridClipArea.ItemSheet.Range(pGridClipArea.ItemSheet.Cells(pGridClipArea.Y2 + 1, pGridClipArea.X1), pGridClipArea.ItemSheet.Cells(pGridClipArea.Y2 + 1, pGridClipArea.X2))
            pRangeOfNewLines = lNewLines.Address
            pNewLinesDrawn = True
        ElseIf pGridClipArea.areNewLinesInternallyActive Then
            lNewLines = pGridClipArea.DataRangeNew
        End If
        If lNewLines IsNot Nothing Then lNewLines.Style = BExAPI.BExFormat.BExStyle.SAPBEXinputData.ToString()
    End Sub

    ''' <summary>
    ''' Removes the item's icon shapes and the clip area's scroll bar before a new render.
    ''' </summary>
    Friend Sub RenderRemoveOldShapes()
        ClearShapes()
        pGridClipArea.RenderNoScrollBar()
    End Sub

    Private Sub RenderBuildInputBorderRectangles()
        Dim cCellArray As System.Array
        Dim aInputRectangleList As ArrayList  'of Rectangles
        Dim iY, iX As Integer
        Dim pInputRectangle As System.Drawing.Rectangle
        Dim pCellCoord As System.Drawing.Point
        Dim vPattern As Object
        Dim cClipPart As BExGridClipPart
        Dim pFormatList As New ArrayList

        ' Coverage map indexed as (column, row), 0-based, over the whole result grid.
        cCellArray = System.Array.CreateInstance(GetType(Boolean), DataProvider.Result.Grid.Columns, DataProvider.Result.Grid.Rows)
        aInputRectangleList = New ArrayList

        cClipPart = pGridClipArea.ClipPartKeyFigure
        ' Without a key-figure clip part, nothing is formatted.
        If cClipPart Is Nothing Then Exit Sub

        'Build rectangles from all possible input cells
        For iY = cClipPart.P1.Y To cClipPart.P2.Y
            ' In Expanded input mode the scan stops at once, so FormatRanges receives an empty
            ' list.
            If DataProvider.Request.State.Input = BExAPI.BExState.BExInputMode.Expanded Then Exit For

            For iX = cClipPart.P1.X To cClipPart.P2.X
                ' Only ReadWrite mode turns inputable cells into rectangles.
                If DataProvider.Request.State.Input = BExAPI.BExState.BExInputMode.ReadWrite AndAlso _
                    DataProvider.Result.Grid.Inputable(iX - 1, iY - 1) Then

                    pCellCoord.X = iX - 1
                    pCellCoord.Y = iY - 1

                    ' Cells already covered by an earlier rectangle are skipped, so the row-major
                    ' scan splits the input area into rectangles that do not overlap.
                    If Not cCellArray(pCellCoord.X, pCellCoord.Y) Then
                        pInputRectangle = RenderBordersBuildRectangle(iY, iX, cCellArray, cClipPart.P2.X, cClipPart.P2.Y)

                        If pInputRectangle.Width > 0 Then
                            aInputRectangleList.Add(pInputRectangle)
                        End If
                    End If
                End If
            Next
        Next

        For Each pInputRectangle In aInputRectangleList
            vPattern = pGridClipArea.ItemSheet.range(pGridClipArea.ItemSheet.cells(pInputRectangle.Y, pInputRectangle.X), pGridClipArea.ItemSheet.cells(pInputRectangle.Y + pInputRectangle.Height - 1, pInputRectangle.X + pInputRectangle.Width - 1))

            Try
                Dim pFormat As BExAPI.BExFormat
                pFormat = New BExAPI.BExFormat(BExAPI.BExFormat.BExStyle.SAPBEXinputData.ToString(), "")
                ' The inclusive end coordinates are start + size - 1; for example, X = 5 with
                ' Width 3 gives X2 = 7.
                pFormat.X1 = pInputRectangle.X
                pFormat.X2 = pInputRectangle.X + pInputRectangle.Width - 1
                pFormat.Y1 = pInputRectangle.Y
                pFormat.Y2 = pInputRectangle.Y + pInputRectangle.Height - 1
                pFormatList.Add(pFormat)

            Catch e As System.Runtime.InteropServices.COMException
                Trace.WriteLine("BExItemGrid.RenderInputBurderRectangles: " + e.Message)
            End Try

        Next
        ' All rectangles are sent in one call, using the workbook and sheet names.
        BExConnect.FormatRanges(Application.Workbook.name, Worksheet.name, "A1", pFormatList.ToArray(GetType(BExAPI.BExFormat)))
    End Sub


    ''' <summary>
    ''' Fills the hierarchy-icon and sort-icon flag arrays read by RenderIndentAndInput.
    ''' </summary>
    Private Sub PrepareRender()


         ' The arrays cover only rows above the first data cell, or the whole grid when there is
         ' no data cell (Y = -1).
         If DataProvider.Result.Grid.FirstDataCell.Y > -1 Then
            pCellContainsIconYSize = DataProvider.Result.Grid.FirstDataCell.Y
        Else
            pCellContainsIconYSize = DataProvider.Result.Grid.Rows
        End If

        pCellContainsSortIconArray = System.Array.CreateInstance(GetType(Boolean), DataProvider.Result.Grid.Columns, pCellContainsIconYSize)
        pCellContainsHierIconArray = System.Array.CreateInstance(GetType(Boolean), DataProvider.Result.Grid.Columns, pCellContainsIconYSize)

        For Each pSymbol As BExAPI.BExSymbol In DataProvider.Result.Symbols
            ' Symbols outside the visible part of the clip area are ignored.
            If Not pGridClipArea.isGridModelCellVisible(pSymbol.X, pSymbol.Y) Then Continue For
            ' Symbols on or below the first data row fall outside the arrays and are skipped.
            If pSymbol.Coordinate.Y >= pCellContainsIconYSize Then
                ' Do nothing
            Else
                Try
                    ' Expand, collapse and filter symbols count as hierarchy icons, and all sort
                    ' directions count as sort icons. COM errors are ignored.
                    Select Case pSymbol.Type
                        Case BExAPI.BExSymbol.SymbolType.expand, BExAPI.BExSymbol.SymbolType.collapse, BExAPI.BExSymbol.SymbolType.filter
                            pCellContainsHierIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                        Case BExAPI.BExSymbol.SymbolType.ascending
                            pCellContainsSortIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                        Case BExAPI.BExSymbol.SymbolType.descending
                            pCellContainsSortIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                        Case BExAPI.BExSymbol.SymbolType.up
                            ' In this case only one sort icon is displayed
                            pCellContainsSortIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                        Case BExAPI.BExSymbol.SymbolType.down
                            pCellContainsSortIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                        Case BExAPI.BExSymbol.SymbolType.both
                            ' In this case only one sort icon is displayed
                            pCellContainsSortIconArray(pSymbol.Coordinate.X, pSymbol.Coordinate.Y) = True
                    End Select
                Catch e As System.Runtime.InteropServices.COMException
                End Try
            End If
        Next
    End Sub

End Class
