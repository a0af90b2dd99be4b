' Applies the data provider's cell formats to the worksheet range that a grid item occupies. For
' each clip part of the clip area, the formats are fetched and shifted into clip-area coordinates.
' When Formula is set, they are also moved left past the columns counted for details-on-selection
' dimensions. Formats that no longer reach a visible column are dropped. Each remaining format
' becomes a sheet address, a style name and a number format, kept in three parallel lists and sent
' in one call to BExConnect.FormatRanges1, with Excel alerts switched off until the end.
Option Strict Off
Option Explicit On

Imports dramevel.bi.et.analyzer.util.customext.Base
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.util.customext
Imports dramevel.bi.et.analyzer.util
Imports dramevel.ip.bi.clientservices.runtime
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Partial Public Class BExItemGrid
	Inherits BExExcelItem

#Region "Fields"

#End Region

#Region "Methods"

    Private Sub RenderFormats1()

        Dim i, j, c, x1, y1, x2, y2, tmpInt, openGroupCounter As Integer
        Dim fR As BExFormat
        Dim vbFormat As Object
        Dim startCell As Point
        Dim openGroups As ArrayList

        Dim ranges As New ArrayList
        Dim styles As New ArrayList
        Dim formats As New ArrayList

        'Initialization
        Dim tmp As Long
        startCell = DataProvider.Result.Grid.FirstDataCell


        tmp = DateTime.Now.Ticks

        ' Counts the dimensions in the grid's first row that show details on selection, but only
        ' when data starts below row 0. Every format is later shifted left by this count.
        If Formula Then
            For i = 0 To DataProvider.Result.Grid.Columns - 1
                Dim tmpDim As BExDimension = DataProvider.Result.Grid.CellDimension(New Point(i, 0))
                If Not tmpDim Is Nothing Then
                    If startCell.Y > 0 Then
                        If tmpDim.DetailsOnSelection Then
                            openGroupCounter += 1
                        End If
                    End If
                End If
            Next
        End If


        ' The current DisplayAlerts value is saved so it can be written back at the end. If
        ' switching it off fails with a COM error, the error is only traced and formatting
        ' continues.
        Dim screenUpdating As Boolean = Worksheet.Application.DisplayAlerts

        Dim wks As Object = Me.Worksheet

        Try
            wks.Application.DisplayAlerts = False
        Catch coe As COMException

            BExExcelTraceListener.WriteExceptionToTrace(coe)
        End Try


        Dim xRange As Object = pGridClipArea.ItemRange

        'Here we set the formats
        If Format Then

            Dim tmp2 As Double

            tmp2 = DateTime.Now.Ticks

            tmp2 = DateTime.Now.Ticks


            Dim neededForamt As New ArrayList

            For Each gridClipPart As BExGridClipPart In pGridClipArea.GetClipParts()

                ' Clip part corners are one-based, but the subset is requested with zero-based
                ' bounds. The formats come back relative to the part, so they are offset by P1 - 1
                ' below.
                Dim formatList() As BExFormat = DataProvider.Result.Formats.SubSet(gridClipPart.P1.X - 1, gridClipPart.P1.Y - 1, gridClipPart.P2.X - 1, gridClipPart.P2.Y - 1)

                For Each f As BExFormat In formatList
                    f.X1 += gridClipPart.P1.X - 1
                    f.X2 += gridClipPart.P1.X - 1
                    f.Y1 += gridClipPart.P1.Y - 1
                    f.Y2 += gridClipPart.P1.Y - 1

                    ' Example: a part with P1.X = 3 turns X1 = 0, X2 = 4 into 2 and 6. With
                    ' openGroupCounter = 3 these become -1 and 3, so X1 is clamped to 1 and the
                    ' format is kept. A format whose X2 ends below 1 is dropped.
                    f.X1 -= openGroupCounter
                    f.X2 -= openGroupCounter

                    If f.X2 >= 1 AndAlso f.X1 < 1 Then
                        f.X1 = 1
                    End If

                    If f.X1 >= 1 AndAlso Not f.X2 < 1 Then
                        neededForamt.Add(f)
                    End If
                Next

            Next

            Dim wsName As String = wks.Parent.Name
            Dim wName As String = wks.Name

            wks = Me.Worksheet
            x1 = pGridClipArea.X1
            y1 = pGridClipArea.Y1

            Dim currentCell As Point = New Point

            Dim maxRow As Integer = Me.Application.MaxRow
            Dim maxCol As Integer = Me.Application.MaxCol


            ' ChangeFormats runs on the filtered list before any address is built, so whatever it
            ' alters is what reaches the sheet.
            ChangeFormats(neededForamt)

            For Each formatVar As BExFormat In neededForamt
                Dim startCell0 As Point = Me.pGridClipArea.GetCoordinatesInSheet( _
                    formatVar.X1, _
                    formatVar.Y1)

                Dim col2 As Integer

                ' The end cell is the sheet start plus the format's width or height, capped at the
                ' application's last column and row. For example, start column 95 with span 10 and
                ' MaxCol 100 gives col2 = 100.
                If startCell0.X + formatVar.X2 - formatVar.X1 > maxCol Then
                    col2 = Me.Application.MaxCol
                Else
                    col2 = startCell0.X + formatVar.X2 - formatVar.X1
                End If

                Dim row2 As Integer
                If startCell0.Y + formatVar.Y2 - formatVar.Y1 > maxRow Then
                    row2 = Me.Application.MaxRow
                Else
                    row2 = startCell0.Y + formatVar.Y2 - formatVar.Y1
                End If

                ' Grid cells are addressed zero-based, hence the - 1 when looking up the cell type
                ' of the format's first cell.
                currentCell.X = formatVar.X1 - 1
                currentCell.Y = formatVar.Y1 - 1

                'Apply format to start and end cell of format's region.

                'Special treatment for text formatting in structure members cells of hierarchy drill down 
                'mode if member highlighting is enabled
                Dim r, c2 As Integer
                ' Text formats on structure member cells get the BOLD style name instead of their
                ' own style, while their number format is still passed along. Continue For stops
                ' the entry from being added a second time.
                If HighlightStructureMembers AndAlso formatVar.Content = "TNNX" _
                    And DataProvider.Result.Grid.CellType(currentCell) _
                    = BExGrid.BExCellType.GROUP_CONTENT_STRUCTURE_MEMBER Then

                    ranges.Add(wks.Range( _
                       wks.Cells(startCell0.Y, startCell0.X), _
                       wks.Cells(row2, col2)).address)

                    styles.Add(CType(BExFormat.BExStyle.BOLD, BExFormat.BExStyle).ToString)
                    formats.Add(formatVar.VBFormat)
                    Continue For
                End If

                ' The three lists stay index-aligned, with one address, one style and one number
                ' format added for each kept format.
                ranges.Add(wks.Range( _
                    wks.Cells(startCell0.Y, startCell0.X), _
                    wks.Cells(row2, col2)).address)

                styles.Add(formatVar.Style)
                formats.Add(formatVar.VBFormat)
            Next

            Dim rgStr() As String = CType(ranges.ToArray(GetType(String)), String())
            Dim stylesStr() As String = CType(styles.ToArray(GetType(String)), String())
            Dim formatsStr() As String = CType(formats.ToArray(GetType(String)), String())

            BExConnect.FormatRanges1(wks, rgStr, stylesStr, formatsStr)

            ' When formulas are written and number formats are not to be kept, the whole item
            ' range's NumberFormat is cleared after the batched formatting call.
            If Formula And Not DoNotDeleteNumberFormat Then
                Me.Range.NumberFormat = Nothing
            End If
        End If

        Try
            ' Restores the DisplayAlerts value saved before formatting, whether or not Format was
            ' set.
            wks.Application.DisplayAlerts = screenUpdating
        Catch coe As COMException
            BExExcelTraceListener.WriteExceptionToTrace(coe)
        End Try

    End Sub

#End Region

End Class
