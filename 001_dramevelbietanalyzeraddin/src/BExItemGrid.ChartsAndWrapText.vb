' Refreshes the grid's charts against its current data, turns on text wrapping for cells that
' contain line feeds, and opens a context menu for dynamic receivers at the mouse position.
' UpdateCharts walks pCharts, rebinds each chart it can still resolve through Excel's ChartWizard,
' and then replaces pCharts with only those descriptions. WrapText runs on the application's
' WrapText event and walks line-feed matches with BExConnect.FindLF and FindNextLF until the
' search returns to its first hit. ShowDynRRIContextMenu shows the menu only in Analyzer mode,
' with navigation on and a data provider present.
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.corporate

Partial Public Class BExItemGrid
    Inherits BExExcelItem


    ''' <summary>
    ''' update all existing charts
    ''' </summary>
    Private Sub UpdateCharts()
        Try 'if any error here all charts will be lost

            Dim oChartDesc As BExChart.ChartDescription
            Dim oChartWizard As Object = Nothing
            Dim iPlotBy As Integer
            Dim iCatLabels As Integer
            Dim iSerLabels As Integer

            Dim lstCharts As System.Collections.IList

            ' Collects only the descriptions whose chart still resolves, so a chart that no longer
            ' exists drops out when pCharts is replaced below.
            lstCharts = New System.Collections.ArrayList

            For Each oChartDesc In pCharts

                iPlotBy = 0
                ' Nothing here means the chart is gone; it is skipped and not carried into the new
                ' list.
                oChartWizard = BExChart.Chart(oChartDesc, Me)
                If Not oChartWizard Is Nothing Then

                    lstCharts.Add(oChartDesc)
                    ' The add-in macro reports the chart's current orientation, so a refresh keeps
                    ' whatever plot direction the chart already had.
                    iPlotBy = CType(BExConnect.ExcelApplication.Run("BExAnalyzer.xla!GetPlotBy", BExChart.Chart(oChartDesc, Me)), Integer)
                    Try
                        ' The first data cell's X and Y offsets serve as the label counts, raised
                        ' to at least 1, so a data cell at (0,3) gives 1 category label and 3
                        ' series labels.
                        iCatLabels = DataProvider.Result.Grid.FirstDataCell.X
                        If iCatLabels < 1 Then iCatLabels = 1
                        iSerLabels = DataProvider.Result.Grid.FirstDataCell.Y
                        If iSerLabels < 1 Then iSerLabels = 1
                        ' In ChartWizard terms 1 plots by rows and 2 by columns; any other
                        ' reported value falls back to columns.
                        If (iPlotBy <> 1) And (iPlotBy <> 2) Then iPlotBy = 2
                        ' A negative offset means there is no data cell, so the chart keeps its
                        ' old source but stays in the list.
                        If DataProvider.Result.Grid.FirstDataCell.X >= 0 And DataProvider.Result.Grid.FirstDataCell.Y >= 0 Then

                            If iPlotBy = 2 Then
                                oChartWizard.ChartWizard _
                                    (Source:=pGridClipArea.DataRange, _
                                    PlotBy:=iPlotBy, _
                                    CategoryLabels:=iCatLabels, _
                                    SeriesLabels:=iSerLabels)
                            Else
                                ' Plotting by rows swaps the roles, so with the first data cell at
                                ' (2,1) by columns CategoryLabels is 2 and SeriesLabels is 1,
                                ' while by rows they become 1 and 2.
                                oChartWizard.ChartWizard _
                                    (Source:=pGridClipArea.DataRange, _
                                    PlotBy:=iPlotBy, _
                                    CategoryLabels:=iSerLabels, _
                                    SeriesLabels:=iCatLabels)
                            End If

                        End If

                    Catch ex As OutOfMemoryException
                        Dim iRows As Integer = DataProvider.Result.Grid.Rows
                        Dim iMaxRows As Integer
                        ' Smaller ranges are tried only for grids over 10000 rows; a smaller
                        ' grid that runs out of memory keeps the chart's previous source. The
                        ' range spans 10000, then 5000, then 1000 rows, counted from Y1.
                        If DataProvider.Result.Grid.Rows > 10000 Then
                            iMaxRows = 10000
                            ' Covers columns X1 to X2 and the first 10000 rows starting at Y1, so
                            ' Y1 = 5 gives rows 5 to 10004.
                            Dim oRange As Object = _
                            Worksheet.Range(Worksheet.cells(Y1, X1), _
                                Worksheet.cells(Y1 + iMaxRows - 1, X2))
                            Try
                                If iPlotBy = 2 Then
                                    oChartWizard.ChartWizard _
                                        (Source:=oRange, _
                                        PlotBy:=iPlotBy, _
                                        CategoryLabels:=iCatLabels, _
                                        SeriesLabels:=iSerLabels)
                                Else
                                    oChartWizard.ChartWizard _
                                        (Source:=oRange, _
                                        PlotBy:=iPlotBy, _
                                        CategoryLabels:=iSerLabels, _
                                        SeriesLabels:=iCatLabels)
                                End If

                            Catch exSecond As OutOfMemoryException
                                ' A second out-of-memory error retries with half as many rows.
                                iMaxRows = 5000
                                oRange = _
                                Worksheet.Range(Worksheet.cells(Y1, X1), _
                                    Worksheet.cells(Y1 + iMaxRows - 1, X2))
                                Try
                                    If iPlotBy = 2 Then
                                        oChartWizard.ChartWizard _
                                            (Source:=oRange, _
                                            PlotBy:=iPlotBy, _
                                            CategoryLabels:=iCatLabels, _
                                            SeriesLabels:=iSerLabels)
                                    Else
                                        oChartWizard.ChartWizard _
                                            (Source:=oRange, _
                                            PlotBy:=iPlotBy, _
                                            CategoryLabels:=iSerLabels, _
                                            SeriesLabels:=iCatLabels)
                                    End If

                                Catch exThird As OutOfMemoryException
                                    ' This last attempt has no handler of its own, so another
                                    ' OutOfMemoryException leaves the loop and is rethrown below
                                    ' as CriticalProgramError.
                                    iMaxRows = 1000
                                    oRange = _
                                    Worksheet.Range(Worksheet.cells(Y1, X1), _
                                        Worksheet.cells(Y1 + iMaxRows - 1, X2))

                                    If iPlotBy = 2 Then
                                        oChartWizard.ChartWizard _
                                            (Source:=oRange, _
                                            PlotBy:=iPlotBy, _
                                            CategoryLabels:=iCatLabels, _
                                            SeriesLabels:=iSerLabels)
                                    Else
                                        oChartWizard.ChartWizard _
                                            (Source:=oRange, _
                                            PlotBy:=iPlotBy, _
                                            CategoryLabels:=iSerLabels, _
                                            SeriesLabels:=iCatLabels)
                                    End If
                                End Try
                            End Try
                        End If

                    Catch ex As System.Runtime.InteropServices.COMException
                        ' An Excel COM failure on one chart is only traced; the loop goes on and
                        ' the chart's description is still kept.
                        Trace.WriteLine("BExItemGrid.UpdateCharts( " & Name & "): " & ex.Message)
                        Trace.Flush()
                    End Try

                End If
            Next
            ' Assigning the new list is what drops the descriptions of charts that could not be
            ' resolved.
            pCharts = lstCharts
        Catch ex As System.Exception
            ' Any failure that was not handled above is wrapped, so the caller sees one error type
            ' with the cause attached.
            Throw New System.Exception("CriticalProgramError", ex)
        End Try

    End Sub

    ''' <summary>
    ''' enable text wrap for all cells that contain multiple lines
    ''' </summary>
    Private Sub WrapText() Handles oBExApplication.WrapText
        Dim oCell As Object = Nothing
        ' Holds the address of the first match; the search wraps around, so meeting that address
        ' again ends the loop.
        Dim sLastAddress As String = ""
        Dim oRange As Object = Nothing
        Dim bFirstHit As Boolean = True
        Dim iIndentLevel As Integer

        Try 'may fail for deleted items
            oRange = Range
        Catch ex As BExItem.DeleteMe
            ' A grid whose range can no longer be read removes itself from the application's items
            ' by name and does nothing more.
            Application.Items.Delete(Name)
            Exit Sub
        End Try

        Try
            ' If the search fails, oCell stays Nothing and the loop below does not run.
            BExConnect.FindLF(oRange, oCell)
        Catch ex As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExItemGrid.WrapText 01:" & ex.ToString)
        End Try

        Do While Not oCell Is Nothing
            If oCell.address <> sLastAddress Then
                Try
                    If bFirstHit Then
                        sLastAddress = oCell.Address
                        bFirstHit = False
                    End If

                    Try
                        ' The indent level is read before wrapping and written back after it; if
                        ' the read fails, the value kept from the previous cell, or 0 for the
                        ' first, is written instead.
                        iIndentLevel = oCell.IndentLevel
                    Catch ex As System.InvalidCastException
                        Trace.WriteLine("BExITemGrid.WrapText 03: " & ex.Message)
                    End Try

                    oCell.WrapText = True

                    oCell.IndentLevel = iIndentLevel
                    BExConnect.FindNextLF(oRange, oCell)

                Catch ex As System.Runtime.InteropServices.COMException
                    Trace.WriteLine("BExItemGrid.WrapText 04:" & ex.ToString)
                    ' Any COM failure while formatting or searching ends the scan, leaving the
                    ' cells found so far wrapped.
                    Exit Do
                End Try
            Else
                Exit Do
            End If
        Loop
        If Not oRange Is Nothing Then oRange.find("")


    End Sub


    Public Overloads Sub ShowDynRRIContextMenu(ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iInfoObject As String, ByVal iDynReceivers As BExRecieverList)

        ' The cursor position is taken in screen coordinates as the call starts, so the menu opens
        ' where the mouse was.
        Dim iCurX As Integer = System.Windows.Forms.Cursor.Position.X
        Dim iCurY As Integer = System.Windows.Forms.Cursor.Position.Y
        Dim oCMenu As BExItemGridContextMenu

        oCMenu = New BExItemGridContextMenu(Me)

        ' Outside Analyzer mode nothing is shown, even though the menu object has already been
        ' created.
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Analyzer Then
            If Not Me.Navigation Then Exit Sub
            If DataProvider Is Nothing Then
                Exit Sub
            End If

            oCMenu.ShowDynRRIContextMenu(iCurX, iCurY, iRow, iColumn, iInfoObject, iDynReceivers)
        End If
    End Sub

End Class
