''' <summary>
''' The design items at run time: Excel (the stand-in) starts with the macro workbook,
''' the user logs on, inserts an analysis grid at B2 with DP_1 and an item at H2 on DP_1 from the
''' Design Toolbox, leaves design mode and clicks the item's controls and icons as the stand-in's
''' action lines do; the sheet (its `print`) and the engine are checked. Queries: ZSALES_Q01 (Product
''' rows, filter Calendar Year 2024) and ZSALES_Q10 (Country rows, variable ZV_YEAR, conditions and
''' an exception) of the backend stand-in.
''' </summary>
Public Class ItemsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts its own Excel with a new backend store, as in the design tests.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    Public Sub New()
        ' Every test logs on with the default user before inserting items.
        pAt.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    Private ReadOnly Property DataProvider As BExDataProvider
        Get
            ' DP_1 is the data provider the Insert helper creates for the grid; it is looked up
            ' from the active workbook on each use.
            Return pAt.Workbook.DataProviders("DP_1")
        End Get
    End Property

    ''' <summary>
    ''' The grid at B2 on the query, then the item at H2 with its dialog's settings (after DP_1 is
    ''' chosen), OK, and analysis mode; returns the sheet as `print` shows it.
    ''' </summary>
    Private Shared Function Insert(ByVal iQuery As String, ByVal iItem As String, ParamArray iSettings() As String) As String
        ' Perform is shared and acts on the one running Excel, so this shared helper needs no
        ' instance.
        AtExcel.Perform("select B2", "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate", "press btnAssignQuery",
                        "fill txtTechName " & iQuery, "press btnOk", "press btnOkay", "fill drdnDataProviderName DP_1", "press btnOkay")
        ' Settings go between choosing DP_1 and OK because they are filled into the item's
        ' still-open properties dialog.
        AtExcel.Perform({"select H2", "button BEx Design Toolbox Insert " & iItem, "fill drdnDataProviderName DP_1"}.Concat(iSettings).Concat({"press OK"}).ToArray)
        ' Leaving design mode draws the items. The raw `print` keeps the shape lines that Shape
        ' and Count search.
        Return AtExcel.Perform("button BEx Design Toolbox Exit Design Mode", "print")
    End Function

    ''' <summary>The name of the first shape that the sheet's `print` shows at the cell ("@I2") or with the text.</summary>
    Private Shared Function Shape(ByVal iSheet As String, ByVal iWhere As String) As String
        ' "@I2" becomes ") at I2: ", matching a line such as "shape X (Picture) at I2: …". Any
        ' other text matches after the colon, as in ": Keyboard".
        Dim lKey As String = If(iWhere.StartsWith("@"), ") at " & iWhere.Substring(1) & ": ", ": " & iWhere)
        ' The name is the second space-separated word of the shape line; First throws if no shape
        ' matches.
        Return iSheet.Split(CChar(vbLf)).First(Function(l) l.StartsWith("shape ") AndAlso l.Contains(lKey)).Split(" "c)(1)
    End Function

    Private Shared Function Count(ByVal iSheet As String, ByVal iText As String) As Integer
        ' Counts the lines containing the text, for example icon pictures at one cell.
        Return iSheet.Split(CChar(vbLf)).Count(Function(l) l.Contains(iText))
    End Function

    <Fact>
    Public Sub NavigationPane_ShowsEachCharacteristic_WithItsFilterAndIcons()
        Dim lSheet As String = Insert("ZSALES_Q01", "Navigation Pane", "fill tabCtrlProperties Display Settings", "fill cbxDisplayIcons on")
        Assert.Contains("2: Product |  | Revenue | Quantity |  |  | Product |  | All", lSheet)
        Assert.Contains("4: P200 | Monitor 27 | 1825 | 35 |  |  | Calendar Year |  | Year 2024", lSheet)
        ' Product on the rows: remove, to the columns, filter; the filtered year in the free characteristics: to the rows, to the columns, filter, remove the filter.
        Assert.Equal(3, Count(lSheet, "(Picture) at I2:"))
        Assert.Equal(4, Count(lSheet, "(Picture) at I4:"))
    End Sub

    <Fact>
    Public Sub ListOfFilters_ShowsTheFilterOfEachCharacteristic()
        Dim lSheet As String = Insert("ZSALES_Q01", "List of Filters", "fill cbxDisplayCharText on")
        Assert.Contains("| Product | All", lSheet)
        Assert.Contains("| Calendar Year | Year 2024", lSheet)
    End Sub

    <Fact>
    Public Sub DropdownBox_FiltersTheTargetDataProvider()
        Dim lSheet As String = Insert("ZSALES_Q01", "Dropdown Box", "fill tabCtrlProperties Selection", "fill cbxDisplayAllEntry on",
                                      "fill tabCtrlProperties Target Data Provider", "fill listDataProviders DP_1 on")
        ' The All entry comes first, then the products in the grid's order.
        Assert.Contains("shape DROPDOWN_2 (DropDown) at H2:  [All, Laptop 14, Monitor 27, Keyboard]", lSheet)
        ' Choosing Monitor 27 filters DP_1 to P200, so the overall result equals that one row:
        ' 1825 and 35.
        lSheet = AtExcel.Perform("click DROPDOWN_2 Monitor 27", "print")
        Assert.Contains("3: P200 | Monitor 27 | 1825 | 35", lSheet)
        Assert.Contains("4: Overall Result |  | 1825 | 35", lSheet)
        Assert.Contains("Overall Result |  | 6830 | 171", AtExcel.Perform("click DROPDOWN_2 All", "print"))
    End Sub

    <Fact>
    Public Sub DropdownBox_OfQueryViews_SwitchesTheView()
        Insert("ZSALES_Q01", "Dropdown Box", "fill tabCtrlProperties Selection", "fill rbFilterViews on", "fill cbxFilterViewOwn on")
        ' The P300 filter is set on the engine, saved as view ZKEYBOARDS through the Save view
        ' dialog, then removed, so the view's effect shows only when it is chosen.
        DataProvider.Request.Dimensions("ZPRODUCT").Filters.SetFilterValue("P300")
        AtExcel.Perform("select C3", "choose Save view...", "button BEx Analysis Toolbox Save", "fill txtDescription Keyboards", "fill txtTechName ZKEYBOARDS", "press btnOk")
        DataProvider.Request.Dimensions("ZPRODUCT").Filters.RemoveFilter()
        ' Entering and leaving design mode redraws the dropdown, whose list now includes the saved
        ' view.
        Assert.Contains("[Keyboards, Sales by Product (Default)]", AtExcel.Perform("button BEx Design Toolbox Design Mode", "button BEx Design Toolbox Exit Design Mode", "print"))
        Assert.Contains("3: P300 | Keyboard | 455 | 91", AtExcel.Perform("click DROPDOWN_2 Keyboards", "print"))
        Assert.Equal("ZKEYBOARDS", DataProvider.View)
    End Sub

    <Fact>
    Public Sub DropdownBox_ReopenedProperties_ShowTheChosenDimension()
        Insert("ZSALES_Q01", "Dropdown Box", "fill tabCtrlProperties Selection", "fill drdnDimension Calendar Year")
        ' Reopening the properties shows the dimension that was stored, not the dialog's default.
        Assert.Contains("drdnDimension 'Calendar Year'", AtExcel.Perform("button BEx Design Toolbox Design Mode", "choose Properties...", "rightclick H2",
                                                                        "fill tabCtrlProperties Selection", "form", "press OK"))
    End Sub

    <Fact>
    Public Sub CheckboxGroup_SubmitFiltersTheCheckedValues_ClearRemovesTheFilter()
        Dim lSheet As String = Insert("ZSALES_Q01", "Checkbox Group", "fill tabCtrlProperties Target Data Provider", "fill listDataProviders DP_1 on")
        ' The shapes are found from the sheet printed before the clicks, and Submit applies the
        ' two checked values.
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "Laptop 14"), "click " & Shape(lSheet, "Keyboard"), "click " & Shape(lSheet, "Submit"), "print")
        Assert.Contains("4: P300 | Keyboard | 455 | 91", lSheet)
        ' Unchecked Monitor 27 is left out: 6830 − 1825 = 5005 and 171 − 35 = 136.
        Assert.Contains("5: Overall Result |  | 5005 | 136", lSheet)
        Assert.Contains("(CheckBox) at H4: Keyboard on", lSheet)
        Assert.Contains("(CheckBox) at H3: Monitor 27 off", lSheet)
        ' Clear removes the filter, so the totals return and the characteristic holds no filter.
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "Clear"), "print")
        Assert.Contains("6: Overall Result |  | 6830 | 171", lSheet)
        Assert.Equal(0, DataProvider.Request.Dimensions("ZPRODUCT").Filters.Count)
    End Sub

    <Fact>
    Public Sub RadioButtonGroup_FiltersTheChosenValue()
        Dim lSheet As String = Insert("ZSALES_Q01", "Radio Button Group", "fill tabCtrlProperties Target Data Provider", "fill listDataProviders DP_1 on")
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "Monitor 27"), "print")
        ' Only Monitor 27 remains, so the overall result is its row: 1825 and 35.
        Assert.Contains("4: Overall Result |  | 1825 | 35", lSheet)
        Assert.Contains("(OptionButton) at H3: Monitor 27 on", lSheet)
    End Sub

    <Fact>
    Public Sub Button_RunsItsFilterCommand()
        ' The wizard picks a data provider command, filter, on Product with value P200; the
        ' caption is typed after btnFinish.
        Dim lSheet As String = Insert("ZSALES_Q01", "Button", "fill rbDataProvider on", "press btnNext", "fill rbFilter on", "press btnNext", "fill drdnDimension Product",
                                      "fill rbSetFilter on", "fill tbxFilterValue P200", "press btnFinish", "fill tbxButtonText Monitors")
        Assert.Contains("shape BUTTON_2 (Button) at H2: Monitors", lSheet)
        Assert.Contains("4: Overall Result |  | 1825 | 35", AtExcel.Perform("click BUTTON_2", "print"))
    End Sub

    <Fact>
    Public Sub Text_ShowsTheChosenConstants_AndTheStaticFiltersAndVariables()
        Dim lSheet As String = Insert("ZSALES_Q10", "Text", "fill cbxDisplayCaption on", "fill tabCtrlProperties Constants", "fill chklstDisplayConstants Display Author on",
                                      "fill tabCtrlProperties Filters", "fill cbxDisplayAllStaticFilters on")
        Assert.Contains("| Author | DEMO", lSheet)
        Assert.Contains("| Calendar Year | Year 2024", lSheet)
        ' Only the chosen Author constant is shown, not the others.
        Assert.DoesNotContain("| Last Changed By |", lSheet)
    End Sub

    <Fact>
    Public Sub Messages_ListedInTheSheet_ScrollWithTheirIcons()
        Insert("ZSALES_Q01", "Messages", "fill tbxRange $H$2:$H$4", "fill tabCtrlProperties Clipping", "fill rbScrollY on")
        ' The messages are added inside Macro, so they run on Excel's thread as a VBA macro would.
        pAt.Macro(Function()
                      For i As Integer = 1 To 4
                          DataProvider.Application.Messages.AddNetMessage("Message " & i, BExMessage.MessageType.Error, "", "", "", False, "", "", "", "")
                      Next
                      Return Nothing
                  End Function)
        Dim lSheet As String = AtExcel.Perform("print")
        Assert.Contains("|    Message 1", lSheet)
        Assert.Contains("|    Message 2", lSheet)
        ' With vertical scrolling in H2:H4 only two messages show, and a single icon sits at H2.
        Assert.DoesNotContain("Message 3", lSheet)
        Assert.Equal(1, Count(lSheet, "(Picture) at H2:"))
        ' Clicking the icon at H4 scrolls down, so Message 3 comes in and Message 1 goes out.
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "@H4"), "print")
        Assert.Contains("|    Message 3", lSheet)
        Assert.DoesNotContain("Message 1", lSheet)
    End Sub

    <Fact>
    Public Sub ListOfConditions_IconSwitchesTheConditionOff()
        Dim lSheet As String = Insert("ZSALES_Q10", "List of Conditions")
        Assert.Contains("| Top 3 countries by revenue | Active", lSheet)
        ' With the Top 3 condition active, CA is not among the rows.
        Assert.DoesNotContain("| CA |", lSheet)
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "@I2"), "print")
        Assert.Contains("| Top 3 countries by revenue | Inactive", lSheet)
        ' Switching the condition off brings CA into row 3 and stores the Inactive state on the
        ' engine's condition.
        Assert.Contains("3: CA | 895 | 537", lSheet)
        Assert.Equal(BExCondition.BExConditionState.Inactive, DataProvider.Request.Conditions("TOP3").Active)
    End Sub

    <Fact>
    Public Sub ListOfExceptions_IconSwitchesTheExceptionOff()
        Dim lSheet As String = Insert("ZSALES_Q10", "List of Exceptions")
        Assert.Contains("| Revenue alert | Active", lSheet)
        lSheet = AtExcel.Perform("click " & Shape(lSheet, "@I2"), "print")
        Assert.Contains("| Revenue alert | Inactive", lSheet)
        ' The icon at I2 switches the exception off both in the list and on the engine.
        Assert.False(DataProvider.Request.Exceptions("REVENUE_ALERT").Active)
    End Sub

End Class
