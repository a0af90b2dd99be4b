''' <summary>
''' Navigation on the sheet: Excel (the stand-in) starts with the macro workbook, the user
''' logs on, opens a query into a new workbook and navigates as the stand-in's action lines do: right-click
''' a cell and choose a context-menu entry, answer the dialogs, click, double-click, drag, type. The sheet
''' is checked against sums worked out by hand from stubs/bwserver/data/olap (ZSALES.facts.txt; the
''' queries filter the year 2024 unless said otherwise).
''' </summary>
Public Class NavigationTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance, and so its own AtExcel, already logged on by the
    ''' constructor.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    Public Sub New()
        ' Every test starts connected and then opens its own query.
        pAt.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Choice is shared, so an entry a test queued but no menu took is cleared here, before
        ' Excel ends, and does not reach the next test.
        Excel.Program.Choice = Nothing
        pAt.Dispose()
    End Sub

    Private Shared Function Perform(ByVal ParamArray iActions() As String) As String
        Return AtExcel.Perform(iActions)
    End Function

    ''' <summary>Opens the query into a new workbook (its analysis grid at A1) and returns the sheet's rows.</summary>
    Private Function Open(ByVal iQuery As String) As String
        pAt.OpenQuery(iQuery)
        ' Printed right after OpenQuery, these rows are the starting grid that tests compare later
        ' states with.
        Return Rows()
    End Function

    ''' <summary>The active sheet's (or the named sheet's) rows as the stand-in prints them, without its shapes.</summary>
    Private Shared Function Rows(Optional ByVal iSheet As String = "") As String
        ' Lines beginning "shape " are dropped, so two prints are compared only by their cell
        ' rows.
        Return String.Join(vbLf, Perform("print " & iSheet).Split(CChar(vbLf)).Where(Function(l) Not l.StartsWith("shape ")))
    End Function

    ''' <summary>Right-clicks the cell, takes the entry (captions from the top menu down, joined by "/") and returns the sheet's rows.</summary>
    Private Shared Function Choose(ByVal iCell As String, ByVal iEntry As String) As String
        ' The choose line goes first so that the entry is waiting in Excel.Program.Choice when the
        ' right-click opens the menu; a menu that takes it sets Choice back to Nothing, which the
        ' next line checks.
        Perform("choose " & iEntry, "rightclick " & iCell)
        Assert.True(Excel.Program.Choice Is Nothing, "no menu took '" & iEntry & "'")
        Return Rows()
    End Function

    ''' <summary>Inserts an item of the Design Toolbox on the data provider DP_1 at the cell (in design mode) and goes back to analysis mode.</summary>
    Private Shared Function Insert(ByVal iItem As String, ByVal iCell As String) As String
        ' Goes into design mode and back, binds the item to DP_1, and ends with a plain print, so
        ' unlike Rows the returned text still has shape lines.
        Return Perform("button BEx Design Toolbox Design Mode", "select " & iCell, "button BEx Design Toolbox Insert " & iItem,
                       "fill drdnDataProviderName DP_1", "press OK", "button BEx Design Toolbox Exit Design Mode", "print")
    End Function

    ''' <summary>Asserts that the rows hold the lines (the whole sheet is shown when not).</summary>
    Private Shared Sub AssertRows(ByVal iLines As String, ByVal iRows As String)
        ' This is a substring check: a line may be given only in part, and a trailing vbLf pins
        ' where a line ends.
        Assert.True(iRows.Contains(iLines), "no '" & iLines & "' in:" & vbLf & iRows)
    End Sub

    <Fact>
    Public Sub ContextMenu_NoChoiceRunsNothing_TheChosenEntryRunsItsCommand()
        Dim lStart As String = Open("ZSALES_Q01")
        ' P100 has revenue 4550 and quantity 45, the totals that its Result line repeats after the
        ' drilldown.
        AssertRows("2: P100 | Laptop 14 | 4550 | 45", lStart)
        ' A right-click with no entry queued must leave the sheet unchanged.
        Perform("rightclick B2")
        Assert.Equal(lStart, Rows())
        Dim lRows As String = Choose("B2", "Add Drilldown According To/Country")
        ' Each product splits into one row per country; P100 begins with Canada, 550 and 5, and
        ' its Result at row 7 still totals 4550 and 45.
        AssertRows("2: P100 | Laptop 14 | Canada | 550 | 5", lRows)
        AssertRows("7:  |  | Result | 4550 | 45", lRows)
    End Sub

    <Fact>
    Public Sub Back_UndoesTheLastStep_BackToStartShowsTheQuerysStart()
        Dim lStart As String = Open("ZSALES_Q01")
        Dim lDrilled As String = Choose("B2", "Add Drilldown According To/Country")
        ' Swap Axes moves Product into the columns, so row 1 holds its header and P100.
        AssertRows("1: Product | P100 |", Choose("B2", "Swap Axes"))
        ' Back One Navigation Step undoes only the swap; Back to Start then drops the drilldown as
        ' well.
        Assert.Equal(lDrilled, Choose("B2", "Back One Navigation Step"))
        Assert.Equal(lStart, Choose("B2", "Back to Start"))
    End Sub

    <Fact>
    Public Sub RemoveDrillDown_TakesTheCharacteristicOffTheAxis()
        Open("ZSALES_Q01")
        Dim lRows As String = Choose("B2", "Remove Drilldown")
        ' Without Product the grid is one line of totals: 4550 + 1825 + 455 = 6830 and 45 + 35 +
        ' 91 = 171.
        AssertRows("1: Revenue | Quantity", lRows)
        AssertRows("2: 6830 | 171", lRows)
    End Sub

    <Fact>
    Public Sub SwapWith_AnotherCharacteristic_TakesItsPlace()
        Open("ZSALES_Q01")
        ' Countries replace products on the rows, Canada first with 895 and 24, and no product
        ' text is left.
        Dim lRows As String = Choose("B2", "Swap Product With/Country")
        AssertRows("2: Canada | 895 | 24", lRows)
        AssertRows("6: United States | 2010 | 56", lRows)
        Assert.DoesNotContain("Laptop 14", lRows)
    End Sub

    <Fact>
    Public Sub KeepFilterValue_FiltersTheValue_AndTakesTheCharacteristicOffTheAxis()
        Open("ZSALES_Q01")
        ' B3 is P200's row, so keeping it as a filter leaves its 1825 and 35 as the only data
        ' line.
        Dim lRows As String = Choose("B3", "Keep Filter Value")
        AssertRows("1: Revenue | Quantity", lRows)
        AssertRows("2: 1825 | 35", lRows)
    End Sub

    <Fact>
    Public Sub SelectFilterValue_TheSelectorsChoiceFiltersTheGrid()
        Open("ZSALES_Q01")
        ' The value selector opens first; the grid changes only after btnOk.
        Assert.Contains("dialog 'Select Values: Product' waits", Perform("choose Select Filter Value...", "rightclick B2"))
        Perform("fill lstValues P300 Keyboard", "press btnAdd", "press btnOk")
        Dim lRows As String = Perform("print")
        AssertRows("2: P300 | Keyboard | 455 | 91", lRows)
        ' The overall result equals P300's line, 455 and 91, because it is the only value left.
        AssertRows("3: Overall Result |  | 455 | 91", lRows)
    End Sub

    <Fact>
    Public Sub RemoveFilter_OnTheNavigationPane_ShowsAllYears()
        Open("ZSALES_Q01")
        ' The pane at T1 shares rows with the grid, so T3 holds the Calendar Year filter that the
        ' next step removes.
        AssertRows("3: P200 | Monitor 27 | 1825 | 35 |  |  |  |  |  |  |  |  |  |  |  |  |  |  |  | Calendar Year | Year 2024", Insert("Navigation Pane", "T1"))
        Dim lRows As String = Choose("T3", "Remove Filter")
        ' Without the year filter, P100 goes from 4550 to 8650 and the overall result from 6830 to
        ' 12980, so the other years add 6150.
        AssertRows("2: P100 | Laptop 14 | 8650 | 86", lRows)
        AssertRows("5: Overall Result |  | 12980 | 325", lRows)
    End Sub

    <Fact>
    Public Sub FilterAndDrillDown_FiltersTheValue_AndDrillsDownTheOther()
        Open("ZSALES_Q01")
        ' P100 at B2 becomes a filter and Country is drilled, so the rows are P100's countries and
        ' the overall result is P100's 4550.
        Dim lRows As String = Choose("B2", "Filter and Drill Down By/Country")
        AssertRows("2: Canada | 550 | 5", lRows)
        AssertRows("7: Overall Result | 4550 | 45", lRows)
    End Sub

    <Fact>
    Public Sub Sort_DescendingByText_OrdersTheRows()
        Open("ZSALES_Q01")
        Dim lRows As String = Choose("B2", "Sort Product/Sort Descending by Text")
        ' Descending by text gives Monitor, Laptop, Keyboard; by key, P300 would have come first.
        AssertRows("2: P200 | Monitor 27 | 1825 | 35" & vbLf & "3: P100 | Laptop 14 | 4550 | 45" & vbLf & "4: P300 | Keyboard | 455 | 91", lRows)
    End Sub

    <Fact>
    Public Sub HierarchyNode_ItsIconExpandsIt_TheMenuCollapsesIt()
        Dim lStart As String = Open("ZSALES_Q02")
        ' In each row, the last two columns are the sums of the first and third and of the second
        ' and fourth: 3490 + 3925 = 7415 and 2094 + 2355 = 4449.
        AssertRows("4: Europe | 3490 | 2094 | 3925 | 2355 | 7415 | 4449", lStart)
        ' The icon is the one shape whose top-left cell is A4, Europe's node; Single fails if
        ' there is no such shape or more than one.
        Dim lIcon As Excel.Shape = pAt.Sheet.Shapes.Cast(Of Excel.Shape)().Single(Function(s) s.TopLeftCell.Address = "$A$4")
        ' The click opens Europe: Germany appears at row 5, and Americas moves down to row 8.
        Dim lRows As String = Perform("click " & lIcon.Name) & Rows()
        AssertRows("5: Germany | 1500 | 900 | 1670 | 1002 | 3170 | 1902", lRows)
        AssertRows("8: Americas | 2660 | 1596 | 2905 | 1743 | 5565 | 3339", lRows)
        ' Collapsing from the menu must restore exactly the starting sheet.
        Assert.Equal(lStart, Choose("A4", "Collapse Hierarchy Node"))
    End Sub

    <Fact>
    Public Sub ExpandToLevel_ShowsEveryNodeDownToThatLevel()
        Open("ZSALES_Q02")
        ' Expanding World at A3 to level 3 shows the countries under both regions; Americas' 2660
        ' is United States 1850 plus Canada 810.
        Dim lRows As String = Choose("A3", "Expand to Level/Level 3")
        AssertRows("7: Italy | 840 | 504 | 965 | 579 | 1805 | 1083", lRows)
        AssertRows("9: United States | 1850 | 1110 | 2010 | 1206 | 3860 | 2316", lRows)
        AssertRows("10: Canada | 810 | 486 | 895 | 537 | 1705 | 1023", lRows)
    End Sub

    <Fact>
    Public Sub DrillAcrossSheets_MakesASheetForEachValue()
        Open("ZSALES_Q01")
        Insert("Navigation Pane", "T1")
        ' Country is first drilled into the columns, then drilled across sheets.
        Choose("T4", "Add Drilldown According to Country in Columns")
        Choose("T4", "Drill Country Across Sheets")
        ' Each new sheet holds one country and is read by its name; in Sheet1 (3), P100's 1100
        ' matches the DE filter used in other tests.
        AssertRows("3: P100 | Laptop 14 | 1300 | 1300 | 13 | 13 |", Rows("Sheet1 (6)"))
        Dim lGermany As String = Rows("Sheet1 (3)")
        AssertRows("3: P100 | Laptop 14 | 1100 | 1100 | 11 | 11 |", lGermany)
        AssertRows("4: P200 | Monitor 27 | 450 | 450 | 9 | 9 |", lGermany)
    End Sub

    <Fact>
    Public Sub DrillKeyFiguresAcrossSheets_MakesASheetForEachKeyFigure()
        Open("ZSALES_Q02")
        Insert("Navigation Pane", "K1")
        Choose("K3", "Drill Key Figures Across Sheets")
        ' There is one sheet per key figure: World's first key figure is 6150 + 6830 = 12980, and
        ' its second is 3690 + 4098 = 7788.
        AssertRows("3: World | 6150 | 6830 | 12980 |", Rows("Sheet1 (2)"))
        AssertRows("3: World | 3690 | 4098 | 7788 |", Rows("Sheet1 (3)"))
    End Sub

    <Fact>
    Public Sub KeyFigureProperties_SortTheRowsByItsValues_FromADataCellAndAHeader()
        Open("ZSALES_Q01")
        ' Opened from the data cell C2, the Sorting tab must be enabled; the next Perform keeps
        ' working in the same open dialog.
        Assert.DoesNotContain("(disabled)", Perform("choose Properties...", "rightclick C2", "fill tabCtrlProperties Sorting", "form"))
        Perform("fill rdbAscending on", "press btnOkay")
        ' Ascending by revenue gives 455, 1825, 4550.
        AssertRows("2: P300 | Keyboard | 455 | 91" & vbLf & "3: P200 | Monitor 27 | 1825 | 35" & vbLf & "4: P100 | Laptop 14 | 4550 | 45", Rows())
        ' Opened from the Quantity header D1, the sort uses Quantity, descending: 91, 45, 35.
        Assert.DoesNotContain("(disabled)", Perform("choose Properties...", "rightclick D1", "fill tabCtrlProperties Sorting", "form"))
        Perform("fill rdbDescending on", "press btnOkay")
        AssertRows("2: P300 | Keyboard | 455 | 91" & vbLf & "3: P100 | Laptop 14 | 4550 | 45" & vbLf & "4: P200 | Monitor 27 | 1825 | 35", Rows())
    End Sub

    <Fact>
    Public Sub Jump_ToTheReceiver_OpensItWithTheSendersSelection()
        ' DE's 1670 is the total that the receiver's result must reach.
        AssertRows("2: DE | 1670 | 1002", Open("ZSALES_Q10"))
        Assert.Contains("dialog 'Select Values: Country' waits", Perform("choose Goto/Products of the country", "rightclick B2"))
        ' The selector opens with the sender's country already set as EQ DE.
        Assert.Contains("[EQ DE]", Perform("form"))
        Perform("press btnOk")
        Dim lRows As String = Rows()
        Assert.Contains("ZSALES_Q11.xlsm Sheet1", lRows)
        AssertRows("2: P100 | 1100", lRows)
        ' The receiver shows DE's products, and their overall result equals DE's 1670 in the
        ' sender.
        AssertRows("5: Overall Result | 1670", lRows)
    End Sub

    <Fact>
    Public Sub Documents_OpenInTheWebRuntime_TheViewIsSaved()
        Open("ZSALES_Q01")
        ' No dialog stays open, and exactly one DOC_ file appears in the store's views folder.
        Assert.DoesNotContain("waits", Choose("C2", "Goto/Documents"))
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(pAt.Store, "views"), "DOC_*.xml"))
    End Sub

    <Fact>
    Public Sub QueryProperties_MovingACharacteristicToTheRows_DrillsDown()
        Open("ZSALES_Q01")
        Assert.Contains("dialog 'Local Query Properties of Sales by Product' waits", Perform("choose Query Properties...", "rightclick B2"))
        ' Country moves from the slicer list into the rows, so Germany gets a line of its own with
        ' 1100 and 11.
        Perform("fill lbxNavigationStateSlicer Country", "press btnNavigationStateMoveSlicerToRow", "press btnOkay")
        AssertRows("3:  |  | Germany | 1100 | 11", Perform("print"))
    End Sub

    <Fact>
    Public Sub CharacteristicProperties_DisplayText_DropsTheKey()
        Open("ZSALES_Q01")
        Assert.Contains("dialog 'Properties For Characteristic Product' waits", Perform("choose Properties...", "rightclick A1"))
        ' The Text presentation drops the P100 key column, so the figures shift one cell left.
        Perform("fill drdnPresentation Text", "press btnOkay")
        AssertRows("2: Laptop 14 | 4550 | 45", Perform("print"))
    End Sub

    <Fact>
    Public Sub CharacteristicProperties_ShowTheCurrentSettings_OkKeepsThem_ADirectionAloneSorts()
        Dim lStart As String = Open("ZSALES_Q01")
        Dim lForm As String = Perform("choose Properties...", "rightclick A1", "form")
        ' Each setting in force appears as the control name followed by its value in quotes.
        For Each lField As String In {"drdnPresentation 'Key and Text'", "drdnTextType 'Default Text'", "drdnSortType 'Key'", "drdnSortObject 'Product'", "drdnSortDirection 'Ascending'"}
            Assert.Contains(lField, lForm)
        Next
        Perform("press btnOkay")
        ' OK with no changes leaves the sheet as it was.
        Assert.Equal(lStart, Rows())
        ' Only the direction changes; that alone sorts by key in descending order, so P300 comes
        ' first.
        Perform("choose Properties...", "rightclick A1", "fill drdnSortDirection descending", "press btnOkay")
        AssertRows("2: P300 | Keyboard | 455 | 91", Rows())
    End Sub

    <Fact>
    Public Sub CharacteristicProperties_TextType_ShowsThatText_TheDialogReopensWithIt()
        Open("ZSALES_Q01")
        Perform("choose Properties...", "rightclick A1", "fill drdnPresentation Text", "fill drdnTextType Long Text", "press btnOkay")
        AssertRows("2: Laptop 14 inch | 4550 | 45", Rows())
        ' The form is printed before the new changes, so it shows the settings saved earlier;
        ' Short Text then gives Laptop after the key.
        Dim lForm As String = Perform("choose Properties...", "rightclick A1", "form", "fill drdnPresentation Key and Text", "fill drdnTextType Short Text", "press btnOkay")
        Assert.Contains("drdnPresentation 'Text'", lForm)
        Assert.Contains("drdnTextType 'Long Text'", lForm)
        AssertRows("2: P100 | Laptop | 4550 | 45", Rows())
    End Sub

    <Fact>
    Public Sub NodeTypeProperties_ShowTheNodesOfThatType_AsTheNodeTypeSays()
        Open("ZSALES_Q02")
        ' Expanding to level 3 puts Germany, a Country node, at A5 below the Europe node.
        Perform("choose Expand to Level/Level 3", "rightclick A3")
        ' Each press of lbxNodeTypes Properties opens one node type's settings, closed by its own
        ' btnOkay, before the last btnOkay closes the Properties dialog.
        Perform("choose Properties...", "rightclick A5", "fill tabCtrlProperties Hierarchy", "fill lbxNodeTypes Hierarchy node", "press lbxNodeTypes Properties",
                "fill drdnPresentation Key", "press btnOkay", "fill lbxNodeTypes Country", "press lbxNodeTypes Properties", "fill drdnPresentation Key and Text",
                "fill drdnText Long Text", "press btnOkay", "press btnOkay")
        Dim lRows As String = Rows()
        ' EUROPE by key and DE with its long text show that each node type kept its own
        ' presentation.
        AssertRows("4: EUROPE | 3490 |", lRows)
        AssertRows("5: DE Federal Republic of Germany | 1500 |", lRows)
    End Sub

    <Fact>
    Public Sub KeyFigureResults_CalculatedAsMaximum_ShowTheLargestValue()
        Open("ZSALES_Q01")
        Perform("choose Properties...", "rightclick C2", "fill tabCtrlProperties Calculations", "fill drdnCalculateResults Maximum", "press btnOkay")
        ' Only Revenue's results become the maximum, P100's 4550; Quantity is unchanged and still
        ' sums to 171.
        Assert.Contains("5: Overall Result |  | 4550 | 171", Rows())
    End Sub

    <Fact>
    Public Sub EnumLists_ShowTheCurrentSetting_OkWithoutAChangeKeepsIt()
        Open("ZSALES_Q01")
        Perform("choose Properties...", "rightclick C2", "fill tabCtrlProperties Calculations", "fill drdnCalculateSingleValues Rank Number", "press btnOkay")
        Dim lRanked As String = Rows()
        ' Reopening and pressing OK with no change must show Rank Number plus the two defaults,
        ' and leave the ranked sheet as it was.
        Dim lForm As String = Perform("choose Properties...", "rightclick C2", "fill tabCtrlProperties Calculations", "form", "press btnOkay")
        Assert.Contains("drdnCalculateSingleValues 'Rank Number'", lForm)
        Assert.Contains("drdnCalculateResults '(Nothing Defined)'", lForm)
        Assert.Contains("drdnCalculationAxis 'Use Default Direction'", lForm)
        Assert.Equal(lRanked, Rows())
        ' A condition Revenue > 1000 is built and transferred; opening it for Edit must show >
        ' again.
        Perform("choose Create Condition/Using Dialog Box", "rightclick C3", "press lstviewConditionParameters New", "fill cmbStructure1 Revenue", "fill cmbOperator >",
                "fill tbxValue1 1000", "press cmdTransfer")
        Assert.Contains("cmbOperator '>'", Perform("press lstviewConditionParameters Edit", "form", "press cmdCancel"))
        ' The exception dialogs are only read and then cancelled: the two printed forms carry the
        ' chosen operator and the cell-restriction operator.
        Dim lException As String = Perform("choose Query Properties...", "rightclick C2", "fill tabCtrlProperties Exceptions", "press lbxExceptions Create",
                "press lstviewExceptionParameters New", "fill cmbAlertLevel Exception Bad 9", "fill cmbOperator Between (Excluding Limits)", "fill tbxValue1 1", "fill tbxValue2 2",
                "press cmdTransfer", "press lstviewExceptionParameters Edit", "form", "fill tbctrlExceptionProperties Cell Restriction", "press lstviewExceptionParametersCellRest New",
                "fill cmbChararacteristic Country", "fill cmbOperatorCellRest Fixed Value", "fill tbxValueCellRest DE", "press cmdTransferCellRest",
                "press lstviewExceptionParametersCellRest Edit", "form", "press cmdCancel", "press btnCancel")
        Assert.Contains("cmbOperator 'Between (Excluding Limits)'", lException)
        Assert.Contains("cmbOperatorCellRest 'Fixed Value'", lException)
        ' Both tabs change in one dialog; the next opening prints both, including the unchanged
        ' Rows and Signs entries.
        Perform("choose Query Properties...", "rightclick C2", "fill tabCtrlProperties Presentation Options", "fill drdnPresentationResultPositionColumns Top",
                "fill drdnPresentationDisplayOfZeros Do not Display", "fill tabCtrlProperties Zero Suppression", "fill drdnZeroSuppression Active", "press btnOkay")
        Dim lQuery As String = Perform("choose Query Properties...", "rightclick C2", "fill tabCtrlProperties Presentation Options", "form",
                                       "fill tabCtrlProperties Zero Suppression", "form", "press btnOkay")
        For Each lSetting As String In {"Rows 'Right'", "Columns 'Top'", "Signs 'Default'", "Zeros 'Do not Display'", "drdnZeroSuppression 'Active'"}
            Assert.Contains(lSetting, lQuery)
        Next
        ' After Ask is chosen, the dialog is opened and closed once more without changes; the
        ' workbook's TransferMode must still be Ask.
        Perform("button BEx Design Toolbox Workbook Settings", "fill drdnTransferMode Ask Whether to Transfer Before Navigation", "press btnOk")
        Perform("button BEx Design Toolbox Workbook Settings", "press btnOk")
        Assert.Equal(BExApplication.BExTransferMode.Ask, pAt.Workbook.Properties.TransferMode)
        ' The dropdown box is inserted with key presentation, and it must still show Key when
        ' opened again before design mode ends.
        Perform("button BEx Design Toolbox Design Mode", "select H1", "button BEx Design Toolbox Insert Dropdown Box", "fill drdnDataProviderName DP_1",
                "fill tabCtrlProperties Selection", "fill drdnPresentation Key", "press OK")
        Assert.Contains("drdnPresentation 'Key'", Perform("choose Properties...", "rightclick H1", "fill tabCtrlProperties Selection", "form", "press OK", "button BEx Design Toolbox Exit Design Mode"))
        Open("ZSALES_Q02")
        ' In the newly opened query, the hierarchy node type shows Text.
        Assert.Contains("drdnPresentation 'Text'", Perform("choose Properties...", "rightclick A3", "fill tabCtrlProperties Hierarchy", "fill lbxNodeTypes Hierarchy node",
                                                       "press lbxNodeTypes Properties", "form", "press btnOkay"))
        ' The attribute dialog is opened and confirmed inside the open Properties dialog, whose
        ' last btnOkay must leave no dialog open.
        Perform("fill tabCtrlProperties Attributes", "fill lbxAttributePool Capital", "press lbxAttributePool Properties", "press btnOkay")
        Assert.Contains("no dialog is open", Perform("press btnOkay", "form"))
    End Sub

    <Fact>
    Public Sub KeyFigureProperties_ScalingFactor_DividesTheValues()
        Open("ZSALES_Q01")
        Assert.Contains("dialog 'Properties for Quantity' waits", Perform("choose Properties...", "rightclick D2"))
        Perform("fill drdnScalingFactor 10", "press btnOkay")
        ' Quantity is divided by 10, so 45 becomes 4.5, while revenue stays 4550.
        AssertRows("2: P100 | Laptop 14 | 4550 | 4.5", Perform("print"))
    End Sub

    <Fact>
    Public Sub LocalFormula_AddedFromAKeyFigure_ThenDeleted()
        Open("ZSALES_Q01")
        Assert.Contains("dialog 'Local Formula' waits", Perform("choose Add Local Formula", "rightclick C1"))
        ' For P300, 455 / 91 = 5, which appears in a fifth column.
        Perform("fill tbxText 'Revenue' / 'Quantity'", "fill tbxName Price", "press btnOkay")
        AssertRows("4: P300 | Keyboard | 455 | 91 | 5", Perform("print"))
        ' The trailing vbLf requires row 4 to end after 91, so the Price column is gone.
        AssertRows("4: P300 | Keyboard | 455 | 91" & vbLf, Choose("E1", "Delete Price"))
    End Sub

    <Fact>
    Public Sub CreateCondition_FromADataCell_HidesTheRowsThatFailIt()
        Open("ZSALES_Q01")
        ' The caption holds 1825 in the session's original culture with two decimals, for example
        ' 1,825.00 under US English, so the entry is built the same way.
        Dim lRows As String = Choose("C3", "Create Condition/Revenue > " & 1825.0.ToString("N2", BExApiSession.OriginalCultureInfo))
        ' Only P100's 4550 exceeds 1825, but the overall result still covers all three products:
        ' 6830 and 171.
        AssertRows("2: P100 | Laptop 14 | 4550 | 45" & vbLf & "3: Overall Result |  | 6830 | 171", lRows)
    End Sub

    <Fact>
    Public Sub CreateCondition_NamesEachOperatorByItsText()
        Open("ZSALES_Q01")
        Dim lMenu As String = Perform("rightclick C3")
        ' The menu lists the average-based condition entries, each with the value 10.
        Assert.Contains("| Revenue Deviation from Average (%) 10 | Revenue Deviation from Average (% of Standard Deviation) 10 | Revenue Above Average (%) 10 | Revenue Below Average (%) 10 |", lMenu)
        Dim lForm As String = Perform("choose Create Condition/Using Dialog Box", "rightclick C3", "form", "press cmdCancel")
        Assert.Contains("[=, <>, <, <=, >, >=, Between (Including Limits), Not Between,", lForm)
    End Sub

    <Fact>
    Public Sub ToggleCondition_SwitchesTheQuerysTopThreeOff()
        ' The query's active condition keeps three countries, with US last at row 4.
        AssertRows("4: US | 2010 | 1206" & vbLf & "5: Overall Result", Open("ZSALES_Q10"))
        ' The entry's caption includes the condition's state, (Active).
        Dim lRows As String = Choose("B2", "Toggle Condition State/Top 3 countries by revenue (Active)")
        AssertRows("2: CA | 895 | 537", lRows)
        AssertRows("5: IT | 965 | 579", lRows)
        ' With the condition off, every country returns: Canada first, and US down at row 6.
        AssertRows("6: US | 2010 | 1206", lRows)
    End Sub

    <Fact>
    Public Sub Exception_CreatedInTheQueryProperties_MarksTheCell_SwitchedOffInTheList()
        Open("ZSALES_Q10")
        ' Revenue between 1600 and 1700 is marked Bad 9.
        Perform("choose Query Properties...", "rightclick B2", "fill tabCtrlProperties Exceptions", "press lbxExceptions Create", "fill tbxName Germany band",
                "fill cbxStatus on", "press lstviewExceptionParameters New", "fill cmbAlertLevel Exception Bad 9", "fill tbxValue1 1600", "fill tbxValue2 1700",
                "press cmdTransfer", "fill tbctrlExceptionProperties Definition", "fill cmbStructure1 Revenue", "press cmdOkay", "press btnOkay")
        ' B2 is DE's 1670, inside the band; B4 is US's 2010, outside it, yet styled Good 1.
        Assert.Equal("SAPBEXexcBad9", CStr(CType(pAt.Sheet.Range("B2"), Excel.Range).Style.Name))
        Assert.Equal("SAPBEXexcGood1", CStr(CType(pAt.Sheet.Range("B4"), Excel.Range).Style.Name))
        Insert("List of Exceptions", "T1")
        Choose("T1", "Deactivate")
        ' Deactivating in the inserted list returns B4 to the standard data style.
        Assert.Equal("SAPBEXstdData", CStr(CType(pAt.Sheet.Range("B4"), Excel.Range).Style.Name))
    End Sub

    <Fact>
    Public Sub Explain_OpensTheWebRuntime_TheViewIsSaved()
        Open("ZSALES_Q01")
        Assert.DoesNotContain("waits", Choose("C2", "Explain"))
        ' As with Documents, no dialog stays open and exactly one EXP_ file is saved.
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(pAt.Store, "views"), "EXP_*.xml"))
    End Sub

    <Fact>
    Public Sub DoubleClick_OnTheNavigationPane_DrillsDown()
        Open("ZSALES_Q01")
        Insert("Navigation Pane", "T1")
        ' The add-in takes the double-click, and T4 drills down by Country, as the context-menu
        ' drilldown does.
        Assert.Contains("handled by the add-in", Perform("doubleclick T4"))
        AssertRows("2: P100 | Laptop 14 | Canada | 550 | 5", Perform("print"))
    End Sub

    <Fact>
    Public Sub NavigationPane_TypedFilterValue_FiltersTheGrid()
        Open("ZSALES_Q01")
        Insert("Navigation Pane", "T1")
        ' Typing DE into U4 filters the grid, so P100 falls to Germany's 1100 and 11.
        Perform("type U4 DE")
        AssertRows("2: P100 | Laptop 14 | 1100 | 11", Perform("print"))
    End Sub

    <Fact>
    Public Sub DragAndDrop_TheCharacteristicHeaderOntoTheKeyFigures_MovesItToTheColumns()
        Open("ZSALES_Q01")
        Perform("drag A1 C1")
        ' Product moves into the columns, so one row holds revenue for P100, P200, P300 and the
        ' result, then the same four for quantity.
        AssertRows("4: 4550 | 1825 | 455 | 6830 | 45 | 35 | 91 | 171", Perform("print"))
    End Sub

    <Fact>
    Public Sub DisplayMessages_AWrongExitMacroOnRefresh_IsListed()
        Open("ZSALES_Q01")
        ' A refresh exit is set to run a macro named Stamp; the navigation that follows refreshes
        ' the grid.
        Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Exits", "fill rbRefreshExit on", "fill tbxRefreshMacro Stamp", "press btnOk", "button BEx Design Toolbox Exit Design Mode")
        Choose("B2", "Remove Drilldown")
        Assert.Contains("dialog 'BExAnalyzer Message Window' waits", Perform("menu BEx Analyzer/Display Messages"))
        ' The message window reports that Stamp is not found.
        Assert.Contains("'Stamp' is not found", Perform("form"))
    End Sub

    <Fact>
    Public Sub MessageList_SuccessMessagesShownThenHidden()
        Open("ZSALES_Q01")
        Insert("Messages", "T1")
        ' Single requires exactly one message list, the one just inserted; its pDisplaySuccess
        ' field is read after each choice.
        Dim lList As BExItemMessageList = pAt.Workbook.Items.OfType(Of BExItemMessageList).Single
        Choose("T1", "Display Success Messages")
        Assert.True(lList.pDisplaySuccess)
        Choose("T1", "Do Not Display Success Messages")
        Assert.False(lList.pDisplaySuccess)
    End Sub
End Class
