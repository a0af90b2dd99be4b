Imports System.Threading.Tasks
Imports dramevel.bi.et.Communication

''' <summary>
''' Building workbooks in design mode (jobs G1-G4, G7-G11, G13, G14): Excel (the stand-in)
''' starts with the macro workbook, the user logs on, inserts items from the Design Toolbox and
''' answers their dialogs as the stand-in's action lines do; the sheet, the add-in's workbook
''' and the backend store are checked.
''' </summary>
Public Class DesignTests
    Implements IDisposable

    Private ReadOnly pExcel As Excel.Application

    Public Sub New()
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        pExcel = Excel.Program.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BExAnalyzer.xla.dll"))
        Perform("menu BEx Analyzer/Connect", "press OK", "fill txtUser DEMO", "fill txtPassword welcome", "press butOk")
    End Sub

    ''' <summary>Closes what dialog still waits (No to saving), until Excel has quit; the add-in's critical error box stays (its OK ends the process).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 1 To 10
            Dim lAnswer As String = Perform("form")
            If lAnswer.Contains("no dialog is open") Then lAnswer = Perform("quit")
            If Not lAnswer.Contains(" waits") OrElse lAnswer.Contains("critical program error") Then Exit For
            Perform(If(lAnswer.Contains("'No'"), "press No", If(lAnswer.Contains("'Cancel'"), "press Cancel", "press OK")))
        Next
    End Sub

    ''' <summary>Performs the user's actions; a step that gets no answer within a minute fails the test.</summary>
    Private Shared Function Perform(ParamArray iActions() As String) As String
        Dim lRun As Task(Of String) = Task.Run(Function() String.Concat(iActions.Select(Function(a) Excel.Program.Perform(a))))
        Assert.True(lRun.Wait(60000), "no answer within a minute to: " & String.Join(" / ", iActions))
        Return lRun.Result
    End Function

    ''' <summary>The add-in's application of the active workbook.</summary>
    Private ReadOnly Property Workbook As BExExcelApplication
        Get
            Return BExExcelApplication.BExApplication(pExcel.ActiveWorkbook.Name, False)
        End Get
    End Property

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(pExcel.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ''' <summary>Inserts an analysis grid at the cell with a new data provider on the query (its open dialog by technical name).</summary>
    Private Shared Function InsertGrid(ByVal iCell As String, ByVal iQuery As String) As String
        Return Perform("select " & iCell, "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate", "press btnAssignQuery",
                       "fill txtTechName " & iQuery, "press btnOk", "press btnOkay", "press btnOkay")
    End Function

    ''' <summary>Inserts a button whose command the wizard makes: a workbook command (Toggle Drag and Drop).</summary>
    Private Shared Function InsertToggleButton(ByVal iCell As String) As String
        Return Perform("select " & iCell, "button BEx Design Toolbox Insert Button", "press btnNext", "fill rbToggleDragDrop on", "press btnFinish",
                       "fill tbxButtonText Toggle", "press OK")
    End Function

    <Fact>
    Public Sub DesignMode_ShowsDesignShapes_AnalysisModeDrawsTheGrid()
        InsertGrid("B2", "ZSALES_Q01")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Design, Workbook.Properties.ApplicationMode)
        Assert.DoesNotContain("Overall Result", Perform("print"))
        Perform("button BEx Design Toolbox Exit Design Mode")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Analysis, Workbook.Properties.ApplicationMode)
        Assert.Contains("6: Overall Result |  | 6830 | 171", Perform("print"))
        Perform("button BEx Design Toolbox Design Mode")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Design, Workbook.Properties.ApplicationMode)
    End Sub

    <Fact>
    Public Sub InsertItems_AllElevenTypes_StandOnTheirCells()
        Dim lTypes() As String = {"Analysis Grid", "Navigation Pane", "List of Filters", "Dropdown Box", "Checkbox Group", "Radio Button Group",
                                  "List of Conditions", "List of Exceptions", "Text", "Messages"}
        For i As Integer = 0 To lTypes.Length - 1
            Assert.Contains("dialog 'Prop", Perform("select A" & (3 * i + 1), "button BEx Design Toolbox Insert " & lTypes(i)))
            Perform("press OK")
        Next
        Perform("select H1", "button BEx Design Toolbox Insert Button", "press btnCancel", "press OK")
        Dim lItems = Workbook.Items.Cast(Of BExExcelItem)().ToList()
        Assert.Equal({"BExItemGrid", "BExItemNavBlock", "BExItemFilter", "BExItemDropDownBox", "BExItemCheckbox", "BExItemRadio", "BExItemConditionList",
                      "BExItemExceptionList", "BExItemTextElement", "BExItemMessageList", "BExItemButton"}, lItems.Select(Function(x) x.GetType.Name))
        Assert.Equal("$A$28", BExExcelItem.CopyTo(lItems(9).Serialize).Item("RANGE"))
        Assert.Equal(11, Sheet.Shapes.Count)
    End Sub

    <Fact>
    Public Sub InsertItem_OnAnOccupiedCell_IsRefused()
        Perform("select B2", "button BEx Design Toolbox Insert Text", "press OK")
        Assert.Contains("dialog 'Business Explorer' waits", Perform("select B2", "button BEx Design Toolbox Insert Messages"))
        Perform("press OK")
        Assert.Equal(1, Workbook.Items.Count)
    End Sub

    <Fact>
    Public Sub Properties_FromTheDesignShape_ShowAndKeepTheGridsSettings()
        InsertGrid("B2", "ZSALES_Q01")
        Dim lGrid As BExExcelItem = CType(Workbook.Items("GRID_1"), BExExcelItem)
        Assert.Equal("X", BExExcelItem.CopyTo(lGrid.Serialize).Item("NAVIGATION"))
        Dim lShape As String = CStr(Sheet.Shapes(1).Name)
        Assert.Contains("dialog 'Properties of Analysis Grid' waits", Perform("click " & lShape))
        Assert.Contains("CheckBox cbxNavigation 'Allow Navigation' [on]", Perform("form"))
        Perform("fill cbxNavigation off", "fill tbxRange $D$5", "press btnOkay")
        Assert.Equal("", BExExcelItem.CopyTo(lGrid.Serialize).Item("NAVIGATION"))
        Assert.Equal("$D$5", BExExcelItem.CopyTo(lGrid.Serialize).Item("RANGE"))
        Assert.Contains("CheckBox cbxNavigation 'Allow Navigation' [off]", Perform("click " & lShape, "form"))
        Perform("press btnCancel")
    End Sub

    <Fact>
    Public Sub Delete_FromTheDesignContextMenu_RemovesTheItemAndItsShape()
        Perform("select B2", "button BEx Design Toolbox Insert Text", "press OK")
        Perform("choose Delete Design Item", "rightclick B2")
        Assert.Equal(0, Workbook.Items.Count)
        Assert.Equal(0, Sheet.Shapes.Count)
    End Sub

    <Fact>
    Public Sub DataProvider_CreatedChangedAndDeleted_InTheWorkbookSettings()
        Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Data Providers", "press btnDataProviderCreate", "press btnAssignQuery",
                "fill txtTechName ZSALES_Q01", "press btnOk", "press btnOkay")
        Assert.Equal("ZSALES_Q01", Workbook.DataProviders("DP_1").Query)
        Assert.Contains("dialog 'Change Data Provider' waits", Perform("press btnDataProviderProperties"))
        Perform("press btnAssignQuery", "fill txtTechName ZSALES_Q02", "press btnOk", "press btnOkay")
        Assert.Equal("ZSALES_Q02", Workbook.DataProviders("DP_1").Query)
        Perform("press btnDataProviderDelete", "press btnOk")
        Assert.Equal(0, Workbook.DataProviders.Count)
    End Sub

    <Fact>
    Public Sub WorkbookSettings_OK_AppliesTheGeneralSettings()
        Perform("button BEx Design Toolbox Workbook Settings", "fill cbxRefreshWorkbookOnOpen on", "fill cbxAllowDragAndDrop off", "press btnOk")
        Assert.True(Workbook.Properties.RefreshWBOnOpen)
        Assert.False(Workbook.Properties.AllowDragAndDrop)
    End Sub

    <Fact>
    Public Sub Theme_NewFromTheWorkbookStyles_IsSavedToTheBackend()
        Perform("button BEx Design Toolbox Workbook Settings", "fill tabCtrlProperties Themes", "press btnThemeNew", "press OK")
        Dim lName As String = dramevel.bi.et.common.BExThemes.Themes.Last
        Perform("press btnThemeApply", "press OK", "press btnThemeSave", "press OK", "press btnOk")
        dramevel.bi.et.common.BExThemes.LoadFromBackend()
        Dim lStyle As dramevel.bi.et.common.BExSemanticStyle = dramevel.bi.et.common.BExThemes.Theme(lName).Styles(dramevel.bi.et.common.BExTheme.BExStyle.SAPBEXstdData)
        Assert.Equal(CStr(CType(pExcel.ActiveWorkbook.Styles("SAPBEXstdData"), Excel.Style).Font.Name), lStyle.Font.FontName)
    End Sub

    <Fact>
    Public Sub Macros_AddedThenRemoved_FromTheWorkbooksMacroProject()
        Dim lProject As Excel.VBProject = pExcel.ActiveWorkbook.VBProject
        Perform("button BEx Design Toolbox Workbook Settings", "press btnRemoveMacros", "press OK")
        Assert.Contains("Application.Run(""BExAnalyzer.xla!GetBEx"",thisworkbook)", lProject.VBComponents.Item("BExInterfaceModule").CodeModule.Lines(1, 3))
        Assert.Equal(1, lProject.References.Count)
        Assert.Contains("dialog 'Business Explorer' waits", Perform("press btnRemoveMacros"))
        Perform("press OK", "press btnOk")
        Assert.Throws(Of IndexOutOfRangeException)(Function() lProject.VBComponents.Item("BExInterfaceModule"))
        Assert.Equal(0, lProject.References.Count)
    End Sub

    <Fact>
    Public Sub CommandWizard_WorkbookCommand_BecomesTheButtonsCommand()
        Assert.Contains("DataGrid pNamedValueGrid 'Static Parameters' [CMD: 1: TOGGLE_DRAGDROP]",
                        Perform("select B8", "button BEx Design Toolbox Insert Button", "press btnNext", "fill rbToggleDragDrop on", "press btnFinish", "form"))
        Perform("press OK")
        Dim lCommand As BExParameter = BExExcelItem.CopyTo(Workbook.Items("BUTTON_1").Serialize)
        Assert.Equal({"CMD", "1", "TOGGLE_DRAGDROP"}, {lCommand.Item("COMMAND_NAME", 1), lCommand.Item("COMMAND_INDEX", 1), lCommand.Item("COMMAND_VALUE", 1)})
    End Sub

    <Fact>
    Public Sub ButtonClickMacro_IsGenerated_AndTheClickReachesTheAddIn()
        InsertToggleButton("B8")
        Perform("button BEx Design Toolbox Exit Design Mode")
        Dim lCode As Excel.CodeModule = pExcel.ActiveWorkbook.VBProject.VBComponents.Item(Sheet.CodeName).CodeModule
        Assert.Contains("Public Sub BUTTON_1_Click()", lCode.Lines(1, lCode.CountOfLines))
        Assert.Contains("Call BEx1.RaiseButtonClick(Parent.Name, ""BUTTON_1"")", lCode.Lines(1, lCode.CountOfLines))
        Dim lDragAndDrop As Boolean = Workbook.Properties.AllowDragAndDrop
        Assert.Contains("clicked BUTTON_1 (Sheet1.BUTTON_1_Click)", Perform("click BUTTON_1"))
        Assert.NotEqual(lDragAndDrop, Workbook.Properties.AllowDragAndDrop)
    End Sub

    <Fact>
    Public Sub CopySheet_CopiesTheItemsWithNewDataProviders()
        Diagnostics.Trace.Listeners.Add(New Diagnostics.TextWriterTraceListener("/tmp/g/s/trace.txt")) : Diagnostics.Trace.AutoFlush = True
        InsertGrid("B2", "ZSALES_Q01")
        Perform("button BEx Design Toolbox Exit Design Mode", "menu BEx Analyzer/Tools/Copy Sheet")
        Assert.Equal("Sheet1 (2)", Sheet.Name)
        Assert.Contains("6: Overall Result |  | 6830 | 171", Perform("print"))
        Assert.Equal(2, Workbook.DataProviders.Count)
        Dim lCopy As BExExcelItem = Workbook.Items.Cast(Of BExExcelItem)().Single(Function(x) x.WorksheetName = "Sheet1 (2)")
        Assert.Equal("Copy of DP_1_(1)", lCopy.DataProvider.Name)
        Assert.Equal("ZSALES_Q01", lCopy.DataProvider.Query)
    End Sub

End Class
