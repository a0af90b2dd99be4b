''' <summary>
''' Building workbooks in design mode: Excel (the stand-in)
''' starts with the macro workbook, the user logs on, inserts items from the Design Toolbox and
''' answers their dialogs as the stand-in's action lines do; the sheet, the add-in's workbook
''' and the backend store are checked.
''' </summary>
Public Class DesignTests
    Implements IDisposable

    ''' <summary>
    ''' Each test builds its own AtExcel, so Excel starts with a new temporary backend store; no
    ''' items, data providers or themes carry over from another test.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    Public Sub New()
        ' The logon runs before any test step, with the default user and password, so every test
        ' starts connected.
        pAt.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Answers any dialog a test leaves waiting (No to saving) until Excel quits, then resets
        ' the add-in's shared state for the next test.
        pAt.Dispose()
    End Sub

    ''' <summary>Inserts an analysis grid at the cell with a new data provider on the query (its open dialog by technical name), chosen in the drop-down.</summary>
    Private Function InsertGrid(ByVal iCell As String, ByVal iQuery As String) As String
        ' The steps follow the dialogs in the order they open. The grid's properties create a data
        ' provider, and its query is assigned by technical name. btnOkay closes the data provider
        ' dialog, and DP_1 is then picked in the grid's drop-down. A step out of order would fill
        ' or press a control of the wrong dialog.
        Return pAt.Perform("select " & iCell, "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate", "press btnAssignQuery",
                       "fill txtTechName " & iQuery, "press btnOk", "press btnOkay", "fill drdnDataProviderName DP_1", "press btnOkay")
    End Function

    ''' <summary>Inserts a button whose command the wizard makes: a workbook command (Toggle Drag and Drop).</summary>
    Private Function InsertToggleButton(ByVal iCell As String) As String
        ' The command wizard opens first. btnNext leaves its first page, rbToggleDragDrop picks
        ' the workbook command, and btnFinish returns to the button's properties, where the
        ' caption is typed and OK stores the item.
        Return pAt.Perform("select " & iCell, "button BEx Design Toolbox Insert Button", "press btnNext", "fill rbToggleDragDrop on", "press btnFinish",
                       "fill tbxButtonText Toggle", "press OK")
    End Function

    <Fact>
    Public Sub DesignMode_ShowsDesignShapes_AnalysisModeDrawsTheGrid()
        InsertGrid("B2", "ZSALES_Q01")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Design, pAt.Workbook.Properties.ApplicationMode)
        ' This is the raw `print` rather than AtExcel.Print, because the shape lines it keeps are
        ' what is checked. In design mode the grid is only a picture shape at B2 and no data is
        ' drawn.
        Dim lDesign As String = pAt.Perform("print")
        Assert.Contains("(Picture) at B2", lDesign)
        Assert.DoesNotContain("Overall Result", lDesign)
        pAt.Perform("button BEx Design Toolbox Exit Design Mode")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Analysis, pAt.Workbook.Properties.ApplicationMode)
        ' Leaving design mode draws the grid's data; row 6 carries the query's totals.
        Assert.Contains("6: Overall Result |  | 6830 | 171", pAt.Perform("print"))
        pAt.Perform("button BEx Design Toolbox Design Mode")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Design, pAt.Workbook.Properties.ApplicationMode)
    End Sub

    <Fact>
    Public Sub InsertItems_AllElevenTypes_StandOnTheirCells()
        ' Ten types are inserted in the loop; the Button follows separately at H1, which makes
        ' eleven.
        Dim lTypes() As String = {"Analysis Grid", "Navigation Pane", "List of Filters", "Dropdown Box", "Checkbox Group", "Radio Button Group",
                                  "List of Conditions", "List of Exceptions", "Text", "Messages"}
        For i As Integer = 0 To lTypes.Length - 1
            ' Cells A1, A4, … A28 (3·i+1) keep the items three rows apart. Each insert opens a
            ' properties dialog, recognised by its title's start.
            Assert.Contains("dialog 'Prop", pAt.Perform("select A" & (3 * i + 1), "button BEx Design Toolbox Insert " & lTypes(i)))
            pAt.Perform("press OK")
        Next
        ' The Button's command wizard opens before its properties dialog: btnCancel leaves the
        ' wizard and OK keeps the button without a command.
        pAt.Perform("select H1", "button BEx Design Toolbox Insert Button", "press btnCancel", "press OK")
        Dim lItems = pAt.Workbook.Items.Cast(Of BExExcelItem)().ToList()
        ' The type names are compared in insertion order, so the collection yields the items in
        ' the order they were inserted.
        Assert.Equal({"BExItemGrid", "BExItemNavBlock", "BExItemFilter", "BExItemDropDownBox", "BExItemCheckbox", "BExItemRadio", "BExItemConditionList",
                      "BExItemExceptionList", "BExItemTextElement", "BExItemMessageList", "BExItemButton"}, lItems.Select(Function(x) x.GetType.Name))
        ' Index 9 is the Messages item, inserted with i = 9, so 3·9+1 = 28. Its stored range is
        ' the single cell $A$28:$A$28.
        Assert.Equal("$A$28:$A$28", BExExcelItem.CopyTo(lItems(9).Serialize).Item("RANGE"))
        ' One design shape per item: 10 from the loop plus the button.
        Assert.Equal(11, pAt.Sheet.Shapes.Count)
    End Sub

    <Fact>
    Public Sub InsertItem_OnAnOccupiedCell_IsRefused()
        pAt.Perform("select B2", "button BEx Design Toolbox Insert Text", "press OK")
        ' The second insert at B2, already taken by the Text item, shows a Business Explorer
        ' message instead of a properties dialog; OK dismisses it and no item is added.
        Assert.Contains("dialog 'Business Explorer' waits", pAt.Perform("select B2", "button BEx Design Toolbox Insert Messages"))
        pAt.Perform("press OK")
        Assert.Equal(1, pAt.Workbook.Items.Count)
    End Sub

    <Fact>
    Public Sub Properties_FromTheDesignShape_ShowAndKeepTheGridsSettings()
        InsertGrid("B2", "ZSALES_Q01")
        ' GRID_1 is the name the first inserted grid gets in this workbook.
        Dim lGrid As BExExcelItem = CType(pAt.Workbook.Items("GRID_1"), BExExcelItem)
        ' The stored flag is "X" when navigation is allowed and empty when it is not.
        Assert.Equal("X", BExExcelItem.CopyTo(lGrid.Serialize).Item("NAVIGATION"))
        ' The grid is the only item, so its design shape is the sheet's first.
        Dim lShape As String = CStr(pAt.Sheet.Shapes(1).Name)
        Assert.Contains("dialog 'Properties of Analysis Grid' waits", pAt.Perform("click " & lShape))
        Assert.Contains("CheckBox cbxNavigation 'Allow Navigation' [on]", pAt.Perform("form"))
        ' Unchecking navigation and typing $D$5 as the range are stored on OK; the one cell comes
        ' back as $D$5:$D$5.
        pAt.Perform("fill cbxNavigation off", "fill tbxRange $D$5", "press btnOkay")
        Assert.Equal("", BExExcelItem.CopyTo(lGrid.Serialize).Item("NAVIGATION"))
        Assert.Equal("$D$5:$D$5", BExExcelItem.CopyTo(lGrid.Serialize).Item("RANGE"))
        ' Reopening the dialog shows the stored state. It is left open here, so Cancel closes it
        ' without changes.
        Assert.Contains("CheckBox cbxNavigation 'Allow Navigation' [off]", pAt.Perform("click " & lShape, "form"))
        pAt.Perform("press btnCancel")
    End Sub

    <Fact>
    Public Sub ItemProperties_EnumLists_ShowTheStoredSetting()
        InsertGrid("B2", "ZSALES_Q01")
        ' Each row holds the cell, the item type, a drop-down on the item's Dimensions tab, and
        ' the value chosen there.
        For Each lItem() As String In {({"H2", "Checkbox Group", "drdnReadMode", "Posted Values"}), ({"K2", "Radio Button Group", "drdnReadMode", "Master Data"}),
                                       ({"N2", "List of Filters", "drdnPresentation", "Key"})}
            pAt.Perform("select " & lItem(0), "button BEx Design Toolbox Insert " & lItem(1), "fill drdnDataProviderName DP_1", "fill tabCtrlProperties Dimensions",
                        "fill " & lItem(2) & " " & lItem(3), "press OK")
            ' As in the delete test, the menu entry is named before the right-click that opens the
            ' context menu. The form listing shows the drop-down with the stored value in quotes,
            ' and OK closes the dialog.
            Assert.Contains(lItem(2) & " '" & lItem(3) & "'", pAt.Perform("choose Properties...", "rightclick " & lItem(0), "fill tabCtrlProperties Dimensions", "form", "press OK"))
        Next
    End Sub

    <Fact>
    Public Sub Delete_FromTheDesignContextMenu_RemovesTheItemAndItsShape()
        pAt.Perform("select B2", "button BEx Design Toolbox Insert Text", "press OK")
        pAt.Perform("choose Delete Design Item", "rightclick B2")
        ' The context menu's delete removes both the item from the workbook and its design shape
        ' from the sheet.
        Assert.Equal(0, pAt.Workbook.Items.Count)
        Assert.Equal(0, pAt.Sheet.Shapes.Count)
    End Sub

    <Fact>
    Public Sub DataProvider_CreatedChangedAndDeleted_InTheWorkbookSettings()
        pAt.Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Data Providers", "press btnDataProviderCreate", "press btnAssignQuery",
                "fill txtTechName ZSALES_Q01", "press btnOk", "press btnOkay")
        ' The Workbook Settings dialog is still open here, yet the data provider is already in the
        ' workbook.
        Assert.Equal("ZSALES_Q01", pAt.Workbook.DataProviders("DP_1").Query)
        ' The same dialog lists DP_1, and its properties button opens the change dialog, where a
        ' new query is assigned the same way.
        Assert.Contains("dialog 'Change Data Provider' waits", pAt.Perform("press btnDataProviderProperties"))
        pAt.Perform("press btnAssignQuery", "fill txtTechName ZSALES_Q02", "press btnOk", "press btnOkay")
        Assert.Equal("ZSALES_Q02", pAt.Workbook.DataProviders("DP_1").Query)
        pAt.Perform("press btnDataProviderDelete", "press btnOk")
        ' After the delete is confirmed, the workbook has no data provider left.
        Assert.Equal(0, pAt.Workbook.DataProviders.Count)
    End Sub

    <Fact>
    Public Sub WorkbookSettings_OK_AppliesTheGeneralSettings()
        ' Both general settings change only when btnOk closes the dialog, and both are applied
        ' together.
        pAt.Perform("button BEx Design Toolbox Workbook Settings", "fill cbxRefreshWorkbookOnOpen on", "fill cbxAllowDragAndDrop off", "press btnOk")
        Assert.True(pAt.Workbook.Properties.RefreshWBOnOpen)
        Assert.False(pAt.Workbook.Properties.AllowDragAndDrop)
    End Sub

    <Fact>
    Public Sub Theme_NewFromTheWorkbookStyles_IsSavedToTheBackend()
        pAt.Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Themes", "press btnThemeNew", "press OK")
        ' The new theme is taken as the last name in the theme list.
        Dim lName As String = dramevel.bi.et.common.BExThemes.Themes.Last
        pAt.Perform("press btnThemeApply", "press OK", "press btnThemeSave", "press OK", "press btnOk")
        ' Reloading from the backend makes the check read what was saved, not the theme held in
        ' memory.
        dramevel.bi.et.common.BExThemes.LoadFromBackend()
        Dim lStyle As dramevel.bi.et.common.BExSemanticStyle = dramevel.bi.et.common.BExThemes.Theme(lName).Styles(dramevel.bi.et.common.BExTheme.BExStyle.SAPBEXstdData)
        ' The saved theme's standard-data style carries the same font as the workbook's
        ' SAPBEXstdData style.
        Assert.Equal(CStr(CType(pAt.Excel.ActiveWorkbook.Styles("SAPBEXstdData"), Excel.Style).Font.Name), lStyle.Font.FontName)
    End Sub

    <Fact>
    Public Sub Macros_AddedThenRemoved_FromTheWorkbooksMacroProject()
        ' The macro project is taken once and inspected between the dialog steps.
        Dim lProject As Excel.VBProject = pAt.Excel.ActiveWorkbook.VBProject
        pAt.Perform("button BEx Design Toolbox Workbook Settings", "press btnRemoveMacros", "press OK")
        ' After the first press and OK, the project holds the interface module calling GetBEx and
        ' one reference.
        Assert.Contains("Application.Run(""BExAnalyzer.xla!GetBEx"",thisworkbook)", lProject.VBComponents.Item("BExInterfaceModule").CodeModule.Lines(1, 3))
        Assert.Equal(1, lProject.References.Count)
        ' A second press of the same button asks first, and after OK the module and the reference
        ' are gone.
        Assert.Contains("dialog 'Business Explorer' waits", pAt.Perform("press btnRemoveMacros"))
        pAt.Perform("press OK", "press btnOk")
        ' Item on an absent component throws IndexOutOfRangeException here.
        Assert.Throws(Of IndexOutOfRangeException)(Function() lProject.VBComponents.Item("BExInterfaceModule"))
        Assert.Equal(0, lProject.References.Count)
    End Sub

    <Fact>
    Public Sub CommandWizard_WorkbookCommand_BecomesTheButtonsCommand()
        ' Before OK, the wizard's result shows in the static parameters as name CMD, index 1,
        ' value TOGGLE_DRAGDROP.
        Assert.Contains("DataGrid pNamedValueGrid 'Static Parameters' [CMD: 1: TOGGLE_DRAGDROP]",
                        pAt.Perform("select B8", "button BEx Design Toolbox Insert Button", "press btnNext", "fill rbToggleDragDrop on", "press btnFinish", "form"))
        pAt.Perform("press OK")
        Dim lCommand As BExParameter = BExExcelItem.CopyTo(pAt.Workbook.Items("BUTTON_1").Serialize)
        ' The command is stored as indexed parameters, each read at index 1.
        Assert.Equal({"CMD", "1", "TOGGLE_DRAGDROP"}, {lCommand.Item("COMMAND_NAME", 1), lCommand.Item("COMMAND_INDEX", 1), lCommand.Item("COMMAND_VALUE", 1)})
    End Sub

    <Fact>
    Public Sub ButtonClickMacro_IsGenerated_AndTheClickReachesTheAddIn()
        InsertToggleButton("B8")
        pAt.Perform("button BEx Design Toolbox Exit Design Mode")
        ' The generated click macro lives in the code module of the sheet, found by the sheet's
        ' code name.
        Dim lCode As Excel.CodeModule = pAt.Excel.ActiveWorkbook.VBProject.VBComponents.Item(pAt.Sheet.CodeName).CodeModule
        Assert.Contains("Public Sub BUTTON_1_Click()", lCode.Lines(1, lCode.CountOfLines))
        Assert.Contains("Call BEx1.RaiseButtonClick(Parent.Name, ""BUTTON_1"")", lCode.Lines(1, lCode.CountOfLines))
        Dim lDragAndDrop As Boolean = pAt.Workbook.Properties.AllowDragAndDrop
        Assert.Contains("clicked BUTTON_1 (Sheet1.BUTTON_1_Click)", pAt.Perform("click BUTTON_1"))
        ' Whatever drag and drop was before, the click toggles it, so only a change is asserted.
        Assert.NotEqual(lDragAndDrop, pAt.Workbook.Properties.AllowDragAndDrop)
    End Sub

    <Fact>
    Public Sub CopySheet_CopiesTheItemsWithNewDataProviders()
        InsertGrid("B2", "ZSALES_Q01")
        ' Copy Sheet runs in analysis mode and activates the copy, named "Sheet1 (2)", which shows
        ' the same totals.
        pAt.Perform("button BEx Design Toolbox Exit Design Mode", "menu BEx Analyzer/Tools/Copy Sheet")
        Assert.Equal("Sheet1 (2)", pAt.Sheet.Name)
        Assert.Contains("6: Overall Result |  | 6830 | 171", pAt.Perform("print"))
        ' The copied grid gets its own data provider on the same query, so the workbook now has
        ' two.
        Assert.Equal(2, pAt.Workbook.DataProviders.Count)
        Dim lCopy As BExExcelItem = pAt.Workbook.Items.Cast(Of BExExcelItem)().Single(Function(x) x.WorksheetName = "Sheet1 (2)")
        Assert.Equal("Copy of DP_1_(1)", lCopy.DataProvider.Name)
        Assert.Equal("ZSALES_Q01", lCopy.DataProvider.Query)
    End Sub

End Class
