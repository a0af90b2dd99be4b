' Maps the result grid of the item's data provider onto a rectangle of an Excel worksheet and
' decides which grid cells appear there, based on a horizontal and a vertical clip mode and two
' scroll offsets. RecalcBuffer runs after each new result and sizes the item range, the data
' range, the scroll-bar row and the split between existing data and rows for new lines; the
' clip-part getters, coordinate converters and new-line routines all read what it builds. The four
' clip parts (lead corner, column heading, row heading, key figures) come from pairing getXLeft or
' getXRight with getYTop or getYBottom, and give 1-based model coordinates of the visible cells.
' Each scroll command changes pOffsetX or pOffsetY between BeforeScroll, which saves typed new
' lines, and AfterScroll, which recalculates and re-renders. Typed new lines and edits to existing
' cells are kept in pNewLinesData and pChangeLog, so they survive scrolling and can be written
' back or turned into parameters.
Option Explicit On 
Imports System.Globalization
Imports System.Runtime.InteropServices

#Region "BExGridClipArea"

''' <summary>
''' Representation of an existing Excel Range
''' 
'''           C1  C2  C3  C4  C5  C6  C7  C8  C9 C10 
'''        R1 A1  A2  A3 
'''        R2 A9 A10 A11 
'''        R3 A16 A17 A18 
'''        R4                 A25 A26 A27 A28 
'''        R5                 A33 A34 A35 A36 
'''        R6                 A40 A41 A42 A43 
'''        R7                                 B1  B2 B3  B4  B5 B6 B7  B8 
'''        R8                                 B10 B11 B12 B13 B14       
'''        R9                                 B19 B20 B21              
''' R10                                  B27 B28 B29 B30 B31 B32 B33 B34 
''' R11                                  B35 B36 B37 B38 B39             
''' 
'''    Row-Heading is the area with Lead-Col as area,
'''    Col-Heading is the area with Lead-Row in the left top corner and extends to X2
'''    Data is the area with lead-row in the left top corner and extends to the end of existing data
''' </summary>
''' <remarks>
''' this is a polymorph concept to define rectangles to be cleared
''' 
''' Definition of a rectangle in the sheet
''' - determined by areas
''' - top left corner is based at position (1,1)
''' </remarks>
<CLSCompliant(False)> _
Public Class BExGridClipArea
    Inherits BExClipAreaAbstract
    Implements IBExGridClipArea
#Region "Members"
    ''' <summary>
    ''' Whole item rectangle on the sheet, including the scroll-bar row when one is shown;
    ''' RecalcBuffer rebuilds it, and X1, Y1, X2, Y2 and the clip-part getters measure from it.
    ''' </summary>
    Private pItemRange As Object
    ''' <summary>
    ''' Worksheet on which every range of this class is built from a pair of cells.
    ''' </summary>
    Private pItemSheet As Object
    ''' <summary>
    ''' Item rectangle without the bottom scroll-bar row; when no bar is shown it is the same object
    ''' as pItemRange.
    ''' </summary>
    Private pDataRange As Object
    ''' <summary>
    ''' Single sheet row at the bottom of the item, used as the scroll-bar row.
    ''' </summary>
    Private pScrollRange As Object
    ''' <summary>
    ''' From the item's top-left cell to the sheet cell of the furthest clip-part corner; Nothing
    ''' when there is no clip part.
    ''' </summary>
    Private pDataRangeExisting As Object
    ''' <summary>
    ''' Rows under the existing data inside the data range, where new lines are typed; Nothing when
    ''' existing data reaches the last data row.
    ''' </summary>
    Private pDataRangeNew As Object
    ''' <summary>
    ''' Number of grid columns scrolled past; in ScrollKeepLead mode it applies only to columns
    ''' after the lead columns.
    ''' </summary>
    Private pOffsetX As Integer = 0
    ''' <summary>
    ''' Number of grid rows scrolled past; with new lines it can move past the end of the grid into
    ''' new-line rows.
    ''' </summary>
    Private pOffsetY As Integer = 0
    ''' <summary>
    ''' Last clip modes seen by SetAttributes, kept so a mode change can reset the matching offset.
    ''' </summary>
    Private pOldClipModeX As ClipMode = ClipMode.Full
    Private pOldClipModeY As ClipMode = ClipMode.Full
    ''' <summary>
    ''' Set by RecalcBuffer when rows need scrolling or new lines force vertical scrolling; either
    ''' flag makes the scroll-bar row appear.
    ''' </summary>
    Private pScrollY As Boolean
    Private pScrollX As Boolean
    ''' <summary>
    ''' True when new lines are allowed for the current request and the item does not suppress them.
    ''' </summary>
    Private pNewLines As Boolean
    ''' <summary>
    ''' Extra rows kept below the grid for new lines: 5 from RecalcBuffer, cut to 1 in Full vertical
    ''' mode without horizontal scrolling, and 0 when new lines are off.
    ''' </summary>
    Private pYAddDueToNewLines As Integer
    ''' <summary>
    ''' One Object array per new line, each sized to Grid.Columns and indexed by 0-based grid
    ''' column; list entry n-1 holds new line n under the grid.
    ''' </summary>
    Private pNewLinesData As New ArrayList
    ''' <summary>
    ''' Edits to existing cells, keyed by model coordinate Point, each value a ChangeLogEntry.
    ''' </summary>
    Private pChangeLog As New Hashtable
#End Region
#Region "Properties"
    ''' <summary>
    ''' The range of the item
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' this is the overall range, independent of what part of the overall result is displayed
    ''' </remarks>
    Friend ReadOnly Property ItemRange() As Object Implements IBExGridClipArea.ItemRange
        Get
            Return pItemRange
        End Get
    End Property
    ''' <summary>
    ''' The sheet of the item
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ItemSheet() As Object Implements IBExGridClipArea.ItemSheet
        Get
            Return pItemSheet
        End Get
    End Property
    ''' <summary>
    ''' the range of the data (filled with Scroll(x) columns and Scroll(y) rows)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property DataRange() As Object Implements IBExGridClipArea.DataRange
        Get
            Return pDataRange
        End Get
    End Property
    Friend ReadOnly Property DataRangeExisting() As Object Implements IBExGridClipArea.DataRangeExisting
        Get
            Return pDataRangeExisting
        End Get
    End Property
    Friend ReadOnly Property DataRangeNew() As Object Implements IBExGridClipArea.DataRangeNew
        Get
            Return pDataRangeNew
        End Get
    End Property
    ''' <summary>
    ''' range of scrolable data based containing a selection of cells to scroll left/right top/down in
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides ReadOnly Property ScrollRange() As Object
        Get
            Return pScrollRange
        End Get
    End Property
    ''' <summary>
    ''' Signals that scrollbar is visible
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides ReadOnly Property isScrollBarVisible() As Boolean
        Get
            ' Either direction needing a scroll turns on the same single scroll-bar row.
            Return (pScrollX Or pScrollY)
        End Get
    End Property
    Friend ReadOnly Property X1() As Integer Implements IBExGridClipArea.X1
        Get
            ' 1-based sheet column of the item's top-left cell.
            Return ItemRange.column
        End Get
    End Property
    Friend ReadOnly Property Y1() As Integer Implements IBExGridClipArea.Y1
        Get
            Return ItemRange.row
        End Get
    End Property
    Friend ReadOnly Property X2() As Integer Implements IBExGridClipArea.X2
        Get
            ' Last sheet column of the item; an item starting in column 3 that is 4 columns wide
            ' gives 3 + 4 - 1 = 6.
            Return X1 + ItemRange.Columns.Count - 1
        End Get
    End Property
    Friend ReadOnly Property Y2() As Integer Implements IBExGridClipArea.Y2
        Get
            Return Y1 + ItemRange.Rows.Count - 1
        End Get
    End Property
    ''' <summary>
    ''' part of the grid between col-heading and row-heading and existing data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ClipPartKeyFigure() As BExGridClipPart Implements IBExGridClipArea.ClipPartKeyFigure
        Get
            Dim aP1 As System.Drawing.Point
            Dim aP2 As System.Drawing.Point
            Dim aOk As Boolean

            ' Pairs the right-hand column span with the bottom row span; stays Nothing when either
            ' span is not available in the current modes and offsets.
            ClipPartKeyFigure = Nothing

            aOk = getXRight(aP1, aP2)
            If Not aOk Then Exit Property

            aOk = getYBottom(aP1, aP2)
            If Not aOk Then Exit Property

            ClipPartKeyFigure = New BExGridClipPart
            ClipPartKeyFigure.P1 = aP1
            ClipPartKeyFigure.P2 = aP2
        End Get
    End Property
    ''' <summary>
    ''' part of the grid above the lead-selection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ClipPartLeadColRow() As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadColRow
        Get
            Dim aP1 As System.Drawing.Point
            Dim aP2 As System.Drawing.Point
            Dim aOk As Boolean

            ' Lead corner: exists only when both directions keep lead columns and lead rows, since
            ' only ScrollKeepLead makes getXLeft and getYTop succeed.
            ClipPartLeadColRow = Nothing

            aOk = getXLeft(aP1, aP2)
            If Not aOk Then Exit Property

            aOk = getYTop(aP1, aP2)
            If Not aOk Then Exit Property

            ClipPartLeadColRow = New BExGridClipPart
            ClipPartLeadColRow.P1 = aP1
            ClipPartLeadColRow.P2 = aP2
        End Get
    End Property
    ''' <summary>
    ''' part of the grid for the row-heading
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ClipPartLeadCol() As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadCol
        Get
            Dim aP1 As System.Drawing.Point
            Dim aP2 As System.Drawing.Point
            Dim aOk As Boolean

            ' Row heading: lead columns combined with the scrolled data rows.
            ClipPartLeadCol = Nothing

            aOk = getXLeft(aP1, aP2)
            If Not aOk Then Exit Property

            aOk = getYBottom(aP1, aP2)
            If Not aOk Then Exit Property

            ClipPartLeadCol = New BExGridClipPart
            ClipPartLeadCol.P1 = aP1
            ClipPartLeadCol.P2 = aP2
        End Get
    End Property
    ''' <summary>
    ''' part of the grid for the column-heading
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ClipPartLeadRow() As BExGridClipPart Implements IBExGridClipArea.ClipPartLeadRow
        Get
            Dim aP1 As System.Drawing.Point
            Dim aP2 As System.Drawing.Point
            Dim aOk As Boolean

            ' Column heading: scrolled data columns combined with the lead rows.
            ClipPartLeadRow = Nothing

            aOk = getXRight(aP1, aP2)
            If Not aOk Then Exit Property

            aOk = getYTop(aP1, aP2)
            If Not aOk Then Exit Property

            ClipPartLeadRow = New BExGridClipPart
            ClipPartLeadRow.P1 = aP1
            ClipPartLeadRow.P2 = aP2
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface members that forward to the clip modes held by the base class.
    ''' </summary>
    Private ReadOnly Property IBExGridClipArea_ClipModeX() As ClipMode Implements IBExGridClipArea.ClipModeX
        Get
            Return ClipModeX
        End Get
    End Property
    Private ReadOnly Property IBExGridClipArea_ClipModeY() As ClipMode Implements IBExGridClipArea.ClipModeY
        Get
            Return ClipModeY
        End Get
    End Property
    ''' <summary>
    ''' Signals whether new lines can be entered and request new lines are available
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property areNewLinesExternRequested() As Boolean Implements IBExGridClipArea.areNewLinesExternRequested
        Get
            ' New lines are added under the item only when they are allowed, no scroll bar is
            ' shown and the item's last row is above the sheet's last row, so there is room for
            ' another row.
            If (pNewLines AndAlso (Not Me.isScrollBarVisible) AndAlso (Me.Y2 < Item.Application.MaxRow)) Then Return True

            'default
            Return False
        End Get
    End Property
    Friend ReadOnly Property areNewLinesInternallyActive() As Boolean Implements IBExGridClipArea.areNewLinesInternallyActive
        Get
            ' With a scroll bar, new lines are typed into pDataRangeNew inside the item instead of
            ' under it.
            If (pNewLines AndAlso Me.isScrollBarVisible) Then Return True

            'default
            Return False
        End Get
    End Property
    Friend ReadOnly Property areNewLinesAllowed() As Boolean Implements IBExGridClipArea.areNewLinesAllowed
        Get
            Return pNewLines
        End Get
    End Property
    Friend ReadOnly Property areNewLinesEntered() As Boolean Implements IBExGridClipArea.areNewLinesEntered
        Get

            ' Saves the sheet cells into pNewLinesData first, so the check also sees typed values
            ' that are not yet stored; a line counts as entered when its first grid column holds a
            ' value.
            storeNewLines()

            For Each aRange As Array In Me.pNewLinesData
                Dim aCell As Object = aRange.GetValue(0)
                If Not aCell Is Nothing Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property
#End Region
#Region "Access BEx"
    Private ReadOnly Property Item() As BExItemGrid
        Get
            ' The base class keeps the item as oItem; this casts it to the grid item type.
            Return CType(oItem, BExItemGrid)
        End Get
    End Property

    Private ReadOnly Property Result() As dramevel.bi.et.analyzer.api.BExResult
        Get
            Return oItem.DataProvider.Result
        End Get
    End Property

    Private ReadOnly Property Grid() As dramevel.bi.et.analyzer.api.BExGrid
        Get
            Return Result.Grid
        End Get
    End Property

    ''' <summary>
    ''' Returns at least 1, so an empty grid still spans one column when RecalcBuffer computes the
    ''' right edge.
    ''' </summary>
    Private ReadOnly Property NrGridColumns() As Integer
        Get
            If Grid.Columns = 0 Then
                Return 1
            End If
            Return Grid.Columns
        End Get
    End Property

    ''' <summary>
    ''' Returns at least 1, so an empty grid still spans one row when RecalcBuffer computes the
    ''' bottom edge.
    ''' </summary>
    Private ReadOnly Property NrGridRows() As Integer
        Get
            If Grid.Rows = 0 Then
                Return 1
            End If
            Return Grid.Rows
        End Get
    End Property

    Private ReadOnly Property NrExistingDataColumns() As Integer
        Get
            Return (Grid.Columns - NrLeadColumns)
        End Get
    End Property

    Private ReadOnly Property NrExistingDataRows() As Integer
        Get
            Return (Grid.Rows - NrLeadRows)
        End Get
    End Property

    Private ReadOnly Property NrLeadColumns() As Integer
        Get
            ' Lead columns are the grid columns before the first data cell. For example,
            ' FirstDataCell.X = 2 gives FirstDataCellX = 3 and 2 lead columns; a negative result
            ' is raised to 0.
            Dim aNr As Integer = FirstDataCellX - 1
            If aNr < 0 Then
                aNr = 0
            End If
            Return aNr
        End Get
    End Property

    Private ReadOnly Property NrLeadRows() As Integer
        Get
            ' Same rule for rows: FirstDataCell.Y = 1 gives FirstDataCellY = 2 and one lead row.
            Dim aNr As Integer = FirstDataCellY - 1
            If aNr < 0 Then
                aNr = 0
            End If
            Return aNr
        End Get
    End Property

    Private ReadOnly Property FirstDataCellX() As Integer
        Get
            ' FirstDataCell is 0-based; adding 1 gives the 1-based model column.
            Return (Grid.FirstDataCell.X + 1)
        End Get
    End Property

    Private ReadOnly Property FirstDataCellY() As Integer
        Get
            Return (Grid.FirstDataCell.Y + 1)
        End Get
    End Property
#End Region
#Region "construction"
    Public Sub New(ByVal iItem As BExItemGrid)
        MyBase.New(iItem)
    End Sub
#End Region
#Region "methods"
    ''' <summary>
    ''' return smaller of two
    ''' </summary>
    ''' <param name="iX"></param>
    ''' <param name="iY"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Shared Function Min(ByVal iX As Integer, ByVal iY As Integer) As Integer
        ' On equal inputs it returns iX, which has the same value.
        If iX > iY Then Return iY
        Return iX
    End Function
    ''' <summary>
    ''' recalculates the ScrollAreaRange, DataRange, ScrollRange, starting with new result
    ''' </summary>
    ''' <param name="iWithMessage">signals whether messages should be displayed in case of not fitting result set</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' extends the data range to the right by Scroll(x) number of columns
    ''' extends the data range to the bottom by Scroll(y) number of rows
    ''' ScrollRange serves for selection feedback in excel
    ''' returns true of ScrollBars necessary and active
    ''' </remarks>
    Public Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean Implements IBExGridClipArea.RecalcBuffer

        Dim aRefY As Integer

        ' Reading the item's range can throw DeleteMe when the item has been deleted; the method
        ' then stops before changing any other state.
        Try
            pItemRange = oItem.Range
            pItemSheet = oItem.Worksheet
        Catch exc As dramevel.bi.et.analyzer.api.BExItem.DeleteMe
            'Item has been deleted in the meantime
            Return False
        End Try

        ' Resets the flags on each call, so a new result does not inherit scroll or new-line state
        ' from the last one.
        pNewLines = False
        pScrollY = False
        pScrollX = False
        pYAddDueToNewLines = 0

        ' Without a server state, data provider, request or result there is nothing to lay out,
        ' and the ranges keep their last values.
        If oItem Is Nothing Then Return False
        If Not (oItem.Application.ServerStateExists) Then Return False
        If oItem.DataProvider Is Nothing Then Return False
        If oItem.DataProvider.Request Is Nothing Then Return False
        If oItem.DataProvider.Result Is Nothing Then Return False

        If Not oItem.DataProvider.VariableContainer.Submitted Then Return Nothing

        Dim aRange As Object = oItem.Range
        If aRange Is Nothing Then
            Return False
        End If

        Dim aItemX1 As Integer
        Dim aItemY1 As Integer

        ' The top-left cell of the item stays where it is; only the bottom-right corner is
        ' computed.
        aItemX1 = aRange.column
        aItemY1 = aRange.row

        Dim aX2 As Integer
        Dim aY2 As Integer
        Dim aNewLinesDelta As Integer = 0

        pYAddDueToNewLines = 0
        aNewLinesDelta = 0

        ' Allowed new lines reserve 5 rows under the grid; the Full case below may reduce this.
        If (Not Item.SuppressNewLines) AndAlso Item.DataProvider.Request.State.SupportsNewLines Then
            pNewLines = True
            pYAddDueToNewLines = 5
        End If

        'adjust the future selection Range
        pScrollX = False
        ' Full spans all grid columns from the item's first column, and Clip and the scroll modes
        ' keep the item's own right edge. For example, an item at column 2 with 10 grid columns
        ' gives aX2 = 11 in Full; in Scroll with oItem.X2 = 6, 6 < 11 sets pScrollX.
        Select Case Me.oClipModeX
            Case ClipMode.Full
                aX2 = aItemX1 + Me.NrGridColumns - 1
            Case ClipMode.Clip
                aX2 = oItem.X2
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                aX2 = oItem.X2
                If oItem.X2 < aItemX1 + Me.NrGridColumns - 1 Then
                    pScrollX = True
                Else
                    ' When the whole grid fits, any earlier horizontal offset is dropped.
                    pOffsetX = 0
                End If
        End Select

        ' The right edge is clamped to the sheet's last column, with an optional render message.
        If aX2 > oItem.Application.MaxCol Then
            If iWithMessage Then
                Me.Item.Application.Messages.AddRenderMessage(BExAddInTexts.ResultSetDoesNotFitTooManyColumns, dramevel.bi.et.analyzer.api.BExMessage.MessageType.Error_, "BExGridClipArea.RecalcBuffer", "", "", False, "", "", "", "")
            End If
            aX2 = oItem.Application.MaxCol
        End If

        pScrollY = False
        ' A horizontal scroll bar needs one more row at the bottom.
        If pScrollX Then aNewLinesDelta = 1

        ' Bottom row that shows every grid row plus the new-line rows and the scroll-bar row; for
        ' example, row 5, 20 grid rows, new lines and a horizontal bar give 5 + 20 - 1 + 5 + 1 =
        ' 30.
        aRefY = aItemY1 + Me.NrGridRows - 1 + pYAddDueToNewLines + aNewLinesDelta

        Select Case Me.oClipModeY
            Case ClipMode.Full
                If pScrollX Then
                    aY2 = aRefY
                Else
                    ' Full mode without a horizontal bar keeps just one new-line row and also cuts
                    ' pYAddDueToNewLines to 1, which getYBottom reads later; row 5 with 20 grid
                    ' rows then gives 25.
                    If pYAddDueToNewLines > 0 Then pYAddDueToNewLines = 1
                    aY2 = aItemY1 + Me.NrGridRows - 1 + pYAddDueToNewLines + aNewLinesDelta
                End If
            Case ClipMode.Clip
                aY2 = oItem.Y2
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                aY2 = oItem.Y2
                ' In the scroll modes, new lines always turn on vertical scrolling, so they are
                ' typed inside the item under the existing rows.
                If pNewLines Then
                    pScrollY = True
                Else
                    If oItem.Y2 < aRefY Then
                        pScrollY = True
                    Else
                        pOffsetY = 0
                    End If
                End If
        End Select

        ' The bottom edge is clamped to the sheet's last row, with an optional render message.
        If aY2 > oItem.Application.MaxRow Then
            If iWithMessage Then
                Me.Item.Application.Messages.AddRenderMessage(BExAddInTexts.ResultSetDoesNotFitTooManyRows, dramevel.bi.et.analyzer.api.BExMessage.MessageType.Error_, "BExGridClipArea.RecalcBuffer", "", "", False, "", "", "", "")
            End If
            aY2 = oItem.Application.MaxRow
        End If

        If Me.isScrollBarVisible Then
            ' With a scroll bar, a one-row item gets a second row, so the data range (aY2 - 1)
            ' still has one row above the bar.
            If aY2 - aItemY1 = 0 Then
                aY2 = aY2 + 1
            End If
        End If

        ' Sheet cells are 1-based, so all corners are raised to at least 1.
        If aItemY1 < 1 Then aItemY1 = 1
        If aItemX1 < 1 Then aItemX1 = 1
        If aY2 < 1 Then aY2 = 1
        If aX2 < 1 Then aX2 = 1

        'overall range of the item, including the scrollbar
        pItemRange = Me.pItemSheet.range(pItemSheet.cells(aItemY1, aItemX1), pItemSheet.cells(aY2, aX2))

        'now the range for the cells, without the scrollbars
        If Me.isScrollBarVisible Then
            ' The bottom row is kept for the scroll bar.
            pDataRange = pItemSheet.range(pItemSheet.cells(aItemY1, aItemX1), pItemSheet.cells(aY2 - 1, aX2))
        Else
            pDataRange = pItemRange
        End If

        'Offset adjust after data has changed x direction
        Select Case Me.oClipModeX
            Case ClipMode.Scroll
                If pOffsetX + 1 > Me.NrGridColumns Then
                    pOffsetX = 0
                End If
            Case ClipMode.ScrollKeepLead
                If Me.NrLeadColumns + 1 + pOffsetX > Me.NrGridColumns Then
                    pOffsetX = 0
                End If
        End Select

        'Offset adjust after data has changed y direction
        If Not Me.pNewLines Then
            Select Case Me.oClipModeY
                Case ClipMode.Scroll
                    If pOffsetY + 1 > Me.NrGridRows Then
                        pOffsetY = 0
                    End If
                Case ClipMode.ScrollKeepLead
                    If Me.NrLeadRows + 1 + pOffsetY > Me.NrGridRows Then
                        pOffsetY = 0
                    End If
            End Select
        End If

        ' The largest P2 over all clip parts is the bottom-right model cell of the visible
        ' existing data.
        Dim aP2X1 As Integer = 0
        Dim aP2Y1 As Integer = 0

        For Each aClipPart As BExGridClipPart In Me.GetClipParts
            If Not aClipPart Is Nothing Then
                If aClipPart.P2.X > aP2X1 Then
                    aP2X1 = aClipPart.P2.X
                End If
                If aClipPart.P2.Y > aP2Y1 Then
                    aP2Y1 = aClipPart.P2.Y
                End If
            End If
        Next

        ' Without any clip part, the whole data range is free for new lines.
        If aP2X1 = 0 And aP2Y1 = 0 Then
            pDataRangeExisting = Nothing
            pDataRangeNew = pDataRange
        Else
            ' The model corner is turned into a sheet cell through the current offsets.
            Dim aCoord As System.Drawing.Point = GetCoordinatesInExcel(aP2X1, aP2Y1)

            pDataRangeExisting = pItemSheet.range(pItemSheet.cells(aItemY1, aItemX1), pItemSheet.cells(aCoord.Y, aCoord.X))

            ' If existing data reaches or passes the last data row, there is no room for new
            ' lines.
            If aCoord.Y >= Me.pDataRange.Row + Me.pDataRange.Rows.Count - 1 Then
                pDataRangeNew = Nothing
            Else
                ' New-line rows start one row below the existing data and span from the item's
                ' first column to the last existing-data column.
                pDataRangeNew = pItemSheet.range(pItemSheet.cells(aCoord.Y + 1, aItemX1), pItemSheet.cells(pDataRange.Row + pDataRange.Rows.Count - 1, aCoord.X))
            End If
        End If

        'the row of the scrollbar
        pScrollRange = Me.pItemSheet.range(pItemSheet.cells(aY2, aItemX1), pItemSheet.cells(aY2, aX2))

        Return True
    End Function
    ''' <summary>
    ''' gets the cell ranges for the column-lead, row-lead and key figures
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetClipParts() As ArrayList Implements IBExGridClipArea.GetClipParts
        ' Parts are added in the order corner, column heading, row heading, key figures; missing
        ' parts are skipped, so the list holds 0 to 4 entries.
        Dim aClipParts As New ArrayList
        Dim aClipPart As BExGridClipPart

        aClipPart = Me.ClipPartLeadColRow
        If Not aClipPart Is Nothing Then
            aClipParts.Add(aClipPart)
        End If

        aClipPart = Me.ClipPartLeadRow
        If Not aClipPart Is Nothing Then
            aClipParts.Add(aClipPart)
        End If

        aClipPart = Me.ClipPartLeadCol
        If Not aClipPart Is Nothing Then
            aClipParts.Add(aClipPart)
        End If

        aClipPart = Me.ClipPartKeyFigure
        If Not aClipPart Is Nothing Then
            aClipParts.Add(aClipPart)
        End If


        Return aClipParts
    End Function
    Friend Overrides Sub SetAttributes(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
        ' The base class applies the parameter first, which may change the clip modes compared
        ' below.
        MyBase.SetAttributes(iParameter)
        ' An offset means different things in Scroll and ScrollKeepLead, so a mode change resets
        ' it.
        If pOldClipModeX <> oClipModeX Then
            pOffsetX = 0
            pOldClipModeX = oClipModeX
        End If
        If pOldClipModeY <> oClipModeY Then
            pOffsetY = 0
            pOldClipModeY = oClipModeY
        End If
    End Sub
    Friend Sub OnDispose()
        ' Drops the references to the Excel range and sheet objects held by this instance.
        pItemRange = Nothing
        pItemSheet = Nothing
        pDataRange = Nothing
        pScrollRange = Nothing
        pDataRangeExisting = Nothing
        pDataRangeNew = Nothing
    End Sub
    ''' <summary>
    ''' converts cell coordinates inside the Excel range into cell coordinates in the Item matix
    ''' </summary>
    ''' <param name="iRangeX">x coordinate inside the Excel range</param>
    ''' <param name="iRangeY">y coordinate inside the Excel range</param>
    ''' <returns></returns>
    ''' <remarks>coordinates are 1 based</remarks>
    Friend Function GetCoordinatesInModel(ByVal iRangeX As Integer, ByVal iRangeY As Integer) As System.Drawing.Point Implements IBExGridClipArea.GetCoordinatesInModel
        Dim aP As Point
        ' For example, in ScrollKeepLead with 2 lead columns and pOffsetX = 3, range column 2
        ' stays 2 and range column 4 becomes model column 7.
        Select Case oClipModeX
            Case ClipMode.Clip, ClipMode.Full
                aP.X = iRangeX
            Case ClipMode.Scroll
                aP.X = iRangeX + pOffsetX
            Case ClipMode.ScrollKeepLead
                If iRangeX <= Me.NrLeadColumns Then
                    aP.X = iRangeX
                Else
                    aP.X = iRangeX + pOffsetX
                End If
        End Select

        Select Case oClipModeY
            Case ClipMode.Clip, ClipMode.Full
                aP.Y = iRangeY
            Case ClipMode.Scroll
                aP.Y = iRangeY + pOffsetY
            Case ClipMode.ScrollKeepLead
                If iRangeY <= Me.NrLeadRows Then
                    aP.Y = iRangeY
                Else
                    aP.Y = iRangeY + pOffsetY
                End If

        End Select

        Return aP
    End Function
    ''' <summary>
    ''' converts cell coordinates inside Itemconverts cell coordinates in the Excel range
    ''' </summary>
    ''' <param name="iX">x coordinate inside the Item matix</param>
    ''' <param name="iY">y coordinate inside the Item matix</param>
    ''' <returns></returns>
    ''' <remarks>coordinates are 1 based</remarks>
    Friend Function GetCoordinatesInRange(ByVal iX As Integer, ByVal iY As Integer) As System.Drawing.Point Implements IBExGridClipArea.GetCoordinatesInRange
        Dim aP As Point
        ' Inverse of GetCoordinatesInModel: model column 7 goes back to range column 4 in the
        ' example there; cells scrolled out of view give 0 or negative values, so
        ' renderChangeLogToGrid checks visibility first.
        Select Case oClipModeX
            Case ClipMode.Clip, ClipMode.Full
                aP.X = iX
            Case ClipMode.Scroll
                aP.X = iX - pOffsetX
            Case ClipMode.ScrollKeepLead
                If iX <= Me.NrLeadColumns Then
                    aP.X = iX
                Else
                    aP.X = iX - pOffsetX

                End If
        End Select

        Select Case oClipModeY
            Case ClipMode.Clip, ClipMode.Full
                aP.Y = iY
            Case ClipMode.Scroll
                aP.Y = iY - pOffsetY
            Case ClipMode.ScrollKeepLead
                If iY <= Me.NrLeadRows Then
                    aP.Y = iY
                Else
                    aP.Y = iY - pOffsetY
                End If
        End Select

        Return aP
    End Function
    ''' <summary>
    ''' converts cell coordinates inside Itemconverts cell coordinates in the Excel range
    ''' </summary>
    ''' <param name="iX">x coordinate inside the Item matix</param>
    ''' <param name="iY">y coordinate inside the Item matix</param>
    ''' <returns></returns>
    ''' <remarks>coordinates are 1 based</remarks>
    Friend Function GetCoordinatesInExcel(ByVal iX As Integer, ByVal iY As Integer) As System.Drawing.Point Implements IBExGridClipArea.GetCoordinatesInSheet
        Dim aP As Point = Me.GetCoordinatesInRange(iX, iY)
        ' Adds the item's origin; with X1 = 3, range column 4 becomes sheet column 3 + 4 - 1 = 6.
        aP.X = X1 + aP.X - 1
        aP.Y = Y1 + aP.Y - 1
        Return aP
    End Function
    Public Function GetRangeFromModelCoordinates(ByVal iX As Integer, ByVal iY As Integer) As Object Implements IBExGridClipArea.GetRangeFromModelCoordinates
        Dim aP As Point = Me.GetCoordinatesInRange(iX, iY)
        ' Returns a single-cell range for the model cell, resolved through the current offsets.
        Return pItemSheet.Range(pItemSheet.cells(Y1 + aP.Y - 1, X1 + aP.X - 1), pItemSheet.cells(Y1 + aP.Y - 1, X1 + aP.X - 1))
    End Function
    ''' <summary>
    ''' removes all entered data that is to be stored in BW system
    ''' </summary>
    ''' <remarks>
    ''' this is NOT to be used to erase Item cell ranges
    ''' </remarks>
    Friend Sub clearNewLinesStore() Implements IBExGridClipArea.clearNewLinesStore
        ' Replaces the store with a new empty list; the sheet cells are not touched.
        pNewLinesData = New ArrayList
    End Sub
    ''' <summary>
    ''' removes all entered data that is to be stored in BW system
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub clearExistingCellsChangeLog() Implements IBExGridClipArea.clearExistingCellsChangeLog
        ' Replaces the change log with a new empty table, so renderChangeLogToGrid has nothing to
        ' replay.
        pChangeLog = New Hashtable
    End Sub
    ''' <summary>
    ''' checks whether the cell is visible
    ''' </summary>
    ''' <param name="iX"></param>
    ''' <param name="iY"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function isGridModelCellVisible(ByVal iX As Integer, ByVal iY As Integer) As Boolean Implements IBExGridClipArea.isGridModelCellVisible
        ' Clip parts are rebuilt on each call from the current offsets, so the answer follows the
        ' latest scroll position.
        Dim aList As ArrayList = Me.GetClipParts

        For Each aClipPart As BExGridClipPart In aList
            If aClipPart.isCellinPart(iX, iY) Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' creates the parameter string for Select option
    ''' </summary>
    ''' <param name="cOk">signals whether or not parameter is complete and correct</param>
    ''' <param name="cParameter">find or create parameter object in parameter collection</param>
    ''' <remarks></remarks>
    Friend Sub getNewLinesAsParameter(ByRef cOk As Boolean, ByVal cParameter As dramevel.bi.et.analyzer.api.BExParameter) Implements IBExGridClipArea.getNewLinesAsParameter
        ' The culture's list separator joins the dimension pairs collected in aNav.
        Dim aList As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
        Dim i As Integer
        Dim j As Integer
        Dim complete As Boolean

        Dim aCell As Object

        ' aCounter grows once per grid column of each complete line, giving every key-figure cell
        ' its own record number; that cell's characteristics are added under the same number.
        Dim aCounter As Integer = 0
        Dim aValue As Object
        Dim aT_IObject As String
        Dim aX As String
        Dim aCoord As Point
        Dim aColCon As dramevel.bi.et.analyzer.api.BExGrid.BExColumnContext
        Dim aCompCol As dramevel.bi.et.analyzer.api.BExGrid.BExAxisIndexDimension

        Dim aNav As String
        Dim aValid As Boolean
        Dim aDimHash As New Hashtable

        'cycles through the new lines entered via excel
        For i = 0 To Me.pNewLinesData.Count - 1
            ' A line is complete only when its first column holds non-blank text; incomplete lines
            ' add nothing.
            complete = True
            Dim aRange As Array = CType(Me.pNewLinesData(i), Array)
            aCell = aRange.GetValue(0)
            If aCell Is Nothing OrElse aCell.ToString.Trim = "" Then
                complete = False
            End If

            If complete = True Then
                ' adding row number
                For j = 0 To Me.Grid.Columns - 1
                    aNav = ""
                    aCounter = aCounter + 1
                    aColCon = Me.Grid.Column(j)
                    aCell = aRange.GetValue(j)
                    ' Only key-figure columns produce records; other columns of the line are read
                    ' below as characteristics.
                    If aColCon.Type = dramevel.bi.et.analyzer.api.BExGrid.BExColumnType.KeyFigureColumn Then
                        aX = ""
                        If Not aCell Is Nothing Then
                            aX = aCell.ToString
                            ' Dates are sent as yyyyMMdd with DATA_TYPE DATE, and other values as
                            ' their string form.
                            If TypeOf aCell Is System.DateTime Then
                                cParameter.Add("DATA_TYPE", aCounter, "DATE")
                                cParameter.Add("NEW_VALUE", aCounter, CType(aCell, System.DateTime).ToString("yyyyMMdd"))
                            Else
                                cParameter.Add("NEW_VALUE", aCounter, aX)
                            End If
                            ' cOk becomes True as soon as one key-figure value is added; this
                            ' method never sets it back to False.
                            cOk = True

                            'Add compounding characteristics
                            For Each aCompCol In Grid.RowDimensionIndices
                                ' CellValue takes a 0-based point, while the visibility and range
                                ' helpers below take 1-based model coordinates, hence the + 1
                                ' there.
                                aT_IObject = Me.Grid.CellValue(New Point(j, aCompCol.Index))
                                aX = ""
                                aValid = False
                                ' Structure members are always sent as keys taken from the grid.
                                If aCompCol.Dimension.IsStructure Then
                                    cParameter.Add("#K_" & aCompCol.Dimension.InfoObject, aCounter, aT_IObject)
                                    aX = aT_IObject
                                Else
                                    'Check if there are new values entered via the Worksheets grid
                                    If Me.isGridModelCellVisible(j + 1, aCompCol.Index + 1) Then
                                        aCoord = Me.GetCoordinatesInRange(j + 1, aCompCol.Index + 1)
                                        aValue = Me.ItemRange.cells(aCoord.Y, aCoord.X).value()
                                        If TypeOf aValue Is System.DateTime Then
                                            aX = CType(aValue, System.DateTime).ToString(CType(Item.DataProvider.Application, BExExcelApplication).LocalDateMask)
                                        ElseIf Not aValue Is Nothing Then
                                            aX = aValue.ToString
                                        End If
                                        ' A blank sheet cell falls back to the grid value and
                                        ' marks it as a key value.
                                        If aX Is Nothing OrElse (aX.Trim = "") Then
                                            aX = aT_IObject
                                            aValid = True
                                        End If
                                    Else
                                        'if not use the value saved in the grid
                                        aX = aT_IObject
                                        aValid = True
                                    End If

                                    ' A value typed into a heading with Presentation Both is sent
                                    ' as text (#T_); grid values and other presentations are sent
                                    ' as keys (#K_).
                                    If aCompCol.Presentation = dramevel.bi.et.analyzer.api.BExGrid.BExPresentation.Both And aValid = False Then
                                        'Text
                                        cParameter.Add("#T_" & aCompCol.Dimension.InfoObject, aCounter, aX)
                                    Else
                                        'key
                                        cParameter.Add("#K_" & aCompCol.Dimension.InfoObject, aCounter, aX)
                                    End If
                                End If
                                If aNav = "" Then
                                    aNav = aCompCol.Dimension.Text & "=""" & aX & """"""
                                Else
                                    aNav = aNav & aList & aCompCol.Dimension.Text & "=""" & aX & """"""
                                End If
                            Next

                            ' A fresh table per key-figure cell, so each InfoObject gets at most
                            ' one filled value per record.
                            aDimHash = New Hashtable
                            'Add compounding characteristics which are column attributes
                            For Each aCompCol In Grid.ColumnDimensionIndices
                                If Not aDimHash.Contains(aCompCol.Dimension.InfoObject) Then
                                    ' Column-axis characteristic values come from the new line's
                                    ' own array at the dimension's 0-based column index.
                                    aValue = aRange(aCompCol.Index)
                                    aX = ""
                                    If Not aValue Is Nothing Then
                                        If TypeOf aValue Is System.DateTime Then
                                            aX = CType(aValue, System.DateTime).ToString(CType(Item.DataProvider.Application, BExExcelApplication).LocalDateMask)
                                        Else
                                            aX = aValue.ToString
                                        End If
                                    End If
                                    ' With Presentation Both a non-blank value is sent as text; a
                                    ' blank value is sent as an empty key.
                                    If aCompCol.Presentation = dramevel.bi.et.analyzer.api.BExGrid.BExPresentation.Both And aX.Trim <> "" Then
                                        'Text
                                        cParameter.Add("#T_" & aCompCol.Dimension.InfoObject, aCounter, aX)
                                    Else
                                        'key
                                        cParameter.Add("#K_" & aCompCol.Dimension.InfoObject, aCounter, aX)
                                    End If
                                    ' Only non-blank values mark the InfoObject as done, so a
                                    ' later column for the same InfoObject can still supply a
                                    ' value.
                                    If aX <> "" Then
                                        aDimHash.Add(aCompCol.Dimension.InfoObject, aX)
                                    End If
                                    If aNav = "" Then
                                        aNav = aCompCol.Dimension.Text & "=""" & aX & """"""
                                    Else
                                        aNav = aNav & aList & aCompCol.Dimension.Text & "=""" & aX & """"""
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
    ''' copy entered lines into an internal data store
    ''' </summary>
    ''' <remarks>
    ''' only available if new lines are supported by the BW system
    ''' </remarks>
    Friend Sub storeNewLines() Implements IBExGridClipArea.storeNewLines
        Dim aX As Integer
        Dim aY As Integer
        Dim aPy As Integer
        Dim aPyOff As Integer
        Dim aValue As Object = Nothing
        Dim aCell As Object
        Dim aCoordXLeft1 As Point
        Dim aCoordXLeft2 As Point
        Dim aCoordXRight1 As Point
        Dim aCoordXRight2 As Point
        Dim aOkLeft As Boolean
        Dim aOkRight As Boolean
        Dim aArray As Object()

        Dim aCellStr As String
        Dim aCellDouble As Double
        Dim aBool As Boolean

        ' Only new lines typed inside a scrolled item are stored here.
        If Not areNewLinesInternallyActive Then Exit Sub

        If Me.pDataRangeNew Is Nothing Then Exit Sub

        ' Exit For leaves only the column loop, so later rows overwrite aValue: it ends as the
        ' first filled cell in the lowest row that has any value.
        For aY = 1 To Me.pDataRangeNew.Rows.Count
            For aX = 1 To Me.pDataRangeNew.Columns.Count
                aCell = Me.pDataRangeNew(aY, aX)
                If aCell.Value() IsNot Nothing Then
                    aValue = aCell
                    Exit For
                End If
            Next
        Next

        ' Nothing typed in the new-line range leaves the store as it is.
        If aValue Is Nothing Then Exit Sub

        ' New-line number of that row: row inside the item, plus vertical offset, minus grid rows.
        ' For example, item row 10, value in row 32, pOffsetY 5 and 20 grid rows give 32 - 10 + 1
        ' + 5 - 20 = 8.
        aPy = aValue.Row - Me.pItemRange.Row + 1 + Me.pOffsetY - Me.Grid.Rows

        ' The list grows with empty arrays of Grid.Columns elements until line aPy exists.
        Do Until Me.pNewLinesData.Count >= aPy
            aArray = CType(Array.CreateInstance(GetType(Object), Me.Grid.Columns), Object())
            Me.pNewLinesData.Add(aArray)
        Loop

        aOkLeft = Me.getXLeft(aCoordXLeft1, aCoordXLeft2)

        aOkRight = Me.getXRight(aCoordXRight1, aCoordXRight2)

        aPyOff = pDataRangeNew.Row - Me.pItemRange.Row + 1 + Me.pOffsetY - Me.Grid.Rows

        aY = 1
        Do Until aPyOff > aPy
            aArray = CType(Me.pNewLinesData(aPyOff - 1), Object())
            aX = 1
            ' Sheet columns are read left to right in clip-part order, lead columns first and then
            ' the right part; aX walks the sheet column while i is the 1-based model column.
            If aOkLeft Then
                For i As Integer = aCoordXLeft1.X To aCoordXLeft2.X
                    aCell = pDataRangeNew(aY, aX)

                    ' Non-empty, non-date text in lead columns is stored with a leading
                    ' apostrophe, which Excel treats as a text marker when the value is written
                    ' back.
                    If i <= Me.NrLeadColumns AndAlso Not aCell.Value() Is Nothing AndAlso Not TypeOf aCell.value Is System.DateTime AndAlso aCell.Value().ToString <> "" Then
                        aArray(i - 1) = "'" & aCell.Value().ToString
                    Else
                        aArray(i - 1) = aCell.Value()
                    End If
                    aX = aX + 1
                Next
            End If
            If aOkRight Then
                For i As Integer = aCoordXRight1.X To aCoordXRight2.X
                    aCell = Me.pDataRangeNew(aY, aX)
                    aBool = False

                    If i <= Me.NrLeadColumns Then

                        If aCell.Value() IsNot Nothing AndAlso Not TypeOf aCell.value Is DateTime AndAlso aCell.Value().ToString <> "" Then
                            aArray(i - 1) = "'" & aCell.Value().ToString
                        Else
                            aArray(i - 1) = aCell.Value()
                        End If

                    Else

                        ' Data columns are read as text and parsed with a default
                        ' NumberFormatInfo; a value that becomes one of the listed integer codes
                        ' is not stored, and that array slot keeps its earlier content.
                        aCellStr = CType(aCell.Value(), String)

                        If Double.TryParse(aCellStr, Globalization.NumberStyles.Float, New Globalization.NumberFormatInfo(), aCellDouble) Then
                            Try
                                Select Case CType(aCellDouble, Integer)
                                    Case -2146826288, -2146826281, -2146826273, -2146826265
                                        aBool = True
                                    Case -2146826259, -2146826252, -2146826246
                                        aBool = True
                                End Select
                            Catch ex As ArithmeticException
                                Trace.WriteLine("OnNewLines: " & ex.Message)
                            End Try
                        End If

                        If Not aBool Then
                            aArray(i - 1) = aCell.Value()
                        End If

                    End If

                    aX = aX + 1
                Next
            End If
            ' Moves on to the next new line and the next row of the range.
            aPyOff = aPyOff + 1
            aY = aY + 1
        Loop
    End Sub
    ''' <summary>
    ''' render entered new lines data from internal data store back into excel
    ''' </summary>
    ''' <remarks>
    ''' only available if new lines are supported by the BW system
    ''' </remarks>
    Public Sub renderNewLinesValues() Implements IBExGridClipArea.renderNewLinesValues
        Dim aOkLeft As Boolean
        Dim aOkRight As Boolean
        Dim aArray As Object()
        Dim aCoordXLeft1 As Point
        Dim aCoordXLeft2 As Point
        Dim aCoordXRight1 As Point
        Dim aCoordXRight2 As Point
        Dim aYOff As Integer
        Dim aYPos As Integer
        Dim aXPos As Integer
        Dim aBulkArray(,) As Object

        ' Same guards as storeNewLines; both must see the same pDataRangeNew and offsets for lines
        ' to land on the right rows.
        If Not Me.areNewLinesInternallyActive Then Exit Sub

        If Me.pDataRangeNew Is Nothing Then Exit Sub

        aOkLeft = Me.getXLeft(aCoordXLeft1, aCoordXLeft2)

        aOkRight = Me.getXRight(aCoordXRight1, aCoordXRight2)

        ' Buffer the size of pDataRangeNew; slots with no stored line stay Nothing, so those cells
        ' are cleared by the write.
        aBulkArray = CType(Array.CreateInstance(GetType(Object), Me.pDataRangeNew.Rows.Count, Me.pDataRangeNew.Columns.Count), Object(,))

        ' New-line number shown in the first row of pDataRangeNew, by the same formula as in
        ' storeNewLines.
        aYOff = pDataRangeNew.Row - Me.pItemRange.Row + 1 + Me.pOffsetY - Me.Grid.Rows

        aYPos = 1
        ' Stops at whichever ends first, the stored lines or the range rows.
        Do While aYOff <= Me.pNewLinesData.Count AndAlso aYPos <= Me.pDataRangeNew.Rows.Count
            aArray = CType(Me.pNewLinesData(aYOff - 1), Object())
            aXPos = 1
            If aOkLeft Then
                For i As Integer = aCoordXLeft1.X To aCoordXLeft2.X
                    ' Left and right clip columns are laid out side by side, matching the order
                    ' storeNewLines read them in.
                    aBulkArray(aYPos - 1, aXPos - 1) = aArray(i - 1)
                    aXPos = aXPos + 1
                Next
            End If
            If aOkRight Then
                For i As Integer = aCoordXRight1.X To aCoordXRight2.X
                    aBulkArray(aYPos - 1, aXPos - 1) = aArray(i - 1)
                    aXPos = aXPos + 1
                Next
            End If
            aYOff = aYOff + 1
            aYPos = aYPos + 1
        Loop

        ' One bulk assignment of the 2-D array writes the whole range in a single call.
        pDataRangeNew.value = aBulkArray
    End Sub
    ''' <summary>
    ''' renders stored changes into the excel grid
    ''' </summary>
    ''' <remarks>
    ''' this is neccessary after scrolling
    ''' </remarks>
    Friend Sub renderChangeLogToGrid() Implements IBExGridClipArea.renderChangeLogToGrid
        Dim aPos As Point
        Dim aCLE As ChangeLogEntry

        ' Replays each logged edit that is visible at the current offsets; SetValue gets the
        ' 1-based range coordinates minus one.
        For Each aCLE In pChangeLog.Values
            If isGridModelCellVisible(aCLE.nCoordInModel.X, aCLE.nCoordInModel.Y) Then
                aPos = GetCoordinatesInRange(aCLE.nCoordInModel.X, aCLE.nCoordInModel.Y)
                Item.SetValue(aPos.X - 1, aPos.Y - 1, aCLE.nValue)
            End If
        Next
    End Sub
    ''' <summary>
    ''' adds and entry to the change log
    ''' </summary>
    ''' <param name="coordInModel"></param>
    ''' <param name="value"></param>
    ''' <remarks>removes old entry if existing</remarks>
    Friend Sub updatedChangeLog(ByRef coordInModel As Point, ByRef value As Object) Implements IBExGridClipArea.updatedChangeLog
        Dim aCLE As New BExGridClipArea.ChangeLogEntry

        ' Point is a structure, so two keys with the same X and Y count as the same Hashtable key.
        aCLE.nCoordInModel = coordInModel
        aCLE.nValue = value

        ' Keyed by model coordinate, so a later edit of the same cell replaces the earlier
        ' one.
        If pChangeLog.Contains(coordInModel) Then
            pChangeLog.Remove(coordInModel)
        End If

        pChangeLog.Add(coordInModel, aCLE)
    End Sub
    Private Function getXLeft(ByRef cP1 As Point, ByRef cP2 As Point) As Boolean
        Dim aP1 As Integer
        Dim aP2 As Integer

        ' Only ScrollKeepLead has a separate left part, made of the lead columns; only X is set,
        ' and the caller adds Y from a row getter.
        Select Case Me.oClipModeX
            Case ClipMode.Clip, ClipMode.Full, ClipMode.Scroll
                Return False
            Case ClipMode.ScrollKeepLead
                If Me.NrLeadColumns = 0 Then
                    Return False
                End If
                aP1 = 1
                ' For example, 3 lead columns in an item 2 columns wide give columns 1 to 2.
                aP2 = Min(Me.NrLeadColumns, Me.ItemRange.Columns.Count)
        End Select

        cP1.X = aP1
        cP2.X = aP2

        Return True
    End Function
    Private Function getXRight(ByRef cP1 As Point, ByRef cP2 As Point) As Boolean
        Dim aP1 As Integer
        Dim aP2 As Integer

        'Data is the area with lead-row in the left top corner and extends to the end of existing data
        Select Case Me.oClipModeX
            ' Full shows all grid columns up to the sheet edge, counted from the item's first
            ' column.
            Case ClipMode.Full
                aP1 = 1
                aP2 = Min(Me.Grid.Columns, Me.Item.Application.MaxCol - Me.X1 + 1)
            Case ClipMode.Clip
                aP1 = 1
                ' Clip shows the first columns that fit the item's width.
                aP2 = Min(Me.Grid.Columns, Me.ItemRange.Columns.Count)
            Case ClipMode.Scroll
                ' In Scroll, an offset past the last grid column leaves no right part; otherwise,
                ' with offset 4, 10 grid columns and an item 5 wide, the span is 5 to 9.
                If pOffsetX + 1 > Me.Grid.Columns Then Return False
                aP1 = 1 + pOffsetX
                aP2 = pOffsetX + Min(Me.Grid.Columns - pOffsetX, Me.ItemRange.Columns.Count)
            Case ClipMode.ScrollKeepLead
                ' In ScrollKeepLead, data columns start after the lead columns plus the offset;
                ' with 2 lead columns, offset 3, 12 grid columns and an item 6 wide: aP1 = 6 and
                ' aP2 = 2 + 3 + Min(7, 4) = 9.
                If Me.ItemRange.Columns.Count <= Me.NrLeadColumns Then Return False
                If Me.NrLeadColumns + 1 + Me.pOffsetX > Me.Grid.Columns Then Return False
                aP1 = Me.NrLeadColumns + 1 + Me.pOffsetX
                aP2 = Me.NrLeadColumns + Me.pOffsetX + Min(Me.Grid.Columns - Me.NrLeadColumns - pOffsetX, Me.ItemRange.Columns.Count - Me.NrLeadColumns)
        End Select

        cP1.X = aP1
        cP2.X = aP2
        Return True
    End Function
    Private Function getYTop(ByRef cP1 As Point, ByRef cP2 As Point) As Boolean
        Dim aP1 As Integer
        Dim aP2 As Integer

        ' The scroll-bar row does not count toward the rows available for data.
        Dim aScrollBarHeight As Integer = 0
        If Me.isScrollBarVisible Then aScrollBarHeight = 1

        Select Case Me.oClipModeY
            Case ClipMode.Clip, ClipMode.Full, ClipMode.Scroll
                Return False
            Case ClipMode.ScrollKeepLead
                If Me.NrLeadRows = 0 Then
                    Return False
                End If
                aP1 = 1
                ' For example, 2 lead rows in an item of 5 rows with a bar give rows 1 to 2.
                aP2 = Min(Me.NrLeadRows, Me.ItemRange.Rows.Count - aScrollBarHeight)
        End Select

        cP1.Y = aP1
        cP2.Y = aP2

        Return True
    End Function
    Private Function getYBottom(ByRef cP1 As Point, ByRef cP2 As Point) As Boolean
        Dim aP1 As Integer
        Dim aP2 As Integer
        Dim aScrollBarHeight As Integer = 0
        Dim aNewLinesDelta As Integer = 0

        If Me.isScrollBarVisible Then aScrollBarHeight = 1

        ' Rows below the data that are not grid rows: the scroll bar plus the rows kept for new
        ' lines.
        aNewLinesDelta = aScrollBarHeight + pYAddDueToNewLines

        'Data is the area with lead-row in the left top corner and extends to the end of existing data
        Select Case Me.oClipModeY
            Case ClipMode.Full
                aP1 = 1
                ' Full shows all grid rows up to the sheet's last row.
                aP2 = Min(Me.Grid.Rows, Me.Item.Application.MaxRow - Me.Y1 + 1)
            Case ClipMode.Clip
                aP1 = 1
                ' Clip leaves out the bar and new-line rows; an item 20 rows high with a bar and 5
                ' new-line rows holds at most 14 grid rows.
                aP2 = Min(Me.Grid.Rows, Me.ItemRange.Rows.Count - aNewLinesDelta)
            Case ClipMode.Scroll
                ' In Scroll, with offset 10, 30 grid rows and an item 12 rows high with a bar, the
                ' span is 11 to 21.
                If pOffsetY + 1 > Me.Grid.Rows Then Return False
                aP1 = 1 + pOffsetY
                aP2 = pOffsetY + Min(Me.Grid.Rows - pOffsetY, Me.ItemRange.Rows.Count - aScrollBarHeight)
            Case ClipMode.ScrollKeepLead
                ' In ScrollKeepLead the item must have room below the lead rows; data rows then
                ' start after the lead rows plus the offset.
                If Me.ItemRange.Rows.Count - aScrollBarHeight <= Me.NrLeadRows Then Return False
                If Me.NrLeadRows + 1 + Me.pOffsetY > Me.Grid.Rows Then Return False
                aP1 = Me.NrLeadRows + 1 + Me.pOffsetY
                aP2 = Me.NrLeadRows + Me.pOffsetY + Min(Me.Grid.Rows - Me.NrLeadRows - pOffsetY, Me.ItemRange.Rows.Count - Me.NrLeadRows - aScrollBarHeight)
        End Select

        cP1.Y = aP1
        cP2.Y = aP2
        Return True
    End Function
#End Region
#Region "private methods"
    Private Sub BeforeScroll()
        ' The flag is set and new lines are saved before the offset changes, because storeNewLines
        ' works out line numbers from the current pOffsetY.
        pCurrentlyScrolling = True
        Me.storeNewLines()
    End Sub
    Private Sub AfterScroll()
        ' Ranges are recalculated for the new offset without messages, then cleared and redrawn
        ' between LocalBeforeRender and LocalAfterRender; each step has its own Try, so a COM
        ' error in one step does not skip the next.
        Me.RecalcBuffer(False)
        Me.Item.Application.LocalBeforeRender()
        Try
            ItemRange.Clear()
            Item.RenderRemoveOldShapes()
            RenderNoScrollBar()
        Catch exc As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" & exc.Message)
            ' Only a failure while clearing is reported to the user as a fatal render message; the
            ' later steps are only traced.
            Me.Item.Application.Messages.AddRenderMessage(Me.Item.Name & ": " & exc.Message, dramevel.bi.et.analyzer.api.BExMessage.MessageType.FatalError, "ITEM", "", "", False, "", "", "", "")
        End Try
        Try
            Item.ScrollRender()
        Catch exc As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" & exc.Message)
        End Try
        Try
            Me.Item.Application.LocalAfterRender()
        Catch exc As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BexGridClipArea.AfterScroll->ItemRange.Clear:" & exc.Message)
        End Try
        pCurrentlyScrolling = False
    End Sub
#End Region
#Region "protected methods"
    ''' <summary>
    ''' Shift result grid one column left
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollLeft()
        ' ScrollLeftPossible requires a positive offset, so one step left cannot go below 0.
        If Not ScrollLeftPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetX = pOffsetX - 1

        Me.AfterScroll()

    End Sub
    ''' <summary>
    ''' Shift result grid one column right
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollRight()
        ' ScrollRightPossible requires grid columns past the last visible one.
        If Not ScrollRightPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetX = pOffsetX + 1

        Me.AfterScroll()

    End Sub
    ''' <summary>
    ''' Shift result grid one row up
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollUp()
        If Not ScrollUpPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetY = pOffsetY - 1

        Me.AfterScroll()

    End Sub
    ''' <summary>
    ''' Shift result grist by one row down
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollDown()
        ' With new lines allowed, ScrollDownPossible is always true, so the offset may move into
        ' new-line rows past the grid.
        If Not ScrollDownPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetY = pOffsetY + 1

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid exactly one page (= number of visible columns) to the left
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollPageLeft()
        If Not ScrollLeftPossible() Then Exit Sub

        Me.BeforeScroll()

        ' A page is the number of visible data columns, without the lead columns in
        ' ScrollKeepLead; with 8 visible columns, 2 lead columns and offset 10, the offset becomes
        ' 10 - 6 = 4.
        Dim aX As Integer
        Select Case ClipModeX
            Case ClipMode.Scroll
                aX = Me.DataRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                aX = Me.DataRange.Columns.Count - NrLeadColumns
        End Select
        pOffsetX = pOffsetX - aX

        ' A page larger than the offset stops at the first column.
        If pOffsetX < 0 Then pOffsetX = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid exactly one page (= number of visible columns) to the right
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollPageRight()
        If Not ScrollRightPossible() Then Exit Sub

        Me.BeforeScroll()

        Dim aOffsetMax As Integer
        Dim aX As Integer

        ' Largest offset that still fills the item: the last grid column then sits at the item's
        ' right edge. For example, 30 grid columns, an item 8 wide and 2 lead columns give a page
        ' of 6, so offset 20 becomes 26 and is cut to 22.
        aOffsetMax = Grid.Columns - Me.ItemRange.Columns.Count

        Select Case ClipModeX
            Case ClipMode.Scroll
                aX = Me.ItemRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                aX = Me.ItemRange.Columns.Count - NrLeadColumns
        End Select

        pOffsetX = pOffsetX + aX
        If pOffsetX > aOffsetMax Then pOffsetX = aOffsetMax

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid exactly one page (= number of visible rows) up
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollPageUp()
        If Not ScrollUpPossible() Then Exit Sub

        Me.BeforeScroll()

        Dim aY As Integer
        Select Case ClipModeY
            Case ClipMode.Scroll
                ' A page is the number of data rows on screen, without the lead rows in
                ' ScrollKeepLead; the offset stops at 0.
                aY = DataRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                aY = DataRange.Rows.Count - NrLeadRows
        End Select
        pOffsetY = pOffsetY - aY

        If pOffsetY < 0 Then pOffsetY = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid exactly one page (= number of visible rows) downwards
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollPageDown()
        If Not ScrollDownPossible() Then Exit Sub

        Me.BeforeScroll()

        Dim aY As Integer
        Dim aOffsetMax As Integer

        ' Largest offset that ends exactly at the last grid row, measured on the data range
        ' without the bar.
        aOffsetMax = Grid.Rows - DataRange.Rows.Count

        Select Case ClipModeY
            Case ClipMode.Scroll
                aY = DataRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                aY = DataRange.Rows.Count - NrLeadRows
        End Select

        pOffsetY = pOffsetY + aY
        If pOffsetY < 0 Then pOffsetY = 0
        ' The cap applies only without new lines; with new lines, paging may go past the grid into
        ' new-line rows.
        If Not pNewLines And pOffsetY > aOffsetMax Then pOffsetY = aOffsetMax

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid to the last row in grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollBottom()
        Dim aScrollBarHeight As Integer = 0
        Dim aNewLinesDelta As Integer = 0

        If Not ScrollDownPossible() Then Exit Sub

        Me.BeforeScroll()

        If Me.isScrollBarVisible Then
            aScrollBarHeight = 1
        End If
        ' The offset is set so the last grid row plus the new-line rows and bar row end at the
        ' item's bottom. For example, 50 grid rows, an item 12 rows high, a bar and 5 new-line
        ' rows give 50 + 6 - 12 = 44.
        aNewLinesDelta = aScrollBarHeight + pYAddDueToNewLines

        Select Case ClipModeY
            Case ClipMode.Scroll
                pOffsetY = Me.Grid.Rows + aNewLinesDelta - Me.ItemRange.Rows.Count
            Case ClipMode.ScrollKeepLead
                pOffsetY = Me.Grid.Rows + aNewLinesDelta - Me.ItemRange.Rows.Count
        End Select

        If pOffsetY < 0 Then pOffsetY = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid to the first row in grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollTop()
        If Not ScrollUpPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetY = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid to the last column in grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollRightMost()
        If Not ScrollRightPossible() Then Exit Sub

        Me.BeforeScroll()

        Select Case ClipModeX
            Case ClipMode.Scroll
                ' The last grid column ends at the item's right edge; 30 grid columns with an item
                ' 8 wide give 22, and a grid narrower than the item gives 0.
                pOffsetX = Me.Grid.Columns - Me.ItemRange.Columns.Count
            Case ClipMode.ScrollKeepLead
                pOffsetX = Me.Grid.Columns - Me.ItemRange.Columns.Count
        End Select

        If pOffsetX < 0 Then pOffsetX = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' Shift result grid to the first column in grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ScrollLeftMost()
        If Not ScrollLeftPossible() Then Exit Sub

        Me.BeforeScroll()

        pOffsetX = 0

        Me.AfterScroll()
    End Sub
    ''' <summary>
    ''' check if LeftMost or PageLeft possible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ScrollLeftPossible() As Boolean
        ' Only the scroll modes move, and only when some columns are scrolled past.
        Select Case Me.oClipModeX
            Case ClipMode.Clip, ClipMode.Full
                Return False
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                If pOffsetX > 0 Then Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' check if RightMost or PageRight possible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ScrollRightPossible() As Boolean
        Dim aP2 As BExGridClipPart = Nothing
        Select Case Me.oClipModeX
            Case ClipMode.Clip, ClipMode.Full
                Return False
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                ' The column heading and the key-figure part both take their columns from
                ' getXRight, so whichever exists gives the last visible data column.
                Dim aP1 As BExGridClipPart = Me.ClipPartLeadRow
                Dim aP3 As BExGridClipPart = Me.ClipPartKeyFigure

                If Not aP1 Is Nothing Then
                    aP2 = aP1
                Else
                    If Not aP3 Is Nothing Then
                        aP2 = aP3
                    End If
                End If
        End Select

        ' Scrolling right is possible while the grid has columns beyond that part's P2.X.
        If Not aP2 Is Nothing AndAlso Me.Grid.Columns > aP2.P2.X Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' check if TopMost or PageUp possible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ScrollUpPossible() As Boolean
        Select Case Me.oClipModeY
            Case ClipMode.Clip, ClipMode.Full
                Return False
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                If pOffsetY > 0 Then Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' check if BottomMost or PageDown possible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ScrollDownPossible() As Boolean
        Dim aP2 As BExGridClipPart = Nothing
        Select Case Me.oClipModeY
            Case ClipMode.Clip, ClipMode.Full
                Return False
            Case ClipMode.Scroll, ClipMode.ScrollKeepLead
                ' With new lines, scrolling down is always possible, so the user can reach empty
                ' rows under the grid.
                If pNewLines Then
                    Return True
                Else
                    ' The row heading and the key-figure part both take their rows from
                    ' getYBottom; scrolling down is possible while grid rows remain below P2.Y.
                    Dim aP1 As BExGridClipPart = Me.ClipPartLeadCol
                    Dim aP3 As BExGridClipPart = Me.ClipPartKeyFigure

                    If Not aP1 Is Nothing Then
                        aP2 = aP1
                    Else
                        If Not aP3 Is Nothing Then
                            aP2 = aP3
                        End If
                    End If

                    If aP2 Is Nothing Then
                        Return False
                    End If

                    If Me.Grid.Rows > aP2.P2.Y Then
                        Return True
                    End If
                End If
        End Select
        Return False
    End Function
#End Region
#Region "nested"
    ''' <summary>
    ''' One user edit to an existing cell, stored at its model coordinate, so renderChangeLogToGrid
    ''' can write it again after scrolling.
    ''' </summary>
    Private Class ChangeLogEntry
        Public nCoordInModel As Point
        Public nValue As Object
    End Class
#End Region
End Class
#End Region
