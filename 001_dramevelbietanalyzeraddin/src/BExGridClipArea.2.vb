' Lays a data provider's grid result out on a worksheet area and keeps the layout, the scroll
' position and typed-in new lines in step with each other. Per axis, the inherited clip mode
' decides the area's size: Full shows the whole grid, Clip keeps the item's own size, and Scroll
' or ScrollKeepLead show a window moved by pOffsetX/pOffsetY. RecalcBuffer derives the item, data,
' scroll-bar, existing-data and new-line ranges. The four ClipPart properties and the coordinate
' functions read those ranges to map between grid-model, range-relative and sheet positions. Each
' scroll override saves typed new lines, changes an offset and then recalculates and re-renders.
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.NativeAPI
Imports System.Runtime.InteropServices

''' <summary>
''' oItem, oClipModeX, oClipModeY and ClipModeX are used here but not declared in this class, so
''' they come from BExClipAreaAbstract. Every range-valued field stays Nothing until RecalcBuffer
''' succeeds.
''' </summary>
<System.CLSCompliant(False)> Public Class BExGridClipArea
    Inherits BExClipAreaAbstract
    Implements IBExGridClipArea

#Region "Constructor"
    ''' <summary>
    ''' Only hands the grid item to the base class. X1, Y1, the ClipPart properties and the
    ''' conversions all read pItemRange, so RecalcBuffer must run before any of them.
    ''' </summary>
    Public Sub New(ByVal iItem As BExItemGrid)
        MyBase.New(iItem)
    End Sub
#End Region
    ''' <summary>
    ''' Returns the smaller argument; equal arguments return iX, which is the same value.
    ''' </summary>
    Protected Shared Function Min(iX As Int32, iY As Int32) As Int32
        If (iX > iY) Then
            Return iY
        End If
        Return iX
    End Function

#Region "Class Variables"
    ''' <summary>
    ''' Maps a grid-model Drawing.Point to a ChangeLogEntry. Point compares by X and Y, so one key
    ''' exists per model cell. The table is Nothing until clearExistingCellsChangeLog creates it,
    ''' and updatedChangeLog and renderChangeLogToGrid both need it to exist.
    ''' </summary>
    Private pChangeLog As Hashtable

    ''' <summary>
    ''' Whole sheet area of the item, including the last row when a scroll bar is shown; it is
    ''' rebuilt by each RecalcBuffer.
    ''' </summary>
    Private pItemRange As Object
    Private pItemSheet As Object
    ''' <summary>
    ''' Same as pItemRange, minus its last row when a scroll bar is visible; it holds data plus
    ''' new-line rows.
    ''' </summary>
    Private pDataRange As Object
    ''' <summary>
    ''' Last row of the item area, spanning its full width.
    ''' </summary>
    Private pScrollRange As Object
    ''' <summary>
    ''' Runs from the item's top-left cell to the sheet cell of the largest visible model column and
    ''' row; it is Nothing when no clip part is visible.
    ''' </summary>
    Private pDataRangeExisting As Object
    ''' <summary>
    ''' Data-range rows below pDataRangeExisting, meant for new lines. It is the whole data range
    ''' when no part is visible, and Nothing when the existing cells reach the bottom.
    ''' </summary>
    Private pDataRangeNew As Object

    Private pScrollY As Boolean
    Private pScrollX As Boolean
    Private pNewLines As Boolean
    ''' <summary>
    ''' Rows reserved under the grid for new-line input: 5 when new lines are supported, cut to 1 in
    ''' Full Y mode without a horizontal scroll bar. getYBottom and ScrollBottom subtract it.
    ''' </summary>
    Private pYAddDueToNewLines As Int32
    ''' <summary>
    ''' Count of model columns or rows scrolled past. In ScrollKeepLead the lead columns or rows are
    ''' not shifted by it. RecalcBuffer resets it to 0 when it points past the grid.
    ''' </summary>
    Private pOffsetX As Int32 = 0
    Private pOffsetY As Int32 = 0
    ''' <summary>
    ''' Clip modes seen at the last SetAttributes; an offset is reset only when its axis mode
    ''' actually changes.
    ''' </summary>
    Private pOldClipModeX As ClipMode = ClipMode.Full
    Private pOldClipModeY As ClipMode = ClipMode.Full
    Private pCurrentlyScrolling As Boolean
    ''' <summary>
    ''' One Object() per new line, each Grid.Columns entries long and indexed by zero-based model
    ''' column. List index 0 is the first line below the grid, so line n sits at index n-1.
    ''' </summary>
    Private pNewLinesData As ArrayList = New ArrayList()
#End Region
    Friend ReadOnly Property ItemRange As Object Implements IBExGridClipArea.ItemRange
        Get
            Return pItemRange
        End Get
    End Property
    Friend ReadOnly Property ItemSheet As Object Implements IBExGridClipArea.ItemSheet
        Get
            Return pItemSheet
        End Get
    End Property
    Friend ReadOnly Property DataRange As Object Implements IBExGridClipArea.DataRange
        Get
            Return pDataRange
        End Get
    End Property
    Friend ReadOnly Property DataRangeExisting As Object Implements IBExGridClipArea.DataRangeExisting
        Get
            Return pDataRangeExisting
        End Get
    End Property
    Friend ReadOnly Property DataRangeNew As Object Implements IBExGridClipArea.DataRangeNew
        Get
            Return pDataRangeNew
        End Get
    End Property
    Friend Overrides ReadOnly Property ScrollRange As Object
        Get
            Return pScrollRange
        End Get
    End Property

    ''' <summary>
    ''' True when either axis scrolls. In that case RecalcBuffer keeps the last item row for the
    ''' scroll bar, and the row-span helpers take one row off the usable height.
    ''' </summary>
    Friend Overrides ReadOnly Property isScrollBarVisible As Boolean
        Get
            Return pScrollX Or pScrollY
        End Get
    End Property

    ''' <summary>
    ''' Sheet column of the item's top-left cell. X1/Y1/X2/Y2 give the item rectangle in one-based
    ''' sheet coordinates; for example, C5:F9 gives 3, 5, 6 and 9.
    ''' </summary>
    Friend ReadOnly Property X1 As Int32 Implements IBExGridClipArea.X1
        Get
            Return pItemRange.column
        End Get
    End Property
    Friend ReadOnly Property Y1 As Int32 Implements IBExGridClipArea.Y1
        Get
            Return pItemRange.row
        End Get
    End Property
    ''' <summary>
    ''' The last column is the first column plus the width minus one, so a one-column range has X2 =
    ''' X1.
    ''' </summary>
    Friend ReadOnly Property X2 As Int32 Implements IBExGridClipArea.X2
        Get
            Return X1 + pItemRange.Columns.Count - 1
        End Get
    End Property
    Friend ReadOnly Property Y2 As Int32 Implements IBExGridClipArea.Y2
        Get
            Return Y1 + pItemRange.Rows.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' Cells shown as data: columns from getXRight and rows from getYBottom, in one-based model
    ''' coordinates. getX* fills only the X of both points and getY* fills only the Y, so the two
    ''' calls together complete the rectangle. Nothing is returned when either axis has no span. The
    ''' other three parts pair the helpers the same way: left/top, left/bottom and right/top.
    ''' </summary>
    Friend ReadOnly Property ClipPartKeyFigure As BExGridClipPart Implements IBExGridClipArea.ClipPartKeyFigure
        Get
            Dim ncP1 As Drawing.Point
            Dim ncP2 As Drawing.Point
            Dim sRetVal As Boolean

            sRetVal = getXRight(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If
            sRetVal = getYBottom(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If

            Dim CP As BExGridClipPart
            CP = New BExGridClipPart
            CP.P1 = ncP1
            CP.P2 = ncP2
            Return (CP)
        End Get
    End Property

    ''' <summary>
    ''' Top-left corner part with lead columns and lead rows; it exists only when both axes are in
    ''' ScrollKeepLead with lead rows and columns present.
    ''' </summary>
    Friend ReadOnly Property ClipPartLeadColRow As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadColRow
        Get
            Dim ncP1 As Drawing.Point
            Dim ncP2 As Drawing.Point
            Dim sRetVal As Boolean

            sRetVal = getXLeft(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If
            sRetVal = getYTop(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If

            Dim CP As BExGridClipPart
            CP = New BExGridClipPart
            CP.P1 = ncP1
            CP.P2 = ncP2
            Return (CP)
        End Get
    End Property
    ''' <summary>
    ''' Lead columns beside the data rows: the left X span with the bottom Y span.
    ''' </summary>
    Friend ReadOnly Property ClipPartLeadCol As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadCol
        Get
            Dim ncP1 As Drawing.Point
            Dim ncP2 As Drawing.Point
            Dim sRetVal As Boolean

            sRetVal = getXLeft(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If
            sRetVal = getYBottom(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If

            Dim CP As BExGridClipPart
            CP = New BExGridClipPart
            CP.P1 = ncP1
            CP.P2 = ncP2
            Return (CP)
        End Get
    End Property

    ''' <summary>
    ''' Lead rows above the data columns: the right X span with the top Y span.
    ''' </summary>
    Friend ReadOnly Property ClipPartLeadRow As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadRow
        Get
            Dim ncP1 As Drawing.Point
            Dim ncP2 As Drawing.Point
            Dim sRetVal As Boolean

            sRetVal = getXRight(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If
            sRetVal = getYTop(ncP1, ncP2)
            If Not (sRetVal) Then
                Return (Nothing)
            End If

            Dim CP As BExGridClipPart
            CP = New BExGridClipPart
            CP.P1 = ncP1
            CP.P2 = ncP2
            Return (CP)
        End Get
    End Property

    ''' <summary>
    ''' New lines are allowed, nothing scrolls, and the item ends above the sheet's last row, so
    ''' there is still room below it.
    ''' </summary>
    Friend ReadOnly Property areNewLinesExternRequested As Boolean
        Get
            If pNewLines AndAlso Not (isScrollBarVisible) AndAlso (Y2 < Item.Application.MaxRow) Then
                Return (True)
            End If
            Return (False)
        End Get
    End Property

    ''' <summary>
    ''' New lines live inside a scrolled area. storeNewLines and renderNewLinesValues do nothing
    ''' unless this is true.
    ''' </summary>
    Friend ReadOnly Property areNewLinesInternallyActive As Boolean
        Get
            If pNewLines AndAlso isScrollBarVisible Then
                Return (True)
            End If
            Return (False)
        End Get
    End Property

    Friend ReadOnly Property areNewLinesAllowed As Boolean
        Get
            Return (pNewLines)
        End Get
    End Property


    ''' <summary>
    ''' Has a side effect: storeNewLines first copies typed values into pNewLinesData. Then only
    ''' each buffered row's first entry is checked. A row filled only in later columns counts as not
    ''' entered, which matches getNewLinesAsParameter skipping such rows.
    ''' </summary>
    Friend ReadOnly Property areNewLinesEntered As Boolean

        Get
            storeNewLines()
            Dim avRow As Array
            For Each avRow In pNewLinesData
                Dim oCell As Object = avRow(0)
                If Not (oCell Is Nothing) Then Return (True)
            Next
            Return (False)
        End Get

    End Property

#Region "Private Properties "
    Private ReadOnly Property Item As BExItemGrid
        Get
            Return (CType(oItem, BExItemGrid))
        End Get
    End Property
    ''' <summary>
    ''' Result and Grid are re-read from the data provider on every access and are not cached, so
    ''' they follow a refreshed result.
    ''' </summary>
    Private ReadOnly Property Result() As BExResult
        Get
            Return (oItem.DataProvider.Result)
        End Get
    End Property
    Private ReadOnly Property Grid() As BExGrid
        Get
            Return (Result.Grid)
        End Get
    End Property

    ''' <summary>
    ''' Never below 1, so an empty grid (Columns = 0) still allocates one sheet column in
    ''' RecalcBuffer. Other members use Grid.Columns directly and see the real 0.
    ''' </summary>
    Private ReadOnly Property NrGridColumns() As Int32
        Get
            If (Grid.Columns = 0) Then
                Return (1)
            Else
                Return (Grid.Columns)
            End If
        End Get
    End Property
    Private ReadOnly Property NrGridRows() As Int32
        Get
            If (Grid.Rows = 0) Then
                Return (1)
            Else
                Return (Grid.Rows)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Model columns after the lead columns. With 10 grid columns and 2 lead columns this is 8.
    ''' </summary>
    Private ReadOnly Property NrExistingDataColumns() As Int32
        Get
            Return (Grid.Columns - NrLeadColumns)
        End Get
    End Property
    Private ReadOnly Property NrExistingDataRows() As Int32
        Get
            Return (Grid.Rows - NrLeadRows)
        End Get
    End Property
    ''' <summary>
    ''' Grid.FirstDataCell is zero-based, so the number of lead columns equals its X value. For
    ''' example, X = 2 gives FirstDataCellX = 3 and 2 lead columns. A negative X is clamped to 0
    ''' lead columns.
    ''' </summary>
    Private ReadOnly Property NrLeadColumns() As Int32
        Get
            Dim nr As Int32
            nr = FirstDataCellX - 1
            If (nr < 0) Then nr = 0
            Return (nr)
        End Get
    End Property
    ''' <summary>
    ''' Same rule for rows: FirstDataCell.Y = 1 means one lead (header) row above the data.
    ''' </summary>
    Private ReadOnly Property NrLeadRows() As Int32
        Get
            Dim nr As Int32
            nr = FirstDataCellY - 1
            If (nr < 0) Then nr = 0
            Return (nr)
        End Get
    End Property

    Private ReadOnly Property FirstDataCellX() As Int32
        Get
            Return (Grid.FirstDataCell.X + 1)
        End Get
    End Property
    Private ReadOnly Property FirstDataCellY() As Int32
        Get
            Return (Grid.FirstDataCell.Y + 1)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Recomputes the whole layout from the item's current range, clip modes, grid size and
    ''' offsets. It returns False without building ranges when the item is gone or the server state,
    ''' request, result or submitted variables are missing. Must be called again after an offset, a
    ''' clip mode or the result changes, because the ClipPart properties and conversions read the
    ''' flags and ranges set here. With iWithMessage, clamping to the sheet's limits adds a warning.
    ''' </summary>
    Public Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean

        Dim nX2 As Int32
        Dim nY2 As Int32
        Dim nAddYForGridScroll As Int32 = 0
        Dim nAllocatedY As Int32

        ' Reading Range or Worksheet throws DeleteMe for an item that no longer exists. The method
        ' then returns at once, before any flag is reset.
        Try
            pItemRange = oItem.Range
            pItemSheet = oItem.Worksheet
        Catch ex As BExItem.DeleteMe
            Return (False)
        End Try

        ' Flags are cleared before the prerequisite checks, so a failed recalculation leaves
        ' neither scrolling nor new lines active.
        pNewLines = False
        pScrollY = False
        pScrollX = False
        pYAddDueToNewLines = 0

        If (oItem Is Nothing) Then Return (False)
        If Not (oItem.Application.ServerStateExists) Then Return (False)
        If (oItem.DataProvider Is Nothing) Then Return (False)
        If (oItem.DataProvider.Request Is Nothing) Then Return (False)
        If (oItem.DataProvider.Result Is Nothing) Then Return (False)
        If Not (oItem.DataProvider.VariableContainer.Submitted) Then Return (False)

        Dim oRange As Object
        Dim nX As Int32
        Dim nY As Int32
        oRange = oItem.Range
        If (oRange Is Nothing) Then Return (False)
        nX = oRange.column
        nY = oRange.row

        pYAddDueToNewLines = 0
        nAddYForGridScroll = 0

        ' Supported and not suppressed new lines reserve five extra rows under the grid; the Full
        ' Y branch may shrink this later.
        If Not (Item.SuppressNewLines) AndAlso (Item.DataProvider.Request.State.SupportsNewLines) Then
            pNewLines = True
            pYAddDueToNewLines = 5
        End If

        pScrollX = False

        ' where should axes be in buffer X shape/layout
        Select Case oClipModeX
            Case ClipMode.Full
                nX2 = nX + (NrGridColumns - 1)
            Case ClipMode.Clip
                nX2 = oItem.X2
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                nX2 = oItem.X2
                If oItem.X2 >= nX + (NrGridColumns - 1) Then
                    pOffsetX = 0
                Else
                    pScrollX = True
                End If
        End Select

        ' The width is capped at the sheet's last column; columns past it are not shown.
        If (nX2 > oItem.Application.MaxCol) Then
            If iWithMessage Then Item.Application.Messages.AddRenderMessage(BExAddInTexts.ResultSetDoesNotFitTooManyColumns, BExMessage.MessageType.WARNING, _
                                                                             "BExGridClipArea.RecalcBuffer")
            nX2 = oItem.Application.MaxCol
        End If

        pScrollY = False
        ' A horizontal scroll bar takes one extra row, so the height estimate grows by one.
        If (pScrollX) Then nAddYForGridScroll = 1

        ' Rows needed for everything. For example, nY = 5, 20 grid rows, 5 new-line rows and a
        ' scroll row give 5 + 19 + 5 + 1 = 30.
        nAllocatedY = nY + NrGridRows - 1 + pYAddDueToNewLines + nAddYForGridScroll

        ' Full Y keeps the 5 new-line rows only when a scroll bar row also exists; otherwise it
        ' keeps one row. Clip keeps the item's height. The scroll modes always scroll vertically
        ' when new lines exist, because the input rows are reached by scrolling down; otherwise
        ' they scroll only if the item is shorter than nAllocatedY.
        Select Case oClipModeY
            Case ClipMode.Full
                If (pScrollX) Then
                    nY2 = nAllocatedY
                Else
                    If pYAddDueToNewLines > 0 Then pYAddDueToNewLines = 1
                    nY2 = nY + NrGridRows - 1 + pYAddDueToNewLines + nAddYForGridScroll
                End If
            Case ClipMode.Clip
                nY2 = oItem.Y2
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                nY2 = oItem.Y2
                If pNewLines Then
                    pScrollY = True
                Else
                    If oItem.Y2 >= nAllocatedY Then
                        pOffsetY = 0
                    Else
                        pScrollY = True
                    End If
                End If
            ' Any other Y mode leaves nY2 at 0, and the clamp below raises it to row 1.
            Case Else
        End Select

        ' The height is capped at the sheet's last row, mirroring the column check.
        If (nY2 > oItem.Application.MaxRow) Then
            If iWithMessage Then Item.Application.Messages.AddRenderMessage(BExAddInTexts.ResultSetDoesNotFitTooManyRows, BExMessage.MessageType.WARNING, _
                                                                             "BExGridClipArea.RecalcBuffer")
            nY2 = oItem.Application.MaxRow
        End If


        ' With a scroll bar the item needs at least a data row plus the scroll row, so a one-row
        ' item grows by one row.
        If (isScrollBarVisible) Then
            If ((nY2 - nY) = 0) Then nY2 = nY2 + 1
        End If
        ' Sheet cell indices start at 1; the clamps keep cells() calls valid even when the
        ' computed corners are 0.
        If (nY < 1) Then nY = 1
        If (nX < 1) Then nX = 1
        If (nY2 < 1) Then nY2 = 1
        If (nX2 < 1) Then nX2 = 1


        ' cells() takes (row, column), so the corners are passed as (nY, nX) and (nY2, nX2).
        pItemRange = pItemSheet.range(pItemSheet.cells(nY, nX), pItemSheet.cells(nY2, nX2))

        If (isScrollBarVisible) Then
            pDataRange = pItemSheet.range(pItemSheet.cells(nY, nX), pItemSheet.cells(nY2 - 1, nX2))
        Else
            pDataRange = pItemRange
        End If

        ' Drops an offset that now points beyond the grid, for example after the result shrank. In
        ' Scroll with pOffsetX = 12 and 10 columns, 13 > 10 resets it to 0. In ScrollKeepLead the
        ' lead columns are counted too.
        Select Case oClipModeX
            Case ClipMode.Scroll
                If ((pOffsetX + 1) > NrGridColumns) Then pOffsetX = 0
            Case ClipMode.ScrollKeepLead
                If ((NrLeadColumns + 1 + pOffsetX) > NrGridColumns) Then pOffsetX = 0
        End Select

        ' With new lines, a vertical offset may legitimately point below the grid into the input
        ' rows, so it is not reset.
        If Not (pNewLines) Then
            Select Case oClipModeY
                Case ClipMode.Scroll
                    If ((pOffsetY + 1) > NrGridRows) Then pOffsetY = 0
                Case ClipMode.ScrollKeepLead
                    If ((NrLeadRows + 1 + pOffsetY) > NrGridRows) Then pOffsetY = 0
                Case Else
            End Select
        End If

        ' Collects the largest model column and row over the visible parts' bottom-right corners.
        ' That corner marks the end of existing data inside the area.
        Dim vavClipPart As BExGridClipPart
        Dim nExcelXBottom As Int32 = 0
        Dim nExcelYBottom As Int32 = 0

        For Each vavClipPart In GetClipParts()
            If Not (vavClipPart Is Nothing) Then
                If (vavClipPart.P2.X > nExcelXBottom) Then nExcelXBottom = vavClipPart.P2.X
                If (vavClipPart.P2.Y > nExcelYBottom) Then nExcelYBottom = vavClipPart.P2.Y
            End If
        Next
        ' The values stay 0 only when no part is visible; then the whole data range is available
        ' for new lines.
        If ((nExcelXBottom = 0) And (nExcelYBottom = 0)) Then
            pDataRangeExisting = Nothing
            pDataRangeNew = pDataRange
        Else
            ' The corner is converted to sheet coordinates. New lines take the rows below it down
            ' to the last data-range row, in the same columns. For example, with data rows 5 to 14
            ' and the corner at sheet row 10, rows 11 to 14 become pDataRangeNew.
            Dim ncTempNew As Drawing.Point
            ncTempNew = GetCoordinatesInExcel(nExcelXBottom, nExcelYBottom)
            pDataRangeExisting = pItemSheet.range(pItemSheet.cells(nY, nX), pItemSheet.cells(ncTempNew.Y, ncTempNew.X))
            If (ncTempNew.Y >= pDataRange.Row + pDataRange.Rows.Count - 1) Then
                pDataRangeNew = Nothing
            Else
                pDataRangeNew = pItemSheet.range(pItemSheet.cells(ncTempNew.Y + 1, nX), pItemSheet.cells(pDataRange.Row + pDataRange.Rows.Count - 1, ncTempNew.X))
            End If
        End If

        ' Always the item's last row. It holds the scroll bar only when isScrollBarVisible is
        ' true.
        pScrollRange = pItemSheet.range(pItemSheet.cells(nY2, nX), pItemSheet.cells(nY2, nX2))
        Return (True)
    End Function

    ''' <summary>
    ''' Order: lead col+row, lead row, lead col, key figure. Missing parts are left out, so the list
    ''' can be empty. Every call recomputes the parts from the current offsets.
    ''' </summary>
    Friend Function GetClipParts() As ArrayList Implements IBExGridClipArea.GetClipParts
        Dim oRet As ArrayList
        oRet = New ArrayList
        Dim cP As BExGridClipPart
        cP = ClipPartLeadColRow
        If Not (cP Is Nothing) Then oRet.Add(cP)
        cP = ClipPartLeadRow
        If Not (cP Is Nothing) Then oRet.Add(cP)
        cP = ClipPartLeadCol
        If Not (cP Is Nothing) Then oRet.Add(cP)
        cP = ClipPartKeyFigure
        If Not (cP Is Nothing) Then oRet.Add(cP)
        Return (oRet)
    End Function

    ''' <summary>
    ''' After the base class applies the parameter, an offset is cleared only on the axis whose mode
    ''' changed, so a scroll position from the old layout is not reused in the new one.
    ''' </summary>
    Friend Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)
        If Not (pOldClipModeX = oClipModeX) Then pOffsetX = 0
        If Not (pOldClipModeY = oClipModeY) Then pOffsetY = 0
        pOldClipModeX = oClipModeX
        pOldClipModeY = oClipModeY
    End Sub

    ''' <summary>
    ''' Drops the worksheet object references. Buffered new lines and the change log are kept.
    ''' </summary>
    Friend Sub OnDispose()
        pItemRange = Nothing
        pItemSheet = Nothing
        pDataRange = Nothing
        pScrollRange = Nothing
        pDataRangeExisting = Nothing
        pDataRangeNew = Nothing
    End Sub

#Region "Coordinate conversion"
#Region "Item Coordinates in Model"
    ''' <summary>
    ''' Range-relative (one-based within the item) to model coordinates. Scroll adds the offset to
    ''' every position; ScrollKeepLead adds it only past the lead columns or rows. For example, with
    ''' 2 lead columns and offset 3, range column 2 stays 2 and range column 4 becomes model column
    ''' 7.
    ''' </summary>
    Friend Function GetCoordinatesInModel(iRangeX As Int32, iRangeY As Int32) As Drawing.Point _
         Implements IBExGridClipArea.GetCoordinatesInModel

        Dim ncP As Drawing.Point
        Select Case (oClipModeX)
            Case ClipMode.Full, ClipMode.Clip
                ncP.X = iRangeX
            Case ClipMode.Scroll
                ncP.X = iRangeX + pOffsetX
            Case ClipMode.ScrollKeepLead
                If (iRangeX <= NrLeadColumns) Then
                    ncP.X = iRangeX
                Else
                    ncP.X = iRangeX + pOffsetX
                End If
        End Select
        Select Case (oClipModeY)
            Case ClipMode.Full, ClipMode.Clip
                ncP.Y = iRangeY
            Case ClipMode.Scroll
                ncP.Y = iRangeY + pOffsetY
            Case ClipMode.ScrollKeepLead
                If (iRangeY <= NrLeadRows) Then
                    ncP.Y = iRangeY
                Else
                    ncP.Y = iRangeY + pOffsetY
                End If
        End Select
        Return (ncP)
    End Function

#End Region

#Region "Item Coordinates in Range"
    ''' <summary>
    ''' Inverse of GetCoordinatesInModel. With 2 lead columns and offset 3, model column 7 maps back
    ''' to range column 4. A hidden model cell can map to a position outside the item, so callers
    ''' check visibility first.
    ''' </summary>
    Friend Function GetCoordinatesInRange(iX As Int32, iY As Int32) As Drawing.Point _
            Implements IBExGridClipArea.GetCoordinatesInRange

        Dim ncP As Drawing.Point
        Select Case (oClipModeX)
            Case ClipMode.Full, ClipMode.Clip
                ncP.X = iX
            Case ClipMode.Scroll
                ncP.X = iX - pOffsetX
            Case ClipMode.ScrollKeepLead
                If (iX <= NrLeadColumns) Then
                    ncP.X = iX
                Else
                    ncP.X = iX - pOffsetX
                End If
        End Select
        Select Case (oClipModeY)
            Case ClipMode.Full, ClipMode.Clip
                ncP.Y = iY
            Case ClipMode.Scroll
                ncP.Y = iY - pOffsetY
            Case ClipMode.ScrollKeepLead
                If (iY <= NrLeadRows) Then
                    ncP.Y = iY
                Else
                    ncP.Y = iY - pOffsetY
                End If
        End Select
        Return (ncP)
    End Function

#End Region

#Region "Item Coordinates in Excel"
    ''' <summary>
    ''' Shifts the range-relative result by the item's top-left corner. With X1 = 3, range column 4
    ''' becomes sheet column 3 + 4 - 1 = 6.
    ''' </summary>
    Friend Function GetCoordinatesInExcel(iX As Int32, iY As Int32) As Drawing.Point _
            Implements IBExGridClipArea.GetCoordinatesInSheet

        GetCoordinatesInExcel = GetCoordinatesInRange(iX, iY)
        GetCoordinatesInExcel.X = X1 + GetCoordinatesInExcel.X - 1
        GetCoordinatesInExcel.Y = Y1 + GetCoordinatesInExcel.Y - 1
    End Function

#End Region
#End Region

#Region "Get Ranges from Grid Coordinates in Model"
    ''' <summary>
    ''' Returns a one-cell range for a model position without checking visibility, so a hidden cell
    ''' resolves to a sheet cell outside the item area.
    ''' </summary>
    Public Function GetRangeFromModelCoordinates(iX As Int32, iY As Int32) As Object

        Dim ncP As Drawing.Point
        ncP = GetCoordinatesInRange(iX, iY)

        Return (pItemSheet.range(pItemSheet.cells(Y1 + ncP.Y - 1, X1 + ncP.X - 1), pItemSheet.cells(Y1 + ncP.Y - 1, X1 + ncP.X - 1)))

    End Function
#End Region

#Region "New Lines"

    ''' <summary>
    ''' Discards every buffered new line; line numbering starts again at the first row under the
    ''' grid.
    ''' </summary>
    Friend Sub clearNewLinesStore() Implements IBExGridClipArea.clearNewLinesStore
        pNewLinesData = New ArrayList
    End Sub
    ''' <summary>
    ''' Creates the change log that the two change-log methods need, which also empties it.
    ''' </summary>
    Friend Sub clearExistingCellsChangeLog() Implements IBExGridClipArea.clearExistingCellsChangeLog
        pChangeLog = New Hashtable
    End Sub

    ''' <summary>
    ''' A model cell is visible when any clip part contains it. The parts are rebuilt on each call,
    ''' so the answer follows the current offsets.
    ''' </summary>
    Friend Function isGridModelCellVisible(iX As Int32, iY As Int32) As Boolean Implements IBExGridClipArea.isGridModelCellVisible
        Dim avClipPart As ArrayList
        avClipPart = GetClipParts()
        For Each cClipPart As BExGridClipPart In avClipPart
            If (cClipPart.isCellinPart(iX, iY)) Then
                Return (True)
            End If
        Next
        Return (False)
    End Function

    ''' <summary>
    ''' Turns buffered new lines into parameter entries. Each row whose first entry is not blank
    ''' yields, for every key-figure column with a value, a NEW_VALUE plus the row- and
    ''' column-dimension members that identify it, all under one running index nNew. nNew grows for
    ''' every grid column, so key figures get non-consecutive indices. cOk is only ever set to True
    ''' here, so the caller supplies its starting value.
    ''' </summary>
    Friend Sub getNewLinesAsParameter(ByRef cOk As Boolean, ByVal cParameter As BExParameter) Implements IBExGridClipArea.getNewLinesAsParameter

        Dim avRow As Array
        Dim nZeile As Int32
        Dim bNone As Boolean
        Dim cCell As Object
        Dim nSpalte As Int32
        Dim oColContext As BExGrid.BExColumnContext
        Dim oDim As BExGrid.BExAxisIndexDimension
        Dim nNew As Int32
        Dim cP As Drawing.Point
        Dim vCoord As Object
        Dim sSign As String
        Dim sKeyTemp As String
        Dim sAssign As String
        Dim oFilledDimensions As Hashtable
        ' The current culture's list separator joins the name=value pairs collected in sAssign.
        sSign = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator

        nNew = 0
        oFilledDimensions = New Hashtable()

        For nZeile = 0 To pNewLinesData.Count - 1
            bNone = True
            avRow = pNewLinesData(nZeile)
            cCell = avRow.GetValue(0)
            ' bNone stays True only when the row's first entry has non-blank text; rows with an
            ' empty first entry are skipped entirely.
            If (cCell Is Nothing) OrElse (cCell.ToString().Trim() = "") Then
                bNone = False
            End If
            If (bNone) Then
                For nSpalte = 0 To Grid.Columns - 1
                    sAssign = ""
                    nNew = nNew + 1
                    oColContext = Grid.Column(nSpalte)
                    cCell = avRow.GetValue(nSpalte)

                    '------------
                    ' Tupelvariable
                    '-------------
                    If (oColContext.Type = BExGrid.BExColumnType.KEYFIGURE) Then
                        Dim sValue As String = ""
                        If Not (cCell Is Nothing) Then
                            sValue = cCell.ToString()
                            ' Dates are sent as yyyyMMdd text, with a DATA_TYPE entry marking
                            ' them; other values go as their ToString text.
                            If (TypeOf cCell Is DateTime) Then
                                cParameter.Add("DATA_TYPE", nNew, "DATE")
                                cParameter.Add("NEW_VALUE", nNew, CDate(cCell).ToString("yyyyMMdd"))
                            Else
                                cParameter.Add("NEW_VALUE", nNew, sValue)
                            End If
                            cOk = True

                            '---------------------------------------
                            '   loop for row dim members 
                            '---------------------------------------
                            For Each oDim In Grid.RowDimensionIndices
                                cP = New Drawing.Point(nSpalte, oDim.Index)
                                sKeyTemp = Grid.CellValue(cP)
                                sValue = ""
                                Dim bIsInitial As Boolean = False
                                If oDim.Dimension.IsStructure Then
                                    cParameter.Add("#K_" & oDim.Dimension.InfoObject, nNew, sKeyTemp)
                                    sValue = sKeyTemp
                                Else
                                    If isGridModelCellVisible(nSpalte + 1, oDim.Index + 1) Then
                                        ' The visibility check and the conversion use one-based
                                        ' model coordinates, hence the +1 on both axes. cells()
                                        ' then takes (row, column).
                                        cP = GetCoordinatesInRange(nSpalte + 1, oDim.Index + 1)
                                        vCoord = ItemRange.cells(cP.Y, cP.X).value()

                                        If (TypeOf vCoord Is DateTime) Then
                                            ' Dates in the sheet are turned back into text using
                                            ' the application's local date mask.
                                            sValue = CDate(vCoord).ToString(CType(Item.DataProvider.Application, BExExcelApplication).LocalDateMask)
                                        ElseIf vCoord Is Nothing Then
                                            sValue = ""
                                        Else
                                            sValue = vCoord.ToString()
                                        End If

                                        If sValue Is Nothing OrElse sValue.Trim() = "" Then
                                            sValue = sKeyTemp
                                            bIsInitial = True
                                        End If
                                    Else
                                        sValue = sKeyTemp
                                        bIsInitial = True
                                    End If
                                    ' TEXT presentation sends a #T_ entry only for text actually
                                    ' read from the sheet. Fallback keys from the grid always go
                                    ' as #K_.
                                    If (oDim.Presentation = BExGrid.BExPresentation.TEXT And Not bIsInitial) Then
                                        cParameter.Add("#T_" & oDim.Dimension.InfoObject, nNew, sValue)
                                    Else
                                        cParameter.Add("#K_" & oDim.Dimension.InfoObject, nNew, sValue)
                                    End If
                                End If
                                If sAssign = "" Then
                                    sAssign = oDim.Dimension.Text & "=" & """" & sValue & """" & """"
                                Else
                                    sAssign = sAssign & sSign & oDim.Dimension.Text & "=" & """" & sValue & """" & """"
                                End If
                            Next

                            ' Reset for each key-figure value. A column-dimension InfoObject is
                            ' then sent once per value once it has a non-empty member. An empty
                            ' member is not recorded, so a later index of the same InfoObject can
                            ' still supply it.
                            oFilledDimensions = New Hashtable()
                            '---------------------------------------
                            '   loop for column dim members 
                            '---------------------------------------
                            For Each oDim In Grid.ColumnDimensionIndices
                                If Not oFilledDimensions.Contains(oDim.Dimension.InfoObject) Then
                                    ' Column-dimension members come from the new line itself, at
                                    ' the column index the dimension occupies, not from the grid
                                    ' model.
                                    cCell = avRow(oDim.Index)
                                    sValue = ""
                                    If Not cCell Is Nothing Then

                                        If (TypeOf cCell Is DateTime) Then
                                            sValue = CDate(cCell).ToString(CType(Item.DataProvider.Application, BExExcelApplication).LocalDateMask)
                                        Else
                                            sValue = cCell.ToString()
                                        End If

                                    End If

                                    ' sValue starts as "" above, so Trim is never called on
                                    ' Nothing here.
                                    If (oDim.Presentation = BExGrid.BExPresentation.TEXT And Not sValue.Trim() = "") Then
                                        cParameter.Add("#T_" & oDim.Dimension.InfoObject, nNew, sValue)
                                    Else
                                        cParameter.Add("#K_" & oDim.Dimension.InfoObject, nNew, sValue)
                                    End If

                                    If (sValue <> "") Then
                                        oFilledDimensions.Add(oDim.Dimension.InfoObject, sValue)
                                    End If

                                    If sAssign = "" Then
                                        sAssign = oDim.Dimension.Text & "=" & """" & sValue & """" & """"
                                    Else
                                        sAssign = sAssign & sSign & oDim.Dimension.Text & "=" & """" & sValue & """" & """"
                                    End If

                                End If
                            Next

                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies values typed into the new-line rows of the sheet into pNewLinesData. It finds the
    ''' lowest row with any value and grows the buffer to reach it. Then it copies each row from the
    ''' top of pDataRangeNew down to that one, mapping the lead span and then the scrolled span back
    ''' to model columns. It must run before pOffsetY changes, because the line numbers are derived
    ''' from the current offset.
    ''' </summary>
    Friend Sub storeNewLines() Implements IBExGridClipArea.storeNewLines

        Dim oTestCell As Object = Nothing
        Dim oNewRow As Object()
        Dim oCell As Object
        Dim nZeile As Int32
        Dim nSpalte As Int32
        Dim nIndex As Int32
        If Not (areNewLinesInternallyActive) Then Return


        If (pDataRangeNew Is Nothing) Then Return
        ' Exit For leaves only the column loop, so scanning goes on through later rows. oTestCell
        ' ends as the first non-empty cell in the lowest row that holds any value.
        For nZeile = 1 To pDataRangeNew.Rows.Count
            For nSpalte = 1 To pDataRangeNew.Columns.Count
                oCell = pDataRangeNew(nZeile, nSpalte)
                If (oCell.Value IsNot Nothing) Then
                    oTestCell = oCell
                    Exit For
                End If
            Next
        Next
        ' No typed value anywhere leaves the buffer untouched.
        If (oTestCell Is Nothing) Then
            Return
        End If

        Dim nItemRowIndex As Int32

        ' One-based new-line number of that row: its position in the item plus the scroll offset,
        ' minus the grid rows. For example, an item at row 5, 20 grid rows, offset 18 and a value
        ' in sheet row 9 give 9 - 5 + 1 + 18 - 20 = 3, the third new line.
        nItemRowIndex = oTestCell.Row() - pItemRange.Row + 1 + pOffsetY - CType(Grid.Rows, Int32)

        ' Pads the buffer with empty rows of Grid.Columns entries until the target line exists, so
        ' the Item(index - 1) reads below stay in range.
        Do Until (CType(pNewLinesData.Count, Int32) >= nItemRowIndex)
            oNewRow = CType(Array.CreateInstance(GetType(Object), CType(Grid.Columns, Integer)), Object())
            pNewLinesData.Add(oNewRow)
        Loop

        Dim sRetVal1 As Boolean
        Dim sRetVal2 As Boolean
        Dim ncL1 As Drawing.Point
        Dim ncL2 As Drawing.Point
        Dim ncR1 As Drawing.Point
        Dim ncR2 As Drawing.Point

        ' The two spans appear left to right in the sheet in this order, so nSpalte walks the
        ' sheet columns while nIndex gives the model column.
        sRetVal1 = getXLeft(ncL1, ncL2)
        sRetVal2 = getXRight(ncR1, ncR2)


        Dim nLineIndex As Int32
        ' Same numbering as nItemRowIndex, applied to the first row of pDataRangeNew, so copying
        ' starts at the topmost visible input line.
        nLineIndex = pDataRangeNew.Row - pItemRange.Row + 1 + pOffsetY - CType(Grid.Rows, Int32)
        Dim nDataRangeRow As Int32
        nDataRangeRow = 1
        Do While (nLineIndex <= nItemRowIndex)
            oNewRow = pNewLinesData.Item(nLineIndex - 1)
            nSpalte = 1
            If (sRetVal1) Then
                For nIndex = ncL1.X To ncL2.X
                    oCell = pDataRangeNew(nDataRangeRow, nSpalte)
                    ' Non-empty, non-date text in lead columns is stored with a leading
                    ' apostrophe. When the buffer is written back to the sheet it then stays text
                    ' instead of being converted. Dates and empty values are stored unchanged.
                    If (nIndex <= NrLeadColumns) AndAlso (oCell.Value IsNot Nothing) AndAlso Not (TypeOf oCell.value Is DateTime) AndAlso ((oCell.Value.ToString()) <> "") Then
                        oNewRow(nIndex - 1) = "'" & oCell.Value.ToString()
                    Else
                        oNewRow(nIndex - 1) = oCell.Value
                    End If
                    nSpalte = nSpalte + 1
                Next
            End If
            If (sRetVal2) Then
                For nIndex = ncR1.X To ncR2.X
                    oCell = pDataRangeNew(nDataRangeRow, nSpalte)
                    Dim bWrite As Boolean
                    bWrite = False
                    If (nIndex <= NrLeadColumns) Then
                        If (oCell.Value IsNot Nothing) AndAlso Not (TypeOf oCell.value Is DateTime) AndAlso ((oCell.Value.ToString()) <> "") Then
                            oNewRow(nIndex - 1) = "'" & oCell.Value.ToString()
                        Else
                            oNewRow(nIndex - 1) = oCell.Value
                        End If
                    Else
                        ' Data-column values are read as a string and parsed with a fresh
                        ' NumberFormatInfo. If the number, truncated to Integer, is one of the
                        ' listed codes, the cell is not copied and the buffer keeps its previous
                        ' entry. A number too large for Integer throws an ArithmeticException,
                        ' which is only traced, and the value is then copied.
                        Dim sValue As String = oCell.Value
                        Dim dVal As Double
                        If Double.TryParse(sValue, Globalization.NumberStyles.Float, New Globalization.NumberFormatInfo(), dVal) Then
                            Try
                                Select Case CType(dVal, Integer)
                                    Case -2146826281, -2146826273, -2146826265, -2146826259, -2146826252, -2146826246, - _
                                         2146826288
                                        bWrite = True
                                End Select
                            Catch exArithm As ArithmeticException
                                System.Diagnostics.Trace.WriteLine("OnNewLines: " + exArithm.Message)
                            End Try
                        End If
                        If Not (bWrite) Then
                            oNewRow(nIndex - 1) = oCell.Value
                        End If
                    End If
                    nSpalte = nSpalte + 1
                Next
            End If
            nLineIndex = nLineIndex + 1
            nDataRangeRow = nDataRangeRow + 1
        Loop
    End Sub
    ''' <summary>
    ''' Inverse of storeNewLines: builds a 2-D array the size of pDataRangeNew and fills it from the
    ''' buffer, starting at the line number of the range's first row. Lead columns come first, then
    ''' the scrolled columns. The array is written in a single assignment. Rows past the end of the
    ''' buffer stay Nothing, so those cells are cleared.
    ''' </summary>
    Public Sub renderNewLinesValues()

        If Not (areNewLinesInternallyActive) Then Return
        If (pDataRangeNew Is Nothing) Then Return

        Dim oParts() As Object
        Dim nCol As Int32
        Dim ncL1 As Drawing.Point
        Dim ncL2 As Drawing.Point
        Dim ncR1 As Drawing.Point
        Dim ncR2 As Drawing.Point
        Dim nIndex As Int32
        Dim nRef As Int32
        Dim nRow As Int32
        Dim bLeft As Boolean
        Dim bRight As Boolean
        Dim oDest As Object(,)

        bLeft = getXLeft(ncL1, ncL2)
        bRight = getXRight(ncR1, ncR2)

        oDest = Array.CreateInstance(GetType(Object), pDataRangeNew.Rows.Count, pDataRangeNew.Columns.Count)
        ' Same one-based line formula as in storeNewLines, so a line scrolled out and back in
        ' returns to the same sheet row.
        nRef = pDataRangeNew.Row - pItemRange.Row + 1 + pOffsetY - CType(Grid.Rows, Int32)
        nRow = 1
        Do While (nRef <= pNewLinesData.Count) AndAlso (nRow <= pDataRangeNew.Rows.Count)
            oParts = pNewLinesData.Item(nRef - 1)
            nCol = 1

            If (bLeft) Then
                For nIndex = ncL1.X To ncL2.X
                    oDest(nRow - 1, nCol - 1) = oParts(nIndex - 1)
                    nCol = nCol + 1
                Next
            End If
            If (bRight) Then
                For nIndex = ncR1.X To ncR2.X
                    oDest(nRow - 1, nCol - 1) = oParts(nIndex - 1)
                    nCol = nCol + 1
                Next
            End If
            nRef = nRef + 1
            nRow = nRow + 1
        Loop
        pDataRangeNew.value = oDest

    End Sub

#End Region

#Region "Change Log"
    ''' <summary>
    ''' One logged edit: the model cell it belongs to and the value last written there.
    ''' </summary>
    Private Class ChangeLogEntry
        Public nCoordInModel As Drawing.Point
        Public nValue As Object
    End Class
    ''' <summary>
    ''' Re-applies logged edits after a render. Only entries whose model cell is currently visible
    ''' are written, at their range-relative position. Item.SetValue receives zero-based column and
    ''' row, hence the -1. Each model cell has one entry, so the enumeration order does not change
    ''' the outcome.
    ''' </summary>
    Friend Sub renderChangeLogToGrid() Implements IBExGridClipArea.renderChangeLogToGrid

        Dim entries As IEnumerator
        entries = pChangeLog.Values.GetEnumerator()
        Dim nrRow As Drawing.Point

        While (entries.MoveNext())
            Dim entry As ChangeLogEntry = CType(entries.Current(), ChangeLogEntry)
            If (isGridModelCellVisible(entry.nCoordInModel.X, entry.nCoordInModel.Y)) Then
                nrRow = GetCoordinatesInRange(entry.nCoordInModel.X, entry.nCoordInModel.Y)
                Item.SetValue(nrRow.X - 1, nrRow.Y - 1, entry.nValue)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Replace-or-add: removing an existing key first means the newest value for a model cell wins,
    ''' where a plain Add would throw on a duplicate key.
    ''' </summary>
    Friend Sub updatedChangeLog(ByRef coordInModel As Drawing.Point, ByRef value As Object) Implements IBExGridClipArea.updatedChangeLog
        Dim entry As New ChangeLogEntry
        entry.nCoordInModel = coordInModel
        entry.nValue = value
        If (pChangeLog.Contains(coordInModel)) Then
            pChangeLog.Remove(coordInModel)
        End If
        pChangeLog.Add(coordInModel, entry)
    End Sub
#End Region

#Region "get Coordinates In Clippart"

    ''' <summary>
    ''' Lead-column span in model columns, set only in ScrollKeepLead with at least one lead column.
    ''' It is capped by the item width; 2 lead columns in a 5-wide item give 1 to 2. Only the X
    ''' members of the points are written.
    ''' </summary>
    Private Function getXLeft(ByRef cP1 As Drawing.Point, ByRef cP2 As Drawing.Point) As Boolean

        Dim nP1X As Int32
        Dim nP2X As Int32

        Select Case (oClipModeX)
            Case ClipMode.Full, ClipMode.Clip, ClipMode.Scroll
                Return (False)
            Case ClipMode.ScrollKeepLead
                If (NrLeadColumns = 0) Then Return (False)
                nP1X = 1
                nP2X = Min(NrLeadColumns, ItemRange.Columns.Count)
        End Select
        cP1.X = nP1X
        cP2.X = nP2X
        Return (True)

    End Function

    ''' <summary>
    ''' Data-column span in model columns. Full shows every grid column up to the sheet edge; Clip
    ''' shows the first item-width columns; Scroll shows a window starting after the offset.
    ''' ScrollKeepLead places the window after the lead columns, with the item width minus the lead
    ''' as its size. For example, 2 lead, offset 3, 10 columns and width 6 give columns 6 to 5 +
    ''' min(5, 4) = 9.
    ''' </summary>
    Private Function getXRight(ByRef cP1 As Drawing.Point, ByRef cP2 As Drawing.Point) As Boolean

        Dim nP1X As Int32
        Dim nP2X As Int32
        Select Case (oClipModeX)
            Case ClipMode.Full
                nP1X = 1
                nP2X = Min(Grid.Columns, Item.Application.MaxCol - X1 + 1)
            Case ClipMode.Clip
                nP1X = 1
                nP2X = Min(Grid.Columns, ItemRange.Columns.Count)
            Case ClipMode.Scroll
                ' An offset at or past the last grid column leaves no data columns, so the
                ' right-side parts disappear.
                If ((pOffsetX + 1) > Grid.Columns) Then Return (False)
                nP1X = 1 + pOffsetX
                nP2X = pOffsetX + Min(Grid.Columns - pOffsetX, ItemRange.Columns.Count)
            Case ClipMode.ScrollKeepLead
                If ItemRange.Columns.Count <= NrLeadColumns Then Return (False)
                If ((NrLeadColumns + 1 + pOffsetX) > Grid.Columns) Then Return (False)
                nP1X = NrLeadColumns + 1 + pOffsetX
                nP2X = NrLeadColumns + pOffsetX + Min(Grid.Columns - NrLeadColumns - pOffsetX, ItemRange.Columns.Count - NrLeadColumns)
        End Select
        cP1.X = nP1X
        cP2.X = nP2X
        Return (True)

    End Function
    ''' <summary>
    ''' Lead-row span, present only in ScrollKeepLead with lead rows. It is capped by the item
    ''' height without the scroll row. Only the Y members are written.
    ''' </summary>
    Private Function getYTop(ByRef cP1 As Drawing.Point, ByRef cP2 As Drawing.Point) As Boolean

        Dim nP1Y As Int32
        Dim nP2Y As Int32

        Dim nHScrollBar As Int32 = 0
        If (isScrollBarVisible) Then
            ' -> Scrollbar ist da und zieht eine Zeile ab
            nHScrollBar = 1
        End If

        Select Case (oClipModeY)
            Case ClipMode.Full, ClipMode.Clip, ClipMode.Scroll
                Return (False)
            Case ClipMode.ScrollKeepLead
                If (NrLeadRows = 0) Then Return (False)
                nP1Y = 1
                nP2Y = Min(NrLeadRows, ItemRange.Rows.Count - nHScrollBar)
        End Select
        cP1.Y = nP1Y
        cP2.Y = nP2Y
        Return (True)

    End Function

    ''' <summary>
    ''' Data-row span in model rows. Clip also subtracts the new-line reserve so existing rows leave
    ''' input room; the scroll modes subtract only the scroll row. For example, Scroll with 50 rows,
    ''' offset 10 and a 12-row item with scroll row gives 11 to 10 + min(40, 11) = 21. An offset
    ''' past the grid, as when scrolled into new lines, returns False.
    ''' </summary>
    Private Function getYBottom(ByRef cP1 As Drawing.Point, ByRef cP2 As Drawing.Point) As Boolean

        Dim nP1Y As Int32
        Dim nP2Y As Int32

        Dim nHScrollBar As Int32 = 0
        Dim nOffsetFromTop As Int32 = 0

        If (isScrollBarVisible) Then
            ' -> Scrollbar ist da und zieht eine Zeile ab
            nHScrollBar = 1
        End If

        nOffsetFromTop = nHScrollBar + pYAddDueToNewLines

        Select Case (oClipModeY)
            Case ClipMode.Full
                nP1Y = 1
                nP2Y = Min(Grid.Rows, Item.Application.MaxRow - Y1 + 1)
            Case ClipMode.Clip
                nP1Y = 1
                nP2Y = Min(Grid.Rows, ItemRange.Rows.Count - nOffsetFromTop)
            Case ClipMode.Scroll
                If ((pOffsetY + 1) > Grid.Rows) Then Return (False)
                nP1Y = 1 + pOffsetY
                nP2Y = pOffsetY + Min(Grid.Rows - pOffsetY, ItemRange.Rows.Count - nHScrollBar)
            Case ClipMode.ScrollKeepLead
                If ItemRange.Rows.Count - nHScrollBar <= NrLeadRows Then Return (False)
                If ((NrLeadRows + 1 + pOffsetY) > Grid.Rows) Then Return (False)
                nP1Y = NrLeadRows + 1 + pOffsetY
                nP2Y = NrLeadRows + pOffsetY + Min(Grid.Rows - NrLeadRows - pOffsetY, ItemRange.Rows.Count - NrLeadRows - nHScrollBar)
        End Select
        cP1.Y = nP1Y
        cP2.Y = nP2Y
        Return (True)

    End Function

#End Region

#Region "private scroll"


    ''' <summary>
    ''' storeNewLines needs the pre-scroll pOffsetY to number lines correctly, so typed values are
    ''' saved before the offset moves.
    ''' </summary>
    Private Sub BeforeScroll()

        pCurrentlyScrolling = True
        storeNewLines()

    End Sub
    ''' <summary>
    ''' Rebuilds the layout for the new offset, clears the item area and its shapes, and renders
    ''' again. Each step has its own Try, so a COM failure while clearing does not stop the
    ''' re-render or LocalAfterRender. Only that first failure is also reported as a render message.
    ''' </summary>
    Private Sub AfterScroll()

        RecalcBuffer()
        Item.Application.LocalBeforeRender()

        Try
            ItemRange.Clear()
            Item.RenderRemoveOldShapes()
            RenderNoScrollBar()
        Catch com As COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" + com.Message)
            Item.Application.Messages.AddRenderMessage(Item.Name & ": " & com.Message, BExMessage.MessageType.ERR, "ITEM")
        End Try
        Try
            Item.ScrollRender()
        Catch com As COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" + com.Message)
        End Try
        Try
            Item.Application.LocalAfterRender()
        Catch com As COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" + com.Message)
        End Try
        pCurrentlyScrolling = False

    End Sub

#End Region

#Region "overrides"

    ''' <summary>
    ''' The single-step scrolls share one pattern: check, save new lines, move the offset by one,
    ''' re-render. ScrollLeftPossible requires pOffsetX &gt; 0, so the offset cannot go negative.
    ''' </summary>
    Protected Overrides Sub ScrollLeft()
        If Not (ScrollLeftPossible()) Then Return
        BeforeScroll()
        pOffsetX = pOffsetX - 1
        AfterScroll()
    End Sub
    ''' <summary>
    ''' No upper bound is applied here; ScrollRightPossible demands hidden columns to the right, and
    ''' RecalcBuffer resets an offset past the grid.
    ''' </summary>
    Protected Overrides Sub ScrollRight()
        If Not (ScrollRightPossible()) Then Return
        BeforeScroll()
        pOffsetX = pOffsetX + 1
        AfterScroll()
    End Sub
    Protected Overrides Sub ScrollUp()
        If Not (ScrollUpPossible()) Then Return
        BeforeScroll()
        pOffsetY = pOffsetY - 1
        AfterScroll()
    End Sub
    Protected Overrides Sub ScrollDown()
        If Not (ScrollDownPossible()) Then Return
        BeforeScroll()
        pOffsetY = pOffsetY + 1
        AfterScroll()
    End Sub

    ''' <summary>
    ''' Moves back by one page of scrolled columns: the data-range width, minus the lead columns in
    ''' ScrollKeepLead, clamped at 0. For example, width 8, 2 lead columns and offset 10 give 10 - 6
    ''' = 4.
    ''' </summary>
    Protected Overrides Sub ScrollPageLeft()

        Dim iMinusOffsetX As Int32
        If Not (ScrollLeftPossible()) Then Return

        BeforeScroll()

        Select Case (ClipModeX)
            Case ClipMode.Scroll
                iMinusOffsetX = DataRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                iMinusOffsetX = DataRange.Columns.Count - NrLeadColumns
        End Select
        pOffsetX = pOffsetX - iMinusOffsetX
        If (pOffsetX < 0) Then pOffsetX = 0

        AfterScroll()
    End Sub
    ''' <summary>
    ''' The page size is based on the item width, and the result is capped at the grid width minus
    ''' the item width. For example, 30 columns, width 8 and offset 20 give 28 in Scroll, which is
    ''' then capped to 22.
    ''' </summary>
    Protected Overrides Sub ScrollPageRight()
        Dim iMaxOffset As Int32
        Dim iAddOffset As Int32

        If Not (ScrollRightPossible()) Then Return

        BeforeScroll()

        iMaxOffset = Grid.Columns - ItemRange.Columns.Count
        Select Case (ClipModeX)
            Case ClipMode.Scroll
                iAddOffset = ItemRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                iAddOffset = ItemRange.Columns.Count - NrLeadColumns
        End Select

        pOffsetX = pOffsetX + iAddOffset
        If (pOffsetX > iMaxOffset) Then pOffsetX = iMaxOffset

        AfterScroll()

    End Sub

    ''' <summary>
    ''' Same as ScrollPageLeft, using data-range rows, minus the lead rows in ScrollKeepLead.
    ''' </summary>
    Protected Overrides Sub ScrollPageUp()
        Dim iMinusOffsetY As Int32
        If Not (ScrollUpPossible()) Then Return
        BeforeScroll()
        Select Case (ClipModeY)
            Case ClipMode.Scroll
                iMinusOffsetY = DataRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                iMinusOffsetY = DataRange.Rows.Count - NrLeadRows
        End Select
        pOffsetY = pOffsetY - iMinusOffsetY
        If (pOffsetY < 0) Then pOffsetY = 0

        AfterScroll()
    End Sub
    ''' <summary>
    ''' Pages down by the data-row count. The cap at the grid rows minus the data rows applies only
    ''' without new lines, so with new lines paging can move below the grid into the input rows.
    ''' </summary>
    Protected Overrides Sub ScrollPageDown()

        Dim iMaxOffsetY As Int32
        Dim iAddOffsetY As Int32
        If Not (ScrollDownPossible()) Then Return

        BeforeScroll()

        iMaxOffsetY = Grid.Rows - DataRange.Rows.Count
        Select Case (ClipModeY)
            Case ClipMode.Scroll
                iAddOffsetY = DataRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                iAddOffsetY = DataRange.Rows.Count - NrLeadRows
        End Select

        pOffsetY = pOffsetY + iAddOffsetY
        If (pOffsetY < 0) Then pOffsetY = 0

        If Not (pNewLines) Then
            If (pOffsetY > iMaxOffsetY) Then
                pOffsetY = iMaxOffsetY
            End If
        End If

        AfterScroll()

    End Sub


    ''' <summary>
    ''' Chooses the offset so the last grid row, the new-line reserve and the scroll row fill the
    ''' bottom of the item. For example, 100 rows, a 21-row item, 1 scroll row and 5 reserve rows
    ''' give 100 + 6 - 21 = 85.
    ''' </summary>
    Protected Overrides Sub ScrollBottom()
        Dim iHScrollBar As Int32 = 0
        Dim iOffsetFromTop As Int32 = 0


        If Not (ScrollDownPossible()) Then Return
        BeforeScroll()

        If (isScrollBarVisible) Then
            ' -> Scrollbar ist da und zieht eine Zeile ab
            iHScrollBar = 1
        End If

        iOffsetFromTop = iHScrollBar + pYAddDueToNewLines
        Select Case (ClipModeY)
            Case ClipMode.Scroll
                pOffsetY = Grid.Rows + iOffsetFromTop - ItemRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                pOffsetY = Grid.Rows + iOffsetFromTop - ItemRange.Rows.Count
        End Select

        If (pOffsetY < 0) Then pOffsetY = 0
        AfterScroll()
    End Sub
    Protected Overrides Sub ScrollTop()
        If Not (ScrollUpPossible()) Then Return
        BeforeScroll()
        pOffsetY = 0
        AfterScroll()
    End Sub
    ''' <summary>
    ''' Right-aligns the grid's last column with the item's last column, clamped at 0; the formula
    ''' counts the whole item width in both scroll modes.
    ''' </summary>
    Protected Overrides Sub ScrollRightMost()
        If Not (ScrollRightPossible()) Then Return
        BeforeScroll()
        Select Case (ClipModeX)
            Case ClipMode.Scroll
                pOffsetX = Grid.Columns - ItemRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                pOffsetX = Grid.Columns - ItemRange.Columns.Count
        End Select
        If (pOffsetX < 0) Then pOffsetX = 0
        AfterScroll()
    End Sub
    Protected Overrides Sub ScrollLeftMost()
        If Not (ScrollLeftPossible()) Then Return
        BeforeScroll()
        pOffsetX = 0
        AfterScroll()

    End Sub

    ''' <summary>
    ''' Only the scroll modes move, and only when some columns are already scrolled past.
    ''' </summary>
    Protected Overrides Function ScrollLeftPossible() As Boolean

        Select Case (oClipModeX)
            Case ClipMode.Full, ClipMode.Clip
                Return (False)
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                If (pOffsetX > 0) Then Return (True)
        End Select
        Return (False)

    End Function

    ''' <summary>
    ''' Both candidate parts take their columns from getXRight, so either gives the same last
    ''' visible model column. Scrolling right is possible while the grid has columns beyond it.
    ''' </summary>
    Protected Overrides Function ScrollRightPossible() As Boolean

        Select Case (oClipModeX)
            Case ClipMode.Full, ClipMode.Clip
                Return (False)
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                Dim oP As BExGridClipPart = Nothing
                Dim oPLeadRow As BExGridClipPart = ClipPartLeadRow
                Dim oPKeyFig As BExGridClipPart = ClipPartKeyFigure
                ' Grid.columns returns all grid coordinates with data,since we scroll only in data columns
                ' we have to compare with the KeyFigure Part, if existing it's bottom
                If oPLeadRow IsNot Nothing Then
                    oP = oPLeadRow
                ElseIf oPKeyFig IsNot Nothing Then
                    oP = oPKeyFig
                End If
                If oP IsNot Nothing Then
                    If Grid.Columns > oP.P2.X Then
                        Return True
                    End If
                End If
        End Select
        Return (False)

    End Function

    Protected Overrides Function ScrollUpPossible() As Boolean

        Select Case (oClipModeY)
            Case ClipMode.Full, ClipMode.Clip
                Return (False)
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                If (pOffsetY > 0) Then Return (True)
        End Select
        Return (False)

    End Function

    ''' <summary>
    ''' With new lines, scrolling down is always allowed, so the user can move past the grid into
    ''' further input rows. Otherwise the last visible data row must lie above the grid's last row.
    ''' </summary>
    Protected Overrides Function ScrollDownPossible() As Boolean

        Select Case (oClipModeY)
            Case ClipMode.Full, ClipMode.Clip
                Return (False)
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                If (pNewLines) Then
                    Return (True)
                Else
                    Dim oP As BExGridClipPart = Nothing
                    Dim oPLeadCol As BExGridClipPart = ClipPartLeadCol
                    Dim oPKeyFig As BExGridClipPart = ClipPartKeyFigure
                    ' Grid.rows returns all grid coordinates with data,since we scroll only in data rows
                    ' we have to compare with the LeadCol or KeyFiure, if existing choose the one with bottom Y data
                    If oPLeadCol IsNot Nothing Then
                        oP = oPLeadCol
                    ElseIf oPKeyFig IsNot Nothing Then
                        oP = oPKeyFig
                    End If

                    If (oP Is Nothing) Then Return False

                    If (Grid.Rows > oP.P2.Y) Then Return (True)

                End If
        End Select
        Return (False)

    End Function

#End Region


End Class
