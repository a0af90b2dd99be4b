' Switches a workbook between analysis (run) mode and design mode and keeps Excel's application
' settings consistent around those switches and around rendering. Calculation mode lives on the
' pCalculationMode stack. The manual mode pushed in SwitchModeToDesignMode is popped by
' SwitchModeToAnalysisMode or by the design switch's own early exits, and BeforeRender/AfterRender
' bracket each render with the same pair, so pushes and pops must balance. Each switch raises its
' event with Excel events off. The analysis switch then synchronizes and renders depending on the
' connection and refresh support. SetDirty forces formulas mentioning BEX to recalculate.
Imports System.Collections.Generic
Imports System.Collections

Imports System.Threading
Imports Microsoft.Win32

Imports dramevel.bi.et.analyzer.addin.BExThreads
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExApplicationProperties
Imports dramevel.bi.et.analyzer.api.BExItem
Imports dramevel.bi.et.analyzer.api.BExUtil
Imports dramevel.bi.et.constants
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BDC
Imports dramevel.bi.et.Communication.DTP
Imports dramevel.bi.et.Communication.RSR
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.Communication.XML_MDDB.ModelConstants

Partial Public Class BExExcelApplication
    Inherits BExApplication
    ''' <summary>
    ''' Raised by SwitchModeToAnalysisMode while Excel events are disabled, so handlers can change
    ''' the workbook without triggering Excel event callbacks.
    ''' </summary>
    Public Event SwitchToAnalysisMode As SwitchToAnalysisModeEventHandler
    Public Event SwitchToDesignMode As SwitchToDesignModeEventHandler

#Region "Variables"
#End Region


    ''' <summary>
    ''' Always saves the current mode, even when iCalculation is Nothing, so each call needs a
    ''' matching PopCalculationMode; passing Nothing records the mode without changing it.
    ''' </summary>
    Private Sub PushCalculationMode(ByVal iCalculation As Object)
        Dim lOldCalculationMode As Object = Nothing

        lOldCalculationMode = dramevel.bi.et.analyzer.addin.BExConnect.ExcelApplication.Calculation
        pCalculationMode.Push(lOldCalculationMode)

        If iCalculation IsNot Nothing Then
            dramevel.bi.et.analyzer.addin.BExConnect.ExcelApplication.Calculation = iCalculation
        End If
    End Sub
    ''' <summary>
    ''' On an empty stack nothing is popped and Calculation is left unchanged, so an unmatched pop
    ''' is harmless.
    ''' </summary>
    Private Sub PopCalculationMode()
        Dim lOldCalculationMode As Object = Nothing

        If pCalculationMode.Count > 0 Then
            lOldCalculationMode = pCalculationMode.Pop()
        End If

        If lOldCalculationMode IsNot Nothing Then
            dramevel.bi.et.analyzer.addin.BExConnect.ExcelApplication.Calculation = lOldCalculationMode
        End If
    End Sub

    ''' <summary>
    ''' Sets the workbook as dirty for redrawing.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SetDirty()
        Dim lFoundRange As Object
        Dim lRange As Object
        Dim lfirst As Boolean
        Dim lOldEnableEvents As Boolean

        ' Add-in workbooks are skipped entirely.
        If Workbook.isAddin Then Return

        ' Events are turned off so dirtying cells does not fire Excel event handlers, and Saved is
        ' captured because dirtying marks the workbook as changed.
        lOldEnableEvents = BExConnect.ExcelApplication.enableevents
        BExConnect.ExcelApplication.enableevents = False
        Dim lOldSavedState As Boolean = Workbook.Saved ' Preserve the saved state of the workbook
        ' iterate through all worksheets
        For Each lWorksheet As Object In Workbook.Worksheets
            Try

                If lWorksheet IsNot Nothing Then
                    lfirst = True
                    Dim lReferenceCellAddress As String = ""
                    ' Protected sheets are searched across their whole used range; other sheets
                    ' only in formula cells. A sheet with no formula cells makes SpecialCells
                    ' raise a COMException, which the Catch below absorbs before the loop moves to
                    ' the next sheet.
                    If lWorksheet.ProtectContents Then
                        lRange = lWorksheet.UsedRange
                    Else
                        ' perform the search only within the cells containing formulas
                        lRange = lWorksheet.cells.specialcells(cxlCellTypeFormulas, cxlExtraSpecial)
                    End If
                    If lRange IsNot Nothing Then
                        ' Case-insensitive search for "BEX" anywhere inside a cell's formula text.
                        lFoundRange = lRange.Find(What:="BEX", LookIn:=cxlFormula, LookAt:=cxlPart, MatchCase:=False)

                        If lFoundRange IsNot Nothing Then
                            ' Large ranges are dirtied in one call instead of match by match; e.g.
                            ' 250 formula cells dirties the whole range, 40 cells walks each
                            ' match.
                            If lRange.Count > 100 Then
                                lRange.dirty()
                            Else
                                ' Find/FindNext wrap around, so the loop ends when the search
                                ' returns to the first match's address; e.g. matches A1 and C3: A1
                                ' recorded, A1 dirtied, C3 dirtied, next is A1 again, stop.
                                Do Until lFoundRange Is Nothing OrElse lFoundRange.address = lReferenceCellAddress

                                    Try
                                        If lfirst Then
                                            lReferenceCellAddress = lFoundRange.Address
                                            lfirst = False
                                        End If
                                    Catch ex As System.Runtime.InteropServices.COMException
                                    End Try

                                    lFoundRange.dirty()

                                    Try
                                        lFoundRange = lRange.findnext(lFoundRange)
                                    Catch ex As System.Runtime.InteropServices.COMException
                                        Continue Do
                                    End Try

                                Loop
                            End If
                        End If
                    End If
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                Workbook.Saved = lOldSavedState 'restore the value of Saved that was saved before the value of enableevents was changed to False, otherwise, closing workbook after undo will ocure the question if the user wants to save the workbook.
            End Try
        Next
        ' Saved and event state are restored after all sheets, so the recalculation does not leave
        ' the workbook flagged as modified.
        Workbook.Saved = lOldSavedState
        BExConnect.ExcelApplication.enableevents = lOldEnableEvents
    End Sub

    ''' <summary>
    ''' This method switches to Analysismode (runmode)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SwitchModeToAnalysisMode()
        ' Switches to analysis mode, then refreshes and renders only when connected; otherwise
        ' Synchronize is cleared and nothing is rendered.
        Dim lOldScreenUpdating As Boolean
        Dim lOldEnableEvents As Boolean
        Dim lOnlineDataProviders As ArrayList
        Dim lOfflineItems As ArrayList
        Dim lItem As BExItem
        Dim lDataProvider As BExDataProvider

        BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToAnalysisMode", False)
        BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToAnalysisMode - Switch", False)

        ' Design-mode window procedure hooks are removed before the mode flag changes.
        UnhookDesignMode()
        Properties.ApplicationMode = BExApplicationMode.bxcApplicationModeAnalysis
        For Each lWindow As Object In Workbook.windows
            Try
                ' Workbooks loaded from the server or the default workbook show their Description
                ' as window caption; others show the file name.
                If Me.LoadedFromServer Or Me.IsDefaultWorkbook Then
                    lWindow.Caption = Me.Description
                Else
                    lWindow.Caption = Workbook.name
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
        Next

        If Properties.AllowDragAndDrop Then
            pDragAndDropProcessor.Hook()
        End If

        ' Cleared on every switch to analysis, so the next design switch runs
        ' CheckAndProcessPasswordValidation with the flag false.
        PasswordValidated = False
        ' Set for the whole switch and cleared only after synchronize and render finish at the end
        ' of this method.
        pCurrentlySwitchingToRuntimeMode = True

        lOldScreenUpdating = BExConnect.ExcelApplication.Screenupdating
        BExConnect.ExcelApplication.Screenupdating = False

        lOldEnableEvents = BExConnect.ExcelApplication.EnableEvents
        BExConnect.EnableEvents = False
        ClearDeletedItems()
        RaiseEvent SwitchToAnalysisMode()
        BExConnect.EnableEvents = lOldEnableEvents

        BExConnect.ExcelApplication.Screenupdating = lOldScreenUpdating
        ' Pops the manual calculation mode pushed when design mode was entered.
        PopCalculationMode()
        BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToAnalysisMode - Switch")

        BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToAnalysisMode - Syncrhonize and Update", False)
        If CommunicationFactory.Connected Then
            If BExUtil.CheckServerSingleDPRefresh() Then
                lOnlineDataProviders = New ArrayList
                lOfflineItems = New ArrayList '' marks all items on local datastorage for update

                ' Items whose provider is Online go to lOfflineItems; providers that are not
                ' Online are added to lOnlineDataProviders once each, e.g. three items sharing one
                ' such provider yield one entry. Items without a provider are ignored.
                For Each lItem In Items
                    If lItem.DataProvider IsNot Nothing Then
                        If lItem.DataProvider.Online Then
                            lOfflineItems.Add(lItem)
                        Else
                            If Not lOnlineDataProviders.Contains(lItem.DataProvider) Then
                                lOnlineDataProviders.Add(lItem.DataProvider)
                            End If
                        End If
                    End If
                Next

                ' Without single-provider refresh, each collected provider is refreshed through
                ' its executer and the whole workbook is rendered; with it, only the collected
                ' items are rendered, or everything when none were collected.
                If Not Properties.SupportSingleDataProviderRefresh Then
                    For Each lDataProvider In lOnlineDataProviders
                        Dim lProccessDataProviderRefreshExecuter As ProcessDataProviderRefreshExecuter
                        lProccessDataProviderRefreshExecuter = New ProcessDataProviderRefreshExecuter(lDataProvider)
                        lProccessDataProviderRefreshExecuter.Execute()
                    Next

                    Synchronize = True
                    Render(Nothing, BExRenderMode.bxcRenderModeDefault, Nothing)

                Else

                    Synchronize = True
                    If lOfflineItems.Count > 0 Then
                        Render(lOfflineItems, BExRenderMode.bxcRenderModeDefault, Nothing)
                    Else
                        Render(Nothing, BExRenderMode.bxcRenderModeDefault, Nothing)
                    End If
                End If
            Else
                ' When the server check fails, a full render is done without classifying items.
                Synchronize = True
                Render(Nothing, BExRenderMode.bxcRenderModeDefault, Nothing)
            End If
        Else
            Synchronize = False
        End If
        BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToAnalysisMode - Syncrhonize and Update")
        pCurrentlySwitchingToRuntimeMode = False

        BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToAnalysisMode")

    End Sub

    ''' <summary>
    ''' This method switches to Designmode
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function SwitchModeToDesignMode() As Boolean
        ' Returns False when password validation, server state, plan value transfer or repository
        ' sheet attachment fails. If LogOn leaves no connection, no Return is reached and the
        ' Boolean default False is returned.
        Dim lOldScreenUpdating As Boolean

        BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToDesignMode", False)

        If Not CheckAndProcessPasswordValidation() Then
            Return False
        End If
        ' Login
        BExConnect.LogOn()

        If CommunicationFactory.Connected Then
            lOldScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
            ' Calculation stays manual for all of design mode. It is restored by the
            ' PopCalculationMode in SwitchModeToAnalysisMode, or below when the switch stops.
            PushCalculationMode(cxlManual)
            BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToDesignMode - Synchronize and Update", False)
            Dim lRender As Boolean = False

            ' Without server state, the optimized option synchronizes everything. Otherwise only
            ' data provider states are synchronized, and the switch aborts if state still does not
            ' exist, popping the calculation mode it pushed.
            If Not ServerStateExists Then
                If isActiveANA_DESIGNMODE_OPT Then
                    SynchronizeApplication(True, BExSynchronizationMode.bxcSynchronizationModeAll)
                Else
                    SynchronizeApplication(True, BExSynchronizationMode.bxcSynchronizationModeDataProviderStates)
                    If Not ServerStateExists Then
                        PopCalculationMode()
                        Return False
                    End If
                End If
            End If

            ' Variables are submitted only once, when the version check passes, state exists and
            ' they are not yet submitted. And evaluates both operands.
            If (BExUtil.CheckServerVersion("70013") And ServerStateExists) And VariableContainer.Submitted = False Then
                VariableContainer.SubmitVariables(False, False)
            End If

            If Not CheckPlanValuesTransferred(True) Then
                PopCalculationMode()
                Return False
            End If

            ' With the optimized option a render is never done here; otherwise it follows the
            ' Synchronize flag.
            If Not isActiveANA_DESIGNMODE_OPT Then
                lRender = Synchronize
            End If

            If lRender Then
                Render(Nothing, BExRenderMode.bxcRenderModeDefault, Nothing)
            End If
            BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToDesignMode - Synchronize and Update")
            BExUtil.BExTrace.StartTrace("BExExcelApplication.SwitchToDesignMode - Switch", False)
            BExConnect.ExcelApplication.ScreenUpdating = False

            Unprotect()

            ClearDeletedItems()

            ' Sheet state stored here is restored on both the failure path and the success path
            ' below.
            InitializeAndStoreSheetState()

            ' A COMException while attaching the repository sheet is only traced; the switch
            ' continues.
            Try
                If RepositorySheet Is Nothing Then
                    If Not AttachRepositorySheet(True) Then
                        RestoreSheetState(String.Empty, Nothing)
                        BExConnect.ExcelApplication.ScreenUpdating = lOldScreenUpdating
                        PopCalculationMode()
                        Return False
                    End If
                End If

            Catch ex As System.Runtime.InteropServices.COMException
                Trace.WriteLine("BExExcelApplication.New: " + ex.Message)
            End Try

            ' The mode is set before SwitchToDesignMode is raised, so handlers already see design
            ' mode.
            Properties.ApplicationMode = BExApplicationMode.bxcApplicationModeDesign

            Dim lEvents As Boolean = BExConnect.ExcelApplication.enableevents
            BExConnect.EnableEvents = False
            RaiseEvent SwitchToDesignMode()
            BExConnect.EnableEvents = lEvents
            ' Drag and drop is only active in analysis mode, where it is hooked again when
            ' AllowDragAndDrop is set.
            pDragAndDropProcessor.Unhook()

            HookWMQForDesignMode() 'hooking in designmode (no runtime mode)


            RestoreSheetState(String.Empty, Nothing)

            BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToDesignMode - Switch")
            BExConnect.ExcelApplication.ScreenUpdating = lOldScreenUpdating
            BExUtil.BExTrace.EndTrace("BExExcelApplication.SwitchToDesignMode")
            Return True
        End If
    End Function

    ''' <summary>
    ''' Wraps an RFC exception and its message table in a BExConnectionLostException and throws it,
    ''' so callers never get a return.
    ''' </summary>
    Friend Shared Sub ThrowConnectionLostException(ByVal iException As BExRfcException, ByVal itMessage As RSR_XLS_RFC.BICS_PROV_T_MESSAGE)
        Throw New BExApplication.BExConnectionLostException(iException, itMessage)
    End Sub

#Region "Main Window Edit"


#Region "Design Mode"

    ''' <summary>
    ''' Restores each window's original procedure recorded in pWindowList (key 0 skipped), then
    ''' resets the list and flag, so a second call does nothing.
    ''' </summary>
    Friend Sub UnhookDesignMode()
        Dim lHandle As Integer

        Trace.WriteLine("BExExcelApplication.UnhookDesignMode: Hooked=" + DragAndDropProcessor.IsHooked.ToString())

        If pIsHookedInDesignedMode Then

            If pWindowList IsNot Nothing Then
                For Each lId As Integer In pWindowList.Keys
                    If lId <> 0 Then

                        Dim lWindowData As WindowProcedureTuple = CType(pWindowList.Item(lId), WindowProcedureTuple)
                        lHandle = BExWinAPI.SetWindowLongFromPointerW(lWindowData.Handle, BExWinAPI.cGWL_WNDPROC, lWindowData.OriginalProcedure)
                        Trace.WriteLine("BExExcelAppliction.UnHookDesignMode: Unhooking Handle " + lWindowData.Handle.ToString("X") + "Application: " + WorkbookName + " in Thread: " + System.Threading.Thread.CurrentThread.Name)
                    End If
                Next
            End If

            pWindowList = New Hashtable
            Trace.Flush()
            pIsHookedInDesignedMode = False

            Trace.WriteLine("BExExcelApplication.UnhookDesignMode: Hooked=" + DragAndDropProcessor.IsHooked.ToString())
        End If
    End Sub

#End Region

#End Region

#Region "StyleSheet"

    ''' <summary>
    ''' Only styles for which IsBexStyle is true feed the theme.
    ''' </summary>
    Friend Sub UpdateThemeFromCurrentStyles(ByVal iTheme As BExTheme)
        For Each lStyle As Object In Workbook.styles
            If IsBexStyle(lStyle.Name) Then
                UpdateThemeFromStyle(iTheme, lStyle)
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Forces manual calculation for the duration of a render; AfterRender pops it, so the two must
    ''' always run in pairs.
    ''' </summary>
    Protected Overrides Sub BeforeRender()
        BeforeRenderCommon()

        ' Switch calculation mode to Manual
        PushCalculationMode(cxlManual)

        ' Clear coloumn widths 
        pColumnWidth.Clear()
    End Sub

    ''' <summary>
    ''' Restores the calculation mode saved by BeforeRender.
    ''' </summary>
    Protected Overrides Sub AfterRender()
        AfterRenderCommon()

        ' Reset calculation mode
        PopCalculationMode()
    End Sub

End Class
