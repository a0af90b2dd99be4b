' This class is the set of entry points that Excel events and VBA macros call into the add-in.
' Most members only pass their arguments on to Connect; logon from VBA and logoff on Dispose go to
' CommunicationFactory instead, and menu commands go to BExMenu. The sheet event handlers first
' skip workbooks flagged Is3xWorkbook and events from sheets whose parent workbook is not
' ActiveWorkbookName. They then call Connect directly, or wrap the arguments in a parameter object
' and pass it to ProcessUserInteraction with a BExStepType. ByRef cancel flags are copied back
' from those parameter objects, and most exceptions go to Application_UnhandledException.
' WorkbookBeforeSave sets pSaveClicked and WorkbookBeforeClose clears it, so a save that is
' cancelled does not leave the flag set.
Option Explicit On

Imports dramevel.bi.et.analyzer.api.connect
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.addin.BExUserInteraction
Imports dramevel.bi.et.analyzer.api.connect.BExThreads
Imports dramevel.bi.et.Communication

Partial Public NotInheritable Class BExConnect

#Region "Excel Communication"

    Partial Public Class ExcelCommunication

        ''' <summary>
        ''' Each field holds the string form of one BExMenu.CMD member. ProcessBExMenuCommand turns
        ''' such a string back into a command with BExMenu.CMD.FromString, so callers can pass these
        ''' values as command names.
        ''' </summary>
        Public ReadOnly cCMDOpen As String = BExMenu.CMD.Open.ToString
        Public ReadOnly cCMDOpenQuery As String = BExMenu.CMD.OpenQuery.ToString
        Public ReadOnly cCMDOpenWorkbook As String = BExMenu.CMD.OpenWorkbook.ToString
        Public ReadOnly cCMDOpenWorkbookDirectInput As String = BExMenu.CMD.OpenWorkbookDirectInput.ToString
        Public ReadOnly cCMDShowObjectBrowser As String = BExMenu.CMD.ShowObjectBrowser.ToString
        Public ReadOnly cCMDShowRequestState As String = BExMenu.CMD.ShowRequestState.ToString
        Public ReadOnly cCMDOpenFromHistory As String = BExMenu.CMD.OpenFromHistory.ToString
        Public ReadOnly cCMDSave As String = BExMenu.CMD.Save.ToString
        Public ReadOnly cCMDSaveNewWorkbook As String = BExMenu.CMD.SaveNewWorkbook.ToString
        Public ReadOnly cCMDSaveExistingWorkbook As String = BExMenu.CMD.SaveExistingWorkbook.ToString
        Public ReadOnly cCMDSaveView As String = BExMenu.CMD.SaveView.ToString
        Public ReadOnly cCMDAssignWorkbookToRole As String = BExMenu.CMD.AssignWorkbookToRole.ToString
        Public ReadOnly cCMDPersonalizeWorkbook As String = BExMenu.CMD.PersonalizeWorkbook.ToString
        Public ReadOnly cCMDRemovePersonalizedWorkbook As String = BExMenu.CMD.RemovePersonalizedWorkbook.ToString
        Public ReadOnly cCMDRefreshSub As String = BExMenu.CMD.RefreshSub.ToString
        Public ReadOnly cCMDRefresh As String = BExMenu.CMD.Refresh.ToString
        Public ReadOnly cCMDToggleRefresh As String = BExMenu.CMD.ToggleRefresh.ToString
        Public ReadOnly cCMDFullRefresh As String = BExMenu.CMD.FullRefresh.ToString
        Public ReadOnly cCMDSingleQueryRefresh As String = BExMenu.CMD.SingleQueryRefresh.ToString
        Public ReadOnly cCMDRefreshVariables As String = BExMenu.CMD.RefreshVariables.ToString
        Public ReadOnly cCMDTools As String = BExMenu.CMD.Tools.ToString
        Public ReadOnly cCMDToolsUpdate As String = BExMenu.CMD.ToolsUpdate.ToString
        Public ReadOnly cCMDCreateNewQuery As String = BExMenu.CMD.CreateNewQuery.ToString
        Public ReadOnly cCMDChangeQuery As String = BExMenu.CMD.ChangeQuery.ToString
        Public ReadOnly cCMDOpenBroadcaster As String = BExMenu.CMD.OpenBroadcaster.ToString
        Public ReadOnly cCMDOpenPlanningWorkbench As String = BExMenu.CMD.OpenPlanningWorkbench.ToString
        Public ReadOnly cCMDOpenReportDesigner As String = BExMenu.CMD.OpenReportDesigner.ToString
        Public ReadOnly cCMDOpenWebAnalyzer As String = BExMenu.CMD.OpenWebAnalyzer.ToString
        Public ReadOnly cCMDCopySheet As String = BExMenu.CMD.CopySheet.ToString
        Public ReadOnly cCMDGlobalSettings As String = BExMenu.CMD.GlobalSettings.ToString
        Public ReadOnly cCMDDisplayMessages As String = BExMenu.CMD.DisplayMessages.ToString
        Public ReadOnly cCMDToggleConnection As String = BExMenu.CMD.ToggleConnection.ToString
        Public ReadOnly cCMDConnectionConnect As String = BExMenu.CMD.ConnectionConnect.ToString
        Public ReadOnly cCMDConnectionDisConnect As String = BExMenu.CMD.ConnectionDisConnect.ToString
        Public ReadOnly cCMDAbout As String = BExMenu.CMD.About.ToString
        Public ReadOnly cCMDDisplayAboutInfo As String = BExMenu.CMD.DisplayAboutInfo.ToString
        Public ReadOnly cCMDHelp As String = BExMenu.CMD.Help.ToString
        Public ReadOnly cCMDControlsUpdate As String = BExMenu.CMD.ControlsUpdate.ToString
        Public ReadOnly cCMDToggleDesignMode As String = BExMenu.CMD.ToggleDesignMode.ToString
        Public ReadOnly cCMDInsertControlGrid As String = BExMenu.CMD.InsertControlGrid.ToString
        Public ReadOnly cCMDInsertControlNavigation As String = BExMenu.CMD.InsertControlNavigation.ToString
        Public ReadOnly cCMDInsertControlFilter As String = BExMenu.CMD.InsertControlFilter.ToString
        Public ReadOnly cCMDInsertControlButton As String = BExMenu.CMD.InsertControlButton.ToString
        Public ReadOnly cCMDInsertControlDropdown As String = BExMenu.CMD.InsertControlDropdown.ToString
        Public ReadOnly cCMDInsertControlCheckBox As String = BExMenu.CMD.InsertControlCheckBox.ToString
        Public ReadOnly cCMDInsertControlRadioButton As String = BExMenu.CMD.InsertControlRadioButton.ToString
        Public ReadOnly cCMDInsertControlConditions As String = BExMenu.CMD.InsertControlConditions.ToString
        Public ReadOnly cCMDInsertControlExceptions As String = BExMenu.CMD.InsertControlExceptions.ToString
        Public ReadOnly cCMDInsertControlText As String = BExMenu.CMD.InsertControlText.ToString
        Public ReadOnly cCMDInsertControlMessages As String = BExMenu.CMD.InsertControlMessages.ToString
        Public ReadOnly cCMDWorkbookProperties As String = BExMenu.CMD.WorkbookProperties.ToString
        Public ReadOnly cCMDProcessPropertiesDialogOfControlItem As String = BExMenu.CMD.ProcessPropertiesDialogOfControlItem.ToString
        ''' <summary>
        ''' The field name adds "Process", but the value comes from BExMenu.CMD.ToggleTraceMode.
        ''' </summary>
        Public ReadOnly cCMDProcessToggleTraceMode As String = BExMenu.CMD.ToggleTraceMode.ToString

        ''' <summary>
        ''' The constructor is Friend, so only code in the same assembly can create an instance.
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>
        ''' The cell, data and set-data accessors only pass their arguments to Connect and return
        ''' its result unchanged.
        ''' </summary>
        Public Function BExGetCellData(ByVal iMemberX As String, ByVal iMemberY As String, ByVal iDataprovider As String) As Object
            Return Connect.BexGetCellData(iMemberX, iMemberY, iDataprovider)
        End Function

        Public Function BExGetData(ByVal iDataprovider As String, ByVal iArray As Object) As Object
            Return Connect.BexGetData(iDataprovider, iArray)
        End Function

        Public Function BExSetData(ByVal iValue As Double, ByVal iDataprovider As String, ByVal iArray As Object) As Object
            Return Connect.BexSetData(iValue, iDataprovider, iArray)
        End Function

        ''' <summary>
        ''' BExMenu.pCreateBExMenu is set so the menu is built again next time, and the
        ''' pending-connect flag is cleared. The menu control is then removed from the first command
        ''' bar; its caption carries the "&amp;" accelerator prefix. Connect.ProcessClose runs only
        ''' after that.
        ''' </summary>
        Public Sub Close()
            BExMenu.pCreateBExMenu = True
            pConnectRequestedAlthoughAlreadyInstantiated = False
            ExcelApplication.CommandBars(1).Controls("&" & BExAddInTexts.BExAnalyzer).Delete()
            Connect.ProcessClose()
        End Sub

        ''' <summary>
        ''' This logs off through CommunicationFactory and drops the connection reference. It does
        ''' not call Connect.LogOff, unlike LogOff below.
        ''' </summary>
        Public Sub Dispose()
            CommunicationFactory.LogOff()
            pCommunicationConnection = Nothing
        End Sub

        ''' <summary>
        ''' The address is packed into a ParamF4ValueHelp and run as a ValueHelp step, with
        ''' Connect.ProcessF4ValueHelp as the handler.
        ''' </summary>
        Public Sub F4ValueHelp(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
            ProcessUserInteraction(AddressOf Connect.ProcessF4ValueHelp, New ParamF4ValueHelp(iWorkbookName, iSheetName, iRangeAddress), BExStepType.ValueHelp)
        End Sub

        ''' <summary>
        ''' The clicked sheet cell is mapped to a hierarchy symbol in the active item's result, and
        ''' an expand/collapse of that symbol is queued through BExThreads. The method returns
        ''' quietly when the workbook, the active item or the symbol is missing.
        ''' </summary>
        Public Sub ExpandCollapseNode(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
            Dim lWorkbook As BExExcelApplication = BExWorkbook(iWorkbookName, False)

            If lWorkbook Is Nothing Then
                Exit Sub
            End If

            ' The range is read through the Excel object model by workbook and sheet name. Its
            ' Column and Row are the sheet coordinates that get converted below.
            Dim lRange As Object = ExcelApplication.Workbooks(iWorkbookName).Worksheets(iSheetName).Range(iRangeAddress)
            Dim lItem As BExExcelItem
            lItem = lWorkbook.ActiveItem

            If lItem Is Nothing Then
                Exit Sub
            End If

            ' GetItemCoordinates turns sheet column/row into a point relative to the item. Symbols
            ' is indexed with +1 on both axes, while Formats.SubSet and CellDimension use the raw
            ' point. For example, point (0,0) reads Symbols(1,1).
            Dim lPoint As System.Drawing.Point = lItem.GetItemCoordinates(lRange.Column, lRange.Row)
            Dim lSymbol As dramevel.bi.et.analyzer.api.BExSymbol = lItem.DataProvider.Result.Symbols(lPoint.X + 1, lPoint.Y + 1)

            Dim lDimension As BExDimension = lItem.DataProvider.Result.Grid.CellDimension(lPoint)

            If Not lSymbol Is Nothing Then
                Try
                    ' A cell whose format style is SAPBEXaggItem is left alone. Any exception
                    ' while reading formats is swallowed, so the check is then skipped and
                    ' processing continues.
                    Dim lFormats() As BExFormat = lItem.DataProvider.Result.Formats.SubSet(lPoint.X, lPoint.Y, lPoint.X, lPoint.Y)
                    Dim lFormat As BExFormat

                    For Each lFormat In lFormats
                        If lFormat.Style = "SAPBEXaggItem" Then Exit Sub
                    Next
                Catch ex As Exception
                End Try

                ' Only Expanded, Collapsed and Leaf symbols go on to the executer; any other
                ' symbol type ends the method.
                Select Case lSymbol.Type
                    Case BExSymbol.SymbolType.Expanded, BExSymbol.SymbolType.Collapsed, BExSymbol.SymbolType.Leaf
                    Case Else
                        Exit Sub
                End Select

                Dim lExecuteExpandCollaps As BExThreads.ProcessExandCollapseExecuter

                lExecuteExpandCollaps = New BExThreads.ProcessExandCollapseExecuter(lDimension, lSymbol.Position)

                ' The item's data provider is passed to the render executer only when a server
                ' state exists, the application supports single data provider refresh,
                ' BExUtil.CheckServerSingleDPRefresh agrees and a provider exists; otherwise
                ' Nothing is passed. "And" does not short-circuit, so every operand is evaluated.
                If lItem.Application.ServerStateExists And lItem.Application.Properties.SupportSingleDataProviderRefresh And BExUtil.CheckServerSingleDPRefresh And Not lItem.DataProvider Is Nothing Then
                    BExThreads.Execute(New BExThreads.ProcessExecuteAndRenderExecuter(lWorkbook, lExecuteExpandCollaps, lItem.DataProvider), True, True)
                Else
                    BExThreads.Execute(New BExThreads.ProcessExecuteAndRenderExecuter(lWorkbook, lExecuteExpandCollaps, Nothing), True, True)
                End If
            End If

        End Sub

        Public Sub HookStatusBar()
            Connect.HookStatusBar()
        End Sub

        Public Sub IconClicked(ByVal iIconName As String)
            Connect.IconClicked(iIconName)
        End Sub

        ''' <summary>
        ''' The arguments go to Connect.LogOn unchanged; the optional tickets and router default to
        ''' empty strings and precalculation defaults to False.
        ''' </summary>
        Public Function LogOn(ByVal iUser As String, ByVal iSystemId As String, ByVal iServer As String, ByVal iSysNo As Integer, ByVal iLanguage As String, ByVal iClient As String, ByVal iSNCName As String, ByVal iSNCQuality As String, Optional ByVal iTicket As String = "", Optional ByVal iRouter As String = "", Optional ByVal iPrecalculation As Boolean = False, Optional ByVal iTicket2 As String = "") As Boolean
            Return Connect.LogOn(iUser, iSystemId, iServer, iSysNo, iLanguage, iClient, iSNCName, iSNCQuality, iTicket, iRouter, iPrecalculation, iTicket2)
        End Function

        ''' <summary>
        ''' Unlike LogOn, this goes to CommunicationFactory and also takes a password, a GUI switch
        ''' and a debug level that defaults to -1.
        ''' </summary>
        Public Function LogOnFromVBA(ByVal iWithGUI As Boolean, ByVal iUser As String, ByVal iPassword As String, ByVal iSystemID As String, ByVal iAppServer As String, ByVal iSysNo As Long, ByVal iClient As String, ByVal iLanguage As String, ByVal iSNCName As String, ByVal iSNCQuality As String, Optional ByVal iKeepStatInfo As Boolean = False, Optional ByVal iTicket As String = "", Optional ByVal iTicket2 As String = "", Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = -1, Optional ByVal iRouter As String = "") As Boolean
            Return dramevel.bi.et.Communication.CommunicationFactory.LogOnFromVBA(iWithGUI, iUser, iPassword, iSystemID, iAppServer, iSysNo, iClient, iLanguage, iSNCName, iSNCQuality, iKeepStatInfo, iTicket, iTicket2, iDebugLevel, iRouter)
        End Function

        Public Sub LogOff()
            Connect.LogOff()
        End Sub

        ''' <summary>
        ''' The string is converted with BExMenu.CMD.FromString and then processed. Any exception
        ''' from the conversion or the command goes to Application_UnhandledException instead of
        ''' reaching the caller.
        ''' </summary>
        Public Sub ProcessBExMenuCommand(ByVal iCMD As String)
            Try
                BExMenu.ProcessCMD(BExMenu.CMD.FromString(iCMD))
            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub RunQuery(ByVal IQuery As String)
            Connect.RunQuery(IQuery)
        End Sub

        Public Sub RunQueryView(ByVal iQueryView As String)
            Connect.RunQueryView(iQueryView)
        End Sub

        Public Sub RunWorkbook(ByVal iWorkbookID As String, Optional ByVal iDoNotRefresh As Boolean = False)
            Connect.RunWorkbook(iWorkbookID, iDoNotRefresh)
        End Sub

        ''' <summary>
        ''' An exception from Connect.SetExcel is only written to the trace, not reported through
        ''' Application_UnhandledException.
        ''' </summary>
        Public Sub SetExcel(ByVal iExcel As Object)
            Try
                Connect.SetExcel(iExcel)
            Catch ex As Exception
                Call BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only the 3.x workbook check applies here; there is no active-workbook name check before
        ''' Connect.ProcessSheetActivate.
        ''' </summary>
        Public Sub SheetActivate(ByVal iSheet As Object)

            ' The lookup is done with Nothing as the name. A result of Nothing does not stop
            ' processing; only a workbook flagged Is3xWorkbook does.
            Dim lWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)

            If Not lWorkbook Is Nothing AndAlso lWorkbook.Is3xWorkbook Then
                Exit Sub
            End If

            Connect.ProcessSheetActivate(iSheet)
        End Sub

        Public Sub SheetBeforeDoubleClick(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)

            Dim lWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)
            If Not lWorkbook Is Nothing AndAlso lWorkbook.Is3xWorkbook Then
                Exit Sub
            End If

            ' Events from sheets outside ActiveWorkbookName are ignored. With "Or" all three tests
            ' are evaluated; VB compares a Nothing string as equal to "", so a Nothing name does
            ' not throw here.
            If Not iSheet.Parent.Name = ActiveWorkbookName Or ActiveWorkbookName Is Nothing Or ActiveWorkbookName = "" Then
                Exit Sub
            End If

            ' The incoming cancel value is carried in the parameter object. Writing lParam.Cancel
            ' back to the ByRef argument lets the handler suppress Excel's default double-click
            ' action.
            Dim lParam As ParamDoubleClick = New ParamDoubleClick(iRange, cCancel)
            ProcessUserInteraction(AddressOf Connect.ProcessSheetBeforeDoubleClick, lParam, BExStepType.DoubleClick)
            cCancel = lParam.Cancel

        End Sub

        Public Sub SheetBeforeRightClick(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)

            Dim lWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)

            ' Unlike the other sheet handlers, this one also exits when no workbook object is
            ' found.
            If lWorkbook Is Nothing OrElse lWorkbook.Is3xWorkbook Then
                Exit Sub
            End If

            Try
                If Not iSheet.Parent.Name = ActiveWorkbookName Or ActiveWorkbookName Is Nothing Or ActiveWorkbookName = "" Then Exit Sub
                ' Processing continues only when the workbook's default member, applied to the
                ' clicked range, returns True.
                If Not lWorkbook(iRange) Then Exit Sub

                ' The right-click path reuses ParamDoubleClick to carry the range and cancel flag,
                ' with the RightClick step type.
                Dim lParam As ParamDoubleClick = New ParamDoubleClick(iRange, cCancel)
                ProcessUserInteraction(AddressOf Connect.ProcessSheetBeforeRightClick, lParam, BExStepType.RightClick)
                cCancel = lParam.Cancel
            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub SheetChange(ByVal iSheet As Object, ByVal iRange As Object)

            Dim lWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)

            If Not lWorkbook Is Nothing AndAlso lWorkbook.Is3xWorkbook Then
                Exit Sub
            End If

            Try
                If Not iSheet.Parent.Name = ActiveWorkbookName Or ActiveWorkbookName Is Nothing Or ActiveWorkbookName = "" Then
                    Exit Sub
                End If

                Connect.ProcessSheetChange(iSheet, iRange)
            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub SheetSelectionChange(ByVal iSheet As Object, ByVal iRange As Object)

            Dim lWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)

            If Not lWorkbook Is Nothing AndAlso lWorkbook.Is3xWorkbook Then
                Exit Sub
            End If

            Dim lWorkbookName As String = ""

            Try
                ' Reading the parent workbook name can raise a COMException; that case ends the
                ' handler quietly instead of going to Application_UnhandledException.
                lWorkbookName = iSheet.Parent.Name
            Catch ex As System.Runtime.InteropServices.COMException
                Exit Sub
            End Try

            Try
                If lWorkbookName <> ActiveWorkbookName Or ActiveWorkbookName Is Nothing Or ActiveWorkbookName = "" Then
                    Exit Sub
                End If

                Connect.ProcessSheetSelectionChange(iSheet, iRange)
            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub WorkbookActivate(ByVal iWorkbook As Object)

            Try
                ' The workbook object itself is the parameter, and activation is run as an
                ' OpenWorkbook step.
                ProcessUserInteraction(AddressOf Connect.ProcessWorkbookActivate, iWorkbook, BExStepType.OpenWorkbook)
            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub WorkbookBeforeClose(ByVal iWorkbook As Object, ByRef cCancel As Boolean)
            Try
                ' If an earlier handler has already cancelled the close, nothing is done.
                If cCancel = True Then
                    Exit Sub
                End If

                pSaveClicked = False 'Reset for cases when save is cancelled
                Dim pair As WorkbookNameObjectPair
                pair.Workbook = iWorkbook
                pair.Name = iWorkbook.Name
                ' The add-in application is looked up by workbook name with False; it may be
                ' Nothing for a workbook the add-in does not manage.
                pair.Application = BExExcelApplication.BExApplication(iWorkbook.Name, False)

                'Monitor the expected closing of the windows, therefore disconnect the DM.
                If Not pair.Application Is Nothing Then
                    pair.Application.UnhookDesignMode()
                End If

                ' Connect processes the close only after design mode has been unhooked. It may set
                ' cCancel, which flows back to Excel through the ByRef argument.
                Connect.ProcessWorkbookBeforeClose(iWorkbook, cCancel)

            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub WorkbookBeforeSave(ByVal iWorkbook As Object, ByRef cCancel As Boolean, ByVal iSaveAsUI As Boolean)
            Try
                ' The flag is set before Connect handles the save, so code running during the save
                ' sees it as True. WorkbookBeforeClose resets it.
                pSaveClicked = True
                Connect.ProcessWorkbookBeforeSave(iWorkbook, cCancel, iSaveAsUI)

            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The order is: release the workbook in the application registry, release its COM object,
        ''' dispose the application, then tell Connect the workbook is closed. Nothing is done when
        ''' the lookup with True finds no application for the name.
        ''' </summary>
        Public Sub CloseWorkbookObjects(Optional ByVal iWorkbookName As String = Nothing)
            Try
                If Not BExExcelApplication.BExApplication(iWorkbookName, True) Is Nothing Then
                    Dim lApplication As BExExcelApplication
                    ' The lookup is repeated here rather than reusing the result of the check
                    ' above.
                    lApplication = BExExcelApplication.BExApplication(iWorkbookName, True)

                    BExExcelApplication.ReleaseWorkbok(lApplication.Workbook)
                    ReleaseComObject(lApplication.Workbook)

                    If Not lApplication Is Nothing Then
                        lApplication.Dispose()
                        lApplication = Nothing
                    End If

                    Connect.ProcessWorkbookClosed(iWorkbookName)
                End If

            Catch ex As Exception
                Call Application_UnhandledException(ex)
            End Try
        End Sub


        Private pWorkbooksOpened As New ArrayList

        ''' <summary>
        ''' ReleaseComObject lowers the runtime wrapper's reference count and FinalReleaseComObject
        ''' drops it to zero. Any failure is swallowed. The Finally block forces a garbage
        ''' collection and waits for finalizers on every call, so each release blocks until pending
        ''' finalizers have run.
        ''' </summary>
        Public Sub ReleaseComObject(ByVal iObject As Object)
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(iObject)
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(iObject)
                iObject = Nothing
            Catch ex As Exception
                iObject = Nothing
            Finally
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End Try
        End Sub

    End Class

#End Region

End Class
