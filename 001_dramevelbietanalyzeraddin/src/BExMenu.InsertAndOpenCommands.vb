' Handles menu commands that place interactive items on the active sheet, and commands that open
' other objects or tools. Each insert routine runs the same gates in a fixed order: workbook
' password, occupied cell, design mode, then server connection. It then unprotects the workbook,
' builds an item name from a prefix and a number from the workbook's item collection, and sends a
' SET_ITEM parameter set to BExThreads.Process. The navigation routines check their preconditions,
' then hand off to BExThreads, BExTools or BExURLServices. Several of them share the workbook
' returned by BExConnect.BExWorkbook(Nothing, False).
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects

Partial Friend NotInheritable Class BExMenu

#Region "Fields"

#End Region

#Region "Submenu Events"

#Region "Insert"

    '******Insert_Button ******
    Private Shared Sub ProcessInsertControlButton()

        ' Only the button routine has this guard and the VBA-access check below. A protected VBA
        ' project ends the command silently: no message is shown and pUpdateBExMenu is not set.
        If VBAProjectProtected() Then
            Return
        End If

        ' Without VBA access, no button is inserted. Instead a single error message is shown,
        ' built from the fixed message id, type "E", number and a localized text. This path still
        ' falls through to setting pUpdateBExMenu.
        If Not BExConnect.VBAAccess Then
            Dim lMessagesList As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE
            Dim lMessage As New RSR_XLS_RFC.BICS_PROV_MESSAGE
            lMessage.Msgid = "RSR_EXCEL_RUNTIME"
            lMessage.Msgty = "E"
            lMessage.Msgno = "102"
            lMessage.Text = BExAddInTexts.AccesstoVisualbasicprojectfailed
            lMessagesList.Add(lMessage)

            ' The single-entry list is wrapped in BExMessages for the popup. ShowDialog is modal,
            ' so the command does not finish until the user closes it.
            Dim lMessages As New BExMessages(lMessagesList)
            Dim lMessagePopup As New BExMessagePopup(lMessages)
            lMessagePopup.ShowDialog()
        Else

            ' Checks before inserting a control
            '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
            If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
                ' Each gate returns on its own failure, so the later gates never run. None of
                ' these early returns sets pUpdateBExMenu.
                Return
            End If

            '(2) Checking whether the selected cell is occupied
            If CheckAndProcessIsCellOccupied() Then
                ' This check has the opposite sense to the others: True means the cell is already
                ' taken, and the insert is abandoned.
                Return
            End If

            '(3) Switch to design mode
            If Not CheckAndProcessSwitchToDesignMode() Then
                ' Design mode has to be active before the item is placed. If switching fails,
                ' nothing is changed.
                Return
            End If

            '(4) Connect to server
            If Not CheckAndProcessIsConnected() Then
                ' This is the last gate. Only after it passes is the workbook changed, by the
                ' Unprotect call.
                Return
            End If


            'Unprotect the workbook
            BExConnect.BExWorkbook(Nothing, False).Unprotect()

            Dim itemname As String
            ' The name is the type prefix joined to the number from GetItemNameNumber. For
            ' example, a returned 7 gives "BUTTON_7". The other insert routines use their own
            ' prefixes in the same way.
            itemname = "BUTTON_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()

            ' The selection is checked only after the workbook has been unprotected and the name
            ' computed. A return here leaves the workbook in the state Unprotect left it.
            If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
                Return
            End If

            'Insert the button
            Dim parameter As New BExParameter
            ' Every key is added at index 0. WORKBOOK, SHEET and RANGE place the item by the
            ' active workbook's name, the active sheet's name and the selection's address at the
            ' time of the call. RENDER_CLASS names the class that renders the item. Unlike most
            ' other routines, no RENDER_ASSEMBLY is added here.
            parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemButton")
            parameter.Add("CMD", 0, "SET_ITEM")
            parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
            parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
            parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
            parameter.Add("ITEM_NAME", 0, itemname)
            parameter.Add("FORMAT", 0, "X")
            ' The assembled parameter set goes to BExThreads.Process, which performs the SET_ITEM
            ' command.
            BExThreads.Process(parameter, True, True, "", True)
        End If
        ' Set after either branch: after a successful hand-off or after the VBA-access error
        ' popup.
        pUpdateBExMenu = True
    End Sub

    '******Insert_DropdownBox ******
    Private Shared Sub ProcessInsertControlDropdown()

        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The name uses the prefix "DROPDOWN_", so a returned 2 gives "DROPDOWN_2". It is computed
        ' before the selection check, just as in the button routine.
        Dim itemname As String = "DROPDOWN_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Insert the dropdown box
        Dim parameter As New BExParameter
        ' RENDER_ASSEMBLY names the assembly that holds the render class. The button and checkbox
        ' routines leave this key out.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemDropDownBox")
        parameter.Add("CMD", 0, "SET_ITEM")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        ' Processing and the menu flag come only after all gates and the selection check have
        ' passed.
        BExThreads.Process(parameter, True, True, "", True)
        pUpdateBExMenu = True
    End Sub

    '******Insert_Checkbox ******
    Private Shared Sub ProcessInsertControlCheckbox()

        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "CHECKBOX_" plus the workbook's item number gives the new item's name.
        Dim itemname As String = "CHECKBOX_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()

        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Show Checkbox
        Dim parameter As New BExParameter
        ' The checkbox adds no RENDER_ASSEMBLY. It does add a NAVIGATION entry.
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemCheckbox")
        parameter.Add("CMD", 0, "SET_ITEM")
        ' NAVIGATION uses the two-argument Add overload with no index, unlike every other key in
        ' these routines.
        parameter.Add("NAVIGATION", "X")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

    '******Insert_RadioButton ******
    Private Shared Sub ProcessInsertControlRadioButton()

        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "RADIO_" plus the item number gives the name, for example "RADIO_4".
        Dim itemname As String = "RADIO_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Show radio button
        Dim parameter As New BExParameter
        ' The parameter set matches the dropdown's apart from the render class. It also adds
        ' NAVIGATION with the two-argument Add, as the checkbox does.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemRadio")
        parameter.Add("CMD", 0, "SET_ITEM")
        ' NAVIGATION is set to "X" with no index, as in the checkbox routine.
        parameter.Add("NAVIGATION", "X")

        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

    '******Insert_Conditionlist ******
    Private Shared Sub ProcessInsertControlConditions()
        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "CONDLIST_" names the new condition list item.
        Dim itemname As String = "CONDLIST_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Show the condition list
        Dim parameter As New BExParameter
        ' The parameter set has the same keys as the dropdown's. Only the render class differs.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemConditionList")
        parameter.Add("CMD", 0, "SET_ITEM")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

    '******Insert_Exceptionlist ******
    Private Shared Sub ProcessInsertControlExceptions()
        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "EXCPLIST_" names the new exception list item.
        Dim itemname As String = "EXCPLIST_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If


        'Show the exception list
        Dim parameter As New BExParameter
        ' The keys match the condition list's. The render class is BExItemExceptionList.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemExceptionList")
        parameter.Add("CMD", 0, "SET_ITEM")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

    '******Insert Control_TextElement ******
    Private Shared Sub ProcessInsertControlText()

        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "TEXTELEMENT_" names the new text element item.
        Dim itemname As String = "TEXTELEMENT_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Show the text element
        Dim parameter As New BExParameter
        ' The keys match the other RENDER_ASSEMBLY routines. The render class is
        ' BExItemTextElement.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemTextElement")
        parameter.Add("CMD", 0, "SET_ITEM")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

    '******Insert Control_Messages ******
    Private Shared Sub ProcessInsertControlMessages()

        ' Checks before inserting a control
        '(1) Prompt for workbook password if not validated earlier. Do not insert the control if password is wrong.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then
            Return
        End If

        '(2) Checking whether the selected cell is occupied
        If CheckAndProcessIsCellOccupied() Then
            Return
        End If

        '(3) Switch to design mode
        If Not CheckAndProcessSwitchToDesignMode() Then
            Return
        End If

        '(4) Connect to server
        If Not CheckAndProcessIsConnected() Then
            Return
        End If


        'Unprotect the workbook
        BExConnect.BExWorkbook(Nothing, False).Unprotect()

        ' The prefix "MESSAGELIST_" names the new message list item.
        Dim itemname As String = "MESSAGELIST_" & BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber()
        If CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
            Return
        End If

        'Show the message list
        Dim parameter As New BExParameter
        ' The keys match the text element's. The render class is BExItemMessageList.
        parameter.Add("RENDER_ASSEMBLY", 0, "BExAddin")
        parameter.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemMessageList")
        parameter.Add("CMD", 0, "SET_ITEM")
        parameter.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
        parameter.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
        parameter.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
        parameter.Add("ITEM_NAME", 0, itemname)
        parameter.Add("FORMAT", 0, "X")
        BExThreads.Process(parameter, True, True, "", True)

        pUpdateBExMenu = True
    End Sub

#End Region

#Region "Toolbar Navigation"

    ''' <summary>
    ''' Three guards must pass before the broadcaster starts: a live connection, an existing
    ''' workbook object, and a workbook that was loaded from the server. Each guard exits silently,
    ''' and the workbook id is taken from the workbook's properties.
    ''' </summary>
    Private Shared Sub ProcessOpenBroadcaster()
        If Not CommunicationFactory.Connected Then Exit Sub
        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
        If lBExExcelApplication Is Nothing Then Exit Sub
        If Not lBExExcelApplication.LoadedFromServer Then Exit Sub
        BExTools.StartBroadcaster(lBExExcelApplication.Properties.WorkbookId)
    End Sub


    ''' <summary>
    ''' Dispatches a history entry by its QueryType. Any other type raises an Exception that is not
    ''' caught here, so it propagates to the caller.
    ''' </summary>
    Private Shared Sub ProcessOpenFromHistory(ByVal iQueryDescription As QueryDescription)
        Select Case iQueryDescription.QueryType
            Case QueryType.Query
                BExThreads.ProcessOpenQuery(iQueryDescription.CompId, iQueryDescription.InfoCube, "")
            Case QueryType.Workbook
                BExMenu.ProcessOpenWorkbook(iQueryDescription.WorkbookId, iQueryDescription.Text)
            Case QueryType.Provider
                ' A provider without a CompId is opened by prefixing "!" to its InfoCube. For
                ' example, InfoCube "C1" is sent as CompId "!C1" with InfoCube "C1". With a
                ' CompId, the InfoCube argument is sent empty.
                If iQueryDescription.CompId Is Nothing Then
                    BExThreads.ProcessOpenQuery("!" & iQueryDescription.InfoCube, iQueryDescription.InfoCube, "")
                Else
                    BExThreads.ProcessOpenQuery(iQueryDescription.CompId, "", "")
                End If
            Case QueryType.View
                BExThreads.ProcessOpenView(iQueryDescription.ViewName)
            Case Else
                Throw New Exception("Invalid Object type: " & iQueryDescription.QueryType)
        End Select
    End Sub

    ''' <summary>
    ''' iIndex is one-based: index 1 reads QueryHistory(0). The entry found is passed to the
    ''' QueryDescription overload.
    ''' </summary>
    Private Shared Sub ProcessOpenFromHistory(ByVal iIndex As Integer)
        Dim lQueryDescription As QueryDescription = BExUserSettings.QueryHistory(iIndex - 1)
        BExMenu.ProcessOpenFromHistory(lQueryDescription)
    End Sub

    ''' <summary>
    ''' The history position comes from Excel's Caller(1), offset by
    ''' pToolbarNavigationSubMenuOpenCallerItemsFix. For example, a caller position of 5 and a fix
    ''' of 2 give index 3, which reads QueryHistory(2). The routine exits if no Excel application is
    ''' available.
    ''' </summary>
    Private Shared Sub ProcessOpenFromHistory()
        If BExConnect.ExcelApplication Is Nothing Then Exit Sub
        Dim lIndex As Integer = BExConnect.ExcelApplication.Caller(1) - pToolbarNavigationSubMenuOpenCallerItemsFix
        BExMenu.ProcessOpenFromHistory(lIndex)
    End Sub

    ''' <summary>
    ''' A configured PlanningModellerURL takes priority and is used exactly as set, so the postfix
    ''' is ignored. Otherwise the postfix is appended to PlanningWorkbenchUrl, with Nothing treated
    ''' as "". Any exception, including one from Process.Start, goes only to the trace, so the user
    ''' sees no error.
    ''' </summary>
    Private Shared Sub ProcessOpenPlanningWorkbench(ByVal iPostfix As String)
        If Not BExMenu.CheckAndProcessIsConnected Then Exit Sub
        Dim lPostfix As String = ""
        If Not iPostfix Is Nothing Then lPostfix = iPostfix
        Try
            Dim lUrl As String
            If CommunicationFactory.SAPConnection.PlanningModellerURL <> "" Then
                lUrl = CommunicationFactory.SAPConnection.PlanningModellerURL
            Else
                lUrl = BExURLServices.PlanningWorkbenchUrl & lPostfix
            End If
            System.Diagnostics.Process.Start(lUrl)
        Catch lex As Exception
            Trace.Write("BExMenu.PrecessOpenPlanningWorkbench")
            BExExcelTraceListener.WriteExceptionToTrace(lex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the workbench with no postfix, so the URL is either the modeller URL or the bare
    ''' workbench URL.
    ''' </summary>
    Private Shared Sub ProcessOpenPlanningWorkbench()
        ProcessOpenPlanningWorkbench(String.Empty)
    End Sub

    ''' <summary>
    ''' A String argument selects the String overload. Other objects come here and must be
    ''' CMDOpenPlanningWorkbench: a failed CType is traced and the command is dropped.
    ''' </summary>
    Private Shared Sub ProcessOpenPlanningWorkbench(ByVal iUserInteractionInfo As Object)
        Dim lCmd As BExMenu.CMD.CMDOpenPlanningWorkbench = Nothing
        Try
            lCmd = CType(iUserInteractionInfo, BExMenu.CMD.CMDOpenPlanningWorkbench)
        Catch lex As Exception
            Trace.WriteLine("BExMenu.ProcessOpenPlanningWorkbench: Invalid CMD")
            BExExcelTraceListener.WriteExceptionToTrace(lex)
            Return
        End Try
        ProcessOpenPlanningWorkbench(lCmd.Postfix)
    End Sub

    ' Open report designer with a saved view of the active data provider
    Private Shared Sub ProcessOpenReportDesigner()
        ' The view id stays "" unless a workbook with an active data provider exists.
        ' StartReportDesigner is called in either case, and no connection check is made first.
        Dim lViewId As String = ""
        Dim lBExWorkbook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
        If Not lBExWorkbook Is Nothing Then
            If Not lBExWorkbook.ActiveDataProvider Is Nothing Then
                ' The view id is "PDF_" plus a GUID from GetGuid25. The view is saved with the
                ' provider's current query description before the designer opens with that id.
                lViewId = "PDF_" & BExGUID.GetGuid25
                lBExWorkbook.ActiveDataProvider.SaveView(lViewId, lBExWorkbook.ActiveDataProvider.Request.Properties.QueryDescription, False, True)
            End If
        End If
        BExTools.StartReportDesigner(lViewId)
    End Sub

    ' Open the web analyzer in the browser, if connected only
    Private Shared Sub ProcessOpenWebAnalyzer()
        ' Unlike the report designer, this routine requires a connection. It also saves a view
        ' only when the workbook reports ServerStateExists.
        If Not CheckAndProcessIsConnected() Then Exit Sub
        Dim lViewId As String = ""
        Dim lBExWorkbook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
        If Not lBExWorkbook Is Nothing Then
            If Not lBExWorkbook.ActiveDataProvider Is Nothing Then
                If lBExWorkbook.ServerStateExists Then
                    lViewId = "PDF_" & BExGUID.GetGuid25
                    lBExWorkbook.ActiveDataProvider.SaveView(lViewId, lBExWorkbook.ActiveDataProvider.Request.Properties.QueryDescription, False, True)
                End If
            End If
        End If
        ' The browser is launched as a View object. The view id may still be "" when any of the
        ' conditions above failed.
        BExURLServices.LaunchObjectInBrowser(BExObjects.BExObjectType.View, lViewId, "", 0, "", Nothing)
    End Sub

    ''' <summary>
    ''' Both Nothing arguments are turned into "" before the call, so BExThreads.ProcessOpenWorkbook
    ''' never receives Nothing from this routine.
    ''' </summary>
    Private Shared Sub ProcessOpenWorkbook(ByVal iWorkbookId As String, Optional ByVal iWorkbookDescription As String = "")
        Dim lWorkbookId As String = ""
        If Not iWorkbookId Is Nothing Then lWorkbookId = iWorkbookId
        Dim lWorkbookDescription As String = ""
        If Not iWorkbookDescription Is Nothing Then lWorkbookDescription = iWorkbookDescription
        BExThreads.ProcessOpenWorkbook(lWorkbookId, lWorkbookDescription)
    End Sub

    Private Shared Sub ProcessOpenWorkbook()
        ' With an empty id and description, the choice of workbook is left to
        ' BExThreads.ProcessOpenWorkbook.
        ProcessOpenWorkbook("", "")
    End Sub


    Private Shared Sub ProcessOpenQuery(ByVal iCompId As String, ByVal iInfoCube As String)
        ' The third argument to BExThreads.ProcessOpenQuery is always passed as "" from this
        ' routine.
        BExThreads.ProcessOpenQuery(iCompId, iInfoCube, "")
    End Sub

    Private Shared Sub ProcessOpenQuery()
        ' With an empty CompId and InfoCube, the choice of query is left to
        ' BExThreads.ProcessOpenQuery.
        BExMenu.ProcessOpenQuery(String.Empty, String.Empty)
    End Sub


#End Region

#End Region

End Class
