' Menu callbacks for the analyzer add-in: copying the active worksheet with its analysis items and
' data providers, creating a new workbook or query, showing about, system, settings, message and
' help dialogs, and inserting grid, navigation panel and filter items. The sheet copy runs in a
' fixed order. It collects the sheet's items and their distinct data providers, creates one
' renamed copy per provider, and copies the Excel sheet. It then rewrites provider names in the
' copy's cells, recreates each item against its copied provider, and finally submits variables,
' synchronizes and renders. Screen updating and events stay off during the copy and are restored
' either at its end or by RestoreAfterCopySheet on early exits. The insert callbacks build a
' SET_ITEM BExParameter from the current selection and pass it to BExThreads.Process.
Option Strict Off
Option Explicit On
Imports dramevel.bi.et.controls
Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.common.BExControls.MSO14.Commandbars
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.common.BExControls
Imports dramevel.bi.et.common.BExPersistency
Imports dramevel.bi.et.excel_int
Imports dramevel.bi.et.communication.rsr_xls_rfc
Imports dramevel.bi.et.communication.bexurlservices
Imports dramevel.bi.et.common.BExPersistency.BExPltSerializer
Imports dramevel.bi.et.common.BExPersistency.BExStandaloneSerializer

#Region "BExMenu Class"

Partial Friend NotInheritable Class BExMenu

#Region "Members"
#End Region

#Region "Menu Callbacks"
    ''' <Summary>
    ''' Processes "CopySheet" 
    ''' </Summary>
    Private Shared Sub ProcessCopySheet()
        If Not CheckAndProcessIsConnected() Then Exit Sub

        Dim xl As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
        ' Nothing has been changed yet, so a failed password check can simply return without
        ' restoring anything.
        If Not xl.CheckAndProcessPasswordValidation() Then Exit Sub

        Dim singleDpRefresh As Boolean = False
        ' singleDpRefresh needs both the feature flag and the workbook property, and it decides
        ' later whether only the affected providers are refreshed or the whole document is
        ' synchronized.
        If BExUtil.isActiveANA_SINGLEDPREFR_NEW AndAlso xl.Properties.SupportSingleDataProviderRefresh Then
            singleDpRefresh = True
        End If

        ' Synchronize document to guarantee that switching to design mode is not blocked because of validation errors
        If Not singleDpRefresh Then

            ' The pre-copy synchronization only runs when no server state exists. With the
            ' design-mode optimization flag, an explicit frontend-update synchronization is used
            ' instead of setting Synchronize.
            If Not xl.ServerStateExists Then
                If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
                    xl.Synchronize = True
                Else
                    xl.SynchronizeApplication(True, BExApplication.BExSynchronizationMode.iFrontendUpdate)
                End If
            End If
        End If
        xl.ClearDeletedItems()

        Dim oldSheetName As String

        ' Both stay off for the rest of the copy, and every exit path switches them back on.
        BExConnect.ExcelApplication.ScreenUpdating = False
        BExConnect.ExcelApplication.EnableEvents = False

        ' The name must be captured before Sheet.Copy, because the copy becomes the active sheet.
        oldSheetName = xl.Workbook.ActiveSheet.Name
        If Not singleDpRefresh Then
            ' Switched off so the item copies below do not synchronize one by one; it is switched
            ' back on after all items are copied.
            xl.Synchronize = False
        End If

        Dim iComponentInSheet As New Collections.ArrayList
        ' htDataProviders maps each original provider to its copy and holds Nothing until the copy
        ' is created. htWasOnline records each provider's Online state at collection time. For
        ' example, two grids sharing provider DP1 produce a single entry in each table.
        Dim htDataProviders As New Collections.Hashtable
        Dim htWasOnline As New Collections.Hashtable

        ' Collect all Items in Sheet
        Dim item As BExExcelItem
        For Each item In xl.Items
            If item.WorksheetName = oldSheetName Then
                iComponentInSheet.Add(item)
                ' The Contains check keeps each provider once even when several items use it;
                ' Hashtable.Add would throw on a duplicate key.
                If Not item.DataProvider Is Nothing AndAlso Not htDataProviders.Contains(item.DataProvider) Then
                    htDataProviders.Add(item.DataProvider, Nothing)
                    htWasOnline.Add(item.DataProvider, item.DataProvider.Online)
                End If
            End If
        Next item

        If singleDpRefresh Then
            Dim bwOffline As New Collections.Hashtable
            Dim offlineDp As BExDataProvider

            If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
                'for performance all offline datprovider are set online 
                'because with the next properties DP_IS_ACTIVE  can not be activated
                For Each offlineDp In htWasOnline.Keys
                    If Not offlineDp.Online Then
                        bwOffline.Add(offlineDp, offlineDp.Online)
                    End If
                Next

                If bwOffline.Count <> 0 Then
                    ' Only the currently offline providers are passed to Refresh, in one call, and
                    ' the table is cleared afterwards.
                    xl.Refresh(True, False, False, New ArrayList(bwOffline.Keys), False, False)
                End If
                bwOffline.Clear()
            End If

        End If

        Dim bOnline As Boolean = False

        'First of all create new data providers
        For Each cdp As BExDataProvider In htWasOnline.Keys 'all uses dataProvider
            Dim newDpName As String
            ' This is the default copy name. For example, provider DP1 in a workbook with 3
            ' providers becomes "Copy of DP1_(3)".
            newDpName = "Copy of " & cdp.Name & "_(" & CStr(xl.DataProviders.Count) & ")"
            If BExUtil.isActiveANA_DP_COPY_PROMPT Then
                Dim bWrongName As Boolean
                bWrongName = False
                Dim Titel As String
                Dim DataProviderInfo As String
                Dim rightName As String
                Titel = newDpName
                DataProviderInfo = BExAddInTexts.Copy & " - " & cdp.Name & " (" & cdp.Query & ") "
                rightName = BExAddInTexts.AssignName
                rightName = rightName & System.Environment.NewLine & BExAddInTexts.InfoDataProviderName

                ' The dialog repeats until the name is shorter than 30 characters and not used by
                ' an existing provider. An empty result from InputBox falls back to the default
                ' name.
                While True
                    bWrongName = False
                    newDpName = InputBox(rightName, DataProviderInfo, newDpName)
                    If newDpName = "" Then 'taste chancel or xout
                        newDpName = Titel
                        Exit While
                    ElseIf newDpName.Length >= 30 Then
                        bWrongName = True
                        rightName = BExAddInTexts.AssignName & System.Environment.NewLine & BExAddInTexts.InfoDataProviderName
                    End If
                    ' A name that is already taken replaces the hint text with a request for a new
                    ' name before asking again.
                    If Not (xl.DataProviders.Item(newDpName) Is Nothing) Then
                        bWrongName = True
                        rightName = BExAddInTexts.PleaseUseANewName
                    End If
                    If bWrongName Then

                    Else
                        Exit While
                    End If
                    bWrongName = False
                End While
            End If
            ' This final guard also covers the default or fallback name. If it is taken or 30
            ' characters or longer, a name from BExGUID.GetGuid25 is used instead.
            If Not xl.DataProviders.Item(newDpName) Is Nothing OrElse newDpName.Length >= 30 Then
                newDpName = BExGUID.GetGuid25()
            End If
            ' The value is still Nothing here because each provider key is visited once, so
            ' exactly one copy is created per provider.
            If htDataProviders(cdp) Is Nothing Then
                bOnline = True

                If BExUtil.isActiveANA_USE_SIDGRIDDELTA Then
                    'for copy we do not want to do GRIDDELTAs but a full CopySheet, so we sync with SID_GRID_LAYOUT
                    xl.SynchronizeApplication(True, BExApplication.BExSynchronizationMode.iUpdateSidPos)
                End If

                ' bOnline is True, so the copy is created online; the flag is reset to False after
                ' the loop.
                Dim dpCopy As BExDataProvider = cdp.CreateCopy(newDpName, bOnline) 'copy the dataProvider
                htDataProviders(cdp) = dpCopy
            End If
        Next cdp
        bOnline = False

        ' Ticks are 100-nanosecond units, so the trace lines divide the difference by 10,000,000
        ' to get seconds. For example, 25,000,000 ticks are reported as 2.5.
        Dim startTime As Double = System.DateTime.Now.Ticks

        xl.Unprotect()
        Dim oSheet As Object
        Try
            ' 2007 http://msdn.microsoft.com/en-us/library/bb174127(v=office.14).aspx
            ' 2010 http://msdn.microsoft.com/de-de/library/ff840029%28v=office.14%29.aspx
            ' 2016  http://msdn.microsoft.com/de-de/library/ff840029%28v=office.14%29.aspx
            oSheet = xl.Workbook.Worksheets(oldSheetName)
        Catch ex As ArgumentException
            ' If the sheet cannot be found by name, the method restores synchronization, screen
            ' updating and events and stops.
            RestoreAfterCopySheet(xl, singleDpRefresh)
            Exit Sub
        End Try

        Dim iSheetNumber As Integer = oSheet.Index

        Try
            ' work around for ERP APC 2007
            ' 2007 http://msdn.microsoft.com/en-us/library/bb177410(v=office.12).aspx
            ' 2010 http://msdn.microsoft.com/de-de/library/ff835775%28v=office.14%29.aspx
            ' 2016  http://msdn.microsoft.com/de-de/library/ff835775%28v=office.14%29.aspx
            oSheet.Copy(After:=oSheet)
            ' Copy with After places the new sheet right behind the original and activates it,
            ' which is why ActiveSheet now returns the copy.
            oSheet = xl.Workbook.ActiveSheet

        Catch ex As Exception
            ' On any failure during the copy, the original sheet's name and the stack trace are
            ' traced before restoring and leaving.
            Trace.WriteLine("BExMenu.ProcessCopySheet: " & oSheet.Name & " -- " & ex.StackTrace)
            RestoreAfterCopySheet(xl, singleDpRefresh)
            Exit Sub
        End Try
        Trace.WriteLine("BExMenu.ProcessCopySheet: CopySheet took: " & CStr((System.DateTime.Now.Ticks - startTime) / CDbl(10000000.ToString)))

        If oSheet Is Nothing Then
            RestoreAfterCopySheet(xl, singleDpRefresh)
            Exit Sub
        Else
            startTime = System.DateTime.Now.Ticks
            For Each original_dp As BExDataProvider In htDataProviders.Keys 'all originals replace its name
                ' Every occurrence of the original provider name in the copied sheet's cells is
                ' replaced by the copy's name, so cell contents refer to the new provider.
                oSheet.Cells().Replace(original_dp.Name, CType(htDataProviders(original_dp), BExDataProvider).Name)

                'workaround for ERP APC_2007
                For Each obj As Object In oSheet.Shapes()
                    ' Shapes whose names start with "BEx" are removed from the copied sheet. A
                    ' deletion that throws ArgumentException is traced and skipped.
                    If obj.Name.StartsWith("BEx") Then
                        Try
                            obj.Delete()
                        Catch ex As ArgumentException
                            BExExcelTraceListener.WriteExceptionToTrace(ex)
                        End Try
                    End If
                Next
            Next

            Dim newItems As New ArrayList
            For Each item In iComponentInSheet  'copy the items
                ' Items without a data provider are not recreated on the new sheet.
                If item.DataProvider Is Nothing Then
                    Continue For
                End If

                ' Shapes on the copy that carry exactly this item's name are also deleted before
                ' the item is copied.
                If TypeOf item Is BExItemDropDownBox Or TypeOf item Is BExItemButton Then
                    'workaround for ERP APC_2007 to avoid duplicate FTS Buttons and similar effects on DropDownBox
                    For Each obj As Object In oSheet.Shapes()
                        If obj.Name.Equals(item.Name) Then
                            Try
                                obj.Delete()
                            Catch ex As ArgumentException
                                BExExcelTraceListener.WriteExceptionToTrace(ex)
                            End Try
                        End If
                    Next
                End If

                Dim newName As String

                newName = oSheet.Name & "_" & item.Name
                ' The name is built from the copy's code name plus the item name, and "_1" is
                ' appended until no item has that name. For example, Sheet2_GRID_1 becomes
                ' Sheet2_GRID_1_1, then Sheet2_GRID_1_1_1.
                newName = oSheet.CodeName & "_" & item.Name
                While Not xl.Items(newName) Is Nothing
                    newName = newName & "_1"
                End While
                ' Names of 256 characters or more are cut to 220 characters, followed by "_" and a
                ' GUID-based suffix.
                If Len(newName) >= 256 Then
                    newName = newName.Substring(0, 220) & "_" & BExGUID.GetGuid25()
                End If

                Dim dpName As String
                ' The copied item is bound to the copy of its provider, looked up through the
                ' original provider.
                dpName = CType(htDataProviders(item.DataProvider), BExDataProvider).Name

                ' note: copysheet calls also switchtodesign in begin
                Dim changedItem As BExExcelItem = item.CopyToSheet(oSheet.name, newName, dpName)

                ' CopyToSheet may return Nothing; such an item gets no AfterCopyToSheet call and
                ' is not rendered.
                If Not changedItem Is Nothing Then
                    changedItem.AfterCopyToSheet(oldSheetName, oSheet.Name, item.DataProvider.Name, dpName)
                    newItems.Add(changedItem)
                End If
                ' With single-provider refresh, the original item is also rendered when its
                ' provider was offline at collection time.
                If singleDpRefresh Then
                    If Not htWasOnline(item.DataProvider) Then
                        newItems.Add(item)
                    End If
                End If
            Next item
            Trace.WriteLine("BExMenu.ProcessCopySheet: CopyItems took: " & CStr((System.DateTime.Now.Ticks - startTime) / CDbl(10000000.ToString)))

            startTime = System.DateTime.Now.Ticks
            ' Submit Variables of htDataProviders contains the Key of original DP. As DP copy's Ctrl were btw. created with
            ' original DP's ctrl (if the control was activated), they contain wrong values.

            xl.VariableContainer.SubmitVariables(False, False)

            ' This mirrors the pre-copy synchronization. With single-provider refresh, only the
            ' original providers (the keys of htDataProviders) get a frontend update.
            If Not singleDpRefresh Then
                If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
                    xl.Synchronize = True
                Else
                    xl.SynchronizeApplication(True, BExApplication.BExSynchronizationMode.iFrontendUpdate)
                End If

            Else
                If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
                    xl.FrontendUpdate(False, False, New ArrayList(htDataProviders.Keys))
                End If

            End If

            ' Only the collected items are rendered when there are any and both the workbook and
            ' the server support single-provider refresh; otherwise Nothing renders everything in
            ' design mode.
            If (newItems.Count > 0 AndAlso xl.Properties.SupportSingleDataProviderRefresh) And BExUtil.CheckServerSingleDPRefresh() Then
                xl.Render(newItems, BExApplication.BExRenderMode.iDesign, Nothing)
            Else
                xl.Render(Nothing, BExApplication.BExRenderMode.iDesign, Nothing)
            End If

            Trace.WriteLine("BExMenu.ProcessCopySheet: Synchronizing took: " & CStr((System.DateTime.Now.Ticks - startTime) / CDbl(10000000.ToString)))
        End If

        ' Screen updating and events are switched back on here, or in RestoreAfterCopySheet
        ' on an early exit.
        BExConnect.ExcelApplication.ScreenUpdating = True
        BExConnect.ExcelApplication.EnableEvents = True

        ' This is only reached on the normal path; early exits leave the flag unchanged.
        pUpdateBExMenu = True

    End Sub

    ''' <Summary>
    ''' Switches synchronization, screen updating and events back on when the sheet copy ends early.
    ''' </Summary>
    Private Shared Sub RestoreAfterCopySheet(ByVal xl As BExExcelApplication, ByVal singleDpRefresh As Boolean)
        ' Synchronize is switched back on only when it was switched off, which is when
        ' single-provider refresh is not used. This matches the end of ProcessCopySheet.
        If Not singleDpRefresh Then
            If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
                xl.Synchronize = True
            Else
                xl.SynchronizeApplication(True, BExApplication.BExSynchronizationMode.iFrontendUpdate)
            End If
        End If
        BExConnect.ExcelApplication.ScreenUpdating = True
        BExConnect.ExcelApplication.EnableEvents = True
    End Sub

    ''' <Summary>
    ''' Processes the menu action "New Workbook". 
    ''' </Summary>
    Private Shared Sub ProcessCreateNewBlankWorkbook()
        If Not CheckAndProcessIsConnected() Then Exit Sub
        ' Workbooks.Add activates the new workbook, so the following design-mode switch applies to
        ' it.
        BExConnect.ExcelApplication.Workbooks.Add()
        ProcessSwitchToDesignMode()
    End Sub

    ''' <Summary>
    ''' Processes the menu action "New Query". 
    ''' Note: Since this call is kept for compatibility reasons, it only starts the query designer
    ''' with no given query.
    ''' </Summary>
    Private Shared Sub ProcessCreateNewQuery()
        ' Both arguments are empty strings, so no query is preselected.
        BExTools.StartQueryDesigner("", "")
    End Sub

    ''' <Summary>
    ''' Displays a dialog with information about the BEx Analyzer
    ''' </Summary>
    Private Shared Sub ProcessDisplayAboutInfo()
        ' The version comes from the file of the assembly containing BExConnect. If no assembly is
        ' found, Nothing is passed to the about box.
        Dim ass As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(BExConnect))
        Dim version As FileVersionInfo

        version = Nothing
        If (Not ass Is Nothing) Then
            version = FileVersionInfo.GetVersionInfo(ass.Location)
        End If
        BExSplashScreen.ShowAboutBox(BExApps.eBExAnalyzer, version, "", Nothing, Nothing, Nothing)
    End Sub

    ''' <Summary>
    ''' Displays a dialog with information about the BEx Analyzer installation
    ''' </Summary>
    Private Shared Sub ProcessDisplaySystemInformation()
        BExSystemProperties.ShowSystemInformation(True, False, BExSAPConnection.BExDebugLevel.eUndefined)
    End Sub

    ''' <summary>Open a dialog to change all global settings</summary>
    Private Shared Sub ProcessGlobalSettings()
        Dim settings As BEXHWindGlobalSettings
        settings = New BEXHWindGlobalSettings()
        ' ShowDialog blocks until the settings window closes.
        settings.ShowDialog()
    End Sub

    ''' <Summary>
    ''' Displays all messages that occured on workbook level. 
    ''' </Summary>
    Private Shared Sub ProcessDisplayMessages()
        BExConnect.BExWorkbook(Nothing, False).ShowMessages()
    End Sub

    ''' <Summary>
    ''' Show the first help page.
    ''' </Summary>
    Private Shared Sub ProcessHelp()

        If Not CheckAndProcessIsConnected() Then Exit Sub
        Dim Url As String = Nothing
        Try
            ' GetDocuUrl fills erpmessages. If any messages come back, they are shown instead of
            ' opening the URL.
            Dim erpmessages As New BICS_PROV_T_MESSAGE
            Dim topic As BExTopic = BExTopic.eNavigation          ' The default theme for display
            Dim submenu As String = ""
            Url = GetDocuUrl(topic, submenu, erpmessages)
            If erpmessages.Count > 0 Then
                Dim popup As Form = New BExMessagePopup(New BExMessages(erpmessages))
                popup.ShowDialog()
                Exit Sub
            ElseIf Url = "" Then
                Exit Sub
            Else
                ' Process.Start opens the URL with the system's default handler. A Win32Exception,
                ' for example when no handler exists, is traced together with the URL.
                System.Diagnostics.Process.Start(Url)
            End If
        Catch ex As dramevel.bi.et.Communication.BExURLServices.CommunicationError
            ' If the documentation URL cannot be obtained, a critical message box is shown
            ' instead.
            MsgBox(BExAddInTexts.DocumentationNotAvailablePleaseContactYourAdmin, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
        Catch ex As System.ComponentModel.Win32Exception
            Trace.WriteLine("Url: " & Url)
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

    End Sub

#End Region

#Region "Menu Callbacks - Insert ControlCenter"

    ''' <Summary>
    ''' Inserts a Control of the type grid
    ''' </Summary>
    Private Shared Sub ProcessInsertControlGrid()
        ' The password check runs first, before any cell or connection check.
        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then Exit Sub

        Dim itemName As String

        Dim ctr As Integer

        ' AndAlso short-circuits. The switch to design mode only happens when the selected cell is
        ' free, and the connection is checked last.
        If Not CheckAndProcessIsCellOccupied() AndAlso CheckAndProcessSwitchToDesignMode() AndAlso CheckAndProcessIsConnected() Then

            If Not BExConnect.BExWorkbook(Nothing, False) Is Nothing Then
                BExConnect.BExWorkbook(Nothing, False).Unprotect()
            End If

            itemName = Nothing
            ' The counter starts at 0, so the first free name among GRID_1, GRID_2 and so on is
            ' taken. If GRID_1 and GRID_2 exist, the item becomes GRID_3; a deleted GRID_1 would
            ' be reused.
            Do
                ctr = ctr + 1
                itemName = "GRID_" & CStr(ctr)
                If BExConnect.BExWorkbook(Nothing, False).Items.Item(itemName) Is Nothing Then
                    Exit Do
                End If
            Loop
            'Take the next valid cells in the selection
            If Not CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
                ' The parameters name the rendering class, target workbook, sheet, selection
                ' address and item name. NAVIGATION, HIERARCHY_ICONS and SORT_ICONS are added
                ' without the index argument.
                Dim param As New BExParameter
                param.Add("RENDER_ASSEMBLY", 0, "BExAddin")
                param.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemGrid")
                param.Add("CMD", 0, "SET_ITEM")
                param.Add("NAVIGATION", "X")
                param.Add("HIERARCHY_ICONS", "X")
                param.Add("SORT_ICONS", "X")
                param.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
                param.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
                param.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
                param.Add("ITEM_NAME", 0, itemName)
                param.Add("FORMAT", 0, "X")
                BExThreads.Process(param, True, True, "", True)
            End If
        End If

        ' The flag is set even when one of the checks above stopped the insertion.
        pUpdateBExMenu = True
    End Sub

    ''' <summary>
    ''' Inserts a control of the type navigation panel.
    ''' </Summary>
    Private Shared Sub ProcessInsertControlNavigation()
        Dim itemName As String

        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then Exit Sub

        If Not CheckAndProcessIsCellOccupied() AndAlso CheckAndProcessSwitchToDesignMode() AndAlso CheckAndProcessIsConnected() Then

            BExConnect.BExWorkbook(Nothing, False).Unprotect()

            ' Unlike the grid, the numeric suffix comes from Items.GetItemNameNumber instead of
            ' probing names in a loop.
            itemName = "NAVPANEL_" & CStr(BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber())

            'Take the next valid cells in the selection
            If Not CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then
                Dim param As New BExParameter
                param.Add("RENDER_ASSEMBLY", 0, "BExAddin")
                param.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemNavBlock")
                param.Add("CMD", 0, "SET_ITEM")
                param.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
                param.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
                param.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
                param.Add("ITEM_NAME", 0, itemName)
                param.Add("DISPLAY_FORMATS", 0, "X")
                ' DISPLAY_ICONS is passed as an empty string while DISPLAY_FORMATS is "X".
                param.Add("DISPLAY_ICONS", 0, "")

                BExThreads.Process(param, True, True, "", True)
            End If
        End If

        pUpdateBExMenu = True

    End Sub

    ''' <Summary>
    ''' Inserts a control of the type filter
    ''' </Summary>
    Private Shared Sub ProcessInsertControlFilter()
        Dim itemName As String

        If Not CheckAndProcessWorkbookProtectPasswordValidated() Then Exit Sub

        If Not CheckAndProcessIsCellOccupied() AndAlso CheckAndProcessSwitchToDesignMode() AndAlso CheckAndProcessIsConnected() Then

            BExConnect.BExWorkbook(Nothing, False).Unprotect()

            ' The filter name follows the same numbering as the navigation panel, using the
            ' FILTER_ prefix.
            itemName = "FILTER_" & CStr(BExConnect.BExWorkbook(Nothing, False).Items.GetItemNameNumber())

            'Take the next valid cells in the selection
            If Not CheckAndProcessIsRangeNothing(BExConnect.ExcelApplication.Selection) Then

                Dim param As New BExParameter
                param.Add("RENDER_ASSEMBLY", 0, "BExAddin")
                param.Add("RENDER_CLASS", 0, "dramevel.bi.et.analyzer.addin.BExItemFilter")
                param.Add("CMD", 0, "SET_ITEM")
                param.Add("WORKBOOK", 0, BExConnect.ExcelApplication.ActiveWorkbook.Name)
                param.Add("SHEET", 0, BExConnect.ExcelApplication.ActiveSheet.Name)
                param.Add("RANGE", 0, BExConnect.ExcelApplication.Selection.Address)
                param.Add("ITEM_NAME", 0, itemName)
                param.Add("FORMAT", 0, "X")
                BExThreads.Process(param, True, True, "", True)
            End If
        End If

        ' As with the other insert callbacks, the menu update flag is set regardless of whether an
        ' item was inserted.
        pUpdateBExMenu = True
    End Sub

#End Region

End Class

#End Region
