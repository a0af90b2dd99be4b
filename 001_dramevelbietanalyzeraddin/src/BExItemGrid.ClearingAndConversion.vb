' Supports a grid item that renders query results on a worksheet: it clears what was rendered
' before, turns relative user input such as "*12%" into a number based on the cell's old value,
' and switches the grid to formula rendering. It also sets the default context menu and starts
' document jumps from a clicked cell. ConvertToFormula sets pCurrentlyConvertingToFormula, and
' clearOldRange reads that flag so it leaves the sheet alone during the switch when Formula is on.
' ConvertLocalCalc switches the thread culture for each number parse and restores it in every
' path, including failures.
Option Explicit On

Imports System.Drawing
Imports System.Threading.Thread
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.addin.BExConnect

Partial Public Class BExItemGrid
    Inherits BExExcelItem

#Region "private members"
    ''' <summary>
    ''' Address of the extra input rows written below the grid; an empty string means none are
    ''' pending, and clearOldRange resets it only after their contents were cleared.
    ''' </summary>
    Private pRangeOfNewLines As String = ""
#End Region


    ''' <summary>
    ''' Removes shapes and cell contents of the previous and current render areas before a new
    ''' render. Whether formats go too depends on the Format flag. The method then removes the extra
    ''' new-line formatting and input rows and resets the clip area's stores.
    ''' </summary>
    Private Sub clearOldRange()
        'Avoid deadlock
        'test if request is waiting: RETURN => do not try to access Excel table becuase this could cause a deadlock
        If Not (DataProvider Is Nothing) Then
            ' Each level is checked separately so that a missing DataProvider or Request skips the
            ' check instead of throwing.
            If Not (DataProvider.Request Is Nothing) Then
                If DataProvider.Request.State.Invalid Then
                    Return
                End If
            End If
        End If

        Try
            ' Shapes are removed before the Formula check, so they disappear even when the method
            ' returns early below.
            RenderRemoveOldShapes()

            If Formula Then
                ' Return leaves the whole Sub, so the range clearing, the new-lines cleanup and
                ' the clip area resets below are all skipped while a formula conversion runs.
                If pCurrentlyConvertingToFormula Then Return
            End If

            If Not pOldRangeAddress Is Nothing Then
                ' Format set means the grid owns the cell formatting, so Clear removes contents
                ' and formats; otherwise only values are removed and the user's formatting stays.
                If Format Then
                    OldRange.Clear()
                Else
                    OldRange.ClearContents()
                End If
            End If

            ' The current range is cleared as well as the old one, because after a resize or move
            ' the two addresses can differ.
            If Not RangeAddress Is Nothing Then
                If Format Then
                    Worksheet.Range(RangeAddress).Clear()
                Else
                    Worksheet.Range(RangeAddress).ClearContents()
                End If
            End If

            If pNewLinesDrawn Then
                Try
                    With OldRange
                        ' Counts are taken from OldRange so the row to clear is the one directly
                        ' under the old grid.
                        Dim rowcount = .rows.count
                        Dim colcount = .columns.count

                        ' Rows(rowcount + 1, n) points one row past the bottom of the range, so
                        ' for an OldRange of A1:D10 this clears the formats of A11:D11. address(1,
                        ' 1, 1) gives absolute A1-style references.
                        Worksheet.Range(.rows(rowcount + 1, 1).address(1, 1, 1) & ":" & _
                                        .rows(rowcount + 1, colcount).address(1, 1, 1)) _
                                                                                      .clearFormats()
                    End With

                Catch ex As System.Runtime.InteropServices.COMException
                    Trace.WriteLine("BExItemGrid.RenderClearOldRange-01: " & ex.ToString)
                End Try
                ' Reset even when the inner COM call failed, so a broken range is not retried on
                ' every clear.
                pNewLinesDrawn = False


            End If
        Catch cEx As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExItemGrid.RenderClearOldRange-02: " & cEx.ToString)
        Catch nEx As System.NullReferenceException
            Trace.WriteLine("BExItemGrid.RenderClearOldRange-03:" & nEx.ToString)
        End Try
        ' Runs outside the main Try, so it still happens after a COM or null-reference failure
        ' above, but not after the early Return.
        If Not pRangeOfNewLines = "" Then
            Try
                Dim lValue = Range(WorksheetName, pRangeOfNewLines)
                lValue.ClearContents()
                ' Cleared only when ClearContents succeeded; after a failure the address is kept
                ' and the next call tries again.
                pRangeOfNewLines = ""

            Catch cEx As System.Runtime.InteropServices.COMException
                Trace.WriteLine("BExItemGrid.RenderClearOldRange7: " & cEx.ToString)

            Catch nEx As System.NullReferenceException
                Trace.WriteLine("BExItemGrid.RenderClearOldRange8: " & nEx.ToString)
            End Try
        End If

        ' Both clip area stores are tied to the rows just cleared, so leaving them would carry
        ' stale change entries into the next render.
        If pGridClipArea.isScrollbarVisible Then pGridClipArea.clearExistingCellsChangeLog()
        If pGridClipArea.areNewLinesInternallyActive Then pGridClipArea.clearNewLinesStore()

    End Sub

    Private list As New Generic.List(Of Generic.KeyValuePair(Of String, Integer))()
    Private pParentKey As String = ""

    ''' <summary>
    ''' The base constructor runs first; the clip area receives this instance, so it must be created
    ''' here before any render touches pGridClipArea.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        pCharts = New ArrayList
        pGridClipArea = New BExGridClipArea(Me)
        pInputRanges = New ArrayList
    End Sub

    ''' <summary>
    ''' Computes a new cell value from typed input that starts with an operator (optionally after
    ''' leading x or X markers) and the cell's previous value. A trailing % turns the operand into a
    ''' percentage of the old value. Any parse failure or unknown leading character raises
    ''' ConvertToLocalFailed.
    ''' </summary>
    Private Function ConvertLocalCalc(ByVal iValue As Object, ByVal iOldValue As String) As Double
        Dim lResult As Double
        Dim lOldValue As Double
        Dim lValue As Double
        Dim lValueStr As String

        ' Returning Nothing from a Double function yields 0, so empty input gives 0 rather than an
        ' error.
        If iValue Is Nothing Then Return Nothing

        lValueStr = iValue.ToString()
        Try
            ' The old value is parsed with whatever culture the thread has on entry, not with the
            ' culture switched to for the operand below.
            lOldValue = Double.Parse(iOldValue)
        Catch ex As InvalidCastException
            Throw New ConvertToLocalFailed
        Catch ex As FormatException
            Throw New ConvertToLocalFailed
        End Try

        ' Checked before the x markers are stripped, so a single character such as "*" gives 0,
        ' while "x*" passes this check and later fails on Chars(0).
        If lValueStr.Length < 2 Then Return Nothing

        ' Strip markers to allow the use of multiplying and adding a percentage
        lValueStr = lValueStr.TrimStart("x"c)
        ' The lowercase markers are removed before the uppercase ones, so "xX*5" reduces to "*5".
        lValueStr = lValueStr.TrimStart("X"c)

        ' Only the first character after stripping chooses the operation; any other character
        ' falls through to Case Else and throws.
        Select Case lValueStr.Chars(0)

            Case "*"c
                ' Multiply value with a certain number.
                ' It is allowed to multiply by the share/weight of the value itself
                ' Example: The value is 10% and it is to be multiplied by 12%, 
                'i.e. *12% or *0.12.
                lValueStr = lValueStr.Trim(" "c)
                ' Unlike the other operators, this branch trims surrounding spaces first, so "*12%
                ' " is still read as a percentage.
                If (lValueStr.Chars(lValueStr.Length - 1) = "%"c) Then

                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo

                        ' Substring(1, Length - 2) drops the operator and the trailing %. For
                        ' "*12%" the operand is 12, and with an old value of 10 the result is 12 *
                        ' 10 / 100 = 1.2.
                        lValue = Convert.ToDouble(lValueStr.Substring(1, lValueStr.Length - 2).Trim(" "c))
                        ' Restored right after the parse so the multiplication runs under the
                        ' usual culture; the Finally block restores it again when parsing throws.
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo

                        lResult = lValue * lOldValue / 100
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try

                Else
                    ' Value to be multiplied by a constant
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        ' For "*5" with an old value of 20 the operand is 5, giving 100.
                        lValue = Convert.ToDouble(lValueStr.Substring(1).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        lResult = lValue * lOldValue
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                End If
            Case "+"c
                If (lValueStr.Chars(lValueStr.Length - 1) = "%"c) Then
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1, lValueStr.Length - 2).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' Increase by a percentage: "+10%" with an old value of 200 gives 200 +
                        ' 0.1 * 200 = 220.
                        lResult = lOldValue + ((lValue / 100) * lOldValue)
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                Else
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' Absolute increase: "+5" with an old value of 20 gives 25.
                        lResult = lValue + lOldValue
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                End If
            Case "-"c
                If (lValueStr.Chars(lValueStr.Length - 1) = "%"c) Then
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1, lValueStr.Length - 2).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' Decrease by a percentage: "-5%" with an old value of 200 gives 200 - 10
                        ' = 190.
                        lResult = lOldValue - ((lValue / 100) * lOldValue)
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                Else
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' Absolute decrease: "-5" with an old value of 20 gives 15.
                        lResult = lOldValue - lValue
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                End If
            Case "/"c
                If (lValueStr.Chars(lValueStr.Length - 1) = "%"c) Then
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1, lValueStr.Length - 2).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' The operand is treated as the share the old value makes of the result:
                        ' "/50%" with an old value of 20 gives 20 / 50 * 100 = 40.
                        lResult = lOldValue / lValue * 100
                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                Else
                    Try
                        ' global conversion must change from user format to dot as decimal separator (US format),
                        ' Otherwise the value is converted incorrectly because of embedded punctuations
                        CurrentThread.CurrentCulture = BExApiSession.OriginalCultureInfo
                        lValue = Convert.ToDouble(lValueStr.Substring(1).Trim(" "c))
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                        ' A zero divisor yields 0 instead of the infinity that Double division
                        ' would give: "/0" returns 0, while "/4" with an old value of 20 returns
                        ' 5.
                        If lValue = 0 Then
                            lResult = 0
                        Else
                            lResult = lOldValue / lValue
                        End If

                    Catch ex As InvalidCastException
                        Throw New ConvertToLocalFailed
                    Catch ex As FormatException
                        Throw New ConvertToLocalFailed
                    Finally
                        CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo
                    End Try
                End If
            Case Else
                Throw New ConvertToLocalFailed
        End Select

        Return lResult
    End Function


    ''' <summary>
    ''' Convert from value render result to formula result
    ''' </summary>
    ''' <remarks>
    ''' 1. Clear Range with formatting
    ''' 2. create formula
    ''' 3. execute request with formula
    ''' </remarks>
    Friend Sub ConvertToFormula()
        Dim lFormatScale As Boolean
        ' The conversion is abandoned when CheckPlanValuesTransferred returns False, before any
        ' flag or sheet state has changed.
        If Not Application.CheckPlanValuesTransferred(True) Then
            Return
        End If
        pFormula = True
        Application.Properties.AllowDragAndDrop = False

        Dim lActivateSuppressRespeatedKeyValues As Boolean
        Dim lForexDimensions As New ArrayList
        Dim lRange As Object = Range
        Dim screenupdating = ExcelApplication.screenupdating
        ExcelApplication.Screenupdating = False
        ' clearOldRange reads this flag and leaves the cells alone while the grid re-renders as
        ' formulas.
        pCurrentlyConvertingToFormula = True
        ' The sheet is unprotected so the clears below can change locked cells; on a COM failure
        ' it is protected again and screen updating restored before returning.
        Application.Unprotect()
        Try
            lRange.ClearContents()
            lRange.ClearFormats()
        Catch ex As System.Runtime.InteropServices.COMException
            ExcelApplication.Screenupdating = screenupdating
            Application.Protect(True, True)
            Return
        End Try
        ' Repeated key values must appear in every cell for formulas to address each row; turning
        ' the setting off also forces the result set to be fetched again below.
        If DataProvider.Request.Properties.SuppressRepeatedKeyValues Then
            DataProvider.Request.Properties.SetSupppressRepeatedKeyValues(False)
            lActivateSuppressRespeatedKeyValues = True
        End If
        ' Scaling display is switched off so the formulas get unscaled values; lFormatScale
        ' records that it had been on.
        If DataProvider.Request.Properties.DisplayScalingFactor Then
            DataProvider.Request.Properties.SetDisplayScalingFactor(False)
            lFormatScale = True
        End If
        If RegistryGet("BONUS_FEATURE") = "X" Then
            ' With the registry flag set to "X", every dimension on the free axis or already
            ' showing details on selection is set to details on selection and its InfoObject is
            ' collected. Dimensions with a summation also get result suppression. Any such
            ' dimension forces a new retrieval.
            For Each lDimension As BExDimension In DataProvider.Request.Dimensions
                If lDimension.Axis = BExDimension.BExAxis.free OrElse lDimension.DetailsOnSelection Then
                    lDimension.SetDetailOnSelection(True)
                    lForexDimensions.Add(lDimension.InfoObject)
                    If lDimension.Summation <> BExDimension.BExSummation.none Then
                        lDimension.SetResultSuppression(BExDimension.BExSuppressResult.enabled)
                    End If
                    lActivateSuppressRespeatedKeyValues = True
                End If
            Next
        End If
        ' Called even when no dimension was collected, in which case an empty list is passed.
        DataProvider.Request.Dimensions.SetNavigationState(lForexDimensions, Nothing, Nothing)
        If lActivateSuppressRespeatedKeyValues Then
            Application.FrontendUpdate(False)
            ' Frontend updates are turned off first so the new retrieval does not trigger a render
            ' before OnRender below.
            DataProvider.RetrieveResultSet()
        End If
        ' Marks the item before OnRender(True), so the next render treats the previous output as
        ' something to replace.
        pIsToBeDeleted = True
        OnRender(True)
        ResetStatusBar()
        ExcelApplication.Screenupdating = screenupdating
    End Sub

    ''' <summary>
    ''' Sets the default context menu: every entry is shown always except KeepFilterOnAxis and
    ''' SortEnhanced, which are never shown.
    ''' </summary>
    Protected Overrides Sub CreateStandardContextMenu()
        Me.Item(BExItemContextMenu.BExEntries.Back) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.BackToStart) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.Properties) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.CheckValue) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.CurrencyConversion) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.DrillDown) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.Exchange) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.FilterAndDrillDown) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.KeepFilter) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.KeepFilterOnAxis) = BExItemContextMenu.BExVisibility.never
        Me.Item(BExItemContextMenu.BExEntries.QueryProperties) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.RemoveDrillDown) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.RemoveFilter) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.SelectFilterValue) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.SortEnhanced) = BExItemContextMenu.BExVisibility.never
        Me.Item(BExItemContextMenu.BExEntries.SortSimple) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.SubmitValues) = BExItemContextMenu.BExVisibility.always
        Me.Item(BExItemContextMenu.BExEntries.SwapAxes) = BExItemContextMenu.BExVisibility.always
    End Sub

    ''' <summary>
    ''' Opens the documents linked to a clicked cell. The cell type at the symbol's position chooses
    ''' an executer for metadata, transaction data or master data. Cell types not listed create no
    ''' executer, so the click does nothing, and any exception is swallowed.
    ''' </summary>
    Private Sub ExecuteDocumentURL(ByVal iShape As BExShape)
        Try
            Dim lSymbol As BExSymbol = iShape.Symbol
            ' Symbol coordinates start at 1 and the result grid starts at 0, so a symbol at (3, 2)
            ' reads grid cell (2, 1).
            Dim lCellCoordinates As Point = New Point(lSymbol.X - 1, lSymbol.Y - 1)
            Dim lExecuter As BExThreads.BExExecuter = Nothing
            ' the attribute type can be obtained from the result grid using the coordinates of the
            ' mouse click.
            Select Case DataProvider.Result.Grid.Celltype(lCellCoordinates)
                Case BExGrid.BExCelltype.attribute
                    ' Attribute cells pass only their dimension, with no cell value.
                    lExecuter = New BExThreads.ProcessJumpDocumentsMetaDataExecuter(DataProvider.Result.Grid. _
                                                                                            CellDimension(lCellCoordinates), Nothing)
                Case BExGrid.BExCelltype.attributeDescription
                    lExecuter = New BExThreads.ProcessJumpDocumentsMetaDataExecuter(DataProvider.Result.Grid. _
                                                                                        CellDimension(lCellCoordinates), Nothing)
                Case BExGrid.BExCelltype.valueData
                    'For lValueData the document must be executed with the row and column positions of the cell
                    'according to the documentation, this have to match with the row and column which is seen 
                    'on the screen. The Grid is 0 based and the apperance on the screen starts in 1, so the 
                    '"-1" operation is needed.
                    'in case of drilldown the cell type is always valueData.
                    lExecuter = New BExThreads.ProcessJumpDocumentsDataExecuter(DataProvider.Request, DataProvider.Result.Grid. _
                                                                                        CellRow(lCellCoordinates.X, lCellCoordinates.Y) - 1, _
                                                                                        DataProvider.Result.Grid.CellColumn(lCellCoordinates.X, lCellCoordinates.Y) - 1)
                Case BExGrid.BExCelltype.masterdataKeyValue, BExGrid.BExCelltype.Presentation
                    ' Master data key, presentation, text and hierarchy cells all pass the
                    ' dimension together with the cell's own value.
                    lExecuter = New BExThreads.ProcessJumpDocumentsMasterDataExecuter(DataProvider.Result.Grid. _
                                                                                            CellDimension(lCellCoordinates), _
                                                                                                DataProvider.Result.Grid.CellValue(lCellCoordinates))
                Case BExGrid.BExCelltype.masterdataTextValue
                    lExecuter = New BExThreads.ProcessJumpDocumentsMasterDataExecuter(DataProvider.Result.Grid. _
                                                                                            CellDimension(lCellCoordinates), _
                                                                                                DataProvider.Result.Grid.CellValue(lCellCoordinates))
                Case BExGrid.BExCelltype.hierarchy
                    lExecuter = New BExThreads.ProcessJumpDocumentsMasterDataExecuter(DataProvider.Result.Grid. _
                                                                                            CellDimension(lCellCoordinates), _
                                                                                                DataProvider.Result.Grid.CellValue(lCellCoordinates))

                Case BExGrid.BExCelltype.key, BExGrid.BExCelltype.KeyValue
                    ' Key cells use the metadata executer but, unlike attribute cells, also pass
                    ' the cell value.
                    lExecuter = New BExThreads.ProcessJumpDocumentsMetaDataExecuter(DataProvider.Result.Grid. _
                                                                                            CellDimension(lCellCoordinates), _
                                                                                                DataProvider.Result.Grid.CellValue(lCellCoordinates))
            End Select

            If (Not lExecuter Is Nothing) Then
                lExecuter.Execute()
            End If
        Catch ex As Exception
            ' No action
        End Try
    End Sub

    ''' <summary>
    ''' Formattable requests are written as formulas in the formatted layout; all others use the
    ''' pivot layout.
    ''' </summary>
    Private Sub FillGridWithFormula()
        If DataProvider.Request.IsFormattable Then
            FillGridWithFormulaFormatted()
        Else
            FillGridWithFormulaPivot()
        End If
    End Sub

End Class
