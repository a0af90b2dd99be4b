' Writes a grid item's query result into its worksheet area and saves or restores the item's
' settings. OnRender checks the application mode and the clip buffer, then draws values, formats,
' indents, comments and charts, and finally fits the item range and print area. ScrollRender
' repeats only the drawing steps, then runs the refresh exit and raises Rendered. RenderValues
' either fills the grid with formulas or copies data block by block, then flags an exceeded record
' limit below the grid. GetAttributes and SetAttributes round-trip the same flag keys as "X" or
' "", followed by the clip area's settings and the chart list.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.addin.BExConnect
Imports dramevel.bi.et.analyzer.controls
Imports dramevel.bi.et.common


Partial Public Class BExItemGrid
	Inherits BExExcelItem

#Region "member variables"
#End Region

#Region "private functions"
       ''' <summary>
       ''' Copies the result into the sheet one clip part at a time. Each part becomes a single
       ''' two-dimensional Value assignment on one range. Clip-part corners are 1-based grid
       ''' positions and are turned into cell positions inside the item range. Data takes 0-based
       ''' row and column bounds, hence the "- 1" on each.
       ''' </summary>
       Private Sub RenderValues()
           Dim loTargetPoint1 As Point
           Dim loTargetPoint2 As Point

           Try
               ' An empty result, with no rows or no columns, skips all drawing and writes only a
               ' one-cell hint: no data, or a prompt for variable values.
               If DataProvider.Result.Grid.Rows > 0 And DataProvider.Result.Grid.Columns > 0 Then
                   If pFormula Then
                       FillGridWithFormula()
                   Else
                       For Each loGridClipPart As BExGridClipPart In pGridClipArea.GetClipParts
                           loTargetPoint1 = pGridClipArea.GetCoordinatesInRange(loGridClipPart.P1.X, loGridClipPart.P1.Y)
                           loTargetPoint2 = pGridClipArea.GetCoordinatesInRange(loGridClipPart.P2.X, loGridClipPart.P2.Y)
                           ' Cells takes row then column, so Y comes before X.
                           Worksheet.range(pGridClipArea.ItemRange.cells(loTargetPoint1.Y, loTargetPoint1.X), _
                                           pGridClipArea.ItemRange.cells(loTargetPoint2.Y, loTargetPoint2.X)).Value = _
                            DataProvider.Result.Grid.Data(loGridClipPart.P1.Y - 1, loGridClipPart.P1.X - 1, loGridClipPart.P2.Y - 1, loGridClipPart.P2.X - 1)
                       Next

                       ' Runs after the block copy, so the change log and the new-line values are
                       ' written over the copied data rather than being overwritten by it.
                       If pGridClipArea.isScrollbarVisible Then
                           pGridClipArea.renderChangeLogToGrid()
                       End If
                       If pGridClipArea.areNewLinesInternallyActive Then
                           pGridClipArea.renderNewLinesValues()
                       End If
                   End If

                   ' Only the first message matching this provider's name is shown, because of the
                   ' Exit For below.
                   For Each loMessage As BExMessage In Application.Messages
                       If loMessage.Arbgb = "RSR_EXCEL_RUNTIME" And loMessage.TextNR = "132" And loMessage.MSGV1 = DataProvider.Name Then 'The maximum number of &1 result records was exceeded
                           Dim loRange As Object
                           Dim loErrorShape As BExShape
                           ' With a scrollbar the message row is one above the clip area's last
                           ' row, otherwise it is that last row. For example, with Y2 = 40 it is
                           ' row 39 or row 40, spanning columns X1 to X2.
                           If pGridClipArea.isScrollbarVisible Then
                               loRange = Worksheet.Range(Worksheet.Cells(pGridClipArea.Y2 - 1, pGridClipArea.X1), Worksheet.Cells(pGridClipArea.Y2 - 1, pGridClipArea.X2))
                           Else
                               loRange = Worksheet.Range(Worksheet.Cells(pGridClipArea.Y2, pGridClipArea.X1), Worksheet.Cells(pGridClipArea.Y2, pGridClipArea.X2))
                           End If
                           ' The row is cleared, filled with the message text and merged so the
                           ' text spans the grid's full width.
                           loRange.ClearContents()
                           loRange.Value = loMessage.Text
                           loRange.MergeCells = True

                           ' The error icon is kept in oShapeList and placed at the top-left
                           ' corner of the merged message range.
                           loErrorShape = BExShape.CreateShapeFromFile("ERR", Worksheet, BExSharedImageList.FileName(BExSharedImageList.BExImage.bexMsgError), Me, "", "", True, BExShape.BExShapePlacement.Move, False, Nothing, Nothing)
                           oShapeList.Add(loErrorShape)
                           loErrorShape.Left = loRange.Left
                           loErrorShape.Top = loRange.Top
                           loErrorShape.Visible = BExConnect.BExMsoTriState.msoTrue
                           Exit For
                       End If
                   Next
               Else
                   ' Submitted variables mean the query ran and simply returned nothing. Otherwise
                   ' the prompt goes into the first cell of the item's own range address.
                   If DataProvider.VariableContainer.Submitted Then
                       pGridClipArea.ItemRange.cells(1, 1).Value = BExAddInTexts.NoApplicableData
                   Else
                       Range(Worksheet.Name, RangeAddress).Cells(1, 1).Value = BExAddInTexts.ThereAreVariablesPleaseChangeVariableValues
                   End If
               End If
           Catch eNullRef As NullReferenceException
               ' A null reference anywhere above ends rendering at that point. It is only traced,
               ' and later steps in OnRender or ScrollRender still run.
               Trace.WriteLine("BExItemGrid.RenderValues: " & eNullRef.Message)
               Trace.Flush()
           End Try
       End Sub

       ''' <summary>
       ''' Draws the result in the clip area: values, formats, indents and input cells, comments and
       ''' charts; the item's range and print area then follow the clip area. The icons come with
       ''' AfterAutoFit. Nothing is drawn in design mode.
       ''' </summary>
       Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
           ' The base class renders first. In design mode or when the clip buffer cannot be
           ' recalculated, nothing else is drawn and pOldRangeAddress keeps its previous value.
           MyBase.OnRender(iForceRendering)
           If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Design Then Exit Sub
           If Not pGridClipArea.RecalcBuffer(True) Then Exit Sub
           PrepareRender()
           RenderValues()
           RenderFormats1()
           RenderIndentAndInput(Worksheet)
           If BExUtil.isActiveANA_SHOW_COMMENTS Then
               RenderComments()
           End If
           UpdateCharts()
           AdjustItemRange()
           AdjustPrintArea(Worksheet)
           ' Stored only after AdjustItemRange, so it holds the range the item occupies after this
           ' render.
           pOldRangeAddress = RangeAddress
       End Sub

       Protected Overrides Sub OnRenderClearOldRange()
           clearOldRange()
       End Sub

       ''' <summary>
       ''' Redraws after scrolling without recalculating the buffer, calling PrepareRender, updating
       ''' charts or resizing the range and print area. RenderComments gets True here, unlike in
       ''' OnRender.
       ''' </summary>
       Friend Sub ScrollRender()
           RenderValues()
           RenderFormats1()
           RenderIndentAndInput(Worksheet)
           If BExUtil.isActiveANA_SHOW_COMMENTS Then
               RenderComments(True)
           End If
           CallExitSAPBEXonrefresh()
           RaiseRendered()
       End Sub

       ''' <summary>
       ''' Builds one format per styled grid column for a block of new cells. Columns are offset by
       ''' iStartingPoint.X, and the block covers rows iStartingPoint.Y to iEndingPoint.Y.
       ''' </summary>
       Private Sub CollectNewRowColumnFormats(ByRef rFormats As ArrayList, _
                                              ByVal iStartingPoint As Point, _
                                              ByVal iEndingPoint As Point)

           Dim loFormat As BExFormat
           ' An empty end point gives a single-row, single-column block at the start. Otherwise
           ' each axis of the end is raised to at least the start: a start of (5,10) and an end of
           ' (3,12) give an end of (5,12).
           If iEndingPoint.IsEmpty Then
               iEndingPoint = iStartingPoint
           Else
               If iEndingPoint.X < iStartingPoint.X Then
                   iEndingPoint.X = iStartingPoint.X
               End If

               If iEndingPoint.Y < iStartingPoint.Y Then
                   iEndingPoint.Y = iStartingPoint.Y
               End If
           End If

           ' The loop index is changed inside the loop for dimension columns, which moves the loop
           ' forward by an extra column.
           For lnIndex1 As Integer = 0 To DataProvider.Result.Grid.Columns - 1
               ' Structure columns always get the key style, whatever else they contain.
               If DataProvider.Result.Grid.Column(lnIndex1).Type = BExGrid.BExColumnType.bexcolumnStructure Then

                   loFormat = New BExFormat(BExFormat.BExStyle.bexsIdentKeyEven.ToString, "")

                   loFormat.X1 = lnIndex1 + iStartingPoint.X
                   loFormat.X2 = lnIndex1 + iEndingPoint.X
                   loFormat.Y1 = iStartingPoint.Y
                   loFormat.Y2 = iEndingPoint.Y

                   rFormats.Add(loFormat)

               ElseIf DataProvider.Result.Grid.Column(lnIndex1).Type = BExGrid.BExColumnType.bexcolumnDimension Then

                   Select Case DataProvider.Result.Grid.Column(lnIndex1).Dimension.Presentation

                       Case BExDimension.BExDimensionPresentation.bexdimensionKey, _
                           BExDimension.BExDimensionPresentation.bexdimensionKeyText, _
                           BExDimension.BExDimensionPresentation.bexdimensionKeyDescriptionText, _
                           BExDimension.BExDimensionPresentation.bexdimensionTextKey
                           loFormat = New BExFormat(BExFormat.BExStyle.bexsIdentKeyEven.ToString, "")

                           ' For key-first presentations the index is raised before the format is
                           ' placed. A dimension at column 2 with start X = 4 is styled at X = 7
                           ' (index 3), and the loop resumes at column 4.
                           lnIndex1 = lnIndex1 + 1

                           loFormat.X1 = lnIndex1 + iStartingPoint.X
                           loFormat.X2 = lnIndex1 + iEndingPoint.X
                           loFormat.Y1 = iStartingPoint.Y
                           loFormat.Y2 = iEndingPoint.Y

                           rFormats.Add(loFormat)

                       Case BExDimension.BExDimensionPresentation.bexdimensionText, _
                           BExDimension.BExDimensionPresentation.bexdimensionDescriptionText, _
                           BExDimension.BExDimensionPresentation.bexdimensionTextDescription, _
                           BExDimension.BExDimensionPresentation.bexdimensionTextKeyDescription

                           ' For text-first presentations the format goes on the current column
                           ' and the next column is then skipped. Presentations not listed get no
                           ' format.
                           loFormat = New BExFormat(BExFormat.BExStyle.bexsIdentKeyEven.ToString, "")

                           loFormat.X1 = lnIndex1 + iStartingPoint.X
                           loFormat.X2 = lnIndex1 + iEndingPoint.X
                           loFormat.Y1 = iStartingPoint.Y
                           loFormat.Y2 = iEndingPoint.Y

                           rFormats.Add(loFormat)

                           lnIndex1 = lnIndex1 + 1

                   End Select

               ElseIf DataProvider.Result.Grid.Column(lnIndex1).Type = BExGrid.BExColumnType.bexcolumnKeyFigure Then
                   ' Input-ready key figure columns get no style here. Other key figure columns
                   ' use the emphasised style only when their cell exists and is marked for
                   ' emphasis.
                   If Not DataProvider.Result.Grid.Inputable(lnIndex1) Then
                       If Not DataProvider.Result.Grid.Column(lnIndex1).Cell Is Nothing AndAlso DataProvider.Result.Grid.Column(lnIndex1).Cell.Emphasis Then
                           loFormat = New BExFormat(BExFormat.BExStyle.bexsKeyFigureEmphasised.ToString, "")

                       Else
                           loFormat = New BExFormat(BExFormat.BExStyle.bexsKeyFigureNormal.ToString, "")

                       End If
                       loFormat.X1 = lnIndex1 + iStartingPoint.X
                       loFormat.X2 = lnIndex1 + iEndingPoint.X
                       loFormat.Y1 = iStartingPoint.Y
                       loFormat.Y2 = iEndingPoint.Y
                       rFormats.Add(loFormat)
                   End If
               End If
           Next

       End Sub

       ''' <summary>
       ''' Hands all collected formats to FormatRanges in one call, anchored at "A1" of this sheet.
       ''' It then sets text format "@" on the non-key-figure cells of the starting row so that
       ''' Excel keeps what is typed there as text. This is skipped when the grid has no first data
       ''' cell (X = -1). Any exception in that second step is ignored.
       ''' </summary>
       Private Sub ApplyFormatsToGrid(ByRef rFormats As ArrayList, ByVal iStartingPoint As Point)
           FormatRanges(Application.Workbook.name, Worksheet.name, "A1", rFormats.ToArray(GetType(BExFormat)))

           Try
               If DataProvider.Result.Grid.FirstDataCell.X <> -1 Then
                   For lnIndex1 As Integer = 0 To DataProvider.Result.Grid.Columns - 1

                       If Not DataProvider.Result.Grid.Column(lnIndex1).Type = BExGrid.BExColumnType.bexcolumnKeyFigure Then
                           Worksheet.Cells(iStartingPoint.Y, lnIndex1 + iStartingPoint.X).NumberFormat = "@"
                       End If
                   Next
               End If
           Catch ex As Exception
           End Try
       End Sub

       ''' <summary>
       ''' The counterpart of SetAttributes: each flag as "X" or "", the clip modes and the charts.
       ''' </summary>
       Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
           ' Starts with the base class's attributes. An ArgumentNullException from the base call
           ' is ignored and leaves the list empty.
           Dim lAttributes As New ArrayList
           Try
               lAttributes.AddRange(MyBase.GetAttributes())
           Catch ex As ArgumentNullException
           End Try
           ' One variable is reused for every entry. The flag entries carry its initial Index,
           ' because Index is only assigned in the chart loop.
           Dim lAttribute As BExDeSer_ItemProp
           Dim lFlags As New Dictionary(Of String, Boolean) From {{"FORMULA", pFormula}, {"REFERENCE_KEYS", pReferenceKeys},
               {"HIERARCHY_ICONS", pDisplayHierarchyIcons}, {"HIERARCHY_TEXT_PREFIXES", pDisplayHierarchyTextPrefixes},
               {"SORT_ICONS", pDisplaySortIcons}, {"FORMAT", pFormat}, {"NAVIGATION", pNavigation}, {"AUTOFIT", pAutoFit},
               {"ADJUST_PRINT_AREA", pAdjustPrintArea}, {"DRILL_DOWN_ON_CONV", pCompleteDrillOnConvertToFormula},
               {"PROTECTION", pProtection}, {"DO_NOT_DELETE_NUMBER_FORMATS", DoNotDeleteNumberFormat},
               {"HIGHLIGHT_STRUCTURE_MEMBERS", HighlightStructureMembers}, {"SHOW_COMMENTS_AS_EXCEL_COMMENTS", ShowCommentsAsExcelComments},
               {"SUPPRESS_NEW_LINES", SuppressNewLines}}
           For Each lFlag As KeyValuePair(Of String, Boolean) In lFlags
               lAttribute.Name = lFlag.Key
               lAttribute.Value = If(lFlag.Value, "X", "")
               lAttributes.Add(lAttribute)
           Next
           ' The clip area appends its own entries after the flags and before the charts.
           pGridClipArea.GetAttributes(lAttributes)
           ' Each chart yields two entries with the same 1-based Index, one named CHART and one
           ' named CHART_SHEET. Two charts give indexes 1 and 2, which SetAttributes pairs back up
           ' by index.
           For lIndex As Integer = 0 To pCharts.Count - 1
               Dim lChart As BExChart.ChartDescription = CType(pCharts(lIndex), BExChart.ChartDescription)
               lAttribute.Index = lIndex + 1
               lAttribute.Name = "CHART"
               lAttribute.Value = lChart.ChartName
               lAttributes.Add(lAttribute)
               lAttribute.Name = "CHART_SHEET"
               lAttribute.Value = lChart.SheetName
               lAttributes.Add(lAttribute)
           Next
           Return CType(lAttributes.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
       End Function

       ''' <summary>
       ''' Each flag becomes True only when its value at index 0 is exactly "X". Any other value
       ''' sets it to False, so every flag is overwritten on each call.
       ''' </summary>
       Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
           MyBase.SetAttributes(iParameter)

           If iParameter.Item("FORMULA", 0) = "X" Then
               pFormula = True
           Else
               pFormula = False
           End If
           If iParameter.Item("REFERENCE_KEYS", 0) = "X" Then
               pReferenceKeys = True
           Else
               pReferenceKeys = False
           End If
           If iParameter.Item("HIERARCHY_ICONS", 0) = "X" Then
               pDisplayHierarchyIcons = True
           Else
               pDisplayHierarchyIcons = False
           End If
           If iParameter.Item("HIERARCHY_TEXT_PREFIXES", 0) = "X" Then
               pDisplayHierarchyTextPrefixes = True
           Else
               pDisplayHierarchyTextPrefixes = False
           End If
           If iParameter.Item("SORT_ICONS", 0) = "X" Then
               pDisplaySortIcons = True
           Else
               pDisplaySortIcons = False
           End If
           If iParameter.Item("FORMAT", 0) = "X" Then
               pFormat = True
           Else
               pFormat = False
           End If
           If iParameter.Item("NAVIGATION", 0) = "X" Then
               pNavigation = True
           Else
               pNavigation = False
           End If
           If iParameter.Item("AUTOFIT", 0) = "X" Then
               pAutoFit = True
           Else
               pAutoFit = False
           End If
           If iParameter.Item("ADJUST_PRINT_AREA", 0) = "X" Then
               pAdjustPrintArea = True
           Else
               pAdjustPrintArea = False
           End If
           If iParameter.Item("DRILL_DOWN_ON_CONV", 0) = "X" Then
               pCompleteDrillOnConvertToFormula = True
           Else
               pCompleteDrillOnConvertToFormula = False
           End If
           If iParameter.Item("PROTECTION", 0) = "X" Then
               pProtection = True
           Else
               pProtection = False
           End If
           If iParameter.Item("DO_NOT_DELETE_NUMBER_FORMATS", 0) = "X" Then
               DoNotDeleteNumberFormat = True
           Else
               DoNotDeleteNumberFormat = False
           End If
           If iParameter.Item("HIGHLIGHT_STRUCTURE_MEMBERS", 0) = "X" Then
               HighlightStructureMembers = True
           Else
               HighlightStructureMembers = False
           End If
           If iParameter.Item("SHOW_COMMENTS_AS_EXCEL_COMMENTS", 0) = "X" Then
               ShowCommentsAsExcelComments = True
           Else
               ShowCommentsAsExcelComments = False
           End If

           If iParameter.Item("SUPPRESS_NEW_LINES", 0) = "X" Then
               SuppressNewLines = True
           Else
               SuppressNewLines = False
           End If

           ' The clip area reads its own entries from the same parameter set.
           pGridClipArea.SetAttributes(iParameter)

           Dim loChartDescription As BExChart.ChartDescription
           Dim loKeyList As IDictionary
           Dim lnIndex As Integer

           ' Charts are rebuilt from scratch. Each key of the CHART list is used as the index for
           ' both the chart name and its CHART_SHEET entry.
           pCharts.Clear()
           loKeyList = iParameter.ItemList("CHART")

           For Each lnIndex In loKeyList.Keys
               loChartDescription.ChartName = iParameter.Item("CHART", lnIndex)
               loChartDescription.SheetName = iParameter.Item("CHART_SHEET", lnIndex)
               pCharts.Add(loChartDescription)
           Next
       End Sub
#End Region
	
	''' <summary>
	''' Only sets the deletion mark; nothing in this file clears it again.
	''' </summary>
	Friend Sub SetIsToBeDeleted()
           pIsToBeDeleted = True
       End Sub


       ''' <summary>
       ''' Sets a value in the grid using the provided coordinates
       ''' </summary>
       ''' <param name="iX">The x-coordinate relative to the item</param>
       ''' <param name="iY">The y-coordinate relative to the item</param>
       ''' <param name="iValue">The value to set</param>
	Public Sub SetValue(ByVal iX As Integer, ByVal iY As Integer, ByVal iValue As Object)
		' iX and iY are zero-based offsets from the item's top-left cell. For an item at B3 (row
		' 3, column 2), iX = 1 and iY = 2 write to row 5, column 3, which is C5.
		Dim loItemCornerRange As Object

		loItemCornerRange = Range(Worksheet.Name, RangeAddress)
		' Events are turned off so the write does not trigger the workbook's change handlers. The
		' previous setting is restored afterwards, also when a COM exception is caught.
		Dim x As Boolean = ExcelApplication.enableevents
		ExcelApplication.enableevents = False
		Try
			' Value2 writes the raw value without Excel's date or currency conversion.
			Worksheet.Range(Worksheet.Cells(loItemCornerRange.Row + iY, loItemCornerRange.Column + iX), Worksheet.Cells(loItemCornerRange.Row + iY, loItemCornerRange.Column + iX)).value2 = iValue
		Catch ex As Runtime.InteropServices.COMException
		End Try
		ExcelApplication.enableevents = x

	End Sub

End Class
