Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.common

Partial Public Class BExExcelApplication
    Inherits BExApplication
    Public Shadows Event ButtonClick As ButtonClickEventHandler
    Public Shadows Event SheetBeforeRightClick As SheetBeforeRightClickEventHandler
    Public Shadows Event SheetChanged As SheetChangedEventHandler
    Public Shadows Event F4ValueHelp As F4ValueHelpEventHandler
    Public Shadows Event SelectionChanged As SelectionChangedEventHandler
    Public Shadows Event DoubleClick As DoubleClickEventHandler

    'Removes the VBA project from the workbook
    Public Sub RemoveVBACode()
        Dim lxBExInterfaceModuleItem, lxBexApiItem As Object
        'Removes the BExInterface code module from the workbook
        Try
            ' Each removal has its own Try, so a missing or failing module does not stop removal
            ' of the reference. Failures are only traced and never reported to the caller.
            lxBExInterfaceModuleItem = Workbook.VBProject.VBComponents("BExInterfaceModule")
            Workbook.VBProject.VBComponents.Remove(lxBExInterfaceModuleItem)
        Catch je As IndexOutOfRangeException
            'Module not found
            Trace.WriteLine("BExExcelApplication.RemoveVBACode: Macros not found")
        Catch ce As COMException
            Trace.WriteLine("BExExcelApplication.RemoveVBACode: ComException")
        End Try

        'Removes the bexapi reference from the workbook
        Try
            lxBexApiItem = Workbook.VBProject.References(cBexApiTlbName)
            Workbook.VBProject.References.Remove(lxBexApiItem)
        Catch je As IndexOutOfRangeException
            'Reference not found
            Trace.WriteLine("BExExcelApplication.RemoveVBACode: Reference not found")
        Catch ce As COMException
            Trace.WriteLine("BExExcelApplication.RemoveVBACode: ComException2")
        End Try
    End Sub

    Public Function RefreshWithVarTable(ByVal iVarTable As DataTable) As Boolean
        Dim lOldCulture As Globalization.CultureInfo

        ' Variables from the table are applied under SpecialCultureInfo. The thread culture and
        ' ProcessVariableOnRefresh are put back afterwards. The function always returns True.
        lOldCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo

        Dim oldProcessVariables As Boolean = Properties.ProcessVariableOnRefresh

        Properties.ProcessVariableOnRefresh = True
        ' The default variant and the variant name are cleared before the table's variables are
        ' set.
        Me.VariantUseDefault = False
        Me.VariantToUse = ""
        Me.SetVariables(iVarTable, BExVariables.BExStateMode.eInput, "")

        ' Without RefreshWBOnOpen, the variables are set but nothing is rendered.
        If Properties.RefreshWBOnOpen Then
            MyBase.Synchronize = True
            MyBase.Render(Nothing, BExRenderMode.eNormal, Nothing)
        End If

        Properties.ProcessVariableOnRefresh = oldProcessVariables
        System.Threading.Thread.CurrentThread.CurrentCulture = lOldCulture
        Return True
    End Function

    Public Sub ShowMessages()
        Dim lMessage As System.Windows.Forms.Form
        lMessage = New BExMessagePopup(MyBase.Messages)
        lMessage.ShowDialog()
    End Sub

    Public Sub RaiseBeforeRightClick(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRange As Object, ByRef eCancel As Boolean)
        Dim lOldScreenUpdate As Boolean
        Try
            'Check if called from The Correct workbook
            If iWorkbookName = Workbook.Name Then
                lOldScreenUpdate = BExConnect.ExcelApplication.ScreenUpdating
                If Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.eWorkbook Then
                    BExConnect.ExcelApplication.ScreenUpdating = False
                End If
                RaiseEvent SheetBeforeRightClick(iSheetName, iRange, eCancel)
                If Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.eWorkbook Then
                    BExConnect.ExcelApplication.ScreenUpdating = lOldScreenUpdate
                End If
            End If
        Catch ex As Exception
            ' Any handler exception is wrapped as "CriticalProgramError", with the original kept
            ' as InnerException.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Public Sub RaiseButtonClick(ByVal iWorkbookName As String, ByVal iButtonName As String)
        Try
            'Check if called from The Correct workbook
            If iWorkbookName = Workbook.Name Then
                RaiseEvent ButtonClick(iButtonName)
            End If
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Public Sub RaiseDoubleClick(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String, ByRef cCancel As Boolean)
        Dim lWorkBook As String
        Try
            ' Hook runs before the workbook check, so it runs for events from every workbook.
            BExStatusBar.Hook()
            lWorkBook = CStr(Workbook.Name)
            If iWorkbookName = lWorkBook Then
                RaiseEvent DoubleClick(iSheetName, iRangeAddress, cCancel)
            End If
            'Handlers can cancel at DoubleClick event
            If Not cCancel Then
                'for all BEx Workbooks - not all Workbooks
                RaiseEvent F4ValueHelp(iSheetName, iRangeAddress, cCancel)
            End If
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Public Sub RaiseSelectionChange(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
        Try
            BExStatusBar.Hook()
            'Check if called from The Correct workbook
            If iWorkbookName = Workbook.Name Then
                RaiseEvent SelectionChanged(iSheetName, iRangeAddress)
            End If
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    Public Sub RaiseSheetChange(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
        Try
            'Check if called from The Correct workbook
            If iWorkbookName = Workbook.Name Then
                RaiseEvent SheetChanged(iSheetName, iRangeAddress)
            End If
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub


    Public Sub RaiseSubmitClick(ByVal iWorkbookName As String, ByVal iCheckboxName As String)

    End Sub

    'Check if plan data exists on workbooklevel and on dataprovider level, return result in message area
    Public Shared Function PlanValuesExist(ByVal ctMSG As BExMessages) As Boolean
        ' Stops at the first workbook with buffered data or a pending change in any of its data
        ' providers; only that workbook gets warning 017. Error 018 is added only when the result
        ' is True.
        Dim lWB As BExExcelApplication
        Dim lprovider As BExDataProvider
        Dim lResult As Boolean = False 'initial no data found

        'search for changed lines
        For Each lWB In psDic.Values
            If lWB.BufferContainsData Then
                lResult = True
            End If
            If Not lResult Then
                For Each lprovider In lWB.DataProviders
                    If Not lprovider.ChangeLog Is Nothing Then
                        If lprovider.ChangeLog.PendingChange Then lResult = True
                    End If
                    If lResult Then Exit For
                Next
            End If
            If lResult Then
                ctMSG.AddNetMessage(BExAddInTexts.TheWorkbookContainsUnsavedPlanValues(lWB.Description), BExMessage.MessageType.eWarning, "", "017", "RSR_EXCEL_RUNTIME_DE", False, lWB.Description, "", "", "")
                Exit For
            End If
        Next

        If lResult Then
            ctMSG.AddNetMessage(BExAddInTexts.StartOfQueryDesignerNotPossible, BExMessage.MessageType.eError, "", "018", "RSR_EXCEL_RUNTIME_DE", False, "", "", "", "")
        End If

        Return lResult
    End Function

    'Check if plan data exists, eventually asking the user if he/she wants to process the plan data
    Friend Function ConfirmPopupToSavePlanValues() As Boolean
        Dim lprovider As BExDataProvider
        Dim lDoConfirm As Boolean

        ' During precalculation nothing is asked, and the result counts as confirmed.
        If Precalculation Then
            Return True
        End If

        For Each lprovider In DataProviders
            If Not lprovider.ChangeLog Is Nothing Then
                If lprovider.ChangeLog.PendingChange Then lDoConfirm = True
            End If
        Next

        'Ask the user if he/she wants to process it
        If ((Communication.CommunicationFactory.Connected And BufferContainsData) Or lDoConfirm) Then
            'If the flag NO_PLAN_POPUP = X is set
            'then do not do anything
            If BExUtil.CheckServerFlag("NO_PLAN_POPUP", "X", True) Then
                Return True
            End If
            'Confirm if the user wants to process the plan data
            Dim lForm As BExHwindConfirmStep
            lForm = New BExHwindConfirmStep
            ' Any dialog result other than OK or Cancel falls through to True.
            Select Case lForm.ShowDialog
                Case System.Windows.Forms.DialogResult.OK
                    'The plan data is to be processed.
                    Return True
                Case System.Windows.Forms.DialogResult.Cancel
                    'The plan data is not to be processed.
                    Return False
            End Select
        End If
        Return True
    End Function

    Friend Sub AssignWorkbookToRole()
        Dim ctOSProv As BExOpenSaveServices.IOSServicesProvider = Nothing
        'Do not update the workbook if it was not loaded from the server
        If Not BExApplication(BExConnect.ActiveWorkbookName, True).LoadedFromServer Then
            Exit Sub
        End If
        ctOSProv = BExOpenSaveServices.OSServicesFactory.GetOpenSaveServicesProvider(BExOpenSaveServices.OSDataProvType.eServer)
        ' Any non-zero B4HanaMode value counts as B4HANA.
        ctOSProv.B4HANA = CUInt(Communication.CommunicationFactory.SAPConnection.B4HanaMode) <> 0
        'Do not set the workbook to role if the user does not have permissions
        If Not ctOSProv.UserHasAssignedPFCGRoles Then
            Exit Sub
        End If
        ctOSProv.CreateObjectRefInFolder(BExObjects.BExObjectType.eWorkbook, pWorkbookID, Description, BExOpenSaveServices.OSFolderView.eQueryRole, Nothing, "", Nothing)
    End Sub

    Private Function CanWorkbookBeSavedInServer(Optional ByVal iB4HanaCheck As Boolean = False) As Boolean
        Dim iResult As Boolean = True
        Dim lExcelVersionMessage As String

        'Check if the server supports the workbook format
        If Not IsXlsWorkbookFormat() Then
            If Not Communication.CommunicationFactory.SAPConnection.CheckServerVersion("70015") Then
                ' Substring(1) drops the leading dot, e.g. ".xlsm" becomes "xlsm" for the message
                ' parameter.
                Dim lExtension As String = GetExcelExtension().Substring(1)
                Messages.AddRenderMessage(BExAddInTexts.WBFormatNotSupportedByServer(lExtension), BExMessage.MessageType.eError, "", "300", "RSR_EXCEL_RUNTIME", True, lExtension, "", "", "")
                iResult = False
            End If
        End If

        'Check if the format can be saved by the Excel version
        Dim lFileFormat As String = CStr(Me.FileFormat)
        lExcelVersionMessage = CanWBFormatBeSavedWithExcelVersion(lFileFormat)
        If lExcelVersionMessage Is Nothing Then
        Else
            Messages.AddRenderMessage(lExcelVersionMessage, BExMessage.MessageType.eError, "BExExcelApplication", "302", "RSR_EXCEL_RUNTIME", True, lFileFormat, "", "", "")
            iResult = False
        End If

        If iB4HanaCheck Then
            If Communication.CommunicationFactory.SAPConnection.B4HanaMode = Communication.BExSAPConnection.B4HanaModeValues.eActive AndAlso _
                    Not Communication.CommunicationFactory.SAPConnection.IsTlogoSupported("XLWB") Then
                'Write error message: B4HANA object cannot be saved.
                Messages.AddRenderMessage(BExAddInTexts.B4HanaModeActionCanceled, BExMessage.MessageType.eError, "", "030", "RSB4HANA", True, "", "", "", "")
                Messages.AddRenderMessage(BExAddInTexts.B4HanaModeObjectCannotBeSaved("XLWB"), BExMessage.MessageType.eWarning, "", "032", "RSB4HANA", True, "XLWB", "", "", "")
                iResult = False
            End If
        End If
        Return iResult
    End Function

    Private Shared Function CanExcelSupportWorkbookFormat(ByVal iExcelExtension As String) As String
        ' Before version 12 only ".xls" is accepted. The comparison is exact and case-sensitive.
        If BExConnect.ExcelVersion < 12 AndAlso Not iExcelExtension.Equals(cXLS) Then
            Return BExAddInTexts.WBFormatNotSupportedByExcel(iExcelExtension)
        End If
        Return Nothing
    End Function

    Private Shared Function CanWBFormatBeSavedWithExcelVersion(ByVal iFileFormat As String) As String
        ' From Excel version 12 on, xlExcel9795 cannot be saved. Older versions accept every
        ' format here.
        If BExConnect.ExcelVersion >= 12 Then
            If iFileFormat = BExExcelApplication.ExcelFileFormat.xlExcel9795 Then
                Return BExAddInTexts.WBFormatCanNotBeSavedByExcel("xlExcel9795")
            End If
        End If
        Return Nothing
    End Function

    Public Function IsXlsWorkbookFormat() As Boolean
        Dim ctFileFormatApiValue As Object = Workbook.FileFormat
        'If the file is in one of the newer Excel formats, return false.
        If (ctFileFormatApiValue = ExcelFileFormat.xlExcel12) OrElse _
                (ctFileFormatApiValue = ExcelFileFormat.xlOpenXMLWorkbookMacroEnabled) OrElse _
                (ctFileFormatApiValue = ExcelFileFormat.xlOpenXMLWorkbook) Then Return False
        'Special check for .xlsm files which have been saved from other applications.
        If Workbook.FileFormat = -2146826246 Then
            ' The extension is taken from the last "." and lowercased. A name without a dot makes
            ' Substring(-1) throw ArgumentOutOfRangeException.
            Dim lWorkbookExtension As String = CStr(Workbook.Name).Substring(CStr(Workbook.Name).LastIndexOf(".")).ToLower
            If lWorkbookExtension <> cXLSM AndAlso lWorkbookExtension <> cXLSX AndAlso lWorkbookExtension <> cXLSB Then
            Else
                Return False
            End If
        End If
        Return True
    End Function

    'Get the file extension for an extension code.
    Private Shared Function GetWorkbookExtensionFromCode(ByVal iExtensionCode As String) As String

        ' Inverse of GetWorkbookExtensionCode. For example, xlExcel12 gives "02", which maps back
        ' to ".xlsb". Any other code, including "00", gives ".xls".
        Select Case iExtensionCode
            Case "02"
                Return cXLSB
            Case "01"
                Return cXLSM
            Case "03"
                Return cXLSX
            Case Else
                Return cXLS
        End Select
    End Function

    'Get the extension code for the current file format.
    Private Function GetWorkbookExtensionCode() As String
        Dim iFileFormat As Object
        Dim lResult As Boolean
        iFileFormat = Workbook.FileFormat
        ' This mapping must stay in step with GetWorkbookExtensionFromCode.
        lResult = (iFileFormat = ExcelFileFormat.xlExcel12)
        If lResult Then Return "02"
        lResult = (iFileFormat = ExcelFileFormat.xlOpenXMLWorkbookMacroEnabled)
        If lResult Then Return "01"
        lResult = (iFileFormat = ExcelFileFormat.xlOpenXMLWorkbook)
        If lResult Then Return "03"
        Return "00"
    End Function

    Friend Sub BeforeUserInteraction(Optional ByVal iClearMessages As Boolean = True)
        Dim lprovider As BExDataProvider
        ' clear all messages

        If Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.eInAddin And iClearMessages Then
            Messages.ClearAll()
        End If

        'Reset Pending changes check to prevent message at bookingitems in case there are new dataerror lines

        For Each lprovider In Me.DataProviders
            If Not lprovider.ChangeLog Is Nothing Then
                lprovider.ChangeLog.ResetNewLinesAsked()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Event procedure, which is called, when a workbook is closed by the user.
    ''' </summary>
    Friend Shared Sub CloseWorkbook(ByVal iWorkbook As Object, ByRef cCancel As Boolean)
        ' Only workbooks registered in psDic are handled, and cCancel is never changed. If the
        ' file format differs from the one remembered in pFileFormat, the workbook is marked
        ' unsaved so Excel asks to save on close. The new format is then stored, so the same
        ' format change triggers this only once.
        If psDic.Contains(iWorkbook) Then
            With BExApplication(iWorkbook.Name, True)
                If .pFileFormat <> iWorkbook.fileformat Then
                    iWorkbook.saved = False
                    .pFileFormat = iWorkbook.fileformat
                Else
                End If
            End With
        Else
        End If
    End Sub

    Friend Sub ClearDeletedItems()
        Dim lOldEnableEvents As Boolean
        Dim lItem As BExExcelItem
        lOldEnableEvents = BExConnect.ExcelApplication.EnableEvents
        ' Excel events are switched off while items are deleted, so the deletions do not raise
        ' sheet events back into the add-in. The previous setting is restored afterwards.
        BExConnect.ExcelApplication.EnableEvents = False
        For Each lItem In Items
            If lItem.IsDeleted Then
                Items.Delete(lItem.Name)
            End If
        Next
        BExConnect.ExcelApplication.EnableEvents = lOldEnableEvents
    End Sub

    Friend Function DataProviderForActiveCell() As BExDataProvider
        Dim lxRange As Object
        Dim lFormula As String
        Dim lDP As BExDataProvider

        Dim lCount As Integer = 0
        Dim lProvider As BExDataProvider = Nothing

        'If the activeItem is defined, get the corresponding data provider
        If Not ActiveItem Is Nothing AndAlso Not ActiveItem.DataProvider Is Nothing Then
            Return ActiveItem.DataProvider
        End If

        ' ActiveCell always belongs to the active workbook, so the cell lookup only applies when
        ' this workbook is the active one.
        If BExConnect.ActiveWorkbookName <> Workbook.Name Then Return Nothing

        ' Failures reading the active cell or its formula count as no provider found, not as
        ' errors.
        Try
            lxRange = BExConnect.ExcelApplication.ActiveCell
        Catch e As COMException
            Return Nothing
        End Try
        'Get the formula. If no cell, return nothing
        If lxRange Is Nothing Then Return Nothing
        Try
            lFormula = CStr(lxRange.Formula)
        Catch e As COMException
            Return Nothing
        End Try
        For Each lDP In DataProviders
            'Find the providers that match the formula
            If lFormula.IndexOf(lDP.Name) <> -1 Then
                lProvider = lDP
                lCount += 1
            End If
        Next
        If lCount = 1 Then
            Return lProvider
        Else
            'If no data providers were found or more than one , return nothing
            Return Nothing
        End If
    End Function

#Region "Column Width"
    Friend Sub EnsureColumnWidth()
        Dim i As Integer
        Dim lrc As RangeColumnWidth
        Dim lxRange As Object
        Dim lHidden As Boolean

        For i = 0 To pColumnWidth.Count - 1
            lrc = CType(pColumnWidth.Item(i), RangeColumnWidth)
            Try
                lxRange = BExRange.GetRange(Workbook.Name, lrc.WorksheetName, lrc.RangeAddress)
                ' The hidden state is read before the width change and written back afterwards, so
                ' changing the width leaves the column's visibility as it was.
                lHidden = lxRange.EntireColumn.Hidden
                ' Widths are only increased, never reduced, so a column the user widened keeps its
                ' width.
                If lxRange.ColumnWidth < lrc.ColumnWidth Then
                    lxRange.ColumnWidth = lrc.ColumnWidth
                End If
                lxRange.EntireColumn.Hidden = lHidden
            Catch e As COMException
                ' An entry whose range cannot be resolved is traced and skipped, so the remaining
                ' entries are still restored.
                Trace.WriteLine("BExExcelApplication.EnsureColumnWidth-01:" & e.Message)
            End Try

        Next

    End Sub
#End Region

End Class
