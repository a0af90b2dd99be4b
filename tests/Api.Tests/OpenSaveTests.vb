Imports System.Windows.Forms
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common

''' <summary>
''' The open and save dialogs on the backend stand-in's object tree, the workbook store and the selector, answered
''' as a user answers them (their controls by name), with the calls the add-in makes around them.
''' </summary>
Public Class OpenSaveTests
    Implements IDisposable

    ''' <summary>
    ''' The workbook bytes saved and expected back. Checks on them compare byte by byte.
    ''' </summary>
    Private Shared ReadOnly psFile As Byte() = Text.Encoding.UTF8.GetBytes("<workbook><sheet name=""Sheet1""><cell r=""1"" c=""1"" value=""Revenue""/></sheet></workbook>")

    Public Sub New()
        ' Each test gets its own empty store folder, so saved workbooks, views and defaults start
        ' empty.
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N")))
        LogOn()
    End Sub

    ''' <summary>
    ''' Shared so that a test can log off and log on again to make the backend reread per-user
    ''' settings at logon.
    ''' </summary>
    Private Shared Sub LogOn()
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", ""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommunicationFactory.LogOff()
    End Sub

#Region "Helpers"
    ''' <summary>Runs the call; the dialogs it opens are answered by the steps in turn, a dialog a step leaves open is cancelled.</summary>
    Private Shared Function Answer(Of T)(ByVal iCall As Func(Of T), ByVal ParamArray iSteps() As Action(Of Form)) As T
        ' Dialogs already answered. Its count also picks the next step.
        Dim lSeen As New List(Of Form)
        Dim lError As Exception = Nothing
        Dim lResult As T
        ' A Forms timer fires on the UI thread. It only ticks while a modal dialog's message loop
        ' runs inside iCall, and this is how the steps reach dialogs that block the call.
        ' Disposing it at End Using stops the ticks.
        Using lTimer As New Timer With {.Interval = 50}
            AddHandler lTimer.Tick, Sub()
                                        ' The last visible modal form in OpenForms is the one on
                                        ' top, so a dialog opened from within another one is
                                        ' answered first.
                                        Dim lForm As Form = Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                        If lForm Is Nothing Then Return
                                        ' A form seen before, or any form once all steps are used,
                                        ' is closed. A step that leaves its dialog open therefore
                                        ' cancels it on the next tick.
                                        If lSeen.Contains(lForm) OrElse lSeen.Count = iSteps.Length Then
                                            lForm.Close()
                                            Return
                                        End If
                                        lSeen.Add(lForm)
                                        Try
                                            iSteps(lSeen.Count - 1)(lForm)
                                        Catch ex As Exception
                                            lError = ex
                                            lForm.Close()
                                        End Try
                                    End Sub
            lTimer.Start()
            lResult = iCall()
        End Using
        If lError IsNot Nothing Then Throw lError
        Return lResult
    End Function

    ''' <summary>
    ''' Lets void calls use the same step mechanism, by wrapping them in a function that returns
    ''' True.
    ''' </summary>
    Private Shared Sub Answer(ByVal iCall As Action, ByVal ParamArray iSteps() As Action(Of Form))
        Answer(Function()
                   iCall()
                   Return True
               End Function, iSteps)
    End Sub

    ''' <summary>Fills a field: a list's entry by its text, a check box (True/False) or a text.</summary>
    Private Shared Sub Fill(ByVal iForm As Form, ByVal iName As String, ByVal iValue As String)
        ' The search goes through nested containers. Single fails unless exactly one control has
        ' that name.
        Dim lControl As Object = iForm.Controls.Find(iName, True).Single
        If TypeOf lControl Is ListControl Then
            ' lControl is typed Object, so these calls bind late to the list's FindStringExact and
            ' SelectedIndex. The text must match an entry exactly, or the assertion fails with the
            ' value and list named.
            Dim lIndex As Integer = lControl.FindStringExact(iValue)
            Assert.True(lIndex >= 0, iValue & " is not in " & iName)
            lControl.SelectedIndex = lIndex
        ElseIf TypeOf lControl Is CheckBox Then
            ' CBool accepts "True" and "False", so check boxes take those texts.
            lControl.Checked = CBool(iValue)
        Else
            lControl.Text = iValue
        End If
    End Sub

    Private Shared Sub Press(ByVal iForm As Form, ByVal ParamArray iButtons() As String)
        For Each lButton As String In iButtons
            ' Buttons are clicked in the given order. A click that closes the dialog ends its
            ' message loop.
            CType(iForm.Controls.Find(lButton, True).Single, Button).PerformClick()
        Next
    End Sub

    Private Shared Function Items(ByVal iForm As Form, ByVal iName As String) As String()
        Return CType(iForm.Controls.Find(iName, True).Single, ListBox).Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
    End Function

    ''' <summary>A command of the net interface as the add-in sends it (name/value pairs); its reply string.</summary>
    Private Shared Function Net(ByRef cBinary As Byte(), ByVal ParamArray iPairs() As String) As String
        Dim lParameter As New BExParameter
        ' Pairs are read two at a time as name and value. A trailing odd element is skipped.
        For lIndex As Integer = 0 To iPairs.Length - 2 Step 2
            lParameter.Add(iPairs(lIndex), iPairs(lIndex + 1))
        Next
        Dim lReply As String = ""
        Dim lMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
        ' cBinary carries the file in both directions: the bytes to store going in, the stored
        ' bytes coming back. The returned messages are not looked at.
        CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lReply, cBinary, lMessages, Nothing)
        Return lReply
    End Function

    ''' <summary>SAVE_NEW_WORKBOOK with the parameters the add-in's DoWorkbookSaving sends.</summary>
    Private Shared Function SaveNew(ByVal iId As String, ByVal iTitle As String, ByVal iFile As Byte()) As Boolean
        ' The workbook's size is taken from the bytes passed. The reply is not inspected, so
        ' SaveNew returns True whatever the backend answers.
        Net(iFile, "APPLICATION", "SAVE_NEW_WORKBOOK", "WORKBOOK_ID", iId, "WORKBOOK_TITLE", iTitle, "SYSTEM_ID", CommunicationFactory.SAPConnection.BWSystem,
            "WORKBOOK_NAME", "Book1", "WORKBOOK_FILE_EXT", "01", "WORKBOOK_FILE_SIZE", CStr(iFile.Length))
        Return True
    End Function

    Private Shared Function Opened(ByVal iId As String, ByRef eRevision As String) As Byte()
        Dim lFile As Byte() = Nothing
        ' For OPEN, the reply string is the workbook's revision, and the file arrives through the
        ' ByRef byte array.
        eRevision = Net(lFile, "PATH", IO.Path.GetTempPath, "APPLICATION", "OPEN", "WORKBOOK_ID", iId)
        Return lFile
    End Function

    Private Function OpenQuery(ByVal iQuery As String) As BExDataProvider
        ' Each call builds its own application, so every test here gets an independent provider
        ' named DP_1.
        Dim lApplication As New BExApplication(True)
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", "SET_DATA_PROVIDER")
        lParameter.Add("DATA_PROVIDER", "DP_1")
        lParameter.Add("QUERY", iQuery)
        lApplication.Process(lParameter)
        Return lApplication.DataProviders("DP_1")
    End Function
#End Region

    <Fact>
    Public Sub Workbook_SavedListedAndOpenedAgain()
        Dim lId As String = ""
        Dim lTitle As String = ""
        ' The callback captures the generated workbook id and stores psFile under it. The ByRef
        ' lTitle receives the title the dialog confirms.
        Answer(Function() BExHelpWindows.SaveWorkbook("Sales 2024", Function(id, text, role)
                                                                         lId = id
                                                                         Return SaveNew(id, text, psFile)
                                                                     End Function, lTitle),
               Sub(f) Press(f, "btnOk"))
        Assert.Equal("Sales 2024", lTitle)
        ' The dialog generates the id; the test only checks its length.
        Assert.Equal(25, lId.Length)

        Dim lInfo As OSObjectInformation = Answer(Function() BExHelpWindows.OpenWorkbook(OSFolderView.eFavorites),
                                                  Sub(f)
                                                      ' List entries read "title [id]", so the new
                                                      ' workbook is picked from the favorites by its
                                                      ' generated id.
                                                      Fill(f, "lstObjects", "Sales 2024 [" & lId & "]")
                                                      Press(f, "btnOk")
                                                  End Sub).SelectedObjectInfo
        Assert.Equal(lId, lInfo.ObjKey)
        Assert.Equal(BExObjects.BExObjectType.WorkBook, lInfo.ObjType)
        ' The extension returned is the one SaveNew sent ("01").
        Assert.Equal("01", Net(Nothing, "APPLICATION", "GET_WORKBOOK_FILE_EXT", "WORKBOOK_ID", lId))
        Assert.Equal("Sales 2024", Net(Nothing, "APPLICATION", "SERVICES", "CMD", "GET_WORKBOOK_DESCRIPTION", "WORKBOOK_ID", lId))
        Dim lRevision As String = Nothing
        Assert.Equal(psFile, Opened(lId, lRevision))
        ' The first save of a workbook is revision "1".
        Assert.Equal("1", lRevision)
    End Sub

    <Fact>
    Public Sub SaveExisting_RefusesAnOlderRevisionAndKeepsPersonalizedCopies()
        SaveNew("WB1", "Plan", psFile)
        Dim lNewer As Byte() = Text.Encoding.UTF8.GetBytes("<workbook><sheet name=""Plan""/></workbook>")
        Dim lMine As Byte() = Text.Encoding.UTF8.GetBytes("<workbook><sheet name=""Mine""/></workbook>")
        ' The stored workbook is at revision 1, so revision 2 is accepted and the reply is empty.
        Assert.Equal("", Net(lNewer, "APPLICATION", "SAVE_EXISTING_WORKBOOK", "WORKBOOK_ID", "WB1", "WORKBOOK_REVISION", "2"))
        ' A second save claiming revision 2 is refused. The reply carries the stored revision "2",
        ' and lNewer stays in the store, as the open after the personalized copy is removed shows.
        Assert.Equal("2", Net(psFile, "APPLICATION", "SAVE_EXISTING_WORKBOOK", "WORKBOOK_ID", "WB1", "WORKBOOK_REVISION", "2"))
        ' "X" saves a personal copy, which OPEN returns ahead of the shared workbook until it is
        ' removed.
        Net(lMine, "APPLICATION", "SAVE_EXISTING_WORKBOOK", "WORKBOOK_ID", "WB1", "WORKBOOK_REVISION", "3", "WORKBOOK_PERSONALIZE", "X")
        Dim lRevision As String = Nothing
        Assert.Equal(lMine, Opened("WB1", lRevision))
        Net(lMine, "APPLICATION", "REMOVE_PERSONALIZED_WORKBOOK", "WORKBOOK_ID", "WB1")
        Assert.Equal(lNewer, Opened("WB1", lRevision))
        Assert.Equal("2", lRevision)
        ' An unknown id gives an empty array rather than Nothing.
        Assert.Empty(Opened("NOWB", lRevision))
    End Sub

    <Fact>
    Public Sub DefaultWorkbook_ReadAtTheNextLogon()
        SaveNew("WB1", "Plan", psFile)
        Net(Nothing, "CMD", "SET_DEFAULT_WORKBOOK", "DEFAULT_WORKBOOK", "WB1", "USER", "DEMO")
        ' An empty global default does not replace the user's own default, which still reads as
        ' WB1 after the next logon.
        Net(Nothing, "CMD", "SET_DEFAULT_WORKBOOK", "DEFAULT_WORKBOOK", "", "USER", "DEMO", "GLOBAL", "X")
        ' Defaults are read at logon, so the test logs off and on again to see them.
        CommunicationFactory.LogOff()
        LogOn()
        Assert.Equal("WB1", CommunicationFactory.SAPConnection.DefaultWorkbook)
        Assert.Equal("Plan", CommunicationFactory.SAPConnection.DefaultWorkbookTitle)
        ' Without DEFAULT_WORKBOOK, the user's default is cleared, and the next logon reads "".
        Net(Nothing, "CMD", "SET_DEFAULT_WORKBOOK", "USER", "DEMO")
        CommunicationFactory.LogOff()
        LogOn()
        Assert.Equal("", CommunicationFactory.SAPConnection.DefaultWorkbook)
    End Sub

    <Fact>
    Public Sub Workbook_AssignedToARoleIsOpenedFromTheRole()
        SaveNew("WB1", "Plan", psFile)
        Dim lProvider As IOSServicesProvider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.eServer)
        Assert.True(lProvider.UserHasAssignedPFCGRoles)
        ' Creating the reference opens a role chooser. The workbook is filed under the chosen
        ' role.
        Answer(Sub() lProvider.CreateObjectRefInFolder(BExObjects.BExObjectType.eWorkbook, "WB1", "Plan", OSFolderView.eQueryRole, Nothing, "", Nothing),
               Sub(f)
                   Fill(f, "lstObjects", "Sales Analyst [ZSALES_ANALYST]")
                   Press(f, "btnOk")
               End Sub)
        Dim lRole As String() = Nothing
        Dim lInfo As OSObjectInformation = Answer(Function() BExHelpWindows.OpenWorkbook(OSFolderView.eQueryRole),
                                                  Sub(f)
                                                      Fill(f, "lstObjects", "Sales Analyst [ZSALES_ANALYST]")
                                                      ' Expanding the role lists what was assigned to it,
                                                      ' which here is only WB1.
                                                      Press(f, "btnExpand")
                                                      lRole = Items(f, "lstObjects")
                                                      Fill(f, "lstObjects", "Plan [WB1]")
                                                      Press(f, "btnOk")
                                                  End Sub).SelectedObjectInfo
        Assert.Equal({"Plan [WB1]"}, lRole)
        Assert.Equal("WB1", lInfo.ObjKey)
    End Sub

    <Fact>
    Public Sub OpenQuery_FoundBySearchAndThenListedInTheHistory()
        Dim lInfo As OSObjectInformation = Answer(Function() BExHelpWindows.OpenQuery(True),
                                                  Sub(f)
                                                      Fill(f, "txtSearch", "region")
                                                      ' The search fills the object list with matching
                                                      ' queries, so the entry can be picked afterwards.
                                                      Press(f, "btnSearch")
                                                      Fill(f, "lstObjects", "Sales by Region [ZSALES_Q02]")
                                                      Press(f, "btnOk")
                                                  End Sub).SelectedObjectInfo
        Assert.Equal(BExObjects.BExObjectType.Query, lInfo.ObjType)
        Assert.Equal("ZSALES_Q02", lInfo.ObjTechName)
        ' The object key differs from the technical name; it has a numbered suffix.
        Assert.Equal("ZSALES_Q02_0001", lInfo.ObjKey)
        Assert.Equal("ZSALES", lInfo.AttributeKey)
        Assert.Equal("Sales", lInfo.AttributeText)
        Dim lHistory As String() = Nothing
        ' The step only reads the list and leaves the dialog open, so the timer cancels it and
        ' OpenQuery returns Nothing. The list already holds the query picked before.
        Assert.Null(Answer(Function() BExHelpWindows.OpenQuery(True), Sub(f) lHistory = Items(f, "lstObjects")))
        Assert.Equal({"Sales by Region [ZSALES_Q02]"}, lHistory)
    End Sub

    <Fact>
    Public Sub View_SavedOnceAndFoundUnderItsQuery()
        Dim lDataProvider As BExDataProvider = OpenQuery("ZSALES_Q01")
        Dim lOverwrite As New List(Of Boolean)
        Dim lMessage As String = ""
        ' Records the overwrite flag of each call. This shows whether the dialog reached the
        ' callback.
        Dim lSave As BExHelpWindows.SaveViewCallback = Function(name, text, overwrite)
                                                             lOverwrite.Add(overwrite)
                                                             lDataProvider.SaveView(name, text, overwrite, False)
                                                             Return True
                                                         End Function
        Answer(Sub()
                   BExHelpWindows.SaveView("ZV_SALES", lSave)
                   BExHelpWindows.SaveView("ZV_SALES", lSave)
               End Sub,
               Sub(f)
                   Fill(f, "txtDescription", "My sales")
                   Press(f, "btnOk")
               End Sub,
               Sub(f)
                   Fill(f, "txtDescription", "My sales")
                   Press(f, "btnOk")
                   lMessage = f.Controls.Find("lblMessage", True).Single.Text
                   Fill(f, "chkOverwrite", "True")
                   Press(f, "btnOk")
               End Sub)
        Assert.Equal("ZV_SALES exists: check Overwrite to replace it", lMessage)
        Assert.Equal({False, True}, lOverwrite)
        Dim lInfo As OSObjectInformation = Answer(Function() BExHelpWindows.OpenQuery(True),
                                                  Sub(f)
                                                      ' In the InfoArea view, the tree is walked down
                                                      ' level by level to the query, under which its saved
                                                      ' views are listed.
                                                      Fill(f, "cmbView", "InfoAreas")
                                                      For Each lFolder As String In {"Sales and Distribution [ZSD]", "Sales [ZSALES]", "Sales by Product [ZSALES_Q01]"}
                                                          Fill(f, "lstObjects", lFolder)
                                                          Press(f, "btnExpand")
                                                      Next
                                                      Fill(f, "lstObjects", "My sales [ZV_SALES]")
                                                      Press(f, "btnOk")
                                                  End Sub).SelectedObjectInfo
        Assert.Equal(BExObjects.BExObjectType.QueryView, lInfo.ObjType)
        Assert.Equal("ZV_SALES", lInfo.ObjKey)
        Assert.Equal("ZSALES", lInfo.AttributeKey)
    End Sub

    <Fact>
    Public Sub Selector_ChosenValuesBecomeTheFilter()
        Dim lDimension As BExDimension = OpenQuery("ZSALES_Q01").Request.Dimensions("ZCOUNTRY")
        ' InvokeSelector runs as the call; its modal selector is answered by the step.
        Answer(AddressOf lDimension.Filters.InvokeSelector,
               Sub(f)
                   Fill(f, "lstValues", "DE Germany")
                   Press(f, "btnAdd")
                   ' A typed text is matched without regard to case, so "france" resolves to FR.
                   ' The exclude box makes it an exclusion, shown as "!FR".
                   Fill(f, "txtLow", "france")
                   Fill(f, "chkExclude", "True")
                   Press(f, "btnAdd", "btnOk")
               End Sub)
        Assert.Equal("DE; !FR", lDimension.GetFilterText(0, BExDimension.BExDimensionPresentation.KEY))
        Dim lStart As String() = Nothing
        ' Reopening starts from the current filter, with one line per selection (option and
        ' value). Leaving the dialog open cancels it, so the filter is unchanged.
        Answer(AddressOf lDimension.Filters.InvokeSelector, Sub(f) lStart = Items(f, "lstSelections"))
        Assert.Equal({"EQ DE", "not EQ FR"}, lStart)
    End Sub

    <Fact>
    Public Sub Selector_HierarchyNodeFiltersItsLeaves()
        Dim lDataProvider As BExDataProvider = OpenQuery("ZSALES_Q02")
        Dim lDimension As BExDimension = lDataProvider.Request.Dimensions("ZCOUNTRY")
        Answer(AddressOf lDimension.Filters.InvokeSelector,
               Sub(f)
                   Fill(f, "lstValues", "EUROPE Europe")
                   Press(f, "btnAdd", "btnOk")
               End Sub)
        Dim lFilter As BExFilter = lDimension.Filters(0)
        ' A node selection stores the node name in Low and its node type in High.
        Assert.Equal({"EUROPE", "0HIER_NODE"}, {lFilter.Low, lFilter.High})
        Assert.Equal("Europe", lDimension.GetFilterText(0))
    End Sub

    <Fact>
    Public Sub ValueHelp_TakesOneValueByItsText()
        Dim lValues As String() = Answer(Function() BExHelpWindows.ValueHelp("ZPRODUCT", True, False),
                                         Sub(f)
                                             Fill(f, "lstValues", "P100 Laptop 14")
                                             Press(f, "btnAdd")
                                             Fill(f, "txtLow", "Monitor 27")
                                             Press(f, "btnAdd")
                                             Fill(f, "txtLow", "P999")
                                             Press(f, "btnAdd", "btnOk")
                                         End Sub)
        ' Only P200 comes back. It is the key of "Monitor 27" entered by text, and neither the
        ' listed P100 nor the unknown P999 remains in the result.
        Assert.Equal({"P200"}, lValues)
    End Sub

End Class
