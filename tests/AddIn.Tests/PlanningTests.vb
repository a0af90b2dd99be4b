Imports dramevel.bi.et.Communication

''' <summary>
''' Planning on the input-ready query ZSALES_PLAN: Excel (the stand-in) starts with the
''' macro workbook, the user logs on, opens the query into a new workbook and types, transfers, saves
''' and resets plan values, adds new lines and defines planning buttons as the stand-in's action lines
''' do; the sheet, the data provider and the backend's plan store are checked. Revenue 2024 in the
''' data folder: CA P100 550, P200 275, P300 70 (895), all countries 6830.
''' </summary>
Public Class PlanningTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own Excel
    ''' session here, and Dispose ends it.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    ''' <summary>
    ''' Each test starts logged on, with ZSALES_PLAN freshly drawn in a new workbook and nothing
    ''' typed, transferred or saved yet.
    ''' </summary>
    Public Sub New()
        pAt.Connect()
        pAt.OpenQuery("ZSALES_PLAN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the raw cell value. Callers convert it with CDbl, and an empty cell comes back as
    ''' Nothing (see the new-line test).
    ''' </summary>
    Private Function Cell(ByVal iAddress As String) As Object
        Return pAt.Sheet.Range(iAddress).Value
    End Function

    Private ReadOnly Property DataProvider As BExDataProvider
        Get
            ' DP_1 is the data provider of the grid that OpenQuery draws. A second grid gets its
            ' own name, such as DP_2 in the unsaved-values test.
            Return pAt.Workbook.DataProviders("DP_1")
        End Get
    End Property

    ''' <summary>The plan rows the backend keeps for ZSALES (tab-separated, header first).</summary>
    Private Function PlanStore() As String()
        ' The file holds a header line, then one line per row: year, country, product, currency,
        ' revenue, cost, quantity.
        Dim lFile As String = IO.Path.Combine(pAt.Store, "plan", "ZSALES.txt")
        ' Skip(1) drops the header. A missing file gives an empty array, so a test that saved
        ' nothing sees Assert.Empty.
        Return If(IO.File.Exists(lFile), IO.File.ReadAllLines(lFile).Skip(1).ToArray, New String() {})
    End Function

    ''' <summary>Inserts a button at E2 whose command the wizard makes (planning command, then iSteps), and leaves design mode.</summary>
    Private Function InsertPlanningButton(ParamArray iSteps() As String) As String
        ' After btnNext the wizard shows the page for the command; iSteps fills it before
        ' btnFinish closes the wizard.
        pAt.Perform("select E2", "button BEx Design Toolbox Insert Button", "fill rbPlanning on", "press btnNext")
        pAt.Perform(iSteps)
        pAt.Perform("press btnFinish", "press btnOkay", "button BEx Design Toolbox Exit Design Mode")
        ' Reads the button's shape name from the printout. If no "(Button)" line is printed, the
        ' result is an empty string.
        Return Text.RegularExpressions.Regex.Match(pAt.Perform("print"), "shape (\S+) \(Button\)").Groups(1).Value
    End Function

    <Fact>
    Public Sub EnterValue_InAnInputReadyCell_IsKept_AWrongValueIsUndone()
        ' C2 is CA/P100 (550) and C3 is CA/P200 (275). "abc" is not a number, so C3 goes back to
        ' 275, while 5000 in C2 stays as a pending change.
        pAt.Perform("type C2 5000", "type C3 abc")
        Assert.Equal(5000.0, CDbl(Cell("C2")))
        Assert.Equal(275.0, CDbl(Cell("C3")))
        Assert.True(DataProvider.ChangeLog.PendingChange)
    End Sub

    <Fact>
    Public Sub TransferValues_MakeTheTypedValuePlanData_AndTheResultsFollow()
        ' After the transfer, the CA result in C5 is 5000 + 275 + 70 = 5345, and the overall
        ' result in C22 is 6830 − 550 + 5000 = 11280.
        pAt.Perform("type C2 5000", "choose Transfer Values", "rightclick C2")
        Assert.Equal(5345.0, CDbl(Cell("C5")))
        Assert.Equal(11280.0, CDbl(Cell("C22")))
        ' The edit has left the change log for the buffer, but nothing is saved yet, so the plan
        ' store stays empty.
        Assert.False(DataProvider.ChangeLog.PendingChange)
        Assert.True(DataProvider.Application.BufferContainsData)
        Assert.Empty(PlanStore)
    End Sub

    <Fact>
    Public Sub SaveValues_WriteThePlanDataToTheBackend_WhichHandsItBack()
        pAt.Perform("type C2 5000", "choose Save Values", "rightclick C2")
        ' The backend stores the difference 5000 − 550 = 4450 as revenue, with cost and quantity
        ' 0. Saving empties the buffer.
        Assert.Equal({"2024" & vbTab & "CA" & vbTab & "P100" & vbTab & "EUR" & vbTab & "4450" & vbTab & "0" & vbTab & "0"}, PlanStore)
        Assert.False(DataProvider.Application.BufferContainsData)
        ' Opening the query again reads the saved delta back: C2 shows 550 + 4450 = 5000, and the
        ' overall result is 11280.
        pAt.OpenQuery("ZSALES_PLAN")
        Assert.Equal(5000.0, CDbl(Cell("C2")))
        Assert.Equal(11280.0, CDbl(Cell("C22")))
    End Sub

    <Fact>
    Public Sub ResetValues_DropTheExcelEdits_AndTheTransferredValues()
        ' Reset Excel Values drops only the untransferred edit in C3, so it shows 275 again.
        pAt.Perform("type C3 300", "choose Reset Excel Values", "rightclick C3")
        Assert.Equal(275.0, CDbl(Cell("C3")))
        Assert.False(DataProvider.ChangeLog.PendingChange)
        pAt.Perform("type C3 400", "choose Transfer Values", "rightclick C3")
        ' Transferred 400 gives a CA result of 550 + 400 + 70 = 1020. Reset Values then drops the
        ' buffer and returns to 275 and 895.
        Assert.Equal(1020.0, CDbl(Cell("C5")))
        pAt.Perform("choose Reset Values", "rightclick C3")
        Assert.Equal(275.0, CDbl(Cell("C3")))
        Assert.Equal(895.0, CDbl(Cell("C5")))
        Assert.False(DataProvider.Application.BufferContainsData)
    End Sub

    <Fact>
    Public Sub NewLine_FromTheValueHelp_IsPlannedAndSaved()
        ' The grid is clipped to A1:C30 with vertical scrolling. This leaves free rows below the
        ' data, and row 23 serves as a new line.
        pAt.Perform("button BEx Design Toolbox Design Mode", "choose Properties...", "rightclick A2", "fill tabCtrlProperties Clipping", "fill rbScrollY on",
                "fill tabCtrlProperties General", "fill tbxRange $A$1:$C$30", "press btnOkay", "button BEx Design Toolbox Exit Design Mode")
        ' Changing the grid's properties in design mode creates no plan change.
        Assert.False(DataProvider.ChangeLog.PendingChange)
        Assert.Contains("dialog 'Select Values: Country' waits", pAt.Perform("doubleclick A23"))
        pAt.Perform("fill lstValues DE Germany", "press btnAdd", "press btnOk")
        pAt.Perform("doubleclick B23", "fill lstValues P200 Monitor 27", "press btnAdd", "press btnOk")
        Assert.Equal("DE P200", Cell("A23") & " " & Cell("B23"))
        ' C2 goes from 550 to 600, a delta of 50. The new line DE/P200 gets 100. Both are saved in
        ' one step.
        pAt.Perform("type C23 100", "type C2 600", "choose Save Values", "rightclick C2")
        Assert.Equal({"2024" & vbTab & "CA" & vbTab & "P100" & vbTab & "EUR" & vbTab & "50" & vbTab & "0" & vbTab & "0",
                      "2024" & vbTab & "DE" & vbTab & "P200" & vbTab & "EUR" & vbTab & "100" & vbTab & "0" & vbTab & "0"}, PlanStore)
        Assert.Equal(550.0, CDbl(Cell("C7")))
        ' After the save the grid is drawn again from the backend, and row 23 is empty once more.
        Assert.Null(Cell("A23"))
    End Sub

    <Fact>
    Public Sub UnsavedPlanValues_AreAskedFor_BeforeTheWorkbookClosesOrTheQueryDesignerStarts()
        pAt.Perform("type C2 5000")
        ' With 5000 still pending, closing the workbook raises the warning. Cancel keeps the
        ' workbook and the typed value.
        Assert.Contains("Unsaved Plan Values Will Get Lost", pAt.Perform("close", "form"))
        pAt.Perform("press btnCancel")
        Assert.Equal("ZSALES_PLAN.xlsm", pAt.Excel.ActiveWorkbook.Name)
        Assert.Equal(5000.0, CDbl(Cell("C2")))
        Assert.Contains("Start of Query Designer Not Possible", pAt.Perform("menu BEx Analyzer/Tools/Create New Query...", "form"))
        ' After saving, a second grid DP_2 on the same query is added and J31 is typed. The
        ' designer is still refused, so a pending change in any data provider blocks it.
        pAt.Perform("press OK", "choose Save Values", "rightclick C2", "select H30", "button BEx Design Toolbox Insert Analysis Grid", "press btnDataProviderCreate",
                    "press btnAssignQuery", "fill txtTechName ZSALES_PLAN", "press btnOk", "press btnOkay", "fill drdnDataProviderName DP_2", "press btnOkay",
                    "button BEx Design Toolbox Exit Design Mode", "type J31 300")
        Assert.Contains("Start of Query Designer Not Possible", pAt.Perform("menu BEx Analyzer/Tools/Create New Query...", "form"))
        pAt.Perform("press OK")
    End Sub

    <Fact>
    Public Sub PlanningFunctionButton_FromTheWizard_RevaluesThePlanByItsVariable()
        ' Variable 20 on ZPF_REVALUE raises every value by 20%: C2 550 × 1.2 = 660, and the
        ' overall result 6830 × 1.2 = 8196.
        Dim lButton As String = InsertPlanningButton("fill rbFunction on", "press btnNext", "press btnAssignPlanningFunction", "fill txtTechName ZPF_REVALUE",
                                                     "press btnOk", "fill dgrVariables 0 2 20")
        pAt.Perform("click " & lButton)
        Assert.Equal(8196.0, CDbl(Cell("C22")))
        Assert.Equal(660.0, CDbl(Cell("C2")))
    End Sub

    <Fact>
    Public Sub PlanningSequenceButton_FromTheWizard_RunsItsFunctions()
        ' With variable 50 the sequence gives 6830 × 1.5 = 10245. The wizard labels the button
        ' with the sequence's text, "Plan revenue".
        Dim lButton As String = InsertPlanningButton("fill rbSequence on", "press btnNext", "press btnAssignPlanningSequence", "fill txtTechName ZPS_PLAN",
                                                     "press btnOk", "fill dgrVariables 0 2 50")
        Assert.Contains("(Button) at E2: Plan revenue", pAt.Perform("print"))
        pAt.Perform("click " & lButton)
        Assert.Equal(10245.0, CDbl(Cell("C22")))
    End Sub

    <Fact>
    Public Sub SaveButton_FromTheWizard_SavesTheTypedValues()
        ' No steps follow the save option. The button saves the typed 5000 as one row, and the
        ' total becomes 11280 as in the save test.
        Dim lButton As String = InsertPlanningButton("fill rbSave on")
        pAt.Perform("type C2 5000", "click " & lButton)
        Assert.Single(PlanStore)
        Assert.Equal(11280.0, CDbl(Cell("C22")))
    End Sub

    <Fact>
    Public Sub PlanningModeler_FromTheToolsMenu_OpensNoDialog()
        ' The menu item is clicked, but no dialog opens and the logon stays in place.
        Assert.Contains("clicked 'Planning Modeler...'", pAt.Perform("menu BEx Analyzer/Tools/Planning Modeler..."))
        Assert.Contains("no dialog is open", pAt.Perform("form"))
        Assert.True(CommunicationFactory.Connected)
    End Sub

End Class
