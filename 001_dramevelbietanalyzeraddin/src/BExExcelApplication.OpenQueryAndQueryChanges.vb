Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExApplication
Imports dramevel.bi.et.BExOpenSaveServices

Partial Public Class BExExcelApplication
    Inherits dramevel.bi.et.analyzer.api.BExApplication

#Region "Open Query/Workbook"
    ' the default behaviour is, placing the new query at cell A1.
    ' This function will only be called via the add in user interface

    ''' <summary>
    ''' Opens a completely new query out of the workbook window
    ''' </summary>
    ''' <param name="iObjectDescription">Possibility given to the caller to open a specific query.
    ''' In case the OSObjectInformation object is empty, still the Open Query Dialog is opened for the user's input.</param>
    ''' <param name="iRRIVariableName">Name of the jump target (Jump target functionality)</param>
    ''' <param name="iRRIVariableValue">Paramters assigned to this target (Jump target functionality)</param>
    ''' <remarks></remarks>
    Friend Shared Sub OpenQuery(ByVal iObjectDescription As OSObjectInformation, Optional ByVal iRRIVariableName As String = "", Optional ByVal iRRIVariableValue As String = "")

        BExConnect.LogOn()


        If Not CommunicationFactory.Connected Then
            Trace.WriteLine("BExExcelApplication.OpenQuery: Not Connected")
            Exit Sub
        End If

        Dim selectedObjectInformation As OSObjectInformation

        Dim lQueryParameter As New BExParameter

        ' An empty technical name means no object was given, so the Open Query dialog is shown
        ' instead.
        If iObjectDescription.ObjTechName = "" Then
            'display the Open Query Dialog
            Dim osOpenResult As OSOpenResult
            ' Every exit after this point must set the cursor back. The connection-lost branch
            ' resets it itself before it leaves.
            BExConnect.ExcelApplication.Cursor = 2 ' xlWait
            Try
                osOpenResult = BExHelpWindows.OpenQuery(True)
            Catch excException As BExApplication.BExConnectionLostException
                Dim lCLException As New BExServerError(excException)
                lCLException.ShowDialog()
                BExConnect.ExcelApplication.Cursor = -4143 ' xlDefault
                Exit Sub
            End Try
            BExConnect.ExcelApplication.Cursor = -4143 ' xlDefault
            If osOpenResult Is Nothing Then
                'The Open Query dialog returned nothing
                'This is to be seen as direct responce to the user pressing the Cancel
                Exit Sub
            End If
            selectedObjectInformation = osOpenResult.SelectedObjectInfo
            ' Only objects picked in the dialog are recorded in the user settings. A passed-in
            ' description is not added.
            BExUserSettings.AddObject(selectedObjectInformation)
        Else
            selectedObjectInformation = iObjectDescription
        End If

        Select Case selectedObjectInformation.ObjType
            Case BExObjects.BExObjectType.Query
                lQueryParameter.Add("QUERY", selectedObjectInformation.ObjTechName)
                lQueryParameter.Add("INFOCUBE", selectedObjectInformation.AttributeKey)
                lQueryParameter.Add("GENUNIID", selectedObjectInformation.ObjKey)

            Case BExObjects.BExObjectType.View
                lQueryParameter.Add("VIEWNM", selectedObjectInformation.ObjTechName)
            Case BExObjects.BExObjectType.AnalysisDefinition
                lQueryParameter.Add("VIEWNM", selectedObjectInformation.ObjTechName)

            Case BExObjects.BExObjectType.CompositeProvider
                Dim lQueryName As String
                Select Case selectedObjectInformation.SubObjType
                    Case BExObjects.BExObjectType.InfoSet
                        ' The query name is the technical name with a prefix that depends on the
                        ' subtype. For technical name "ABC", an InfoSet gives QUERY "!!IABC" and
                        ' INFOCUBE "ABC".
                        lQueryName = "!!I" & selectedObjectInformation.ObjTechName
                    Case Else
                        lQueryName = "!!A" & selectedObjectInformation.ObjTechName
                End Select
                lQueryParameter.Add("QUERY", lQueryName)
                lQueryParameter.Add("INFOCUBE", selectedObjectInformation.ObjTechName)
            Case Else
                ' Unsupported object types throw before any parameter is sent or any thread is
                ' started.
                Throw New Exception("Invalid Object to open: " & selectedObjectInformation.ObjType.ToString())
        End Select

        ' The RRI entries are always sent, as empty strings when the caller passed none.
        lQueryParameter.Add("RRI_VARIABLE_NAME", iRRIVariableName)
        lQueryParameter.Add("RRI_VARIABLE_VALUE", iRRIVariableValue)
        lQueryParameter.Add("DISPLAY_QUERY_DESCRIPTION", selectedObjectInformation.ObjText)
        BExThreads.Execute(New BExThreads.ProcessParameterSubExecuter(AddressOf OpenQueryThreaded, lQueryParameter), True, True)
        ' This trace is written after the threaded open has been handed to BExThreads.
        Trace.WriteLine(" Query ID: " & selectedObjectInformation.ObjTechName)

    End Sub

    ''' <summary>
    ''' Creates a completely new workbook out of Excel (server based)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Shared Sub OpenWorkbook()
        Dim lWorkbookId As String
        Dim lWorkbookParameters As String = ""
        Dim lWorkbookTitle As String = ""
        Trace.WriteLine("BExExcelApplication.OpenWorkBook")

        Try
            lWorkbookId = OpenWorkbookGetWorkbookId(lWorkbookParameters, lWorkbookTitle)
        Catch excException As BExApplication.BExConnectionLostException
            Dim lCLException As New BExServerError(excException)
            lCLException.ShowDialog()
            Exit Sub
        End Try

        ' An empty ID covers both a cancelled dialog and no selection. In either case nothing is
        ' opened.
        If lWorkbookId = "" Then
            'The Open Workbook dialog returned nothing or the user pressed the Cancel Button
            Exit Sub
        End If

        ' Because iAddin is False, this ID goes through OpenWorkbookGetWorkbookId again inside the
        ' overload.
        OpenWorkbook(lWorkbookId, lWorkbookTitle, False, "", False)
    End Sub

    '************************************************************************
    '*Function:     OpenWorkbook(iWorkbookId, iWorkbookTitle, iAddin, ...)
    '*Description:  opens a new workbook either from server or Excel File (offline)
    '*Parameters:   iWorkbookId which contains the information where the workbook comes from
    '*              iAddin switch, allows to hide the processing results in case the workbook has not yet been pesonalized
    '*******************************************************************************************

    Friend Overloads Shared Function OpenWorkbook(ByVal iWorkbookId As String, ByVal iWorkbookTitle As String, ByVal iAddin As Boolean, Optional ByRef cLocalFileName As String = "", Optional ByVal iDoNotRefresh As Boolean = False) As BExExcelApplication
        Dim lWorkbookId As String
        Dim lLocalFileName As String = ""
        Dim lWorkbookParameters As String = ""
        Dim lRevision As Integer

        ' The title falls back to the local file name. If that is empty too, the description is
        ' later taken from the opened file's name without its extension.
        If iWorkbookTitle = "" Then
            iWorkbookTitle = cLocalFileName
        End If

        ' we have already the ID of what needs to be opened e.g. opening for different region (occure thru DnD on other window)
        If iAddin Then
            ' In add-in mode the ID is used as given, with no lookup and no dialog.
            lWorkbookId = iWorkbookId
        Else
            Try
                lWorkbookId = OpenWorkbookGetWorkbookId(iWorkbookId, lWorkbookParameters)
            Catch excException As BExApplication.BExConnectionLostException
                Dim lCLException As New BExServerError(excException)
                lCLException.ShowDialog()
                Return Nothing
            End Try

            If lWorkbookId = "" Then
                'The Open Workbook dialog returned nothing or the user pressed the Cancel Button
                Return Nothing
            End If
        End If

        Try
            ' lLocalFileName and lRevision are used after this call as the opened file's name and
            ' revision.
            OpenWorkbookGetTheMimeAndStoreItOnTemp(lWorkbookId, cLocalFileName, lLocalFileName, lRevision)
        Catch WNSBEException As WorkbookNotSupportedByExcelException
            Dim lMessageContainer As New RSR_XLS_RFC.BICS_PROV_MESSAGE
            Return Nothing
        Catch notFoundException As WorkbookNotFound
            ' In add-in mode the missing workbook is reported as the default workbook.
            If iAddin Then
                MsgBox(BExAddInTexts.TheDefaultWorkbookCouldNotBeFound, MsgBoxStyle.Information, BExAddInTexts.BExAnalyzer)
            Else
                MsgBox(BExAddInTexts.TheWorkbookCouldNotBeFound, MsgBoxStyle.Information, BExAddInTexts.BExAnalyzer)
            End If
            Return Nothing
        End Try

        OpenWorkbookOpenTheSavedWorkbook(cLocalFileName, lLocalFileName, lWorkbookId, iAddin, iDoNotRefresh)


        ' Nothing here means a personalized local file was opened with no application container.
        ' The caller then also gets Nothing.
        Dim lApplication As BExExcelApplication = BExExcelApplication.BExApplication(lLocalFileName, True)
        Try
            If lApplication Is Nothing Then
                'Opening only a personalized local file without user interest to have a BExExcelApplication container
                Return Nothing
            End If

            lApplication.WorkbookRevision = lRevision
            ' The caption is needed before the Hide/Show handling below 
            If iWorkbookTitle <> "" Then
                ' The description must be set before the caption code below, because that code
                ' writes the description into the window caption.
                lApplication.Description = iWorkbookTitle
            ElseIf lLocalFileName <> "" Then
                lApplication.Description = RemoveExtensionFromFileName(lLocalFileName)
            End If


            'Reset Caption (for hidden Windows)
            ' Temporarily supressing screen updates fix the problem
            Try
                ' check if the visible Windows property was added to the API
                If Not lApplication.Workbook.windows(1).visible Then
                    ' supress endless screen updates
                    Dim screenUpdatingState As Boolean = BExConnect.ExcelApplication.screenupdating
                    ' A hidden window is briefly made visible so its caption can be set, then
                    ' hidden again. Screen updating is turned off meanwhile and then restored to
                    ' its earlier value, not forced on.
                    BExConnect.ExcelApplication.screenupdating = False
                    lApplication.Workbook.windows(1).visible = True
                    'Unicode in caption isn't working
                    SetWindowCaptionUnicode(lApplication, lApplication.Description, True)
                    lApplication.Workbook.windows(1).visible = False
                    ' reset the original state
                    BExConnect.ExcelApplication.screenupdating = screenUpdatingState
                Else
                    'Unicode in caption isn't working
                    SetWindowCaptionUnicode(lApplication, lApplication.Description, True)
                End If
            Catch excException As COMException
                ' A caption failure is only traced. The open carries on without the caption.
                BExExcelTraceListener.WriteExceptionToTrace(excException)
                ' Catching the COMException if the Version of Excel deos not support the new
                ' visible Property (Excel 9 = XP)
            End Try

            ' iDoNotRefresh overrides the workbook's refresh-on-open setting.
            If Not iDoNotRefresh And lApplication.Properties.RefreshWBOnOpen Then
                lApplication.Synchronize = True
            End If

            ' Single data provider refresh is switched on only if the server supports it, the user
            ' setting allows it and the workbook does not already refresh on open.
            If BExUtil.CheckServerSingleDPRefresh() AndAlso Not lApplication.Properties.RefreshWBOnOpen AndAlso BExUserSettings.GlobalSingleDPRefresh Then
                lApplication.Properties.SupportSingleDataProviderRefresh = True
            End If

            If lApplication.Properties.AllowDragAndDrop Then
                ' Unhooking and then hooking sets up drag and drop for this workbook whatever its
                ' earlier hook state was.
                lApplication.DragAndDropProcessor.Unhook()
                lApplication.DragAndDropProcessor.Hook()
            End If

            ' Marking the workbook as saved means the setup changes above do not cause a save
            ' prompt on close.
            lApplication.Workbook.saved = True

        Catch exception As Exception
            BExExcelTraceListener.WriteExceptionToTrace(exception)
            If Not (TypeOf exception Is COMException AndAlso (CType(exception, COMException).ErrorCode = -2147417839 OrElse CType(exception, COMException).ErrorCode = -2146827284)) Then
                ' -2147417839 = The message was filtered out by the application
                ' -2146827284 = LogError 0
                'MS Office Error
                Throw New Exception("CriticalProgramError", exception)
            End If
        End Try

        Return lApplication
    End Function

#End Region

#Region "Variable Changed / Query saved 'As'"

    Public Shared Sub SetWindowCaptionUnicode(ByVal iApplication As BExExcelApplication, ByVal iCaption As String, ByVal iSet As Boolean)

        Const cSubkey As String = "SAP.BusinessExplorer.Analyzer"
        Const cUnicodeEntry As String = "ANA_UNICODE_TITLE"

        ' The Unicode caption path is used only when this registry entry is "X". Otherwise the
        ' caption is written only if iSet is True, so with iSet False nothing changes.
        If BExRegistryServices.registryEntry(cSubkey, cUnicodeEntry, False) = "X" Then
            ' This remembers whether the drag and drop hook was active, so it is put back after
            ' the caption change.
            Dim hookDragDrop As String = False
            'to prevent Excel of crashing, we remove the drag and drop hook.
            If iApplication.DragAndDropProcessor.IsHooked Then
                hookDragDrop = True
                iApplication.DragAndDropProcessor.Unhook()
            End If
            If iApplication.Workbook.Windows(1).WindowState = -4137 Then ' xlMinimized
                'The caption gets lost when setting the window to visible when minimized.
                'So set the caption to the workbook
                iApplication.Workbook.Windows(1).Caption = ""
                ' For a minimized window the caption is moved to the Excel application and the
                ' window's own caption is cleared.
                BExConnect.ExcelApplication.Caption = iCaption
            Else
                iApplication.Workbook.Windows(1).Caption = iCaption
                BExConnect.ExcelApplication.Caption = ""
            End If

            If hookDragDrop Then
                iApplication.DragAndDropProcessor.Hook()
            End If
        Else
            If iSet Then
                iApplication.Workbook.Windows(1).Caption = iCaption
            End If

        End If
    End Sub

#End Region

#Region "PERSONALIZE/SAVE/DELETE Workbook"

    Friend Sub PersonalizeWorkbook()
        ' Personalizing is a save with the flag set to True.
        Me.SaveWorkbook(True)
    End Sub

    Friend Sub RemovePersonalizedWorkbook()
        ' On a system that is not changeable, a message is shown and nothing is sent to the
        ' server.
        If Not BExConnect.IsChangeable Then
            MsgBox(BExAddInTexts.SystemIsNotSetToChangeable)
            Exit Sub
        Else

            ' For remove always switch to analysis mode
            If Me.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.DesignMode Then
                Me.SwitchModeToAnalysisMode()
            End If

            Dim lScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating
            BExConnect.ExcelApplication.ScreenUpdating = False
            BExConnect.ExcelApplication.ScreenUpdating = lScreenUpdating

            ' The mode is set to analysis even after the switch above, so removal always runs in
            ' analysis mode.
            Me.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.AnalysisMode
            Dim lFullNameInside As String = Me.Workbook.Path & "\" & Me.Workbook.Name

            Dim lParameter As New BExParameter
            Dim lBinaryContent As Byte() = GetBytesFromFile(lFullNameInside)
            Dim lTextContainer As String = ""
            Dim lMessageContainer As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

            lParameter.Add("APPLICATION", "REMOVE_PERSONALIZED_WORKBOOK")
            ' The file content read above is sent together with this ID.
            lParameter.Add("WORKBOOK_ID", pWorkbookID)
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lTextContainer, lBinaryContent, lMessageContainer, StatisticInfo)
            ' The statistic records the bytes transferred by the connection after the remove call.
            AddStatisticInfo1(BExStatisticEventID.BUD_WORKBOOK_REMOVE, BExStatisticHandleType.Data, 0, BExStatisticHandle.NoHandle.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)
        End If
    End Sub

    Friend Sub SaveNewWorkbook()
        ' Nothing is changed, not even the mode or the cursor, when the workbook cannot be saved
        ' to the server.
        If Not Me.CanWorkbookBeSavedInServer(True) Then
            Return
        End If

        If CommunicationFactory.SAPConnection.CTODlgActive And Not CommunicationFactory.SAPConnection.IsGUIAttached Then
            'The user needs to be asked before this relogon happens
            If MsgBox(BExAddInTexts.TheStandardTransportSystemIsActive & vbCr & BExAddInTexts.AndYouAreNotConnectedWithAttachedSapgui & vbCr & BExAddInTexts.DoYouWantToReconnectWithSapGuiAttached, MsgBoxStyle.YesNo, BExAddInTexts.BusinessExplorer) = MsgBoxResult.Yes Then
                ' After the reconnect the save runs in a new call. This call always exits, whether
                ' the user answers Yes or No.
                CommunicationFactory.LogOff()
                BExUserSettings.LogOnWithGUIAttached = True
                BExConnect.LogOn()
                If Communication.CommunicationFactory.Connected Then
                    ' The retry happens only if the new logon succeeded.
                    Me.SaveNewWorkbook()
                End If

            End If
            Exit Sub
        End If

        If Me.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.DesignMode Then
            Me.SwitchModeToAnalysisMode()

        End If

        'change cursor to wait cursor
        BExConnect.ExcelApplication.Cursor = BExConnect.MousePointer.Wait
        Dim lNewName As String = ""

        Dim lTemporarilyDowngradedFromKennzahl As Boolean = False
        Dim lOldTitle As String = Me.Description

        ' BW needs the old title for the title bar window
        ' if Workbook was derived downgraded by upgrade remove this flag
        If Me.Workbook.BuiltInDocumentProperties("Comments").Value = "Upgraded 3.x Workbook" Then
            lTemporarilyDowngradedFromKennzahl = True
            Me.Workbook.BuiltInDocumentProperties("Comments") = ""
        End If


        ' lNewName is filled by the save dialog. An empty name means the workbook was not created
        ' on the server.
        Dim lMessages As BExMessages = BExHelpWindows.SaveWorkbook("", AddressOf DoWorkbookSaving, lNewName)

        If Not (lMessages Is Nothing) Then
            If lMessages.Count > 0 Then
                Me.ShowMessages()
            End If
        End If


        ' Even after unprotecting, the title is set only when the structure is not protected.
        Me.Unprotect()

        If lNewName <> "" Then
            Me.Description = lNewName
            If Not Me.Workbook.ProtectStructure Then
                Me.Workbook.Title = lNewName
            End If
        Else
            ' it is important to restore old title otherwise the new upper comment will interfer with
            ' this restore
            '------------------------------------------------------------------------------------------
            ' Workbook creation failed on server
            ' restore the original title as Workbook title
            '------------------------------------------------------------------------------------------
            ' if Workbook was derived downgraded by upgrade restore this flag
            If lTemporarilyDowngradedFromKennzahl Then
                Me.Workbook.BuiltInDocumentProperties("Comments").Value = "Upgraded 3.x Workbook"
            End If

            ' restore original name
            Me.Description = lOldTitle
            If Not Me.Workbook.ProtectStructure Then
                Me.Workbook.Title = lOldTitle
            End If
        End If

        BExConnect.ExcelApplication.Cursor = BExConnect.MousePointer.Default
    End Sub

#End Region

#Region "VariableChangeEvent"

    Friend Sub RaiseF4ValueHelp(ByVal iSheetName As String, ByVal iRangeAddress As String)
        Dim lCancel As Boolean
        ' if we have a event handler assigned we raise the event with the given arguments
        RaiseEvent F4ValueHelp(iSheetName, iRangeAddress, lCancel)

    End Sub


#End Region

#Region "QueryDefChanged"

    Friend Shared Sub QueryDefChanged(ByVal iNewQueryName As String, ByVal iOldQueryName As String, ByVal iInfocube As String)
        Dim lNewQueryName As String = iNewQueryName
        Dim lOldQueryName As String = iOldQueryName
        Dim lQueryExecuted As Boolean

        ' allow an access even if its return false.
        Dim lQueryParameter As New BExParameter

        Dim oldNoCreateState As Boolean

        ' problem is tehre was no application instance created
        ' NEW: set p_noCreate to TRUE. Therefore the current Application should be created
        ' if it exist or will be returned "nothing". There should be no new Application value
        ' created. This handling prevent the auto call to the logon threw an access of
        ' BExApplication
        oldNoCreateState = pNoCreate
        ' The lookup below must not create a new application. The flag is restored right after it
        ' so later code sees the caller's state.
        pNoCreate = True

        Dim lApplication As BExExcelApplication = BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True)
        pNoCreate = oldNoCreateState

        If Not (lApplication Is Nothing) Then
            ' if there doesn't exist a Server Version No. of the workbook
            ' we need to Synchronize because from the ServerVersionControl we
            ' get the NotProcessedSelectedCells list
            If Not lApplication.ServerStateExists Then
                If BExUtil.isActiveANA_DESIGNMODE_OPT Then
                    lApplication.SynchronizeApplication(True, BExSynchronizationMode.OutboundOnly)
                Else
                    'We might send to message during a previously might error situation
                    lApplication.Synchronize = True
                End If
            End If
            ' Should not be allowed to edit before the Rename call

            If lNewQueryName <> "" And Not lApplication.DataProviderForActiveCell() Is Nothing Then
                lApplication.DataProviderForActiveCell().ResetDataprovider(lNewQueryName, iInfocube, -1, "")
                lQueryExecuted = True
            End If
            If lQueryExecuted Then
                ' The frontend is updated before the variable screen, with the second argument
                ' True, and again after it with False.
                lApplication.FrontendUpdate(False, True, Nothing)

                'new variable values are wanted in all cases (because of change of DataProvider)
                ' process variable screen opens if necessary (there are variables to enter)
                If (BExUtil.CheckServerVersion("70013/0010") AndAlso lApplication.VariableContainer.Possible) OrElse (Not BExUtil.CheckServerVersion("70013/0010") AndAlso lApplication.VariableContainer.SingleVariables.Count > 0) Then
                    ' The result of the variable screen is ignored. Rendering follows whatever it
                    ' returns.
                    Dim dummy As Boolean = lApplication.ShowVariableScreen(False, Nothing)
                End If
                lApplication.FrontendUpdate(False, False, Nothing)

                lApplication.Render(Nothing, Nothing, Nothing)
            End If

        End If

        ' In case no query has been executed, also create the query via generic open query
        ' the call can only be executed, if no refresh has been done before
        ' -------------------------------------------------------------------------------- >>>

        If lQueryExecuted = False Then
            ' This fallback also runs when no application was found. Unlike OpenQuery, it sends no
            ' RRI variable name and no description.
            lQueryParameter.Add("QUERY", iNewQueryName)
            lQueryParameter.Add("INFOCUBE", iInfocube)
            lQueryParameter.Add("RRI_VARIABLE_VALUE", "")


            BExThreads.Execute(New BExThreads.ProcessParameterSubExecuter(AddressOf OpenQueryThreaded, lQueryParameter), True, True)
        End If
        ' <<< ------------------------------------------------------------------------------
    End Sub

    'the query was deleted: the active workbook is closed without saving
    Friend Shared Sub QueryDeleted(ByVal iNewQueryName As String, _
                              ByVal iOldQueryName As String, _
                              ByVal iInfocube As String)

        ' allow an access even if its return false.
        Dim lQueryParameter As New BExParameter

        ' With no active workbook name, nothing is closed.
        If BExConnect.ActiveWorkbookName <> "" Then
            ' The workbook is closed with SaveChanges False, so any unsaved changes in it are
            ' lost.
            BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True).Workbook.Close(SaveChanges:=False)
        End If
    End Sub


#End Region
End Class
