Imports dramevel.bi.et.Communication

' The tests share one logon (CommunicationFactory is process-wide), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Result sets the engine computes from the backend stand-in's cube (stubs/bwserver/data/olap), checked
''' against sums worked out by hand from ZSALES.facts.txt. Each test opens a query in a data provider as
''' the add-in does: SET_DATA_PROVIDER through BExApplication.Process after logging on.
''' </summary>
Public Class NavigationTests
    Implements IDisposable

    ''' <summary>
    ''' The one application instance each test drives. It is built after logon, so its data
    ''' providers run on the process-wide connection set up in the constructor.
    ''' </summary>
    Private pApplication As BExApplication

    Public Sub New()
        ' A fresh folder per test keeps stored views and workbooks from leaking into other tests,
        ' since the backend reads its store location from this variable.
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        ' The logon is process-wide, which is why test parallelization is disabled. Every test
        ' relies on it succeeding before the application is built.
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", ""))
        pApplication = New BExApplication(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Logging off releases the shared logon, so the next test's constructor can log on again.
        CommunicationFactory.LogOff()
    End Sub

    ''' <summary>
    ''' Opens a query the way the add-in does, by sending SET_DATA_PROVIDER through Process. It then
    ''' looks the provider up by name, so a second call with the same name refers to the same entry
    ''' in DataProviders.
    ''' </summary>
    Private Function Open(ByVal iQuery As String, Optional ByVal iName As String = "DP_1") As BExDataProvider
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", "SET_DATA_PROVIDER")
        lParameter.Add("DATA_PROVIDER", iName)
        lParameter.Add("QUERY", iQuery)
        pApplication.Process(lParameter)
        Return pApplication.DataProviders(iName)
    End Function

    ''' <summary>The grid as rows of cell texts (numbers invariant), to compare whole result sets.</summary>
    Private Shared Function Rows(ByVal iDataProvider As BExDataProvider) As List(Of String)
        ' Data is indexed column first (x, y). The loops therefore walk rows outside and columns
        ' inside.
        Dim lGrid As BExGrid = iDataProvider.Result.Grid
        Dim lRows As New List(Of String)
        For lY As Integer = 0 To lGrid.Rows - 1
            Dim lCells As New List(Of String)
            For lX As Integer = 0 To lGrid.Columns - 1
                Dim lValue As Object = lGrid.Data(lX, lY)
                ' Doubles are printed with the invariant culture, so 4550 stays "4550" whatever
                ' the machine's locale. CStr turns an empty cell (Nothing) into "", which gives
                ' the "||" runs in the expected rows.
                lCells.Add(If(TypeOf lValue Is Double, CDbl(lValue).ToString(Globalization.CultureInfo.InvariantCulture), CStr(lValue)))
            Next
            lRows.Add(String.Join("|", lCells))
        Next
        Return lRows
    End Function

    <Fact>
    Public Sub OpenQuery_RowsColumnsFreeAndTheDefaultFilter()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        ' Totals are column sums: revenue 4550+1825+455 = 6830 and quantity 45+35+91 = 171. The
        ' year filter 2024 asserted below is already in force.
        Assert.Equal({"Product||Revenue|Quantity", "P100|Laptop 14|4550|45", "P200|Monitor 27|1825|35", "P300|Keyboard|455|91", "Overall Result||6830|171"}, Rows(lDataProvider))
        Dim lGrid As BExGrid = lDataProvider.Result.Grid
        ' FirstDataCell (2,1) means two lead columns (key and text) and one header row come before
        ' the first figure.
        Assert.Equal(New Point(2, 1), lGrid.FirstDataCell)
        Assert.Equal(BExGrid.BExCellType.CAPTION_VARIABLES, lGrid.CellType(New Point(0, 0)))
        Assert.Equal(BExGrid.BExCellType.KEY, lGrid.CellType(New Point(0, 1)))
        Assert.Equal(BExGrid.BExCellType.STRUCTURE_MEMBERS, lGrid.CellType(New Point(2, 0)))
        Assert.Equal(BExGrid.BExCellType.RESULT_MEMBER_TEXT, lGrid.CellType(New Point(0, 4)))
        ' Position (2,4) is the revenue cell of the Overall Result row. That cell is also the one
        ' whose format must be the result style below.
        Assert.True(lGrid.SetXXSumPosition(2, 4))
        ' CellValue at column 1 yields the key P200, though Rows shows the text "Monitor 27"
        ' there.
        Assert.Equal("P200", lGrid.CellValue(New Point(1, 2)))
        Assert.Equal("QUANTITY", lGrid.Cell(New Point(3, 2)).Eltuid1)
        Assert.Equal("2024", lDataProvider.Request.Dimensions("ZYEAR").GetFilterText(0, BExDimension.BExDimensionPresentation.KEY))
        Assert.Equal(BExDimension.BExActiveSelection.VALUE, lDataProvider.Request.Dimensions("ZYEAR").ActiveSelection)
        Assert.Equal("SAPBEXresData", lDataProvider.Result.Formats.SubSet(2, 4, 2, 4).Single.Style)
    End Sub

    <Fact>
    Public Sub DrillDownAndAcross_AddResultsPerValue()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        lDataProvider.Request.Dimensions("ZCOUNTRY").Expand(BExDimension.BExAxis.ROW)
        Dim lRows As List(Of String) = Rows(lDataProvider)
        ' One header row, plus 3 products times (5 countries + 1 Result row), plus the overall
        ' row, gives 20 rows. Index 6 is P100's Result and index 19 is the overall row.
        Assert.Equal(1 + 3 * 6 + 1, lRows.Count)
        Assert.Equal("Product||Country|Revenue|Quantity", lRows(0))
        Assert.Equal("P100|Laptop 14|Canada|550|5", lRows(1))
        Assert.Equal("||Germany|1100|11", lRows(2))
        Assert.Equal("||Result|4550|45", lRows(6))
        Assert.Equal("Overall Result|||6830|171", lRows(19))

        ' Moving the country back to the free axis removes its rows. Removing the 2024 filter lets
        ' both years show once ZYEAR goes to the columns.
        lDataProvider.Request.Dimensions("ZCOUNTRY").Expand(BExDimension.BExAxis.FREE)
        lDataProvider.Request.Dimensions("ZYEAR").Filters.RemoveFilter()
        lDataProvider.Request.Dimensions("ZYEAR").Expand(BExDimension.BExAxis.COLUMN)
        lRows = Rows(lDataProvider)
        ' Each Result column adds the two years, for example P100 revenue 4100+4550 = 8650. With
        ' key figures outermost on the columns, there are two header rows.
        Assert.Equal({"|Key Figures|Revenue|Revenue|Revenue|Quantity|Quantity|Quantity",
                      "Product||Year 2023|Year 2024|Result|Year 2023|Year 2024|Result",
                      "P100|Laptop 14|4100|4550|8650|41|45|86",
                      "P200|Monitor 27|1650|1825|3475|33|35|68",
                      "P300|Keyboard|400|455|855|80|91|171",
                      "Overall Result||6150|6830|12980|154|171|325"}, lRows)
    End Sub

    <Fact>
    Public Sub Filter_IncludeExcludeByTextAndRemove()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lCountry As BExDimension = lDataProvider.Request.Dimensions("ZCOUNTRY")
        ' "Germany" is matched by text and "FR" by key. P100 becomes 1100 (DE) + 900 (FR) = 2000.
        lCountry.Filters.SetFilterValuesExt({"Germany", "FR"}, False)
        Assert.Equal("P100|Laptop 14|2000|20", Rows(lDataProvider)(1))
        Assert.Equal("DE Germany; FR France", lCountry.GetFilterText(0, BExDimension.BExDimensionPresentation.KEY_TEXT))
        ' The leading "!" excludes US, replacing the previous filter. P100 becomes 4550 − 1300 =
        ' 3250 and 45 − 13 = 32. Because an exclusion is more than one value, the active selection
        ' becomes MULTIPLE.
        lCountry.Filters.SetFilterValuesExt({"!US"}, False)
        Assert.Equal("P100|Laptop 14|3250|32", Rows(lDataProvider)(1))
        Assert.Equal(BExDimension.BExActiveSelection.MULTIPLE, lCountry.ActiveSelection)
        lCountry.Filters.SetFilterValue("!ALL")
        ' "!ALL" clears the country filter. The year range then covers both years, so the overall
        ' row is 6830+6150 = 12980 and 171+154 = 325.
        lDataProvider.Request.Dimensions("ZYEAR").Filters.SetFilterValuesExt({"2023 - 2024"}, False)
        Assert.Equal("Overall Result||12980|325", Rows(lDataProvider)(4))
        lDataProvider.Request.Dimensions("ZPRODUCT").Filters.SetFilterValues(New String() {"P999"}, False, False)
        ' A product key with no facts leaves an empty grid, with no header rows at all.
        Assert.Equal(0, lDataProvider.Result.Grid.Rows)
    End Sub

    <Fact>
    Public Sub ExchangeAndSwapAxes_MoveTheCharacteristics()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q03")
        ' ZSALES_Q03 has year then country on the rows, with revenue, cost and quantity.
        Assert.Equal("2023|CA|Canada|810|486|22", Rows(lDataProvider)(1))
        lDataProvider.Request.Dimensions.Exchange("ZYEAR", "ZCOUNTRY")
        Dim lRows As List(Of String) = Rows(lDataProvider)
        Assert.Equal("Country||Calendar Year|Revenue|Cost|Quantity", lRows(0))
        Assert.Equal("CA|Canada|2023|810|486|22", lRows(1))
        ' After the exchange, country is outermost. Canada's Result adds both years: 810+895 =
        ' 1705, 486+537 = 1023 and 22+24 = 46.
        Assert.Equal("||Result|1705|1023|46", lRows(3))

        ' The key-figure structure goes to the rows and country to the columns. Year and product
        ' move to the free axis, so every figure covers both years; for example,
        ' 1705+3170+2440+1805+3860 = 12980.
        lDataProvider.Request.Dimensions.SetNavigationState(New ArrayList({"1STRUC"}), New ArrayList({"ZCOUNTRY"}), New ArrayList({"ZYEAR", "ZPRODUCT"}), True)
        lRows = Rows(lDataProvider)
        Assert.Equal("Country|CA|DE|FR|IT|US|Overall Result", lRows(0))
        Assert.Equal("Key Figures|Canada|Germany|France|Italy|United States|", lRows(1))
        Assert.Equal("Revenue|1705|3170|2440|1805|3860|12980", lRows(2))
        ' Two column-header rows plus one row per key figure (revenue, cost, quantity) gives 5
        ' rows.
        Assert.Equal(2 + 3, lDataProvider.Result.Grid.Rows)
    End Sub

    <Fact>
    Public Sub Sort_ByTextAndByValue()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lProduct As BExDimension = lDataProvider.Request.Dimensions("ZPRODUCT")
        ' Descending by text orders Monitor 27, Laptop 14, Keyboard, which is P200, P100, P300.
        lProduct.Sort(BExDimension.BExSortType.SortByText, BExDimension.BExSortDirection.SortDirectionDescending, "")
        Assert.Equal({"P200", "P100", "P300"}, Rows(lDataProvider).Skip(1).Take(3).Select(Function(r) r.Split("|"c)(0)))
        ' Sorting by the quantity cell overrides the text sort: 91 (P300), 45 (P100), 35 (P200).
        lDataProvider.Request.Cells.QueryCell("QUANTITY").Sort(BExDimension.BExSortDirection.descending)
        Assert.Equal({"P300", "P100", "P200"}, Rows(lDataProvider).Skip(1).Take(3).Select(Function(r) r.Split("|"c)(0)))
        Assert.Equal(BExCell.BExSortType.BExCellSortD, lDataProvider.Request.Cells.QueryCell("QUANTITY").FlatSortType)
        ' Sorting the product again, here by the key of its attribute ZPRODGRP, resets the cell's
        ' flat sort to none. This is asserted two lines down.
        lProduct.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.ascending, "ZPRODGRP")
        Assert.Equal({"P300", "P100", "P200"}, Rows(lDataProvider).Skip(1).Take(3).Select(Function(r) r.Split("|"c)(0)))
        Assert.Equal(BExCell.BExSortType.BExCellSortNone, lDataProvider.Request.Cells.QueryCell("QUANTITY").FlatSortType)
    End Sub

    <Fact>
    Public Sub Hierarchy_ExpandCollapseAndExpandToLevel()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q02")
        Dim lRows As List(Of String) = Rows(lDataProvider)
        ' The World node has Europe and Americas below it. Each year's Europe + Americas equals
        ' World, for example 3490+2660 = 6150.
        Assert.Equal({"Calendar Year|2023||2024||Overall Result|Overall Result",
                      "Country|Revenue|Cost|Revenue|Cost|Revenue|Cost",
                      "World|6150|3690|6830|4098|12980|7788",
                      "Europe|3490|2094|3925|2355|7415|4449",
                      "Americas|2660|1596|2905|1743|5565|3339",
                      "Overall Result|6150|3690|6830|4098|12980|7788"}, lRows)
        ' The test reads Europe's symbol at (1,4), while the grid holds Europe at (0,3). The
        ' symbol indices are thus one above the grid's, and (1,3) is World, which is already
        ' expanded.
        Dim lSymbol As BExSymbol = lDataProvider.Result.Symbols(1, 4)
        Assert.Equal(BExSymbol.SymbolType.HIERARCHY_NEGATIVE_NODE, lSymbol.Type)
        Assert.Equal("EUROPE", lSymbol.Position)
        Assert.Equal(BExSymbol.SymbolType.HIERARCHY_POSITIVE_NODE, lDataProvider.Result.Symbols(1, 3).Type)
        ' TLevel gives 1 for Europe, one level below the root.
        Assert.Equal(1, lDataProvider.Result.Grid.TLevel(0, 3, False))

        Dim lCountry As BExDimension = lDataProvider.Request.Dimensions("ZCOUNTRY")
        ' "E" expands the node named by the symbol's Position. Germany, France and Italy then
        ' appear under Europe.
        lCountry.SetDrillState(lSymbol.Position, "E")
        Assert.Equal({"World", "Europe", "Germany", "France", "Italy", "Americas", "Overall Result"}, Rows(lDataProvider).Skip(2).Select(Function(r) r.Split("|"c)(0)))
        ' Italy is 840+965 = 1805 in revenue and 504+579 = 1083 in cost.
        Assert.Equal("Italy|840|504|965|579|1805|1083", Rows(lDataProvider)(6))
        ' Node rows carry the node type 0HIER_NODE, and leaf rows carry the characteristic name.
        Assert.Equal("0HIER_NODE", lDataProvider.Result.Grid.CellNodeIObjnm(0, 3))
        Assert.Equal("ZCOUNTRY", lDataProvider.Result.Grid.CellNodeIObjnm(0, 4))

        ' A node filter gives the node in Value and its node type in NodeName. Only the Americas
        ' branch stays under World.
        lCountry.Filters.SetFilterValues(New Object() {New BExFilters.BexFilterDescription With {.Value = "AMERICAS", .NodeName = "0HIER_NODE"}}, False, False)
        Assert.Equal({"World", "Americas", "Overall Result"}, Rows(lDataProvider).Skip(2).Select(Function(r) r.Split("|"c)(0)))
        lCountry.Filters.RemoveFilter()
        ' ExpandToLevel(1) leaves only the root World. This differs from TLevel, which counts
        ' Europe as 1.
        lCountry.ExpandToLevel(1)
        Assert.Equal({"World", "Overall Result"}, Rows(lDataProvider).Skip(2).Select(Function(r) r.Split("|"c)(0)))
        ' With the hierarchy inactive, the countries list flat, ordered by key: CA, DE, FR, IT,
        ' US.
        lCountry.SetHierarchyState(BExDimension.BExHierarchyState.inactive)
        Assert.Equal({"Canada", "Germany", "France", "Italy", "United States", "Overall Result"}, Rows(lDataProvider).Skip(2).Select(Function(r) r.Split("|"c)(0)))
    End Sub

    <Fact>
    Public Sub NodeTypes_TheirPresentationFillsTheCharacteristicsLeadColumns()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q02")
        Dim lCountry As BExDimension = lDataProvider.Request.Dimensions("ZCOUNTRY")
        ' KEY_TEXT on the characteristic gives it two lead columns. The node types below then
        ' decide what each row puts in them.
        lCountry.SetPresentation(BExDimension.BExDimensionPresentation.KEY_TEXT)
        lCountry.SetDrillState("EUROPE", "E")
        lCountry.NodeTypes.Item("0HIER_NODE").SetPresentation(BExDimension.BExDimensionPresentation.TEXT_KEY, BExDimension.BExDimensionTextType.DEFAULT)
        lCountry.NodeTypes.Item("ZCOUNTRY").SetPresentation(BExDimension.BExDimensionPresentation.KEY, BExDimension.BExDimensionTextType.DEFAULT)
        ' Node rows show text then key ("World|WORLD"). Country leaves show only the key, which
        ' leaves the second lead column empty ("DE|").
        Assert.Equal({"World|WORLD", "Europe|EUROPE", "DE|", "FR|"}, Rows(lDataProvider).Skip(2).Take(4).Select(Function(r) String.Join("|", r.Split("|"c).Take(2))))
    End Sub

    <Fact>
    Public Sub ResultsRows_SuppressedPerCharacteristic()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q03")
        ' One header row, plus 2 years times (5 countries + Result), plus the overall row, gives
        ' 14 rows. Row 6 is the 2023 result over the countries.
        Assert.Equal(1 + 2 * 6 + 1, lDataProvider.Result.Grid.Rows)
        Assert.Equal("|Result||6150|3690|154", Rows(lDataProvider)(6))
        ' Suppressing the country's results drops the two per-year Result rows, giving 1 + 2*5 + 1
        ' = 12. Row 6 is now the first 2024 row.
        lDataProvider.Request.Dimensions("ZCOUNTRY").SetResultSuppression(BExDimension.BExSuppressResult.always)
        Dim lRows As List(Of String) = Rows(lDataProvider)
        Assert.Equal(1 + 2 * 5 + 1, lRows.Count)
        Assert.Equal("2024|CA|Canada|895|537|24", lRows(6))
        Assert.Equal("Overall Result|||12980|7788|325", lRows(11))
        ' The Overall Result row belongs to the outermost characteristic, the year. Suppressing it
        ' leaves 11 rows.
        lDataProvider.Request.Dimensions("ZYEAR").SetResultSuppression(BExDimension.BExSuppressResult.always)
        Assert.Equal(1 + 2 * 5, lDataProvider.Result.Grid.Rows)
    End Sub

    <Fact>
    Public Sub KeyTextPresentationAndDisplayAttributes_ChangeTheLeadColumns()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lProduct As BExDimension = lDataProvider.Request.Dimensions("ZPRODUCT")
        lProduct.SetPresentation(BExDimension.BExDimensionPresentation.TEXT_KEY)
        lProduct.Attributes("ZPRODGRP").SetVisibility(True)
        ' TEXT_KEY puts the text before the key. The visible attribute adds a third lead column,
        ' "Product Group", holding HARDWARE for P100.
        Assert.Equal({"Product||Product Group|Revenue|Quantity", "Laptop 14|P100|HARDWARE|4550|45"}, Rows(lDataProvider).Take(2))
        Dim lIndices() As BExGrid.BExAxisIndexDimension = lDataProvider.Result.Grid.ColumnDimensionIndices
        Assert.Equal(2, lIndices.Length)
        ' Two column indices are asserted: the product with both text and key, and the attribute,
        ' which the grid marks as a repetition.
        Assert.True(lIndices(1).IsRepetition)
        Assert.Equal(BExGrid.BExPresentation.Both, lIndices(0).Presentation)
        lProduct.SetPresentation(BExDimension.BExDimensionPresentation.KEY)
        lProduct.Attributes("ZPRODGRP").SetVisibility(False)
        ' Back to key only with the attribute hidden, one lead column remains before the figures.
        Assert.Equal("P300|455|91", Rows(lDataProvider)(3))
    End Sub

    <Fact>
    Public Sub QueryView_SavedAndAssignedToAnotherDataProvider()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        lDataProvider.Request.Dimensions("ZCOUNTRY").Expand(BExDimension.BExAxis.COLUMN)
        lDataProvider.Request.Dimensions("ZCOUNTRY").Filters.SetFilterValuesExt({"DE", "US"}, False)
        ' The view stores the navigation state, which here is country on the columns filtered to
        ' DE and US.
        lDataProvider.SaveView("ZVIEW_DE_US", "Germany and USA", False, False)
        ' Saving under an existing name without overwrite raises BExRfcException.
        Assert.Throws(Of BExRfcException)(Sub() lDataProvider.SaveView("ZVIEW_DE_US", "again", False, False))

        Dim lViews As Data.DataTable = lDataProvider.Request.GetQueryViews(True, True, BExDimension.BExDimensionPresentation.TEXT, 0)
        ' Column 0 of each returned row holds a BExRequest.QueryView object. Its Presentation is
        ' the description given when saving.
        Assert.Equal("Germany and USA", CType(lViews.Rows.Cast(Of Data.DataRow).Single()(0), BExRequest.QueryView).Presentation)

        Dim lParameter As New BExParameter
        lParameter.Add("CMD", "SET_DATA_PROVIDER")
        lParameter.Add("DATA_PROVIDER", "DP_2")
        ' DATA_PROVIDER_ID opens a saved view instead of a query. The new provider reports the
        ' view's underlying query and reproduces the same grid.
        lParameter.Add("DATA_PROVIDER_ID", "ZVIEW_DE_US")
        pApplication.Process(lParameter)
        Dim lView As BExDataProvider = pApplication.DataProviders("DP_2")
        Assert.Equal(Rows(lDataProvider), Rows(lView))
        Assert.Equal("ZSALES_Q01", lView.Query)
        ' Row 2 follows two column-header rows. P100 shows DE 1100, US 1300 and their sum 2400,
        ' and quantities 11+13 = 24.
        Assert.Equal("P100|Laptop 14|1100|1300|2400|11|13|24", Rows(lView)(2))

        Dim lCopy As BExDataProvider = lView.CreateCopy("DP_3", True)
        Assert.Equal(Rows(lView), Rows(lCopy))
    End Sub

    <Fact>
    Public Sub MemberLists_ForFilterItems()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lCountry As BExDimension = lDataProvider.Request.Dimensions("ZCOUNTRY")
        ' Filtering the product to P300 narrows which country values count as posted.
        lDataProvider.Request.Dimensions("ZPRODUCT").Filters.SetFilterValue("P300")
        ' The last argument caps the list, so only two rows come back, with LONG texts.
        Dim lPosted As Data.DataTable = lCountry.GetMemberList(BExDimension.BExDimensionTextType.LONG, BExDimension.BExDimensionPresentation.TEXT, BExDimension.BExDimensionReadMode.Posted, 2)
        Assert.Equal({"Canada", "Federal Republic of Germany"}, lPosted.Rows.Cast(Of Data.DataRow).Select(Function(r) r("ZCOUNTRY").ToString))
        Dim lKey As String = Nothing
        ' France lies beyond the two listed rows but is still resolved. ResolveKey fills the key
        ' FR through the ByRef argument and returns cPosFiltered.
        Assert.Equal(BExCharacteristicMembers.BExLookUp.cPosFiltered, lCountry.CharacteristicMembers.ResolveKey("France", lKey))
        Assert.Equal("FR", lKey)
    End Sub

    <Fact>
    Public Sub LocalFormula_ComputedFromTheOtherMembers()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lMembers As BExMembers = lDataProvider.Request.Dimensions("1STRUC").Members
        ' The term is REVENUE / QUANTITY, built from the structure's existing members.
        Dim lTerm As BExMembers.BExTerm = New BExMembers.BExTerm(lMembers("REVENUE")).Divide(New BExMembers.BExTerm(lMembers("QUANTITY")))
        Assert.True(lMembers.CheckLocalFormula("PRICE", "Price", lTerm))
        lMembers.AddLocalFormula("PRICE", "Price", lTerm)
        ' Each row divides its own values: P100 gives 4550/45.
        Assert.Equal({"Product||Revenue|Quantity|Price", "P100|Laptop 14|4550|45|" & (4550 / 45).ToString(Globalization.CultureInfo.InvariantCulture)}, Rows(lDataProvider).Take(2))
        ' The result row divides the totals, 6830/171. It does not add up the row prices.
        Assert.Equal("Overall Result||6830|171|" & (6830 / 171).ToString(Globalization.CultureInfo.InvariantCulture), Rows(lDataProvider)(4))
        ' Once PRICE exists, a formula for PRICE that refers to PRICE itself fails the check.
        Assert.False(lMembers.CheckLocalFormula("PRICE", "Price", New BExMembers.BExTerm(lMembers("PRICE"))))
    End Sub

    <Fact>
    Public Sub KeyFigureProperties_ScalingAndLocalCalculations()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        Dim lRevenue As BExCell = lDataProvider.Request.Cells.QueryCell("REVENUE")
        ' Scaling by 10^3 turns 4550 into 4.55, shown with one decimal as "#,##0.0". With True as
        ' the first argument, the cell style becomes the emphasized data style.
        lRevenue.SetValueProperties(True, 3, 1)
        Assert.Equal("P100|Laptop 14|4.55|45", Rows(lDataProvider)(1))
        Dim lFormat As BExFormat = lDataProvider.Result.Formats.SubSet(2, 1, 2, 1).Single
        Assert.Equal("SAPBEXstdDataEmph", lFormat.Style)
        Assert.Equal("#,##0.0", lFormat.VBFormat)
        ' This clears the emphasis and scaling before the list calculations are set.
        lRevenue.SetValueProperties(False, 0, 2)
        lRevenue.SetListCalculation(False, False, BExCell.BExPerCentLevel.BExCELL_LC_CUR, BExCell.BExLocalAggregation.BExAggregationUndefined, BExCell.BExDirectionForCalculation.BExCellLcDall)
        lDataProvider.Request.Cells.QueryCell("QUANTITY").SetListCalculation(False, False, BExCell.BExPerCentLevel.BExCELL_LC_MESS, BExCell.BExLocalAggregation.BExAggregationMaximum, BExCell.BExDirectionForCalculation.BExCellLcDall)
        Dim lRows As List(Of String) = Rows(lDataProvider)
        ' Revenue becomes each row's share of the total: 4550/6830*100. The Overall Result row
        ' keeps the plain 6830.
        Assert.Equal("P100|Laptop 14|" & (4550 / 6830 * 100).ToString(Globalization.CultureInfo.InvariantCulture) & "|2", lRows(1))
        ' Quantity turns into position numbers: P300 with the largest quantity, 91, gets 1 and
        ' P100 with 45 gets 2. Maximum aggregation makes the result row 91.
        Assert.Equal("P300|Keyboard|" & (455 / 6830 * 100).ToString(Globalization.CultureInfo.InvariantCulture) & "|1", lRows(3))
        Assert.Equal("Overall Result||6830|91", lRows(4))
    End Sub

    <Fact>
    Public Sub CellFormulas_ReadTheDataCellByItsHeaders()
        Dim lDataProvider As BExDataProvider = Open("ZSALES_Q01")
        ' GetData finds the data cell whose row and column headers match the given members, so
        ' P200 and Revenue give 1825.
        Assert.Equal(1825.0, lDataProvider.Result.Grid.GetData({"P200", "Revenue"}))
        ' SUMME picks the overall result row. The value comes back as a Double.
        Assert.Equal(171.0, lDataProvider.Result.Grid.GetData({"SUMME", "Quantity"}))
        ' An unknown member yields the string "#NV" instead of raising an error.
        Assert.Equal("#NV", lDataProvider.Result.Grid.GetData({"P999", "Revenue"}))
    End Sub

End Class
