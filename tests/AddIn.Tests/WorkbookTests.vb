Imports Microsoft.Win32

''' <summary>
''' Opening, saving and closing workbooks and the analysis grid: Excel
''' (the stand-in) starts with the macro workbook, the user logs on and works the menu, the toolbar
''' and the dialogs as the stand-in's action lines do; the sheet, the add-in's workbook and the
''' backend store are checked. The query ZSALES_Q01 (Sales by Product) shows Product | | Revenue |
''' Quantity with P100, P200, P300 and the overall result 6830 | 171.
''' </summary>
Public Class WorkbookTests
    Implements IDisposable

    ''' <summary>
    ''' The last row of the Q01 grid as Print renders it: the row number, then the cells joined by "
    ''' | ", with the text column of the total row empty. Tests that reopen, refresh or reuse the
    ''' workbook compare against it.
    ''' </summary>
    Private Const cOverallResult As String = "5: Overall Result |  | 6830 | 171"
    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test gets its own session: the
    ''' constructor logs it on and Dispose releases it.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    Public Sub New()
        pAt.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the text that the actions report; tests search it for printed rows or for notes
    ''' about a waiting dialog.
    ''' </summary>
    Private Shared Function Perform(ByVal ParamArray iActions() As String) As String
        Return AtExcel.Perform(iActions)
    End Function

    ''' <summary>Opens the query (by technical name in the Open Query dialog) and prints the sheet.</summary>
    Private Function OpenQuery(ByVal iQuery As String) As String
        pAt.OpenQuery(iQuery)
        Return pAt.Print()
    End Function

    ''' <summary>Saves the active workbook as a new server workbook "My sales" and returns its id.</summary>
    Private Function SaveAs() As String
        ' The id is read back from the workbook properties that Save As fills; other tests use it
        ' to reopen the workbook or to find it in the store files.
        Perform("menu BEx Analyzer/Save Workbook As...", "fill txtDescription My sales", "press btnOk")
        Return pAt.Workbook.Properties.WorkbookId
    End Function

    ''' <summary>Opens the server workbook from the favourites of the Open Workbook dialog.</summary>
    Private Function OpenWorkbook(ByVal iId As String) As String
        ' The list entry is matched by its description plus the id in brackets, so the id returned
        ' by SaveAs picks exactly that workbook.
        Perform("menu BEx Analyzer/Open Workbook...", "fill cmbView Favorites", "fill lstObjects My sales [" & iId & "]", "press Open")
        Return pAt.Print()
    End Function

    Private Function Store(ByVal iFile As String) As String
        ' A missing store file yields an empty string, so a Contains check fails with an assertion
        ' message instead of an IO exception.
        Dim lPath As String = IO.Path.Combine(pAt.Store, iFile)
        Return If(IO.File.Exists(lPath), IO.File.ReadAllText(lPath), "")
    End Function

    ''' <summary>Answers Excel's Save As dialog (its file name box proposes iProposed) with the file iFile.</summary>
    Private Shared Function SaveAsDialog(ByVal iProposed As String, ByVal iFile As String) As String
        ' The first action addresses the dialog's file name box by the name it proposes, which is
        ' the workbook's current name.
        Return Perform("fill " & iProposed & " " & iFile, "press Save")
    End Function

    ''' <summary>Runs the action with a value of the add-in's registry key set, as the user's machine has it.</summary>
    Private Shared Sub WithRegistry(ByVal iName As String, ByVal iValue As Object, ByVal iAction As Action)
        ' CreateSubKey opens the key or creates it when absent, so the value can be set even where
        ' the add-in never wrote one.
        Dim lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\SAP\BEx\Analyzer")
        ' GetValue gives Nothing when the value does not exist; that result later decides between
        ' deleting the value and restoring it.
        Dim lOld As Object = lKey.GetValue(iName)
        lKey.SetValue(iName, iValue)
        Try
            iAction()
        Finally
            ' Runs even when an assertion inside the action throws: a value that did not exist
            ' before is deleted, otherwise the old value is written back.
            If lOld Is Nothing Then lKey.DeleteValue(iName) Else lKey.SetValue(iName, lOld)
        End Try
    End Sub

    ''' <summary>The shape of the add-in's icon with that command on the active sheet.</summary>
    Private Function Icon(ByVal iCommand As String) As Object
        ' Icons are matched by the command of their add-in shape, not by shape name; First throws
        ' when no icon on the sheet has that command.
        Return pAt.Sheet.Shapes.Cast(Of Object).First(Function(s) BExShape.Item(CStr(s.Name), pAt.Workbook)?.Command = iCommand)
    End Function

    <Fact>
    Public Sub OpenQuery_OpensTheDefaultWorkbook_WithTheQuerysGrid()
        ' Opening a query with no saved workbook gives a workbook named after the query, with a
        ' window caption taken from the query's description and one grid item on DP_1.
        Assert.Contains(cOverallResult, OpenQuery("ZSALES_Q01"))
        Assert.Equal("ZSALES_Q01.xlsm", pAt.Excel.ActiveWorkbook.Name)
        Assert.Equal("Sales by Product", pAt.Excel.ActiveWorkbook.Windows(1).Caption)
        Assert.IsType(Of BExItemGrid)(pAt.Workbook.Items("GRID_1"))
        Assert.Equal("ZSALES_Q01", pAt.Workbook.DataProviders("DP_1").Query)
    End Sub

    <Fact>
    Public Sub OpenQuery_AnInfoProviderOfTheInfoAreas_ShowsItsKeyFigures()
        ' The InfoArea node must be expanded before its InfoProvider can be selected in the list;
        ' the dialog stays open until Open is pressed below.
        Perform("menu BEx Analyzer/Open Query...", "fill cmbView InfoAreas", "fill lstObjects Sales and Distribution [ZSD]", "press btnExpand", "fill lstObjects Sales [ZSALES]")
        ' With no drilldown, an InfoProvider shows only its key figures: one header row and one
        ' row of totals.
        Dim lSheet As String = Perform("press Open", "print")
        Assert.Contains("1: Revenue | Cost | Quantity", lSheet)
        Assert.Contains("2: 12980 | 7788 | 325", lSheet)
    End Sub

    <Fact>
    Public Sub Grid_DrawsTheResultWithItsStylesAndIcons_ASortIconSorts_ANewResultReplacesTheOld()
        OpenQuery("ZSALES_Q01")
        Assert.Equal("SAPBEXstdItem", pAt.Sheet.Range("A2").Style.Name)
        Assert.Equal("SAPBEXstdData", pAt.Sheet.Range("C2").Style.Name)
        Assert.Equal("SAPBEXresData", pAt.Sheet.Range("C5").Style.Name)
        ' The sort icon sits in the header cell of its key figure; its command names the sort
        ' direction, the key figure and the structure.
        Assert.Equal("$C$1", Icon("SortValueAscending:REVENUE:1STRUC").TopLeftCell.Address)
        ' Sorting ascending by revenue puts P300, with the smallest revenue of 455, first.
        Assert.Contains("2: P300 | Keyboard | 455 | 91", Perform("click " & CStr(Icon("SortValueAscending:REVENUE:1STRUC").Name), "print"))
        ' The filter is set on the request directly, so the sheet is not updated until the next
        ' icon click renders the result.
        pAt.Workbook.DataProviders("DP_1").Request.Dimensions("ZPRODUCT").Filters.SetFilterValues({"P100", "P200"}, False, False)
        Dim lSheet As String = Perform("click " & CStr(Icon("SortValueDescending:REVENUE:1STRUC").Name), "print")
        Assert.Contains("2: P100 | Laptop 14 | 4550 | 45", lSheet)
        ' With P300 filtered out the total becomes 6830 - 455 = 6375 revenue and 171 - 91 = 80
        ' quantity. The grid also shrinks by one row to A1:D4, so the old total row must not
        ' remain below it.
        Assert.Contains("4: Overall Result |  | 6375 | 80", lSheet)
        Assert.DoesNotContain("6830", lSheet)
        Assert.Equal("$A$1:$D$4", CType(pAt.Workbook.Items("GRID_1"), BExItemGrid).Range.Address)
    End Sub

    <Fact>
    Public Sub SaveWorkbookAs_StoresItOnTheServer_InTheFavorites_AndGoesOnInAnalysisMode()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        ' The store's workbook list holds id, description and user, tab separated; the favourites
        ' reference links the same user to that id.
        Assert.StartsWith(lId & vbTab & "My sales" & vbTab & "DEMO", Store("workbooks.txt"))
        Assert.Contains("FAVORITES" & vbTab & "DEMO" & vbTab & "WORKBOOK" & vbTab & lId, Store("refs.txt"))
        ' Afterwards Excel counts the workbook as saved, and navigation still works: swapping
        ' Product with Country through the context menu replaces the drilldown.
        Assert.True(pAt.Excel.ActiveWorkbook.Saved)
        Assert.Contains("1: Country | Revenue | Quantity", Perform("choose Swap Product With/Country", "rightclick B2", "print"))
    End Sub

    <Fact>
    Public Sub OpenWorkbook_FromTheServer_ShowsTheSavedWorkbook_AsTheFrontEndOpensItToo()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        ' The workbook is closed first, so the grid shown next must come from the server rather
        ' than from an open window.
        Perform("close")
        Assert.Contains(cOverallResult, OpenWorkbook(lId))
        Assert.Equal("My sales.xlsm", pAt.Excel.ActiveWorkbook.Name)
        Assert.Equal(lId, pAt.Workbook.Properties.WorkbookId)
        Perform("close")
        ' RunWorkbook is called inside Macro so that it runs on Excel's thread; the lambda returns
        ' Nothing because Macro expects a function.
        pAt.Macro(Function()
                      pAt.BEx().ExcelInterface.RunWorkbook(lId) ' the front-end GUI's jump into a workbook: Excel runs for it from then on
                      Return Nothing
                  End Function)
        ' The same grid and the same id show that both ways of opening load the stored workbook.
        Assert.Contains(cOverallResult, pAt.Print())
        Assert.Equal(lId, pAt.Workbook.Properties.WorkbookId)
    End Sub

    <Fact>
    Public Sub OpenWorkbookDirectInput_OpensTheWorkbookOfTheTypedId()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        Perform("close")
        ' The registry flag is set only while the command is chosen and the dialog opened; the id
        ' is typed after WithRegistry has restored the previous value.
        WithRegistry("ANA_OPEN_WORKBOOK_DIRECT_INPUT", "X",
                     Sub() Assert.Contains("dialog 'Workbook ID Direct Input' waits", Perform("choose Open Workbook Direct Input", "button BEx Analysis Toolbox Open")))
        Assert.Contains(cOverallResult, Perform("fill TextBox " & lId, "press OK", "print"))
        Assert.Equal(lId, pAt.Workbook.Properties.WorkbookId)
    End Sub

    <Fact>
    Public Sub History_ReopensTheQueryAndTheInfoProvider()
        ' The history limit is changed through Global Settings below, so the current value is kept
        ' here and restored in Finally for the tests that follow.
        Dim lOld As Integer = BExUserSettings.MaximumHistoryEntries
        ' A limit of 5 leaves room for all three objects opened below, so each of them can still
        ' be found in the history.
        Perform("menu BEx Analyzer/Global Settings", "fill nudMaxNumberOfObjects 5", "fill cbxDisplaySystemName off", "press btnOkay")
        Try
            OpenQuery("ZSALES_Q01")
            OpenQuery("ZSALES_Q02")
            Perform("menu BEx Analyzer/Open Query...", "fill cmbView InfoAreas", "fill lstObjects Sales and Distribution [ZSD]", "press btnExpand", "fill lstObjects Sales [ZSALES]", "press Open")
            ' A history entry is chosen by the object's description and then opened with the
            ' toolbox Open button.
            Assert.Contains(cOverallResult, Perform("choose Sales by Product", "button BEx Analysis Toolbox Open", "print"))
            Assert.Contains("2: 12980 | 7788 | 325", Perform("choose Sales", "button BEx Analysis Toolbox Open", "print"))
        Finally
            BExUserSettings.MaximumHistoryEntries = lOld
        End Try
    End Sub

    <Fact>
    Public Sub SaveWorkbook_StoresTheChangesAsTheNextRevision()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        Perform("type F1 remark", "menu BEx Analyzer/Save Workbook")
        ' After Save Workbook the list line keeps version 01 in its fourth field, while the sixth
        ' field (index 5 of the split) counts 2 saves.
        Assert.Contains(lId & vbTab & "My sales" & vbTab & "DEMO" & vbTab & "01" & vbTab, Store("workbooks.txt"))
        Assert.Equal("2", Store("workbooks.txt").Split(vbTab(0))(5))
        ' The remark typed into F1 is found in the workbook file workbooks/<id>.wb, so the save
        ' stored the sheet's contents.
        Assert.Contains("remark", Store(IO.Path.Combine("workbooks", lId & ".wb")))
    End Sub

    <Fact>
    Public Sub SaveView_OfAWorkbookNotYetRefreshed_KeepsItsNavigation()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        Perform("close")
        OpenWorkbook(lId)
        ' Save view is run on the reopened workbook before any refresh, with a grid cell selected.
        Perform("select B2", "choose Save view...", "button BEx Analysis Toolbox Save", "fill txtDescription Products", "fill txtTechName ZPRODUCTS", "press btnOk")
        ' The view file records its query, so opening the view by its technical name draws the
        ' same grid, and the data provider reports the view.
        Assert.Contains("QUERY=""ZSALES_Q01""", Store("views/ZPRODUCTS.xml"))
        Assert.Contains(cOverallResult, OpenQuery("ZPRODUCTS"))
        Assert.Equal("ZPRODUCTS", pAt.Workbook.DataProviders("DP_1").View)
    End Sub

    <Fact>
    Public Sub PersonalizeWorkbook_StoresTheUsersOwnCopy_WhichOpensAgain_RemoveDeletesIt()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        Perform("type F1 mine")
        ' Personalizing writes a second file, the id followed by the user, and leaves the shared
        ' .wb without "mine"; reopening by id then shows the personal copy with "mine" in F1.
        WithRegistry("BONUS_FEATURE", "X", Sub()
                                                Perform("choose Personalize Workbook", "button BEx Analysis Toolbox Save", "close")
                                                Assert.Contains("mine", Store(IO.Path.Combine("workbooks", lId & ".DEMO.wb")))
                                                Assert.DoesNotContain("mine", Store(IO.Path.Combine("workbooks", lId & ".wb")))
                                                Assert.Contains("1: Product |  | Revenue | Quantity |  | mine", OpenWorkbook(lId))
                                                ' Removing the personalization deletes only the
                                                ' user's copy; the checks after WithRegistry show
                                                ' that the shared file remains.
                                                Perform("choose Remove Personalized Workbook", "button BEx Analysis Toolbox Save")
                                            End Sub)
        Assert.False(IO.File.Exists(IO.Path.Combine(pAt.Store, "workbooks", lId & ".DEMO.wb")))
        Assert.True(IO.File.Exists(IO.Path.Combine(pAt.Store, "workbooks", lId & ".wb")))
    End Sub

    <Fact>
    Public Sub AssignToRole_PutsTheWorkbookIntoTheRole()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        Perform("choose Assign To Role...", "button BEx Analysis Toolbox Save", "fill lstObjects Sales Analyst [ZSALES_ANALYST]", "press btnOk")
        ' The role reference has the same shape as the favourites reference, with the role in
        ' place of the user.
        Assert.Contains("ROLES" & vbTab & "ZSALES_ANALYST" & vbTab & "WORKBOOK" & vbTab & lId, Store("refs.txt"))
    End Sub

    <Fact>
    Public Sub SaveLocally_AsksForAFileOutsideTheTemporaryFolder_ThenOpenBindsTheWorkbookWithItsDesign()
        ' The target file lies in the test's store folder.
        Dim lFile As String = IO.Path.Combine(pAt.Store, "local.xlsm")
        OpenQuery("ZSALES_Q01")
        ' Saving a query workbook that has no file yet opens Excel's Save As dialog, which
        ' proposes the query's workbook name.
        Assert.Contains("dialog 'Save As' waits", Perform("save"))
        Assert.Contains("saved " & lFile, SaveAsDialog("ZSALES_Q01.xlsm", lFile))
        Assert.Contains("GRID_1", IO.File.ReadAllText(lFile))
        ' After the close no dialog remains, and BExApplication gives Nothing for the file's name,
        ' so reopening it has to rebuild the grid and data provider from the design stored in the
        ' file.
        Assert.Contains("no dialog is open", Perform("close", "form"))
        Assert.Null(BExExcelApplication.BExApplication("local.xlsm", False))
        Assert.Contains(cOverallResult, Perform("open " & lFile, "print"))
        Assert.Equal("ZSALES_Q01", pAt.Workbook.DataProviders("DP_1").Query)
        Assert.IsType(Of BExItemGrid)(pAt.Workbook.Items("GRID_1"))
    End Sub

    <Fact>
    Public Sub Close_AsksAboutPlanValuesAndUnsavedChanges_CancelKeeps_YesSavesAs()
        Dim lFile As String = IO.Path.Combine(pAt.Store, "plan.xlsm")
        OpenQuery("ZSALES_PLAN")
        ' Typing 9999 into C2 of the planning query makes the close ask about unsaved plan values
        ' first.
        Perform("type C2 9999")
        Assert.Contains("Unsaved Plan Values Will Get Lost", Perform("close", "form"))
        ' Cancel aborts the close, so the planning workbook stays active.
        Perform("press btnCancel")
        Assert.Equal("ZSALES_PLAN.xlsm", pAt.Excel.ActiveWorkbook.Name)
        ' On the second close, confirming the plan warning leads to Excel's prompt about unsaved
        ' changes; Yes then opens Save As because the workbook has no file yet.
        Assert.Contains("Do you want to save the changes you made to 'ZSALES_PLAN.xlsm'?", Perform("close", "press btnOkay", "form"))
        Assert.Contains("dialog 'Save As' waits", Perform("press Yes"))
        Assert.Contains("closed plan.xlsm", SaveAsDialog("ZSALES_PLAN.xlsm", lFile))
        Assert.Contains("9999", IO.File.ReadAllText(lFile))
        ' Once the workbook is saved and closed, the add-in holds no application for plan.xlsm.
        Assert.Null(BExExcelApplication.BExApplication("plan.xlsm", False))
    End Sub

    <Fact>
    Public Sub Open3xWorkbook_UpgradesItToAnAnalysisGridOnItsQuery()
        ' A 3.x workbook (Excel stand-in file) in the plainest form the upgrade reads: the query's row 4 in the
        ' hidden sheet SAPBEXqueries (its GENUNIID, InfoProvider, result area SAPBEXq0001 and handle), the
        ' result area a name of that sheet.
        Dim lFile As String = IO.Path.Combine(pAt.Store, "old.xls")
        ' The workbook is written as XML text: the name maps the result area SAPBEXq0001 to
        ' Sheet1!$B$2:$E$6, and the cells of row 4 hold the values the comment above lists, by
        ' column.
        IO.File.WriteAllText(lFile, "<workbook format='56' activeSheet='Sheet1'><name name='SAPBEXqueries!SAPBEXq0001' value='=Sheet1!$B$2:$E$6'/>" &
            "<sheet name='SAPBEXqueries' visible='2'><cell r='4' c='3' value='ZSALES_Q01_0001'/><cell r='4' c='4' value='ZSALES'/>" &
            "<cell r='4' c='6' value='SAPBEXq0001'/><cell r='4' c='16' value='0001'/></sheet><sheet name='SAPBEXfilters' visible='2'/><sheet name='Sheet1'/></workbook>")
        ' Two information dialogs come before the upgrade runs: first the opening notice, then the
        ' one after OK.
        Assert.Contains("Opening 3.x workbook for upgrade", Perform("open " & lFile, "form"))
        Assert.Contains("3.x Workbook: old.xls opened for Upgrade", Perform("press OK", "form"))
        Perform("press cmdOk")
        ' The upgrade keeps Sheet1 and renames the old hidden sheets with the suffix Defunct.
        ' Sheets whose names start with BEx are left out of the check, and the names are sorted so
        ' that sheet order does not matter.
        Assert.Equal({"SAPBEXfiltersDefunct", "SAPBEXqueriesDefunct", "Sheet1"}, pAt.Excel.ActiveWorkbook.Worksheets.Cast(Of Object).Select(Function(x) CStr(x.Name)).Where(Function(n) Not n.StartsWith("BEx")).OrderBy(Function(n) n))
        ' Exactly one grid item results, placed on the old result area rather than at A1.
        Assert.Equal("$B$2:$E$6", pAt.Workbook.Items.OfType(Of BExItemGrid).Single().Range.Address)
        ' Drawn into B2:E6, the total lands in row 6, one row lower than with a grid at A1.
        Assert.Contains("6: Overall Result |  | 6830 | 171", Perform("button BEx Analysis Toolbox Refresh", "print"))
    End Sub

    <Fact>
    Public Sub Password_ProtectedWorkbook_AsksForItBeforeDesignMode()
        Dim lFile As String = IO.Path.Combine(pAt.Store, "protected.xlsm")
        OpenQuery("ZSALES_Q01")
        ' The password is set in design mode, which is left before the workbook is saved to a
        ' file, closed and opened again, so the protection has to come from the file.
        Perform("menu BEx Analyzer/Design Toolbar/Workbook Settings", "fill cbxProtectWorkbook on", "fill tbxPassword secret", "fill tbxConfirmPassword secret", "press btnOk",
                "menu BEx Analyzer/Design Toolbar/Exit Design Mode", "save " & lFile, "close", "open " & lFile)
        Assert.Contains("dialog 'Password' waits", Perform("menu BEx Analyzer/Design Toolbar/Design Mode"))
        ' A wrong password shows an error message, and after OK the workbook is still in analysis
        ' mode.
        Assert.Contains("Incorrect Password", Perform("fill txtPassword wrong", "press cmdOk", "form"))
        Perform("press OK")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Analysis, pAt.Workbook.Properties.ApplicationMode)
        Perform("menu BEx Analyzer/Design Toolbar/Design Mode", "fill txtPassword secret", "press cmdOk")
        Assert.Equal(BExApplicationProperties.BExApplicationMode.Design, pAt.Workbook.Properties.ApplicationMode)
    End Sub

    <Fact>
    Public Sub DefaultWorkbook_TheCurrentOne_OpensTheNextQuery_TheAddInsAgainAfterUseStandard_AMissingOneOpensNone()
        OpenQuery("ZSALES_Q01")
        Dim lId As String = SaveAs()
        ' J1 marks the template; after saving it, the current workbook becomes the user's default,
        ' stored as user and workbook id.
        Perform("type J1 template", "menu BEx Analyzer/Save Workbook", "menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Default Workbook",
                "press btnUseCurrentAsDefaultWorkbook", "press btnOkay")
        Assert.StartsWith("DEMO" & vbTab & lId, Store("defaultworkbooks.txt"))
        ' A new query opens into a copy of the default: the template text in J1 is there, but the
        ' copy has no workbook id of its own.
        Assert.Contains("1: Calendar Year | 2023 |  | 2024", OpenQuery("ZSALES_Q02"))
        Assert.Equal("template", CStr(pAt.Sheet.Range("J1").Value))
        Assert.Equal("", pAt.Workbook.Properties.WorkbookId)
        ' Switching back to the standard default gives a plain workbook without the template text.
        Perform("menu BEx Analyzer/Global Settings", "fill tabCtrlGlobalSettings Default Workbook", "press btnUseSAPAsDefaultWorkbook", "press btnOkay")
        Dim lSheet As String = OpenQuery("ZSALES_Q01")
        Assert.Contains(cOverallResult, lSheet)
        Assert.DoesNotContain("template", lSheet)
        ' The connection's default workbook is set directly to an id that has no workbook; Finally
        ' clears it again for the tests that follow.
        Dim lConnection = dramevel.bi.et.Communication.CommunicationFactory.SAPConnection
        lConnection.DefaultWorkbook = "GONE"
        Try
            pAt.OpenQuery("ZSALES_Q02")
            ' The missing default is reported, no other dialog waits after OK, and Excel's screen
            ' updating is on.
            Assert.Contains("Cannot find default workbook", Perform("form"))
            Assert.DoesNotContain("waits", Perform("press OK"))
            Assert.True(pAt.Excel.ScreenUpdating)
        Finally
            lConnection.DefaultWorkbook = ""
        End Try
    End Sub

End Class
