' Handlers on the shared BExMenu class for opening, refreshing, saving, personalizing and mode
' switching of BEx workbooks, plus the event wiring that keeps the menu current. Most handlers
' follow one pattern: check BExConnect.WorkbookExists and CheckAndProcessIsConnected, resolve the
' active BEx application with BExConnect.BExWorkbook(Nothing, False), call into it, then set the
' shared pUpdateBExMenu flag. RegisterEvents and UnRegisterEvents add and remove the same set of
' shared handlers. Excel workbook events and analysis/design mode switches go through
' UserInteraction_UpdateBExMenu, which sets the flag and calls UserInteraction_Completed. That
' method runs Update only once all user interactions are complete, and it keeps the workbook's
' Saved state unchanged around the update.
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports BExCommunication = dramevel.bi.et.Communication

Partial Friend NotInheritable Class BExMenu


	'Workbooks
	Private Shared Sub ProcessOpenWorkbook(ByVal iUserInteractionInfo As Object)

		' For VIA_RRMX workbooks.
		' Parameter must be CMDOpenWorkbook.

		Dim tCMDOpenWorkbook As CMD.CMDOpenWorkbook = Nothing

		' An argument of any other type makes the cast throw; the handler then only writes a trace
		' line and returns without opening anything.
		Try
			tCMDOpenWorkbook = CType(iUserInteractionInfo, CMD.CMDOpenWorkbook)
		Catch ex As Exception
			Trace.WriteLine("BExMenu.ProcessOpenWorkbook: Invalid CMD")
			Return
		End Try

		' With an RRMX connection the workbook is opened through BExExcelApplication.OpenWorkbook,
		' using the command's refresh flag. Otherwise the overload taking the workbook ID and
		' description is used, and the refresh flag is not passed on.
		If BExConnect.IsViaRRMX Then
			BExExcelApplication.OpenWorkbook(tCMDOpenWorkbook.WorkbookID, "", False, "", tCMDOpenWorkbook.WorkbookRefresh)
		Else
			ProcessOpenWorkbook(tCMDOpenWorkbook.WorkbookID, tCMDOpenWorkbook.WorkbookDescription)
		End If
	End Sub

	Private Shared Sub ProcessOpenWorkbookDirect()
		' Logging on comes first, and the prompt appears only if a connection exists afterwards.
		BExConnect.LogOn()
		If (BExCommunication.CommunicationFactory.Connected) Then
			Dim tWorkbookID As String = ""
			Dim tRegistry As String = ""
			Dim tAdditional As String = ""
			Try
				tRegistry = BExConnect.RegistryGet("OpenWorkbookDirectInput")
				' The stored value is split at its first space: the part before it becomes the
				' default ID and the rest is shown under the prompt. Example: "WB01 monthly" gives
				' the default "WB01" and shows "monthly". With no space, or a space at position 0,
				' the whole value is the default.
				Dim tPosSpace As Integer = tRegistry.IndexOf(" ")
				If tPosSpace > 0 Then
					tAdditional = vbNewLine & vbNewLine & "Default from registry:" & vbNewLine & tRegistry.Substring(tPosSpace + 1)
					tRegistry = tRegistry.Substring(0, tPosSpace)
				End If
			Catch ex As Exception
				' Any failure while reading or splitting the registry value leaves the prompt with
				' no default and no extra text.
				tRegistry = ""
			End Try
			tWorkbookID = InputBox("Please enter Workbook ID:" & tAdditional, "Workbook ID Direct Input", tRegistry)
			' InputBox returns an empty string on Cancel, so cancelling or leaving the box empty
			' opens nothing.
			If (tWorkbookID <> "") Then ProcessOpenWorkbook(tWorkbookID, "")
		End If
	End Sub

	Private Shared Sub ProcessPersonalizeWorkbook()
		If (Not BExConnect.WorkbookExists) Then Return
		'Personal workbook cannot be created until GuiAttache(1) is set.
		If (BExCommunication.CommunicationFactory.Connected) Then CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication).PersonalizeWorkbook()

		' The flag is set even when no connection existed and nothing was personalized.
		pUpdateBExMenu = True
	End Sub

	Private Shared Sub ProcessPropertiesDialogOfControlItem(ByVal iControlItem As BExExcelItem)
		' event: after click on MnuPropertiesDialogOfControl

		'The item index of the next call (Excel command bar activeation) corresponds to the click.
		'Pendant: in CMDCommandbars_Reset.

		If (iControlItem Is Nothing) Then Return

		' The worksheet that holds the control is activated before its properties dialog is
		' opened.
		iControlItem.Worksheet.Activate()
		iControlItem.PropertiesDialog(False)
	End Sub
	Private Shared Sub ProcessPropertiesDialogOfControlItem(ByVal iIndex As Integer)
		' event: after click on MnuPropertiesDialogOfControl

		'The item index of the next call (Excel command bar activeation) corresponds to the click.
		'Pendant: in CMDCommandbars_Reset.

		Dim tBExWorkbook As BExApplication = BExConnect.BExWorkbook(Nothing, False)
		If (tBExWorkbook Is Nothing) Then Return

		' A negative index, for example when the caller position is below the fix offset, shows no
		' dialog.
		If (iIndex < 0) Then Return
		' pControlItems maps the menu index to the key of the control item in the workbook's Items
		' collection.
		Dim tControlItem As BExExcelItem = CType(tBExWorkbook.Items(CStr(pControlItems(iIndex))), BExExcelItem)

		ProcessPropertiesDialogOfControlItem(tControlItem)
	End Sub
	Private Shared Sub ProcessPropertiesDialogOfControlItem()
		' event: after click on MnuPropertiesDialogOfControl

		'The item index of the next call (Excel command bar activeation) corresponds to the click.
		'Pendant: in CMDCommandbars_Reset.

		If (BExConnect.ExcelApplication Is Nothing) Then Return

		' The Caller(1) value for the clicked menu entry is shifted by
		' pMenuSubMenuControlsCallerItemsFix to get an index into pControlItems. Example: a caller
		' value of 5 with an offset of 3 gives index 2.
		Dim tIndex As Integer = BExConnect.ExcelApplication.Caller(1) - pMenuSubMenuControlsCallerItemsFix
		ProcessPropertiesDialogOfControlItem(tIndex)
	End Sub

	Private Shared Sub ProcessRefresh()
		' All three refresh commands need a connection, an Excel application and an active
		' workbook with a non-empty name, because that name selects the BEx workbook.
		If (Not CheckAndProcessIsConnected()) Then Return
		If (BExConnect.ExcelApplication Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook.Name Is Nothing OrElse BExConnect.ExcelApplication.ActiveWorkbook.Name = "") Then Return
		' Passing iRefresh = True forces a synchronization refresh; Synchronize is not toggled.
		ProcessRefreshWorkbook(BExConnect.ExcelApplication.ActiveWorkbook.Name, True)

		pUpdateBExMenu = True
	End Sub

	Private Shared Sub ProcessToggleRefresh()
		If (Not CheckAndProcessIsConnected()) Then Return
		If (BExConnect.ExcelApplication Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook.Name Is Nothing OrElse BExConnect.ExcelApplication.ActiveWorkbook.Name = "") Then Return
		' With no optional arguments, ProcessRefreshWorkbook flips the Synchronize state of the
		' workbook.
		ProcessRefreshWorkbook(BExConnect.ExcelApplication.ActiveWorkbook.Name)

		pUpdateBExMenu = True
	End Sub
	Private Shared Sub ProcessFullRefresh()
		If (Not CheckAndProcessIsConnected()) Then Return
		If (BExConnect.ExcelApplication Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook.Name Is Nothing OrElse BExConnect.ExcelApplication.ActiveWorkbook.Name = "") Then Return
		' iFull = True selects the area refresh that renders only the items tied to the provider
		' under the active cell.
		ProcessRefreshWorkbook(BExConnect.ExcelApplication.ActiveWorkbook.Name, False, True)

		pUpdateBExMenu = True
	End Sub

	Private Shared Sub ProcessSingleQueryRefresh()
		If (Not CheckAndProcessIsConnected()) Then Return
		If (BExConnect.ExcelApplication Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook Is Nothing) Then Return
		If (BExConnect.ExcelApplication.ActiveWorkbook.Name Is Nothing OrElse BExConnect.ExcelApplication.ActiveWorkbook.Name = "") Then Return

		Dim tExecuter As BExThreads.BExExecuter
		Dim tBExWorkbook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
		If (tBExWorkbook Is Nothing) Then Return

		Dim tBExDataProvider As BExDataProvider = tBExWorkbook.DataProviderForActiveCell
		If tBExDataProvider Is Nothing Then Return

		Dim tViaSingleQueryRefresh As Boolean = False
		' Only the provider under the active cell is refreshed. This happens when the single data
		' provider feature is active and the workbook supports it, or when that provider is
		' offline. In every other case nothing is refreshed, but the menu flag is still set.
		If BExUtil.isActiveANA_SINGLEDPREFR_NEW AndAlso tBExWorkbook.Properties.SupportSingleDataProviderRefresh Then
			tViaSingleQueryRefresh = True
		ElseIf Not tBExDataProvider.Online Then
			tViaSingleQueryRefresh = True
		End If

		If tViaSingleQueryRefresh Then
			tExecuter = New BExThreads.ProcessDataProviderRefreshExecuter(tBExDataProvider)
			tExecuter.Execute()
		End If

		pUpdateBExMenu = True
	End Sub
	Private Shared Sub ProcessRefreshVariables()
		If (Not CheckAndProcessIsConnected()) Then Return
		' Variables are refreshed for the BEx workbook of the active Excel workbook.
		BExThreads.ProcessRefreshVariables(BExConnect.BExWorkbook(Nothing, False))
		pUpdateBExMenu = True
	End Sub


	Private Shared Sub ProcessRefreshWorkbook(ByVal iWorkbookName As String, Optional ByVal iRefresh As Boolean = False, Optional ByVal iFull As Boolean = False)
		' event: after click on MnuRefresh

		If (Not BExConnect.WorkbookExists) Then Return
		If (Not CheckAndProcessIsConnected()) Then Return

		Dim tBExWorkbook As BExApplication = BExConnect.BExWorkbook(iWorkbookName, False)
		If (tBExWorkbook Is Nothing) Then Return

		' A full refresh sends a REFRESH_AREA command through Process, turns synchronization on,
		' and then collects the items to render. An item is collected when its own data provider,
		' or one of its target providers, matches the provider under the active cell or a provider
		' stored earlier in pActiveDP.
		If iFull Then
			Dim tClass As BExParameter = New BExParameter
			tClass.Add("WORKBOOK_NAME", tBExWorkbook.Name)
			tClass.Add("CMD", "REFRESH_AREA")
			tBExWorkbook.Process(tClass)
			tBExWorkbook.Synchronize = True

			Dim BExAddInApp As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
			Dim tBExDataProvider As BExDataProvider = BExAddInApp.DataProviderForActiveCell
			Dim tBExItem As BExItem
			Dim tIndex As Integer
			Dim tActiveArraylist As New ArrayList

			If tBExDataProvider IsNot Nothing Then
				For Each tBExItem In tBExDataProvider.Application.Items
					' When pActiveDP already has entries, the match is tried against each stored
					' provider, and the Contains checks keep an item from being listed once per
					' stored provider.
					If BExAddInApp.pActiveDP.Count > 0 Then
						For tIndex = 0 To BExAddInApp.pActiveDP.Count - 1
							If (tBExItem.DataProvider.Name = tBExDataProvider.Name) Or (tBExItem.DataProvider.Name = BExAddInApp.pActiveDP.Item(tIndex).name) Then
								If Not tActiveArraylist.Contains(tBExItem) Then tActiveArraylist.Add(tBExItem)
							Else
								For Each tBExDP As BExDataProvider In tBExItem.TargetDataProviders
									If (tBExDP.Name = tBExDataProvider.Name) Or (tBExDP.Name = BExAddInApp.pActiveDP.Item(tIndex).name) Then
										If Not tActiveArraylist.Contains(tBExItem) Then tActiveArraylist.Add(tBExItem)
									End If
								Next
							End If
						Next
					Else
						' Only if pActiveDP array is empty (normal case)
						If (tBExItem.DataProvider.Name = tBExDataProvider.Name) Then
							tActiveArraylist.Add(tBExItem)
						Else
							For Each tBExDP As BExDataProvider In tBExItem.TargetDataProviders
								If (tBExDP.Name = tBExDataProvider.Name) Then
									tActiveArraylist.Add(tBExItem)
								End If
							Next
						End If
					End If
				Next

				' The current provider is added to pActiveDP and the collected list becomes
				' pActiveItem, so a later full refresh also picks up items of providers refreshed
				' before.
				BExAddInApp.pActiveDP.Add(tBExDataProvider)
				BExAddInApp.pActiveItem = tActiveArraylist
				tBExWorkbook.Render(tActiveArraylist, BExApplication.BExRenderMode.Normal, Nothing)

			ElseIf BExAddInApp.pActiveDP.Count > 0 AndAlso BExAddInApp.pActiveItem.Count > 0 Then
				tBExWorkbook.Render(BExAddInApp.pActiveItem, BExApplication.BExRenderMode.Normal, Nothing)
			End If
		Else
			If (iRefresh) Then
				tBExWorkbook.SynchronizeApplication(True, BExApplication.BExSynchronizationMode.Refresh)
			Else
				tBExWorkbook.Synchronize = Not tBExWorkbook.Synchronize
				' Pause refresh is only used if new webdispatcher is in place, the refresh menu is hidden and the menu option is used to execute refresh
				If Not tBExWorkbook.Synchronize And BExUtil.CheckServerEnhanceRefreshMenu Then
					BExApplication.bPauseRefresh = True
				Else
					BExApplication.bPauseRefresh = False
				End If
			End If
			' Passing Nothing renders the whole workbook. Nothing is rendered when the toggle has
			' just switched synchronization off.
			If tBExWorkbook.Synchronize Then
				tBExWorkbook.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
			End If
		End If

		pUpdateBExMenu = True
	End Sub

	Private Shared Sub ProcessRemovePersonalizedWorkbook()
		If (Not BExConnect.WorkbookExists) Then Return
		If (Not CheckAndProcessIsConnected()) Then Return

		CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication).RemovePersonalizedWorkbook()

		pUpdateBExMenu = True
	End Sub

	Private Shared Function ProcessRequestWorkbookProtectPasswordValidation() As Boolean
		' False is returned when there is no workbook or no BEx application; otherwise the result
		' of the application's own validation is returned.
		If (Not BExConnect.WorkbookExists) Then Return False
		Dim tBExAddInApp As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
		If (tBExAddInApp Is Nothing) Then Return False
		Return tBExAddInApp.CheckAndProcessPasswordValidation()
	End Function
	Private Shared Sub ProcessSaveExistingWorkbook()
		If (Not BExConnect.WorkbookExists) Then Return
		If (Not CheckAndProcessIsConnected()) Then Return

		' SaveWorkbook(False) saves the existing workbook, while the next handler goes through
		' SaveNewWorkbook instead.
		CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication).SaveWorkbook(False)
	End Sub
	Private Shared Sub ProcessSaveNewWorkbook()
		If (Not BExConnect.WorkbookExists) Then Return
		If (Not CheckAndProcessIsConnected()) Then Return

		CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication).SaveNewWorkbook()
	End Sub
	Private Shared Sub ProcessSaveView()
		If (Not BExConnect.WorkbookExists) Then Return
		' Problem with GuiAttached(1), because activation is done until SaveView (otherwise the active workbook refers to BEx Analyzer).
		If (BExCommunication.CommunicationFactory.SAPConnection.CTODlgActive And Not BExCommunication.CommunicationFactory.SAPConnection.IsGUIAttached) Then
			If (MsgBox(BExAddInTexts.TheStandardTransportSystemIsActive & vbCr & BExAddInTexts.AndYouAreNotConnectedWithAttachedSapgui & vbCr & BExAddInTexts.DoYouWantToReconnectWithSapGuiAttached, MsgBoxStyle.YesNo, BExAddInTexts.BusinessExplorer) = MsgBoxResult.Yes) Then
				BExCommunication.CommunicationFactory.LogOff()
				BExUserSettings.LogOnWithGUIAttached = True
				If (CheckAndProcessIsConnected()) Then
					ProcessSaveView()
				Else
				End If
			End If
		Else
			Dim tBExAddInApp As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
			If tBExAddInApp Is Nothing OrElse tBExAddInApp.ActiveDataProvider Is Nothing Then Return
			' BEXSaveView wraps the active data provider, and its DoSaving method is passed as the
			' callback that the save-view window calls.
			Dim tSaveMode As New BEXSaveView(tBExAddInApp.ActiveDataProvider)
			BExHelpWindows.SaveView("", AddressOf tSaveMode.DoSaving)

			pUpdateBExMenu = True
		End If
	End Sub

	Private Shared Sub ProcessSwitchToDesignMode()
		CheckAndProcessSwitchToDesignMode()
	End Sub
	Private Shared Sub ProcessSwitchToRuntimeMode()
		' Switching to analysis mode only happens from design mode and needs a BEx application.
		If (Not DesignMode) Then Return
		Dim tBExAddInApp As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
		If (tBExAddInApp Is Nothing) Then Return
		tBExAddInApp.SwitchModeToAnalysisMode()
	End Sub

	Private Shared Sub ProcessToggleConnection()
		' The menu entry toggles the connection: disconnect when connected, connect otherwise.
		If (BExCommunication.CommunicationFactory.Connected) Then ProcessConnectionDisConnect() Else ProcessConnectionConnect()
	End Sub

	Private Shared Sub ProcessToggleDesignRuntimeMode()
		If (DesignMode) Then ProcessSwitchToRuntimeMode() Else ProcessSwitchToDesignMode()
	End Sub

	Private Shared Sub ProcessWorkbookProperties()
		If (Not BExConnect.WorkbookExists) Then Return
		If (Not CheckAndProcessIsConnected()) Then Return

		' The checks run in a fixed order: workbook, connection, password, then design mode. If
		' the switch to design mode did not take effect, the properties dialog is not shown.
		If (Not CheckAndProcessWorkbookProtectPasswordValidated()) Then Return

		' Ensure designer mode
		ProcessSwitchToDesignMode()
		If (Not DesignMode) Then Return

		' Now allowed
		Dim tBExAddInApp As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
		Dim tFrmWBProperties As New BExWBProperties(tBExAddInApp)
		tFrmWBProperties.ShowDialog()
	End Sub
	Private Shared Function VBAProjectProtected() As Boolean

		' Test-to-switch design/runtime mode.
		Dim pBExAddInApp As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
		' A missing BEx application counts as protected, so callers treat the mode switch as
		' blocked.
		If (pBExAddInApp Is Nothing) Then Return True

		Try
			' For a protected project, the render messages are replaced by message 125 and shown
			' in a modal popup, and True blocks the switch.
			If (pBExAddInApp.Workbook.VBProject.Protection = VBA_Project_Protection.VBA_Project_Protected) Then
				' The VBA project of this workbook is protected. Impossible to switch to designer mode.
				BExConnect.BExWorkbook(Nothing, False).Messages.ClearRenderMessages()
				' Message: 125: Access to Visualbasic project failed.
				BExConnect.BExWorkbook(Nothing, False).Messages.AddRenderMessage(BExAddInTexts.AccesstoVisualbasicprojectfailed, BExMessage.MessageType.Error, "BExMenu.ClickHandler - " & CMD.InsertControlButton.ToString(), "125", "RSR_EXCEL_RUNTIME", True, "", "", "", "")
				Dim tForm As Form = New BExMessagePopup(BExConnect.BExWorkbook(Nothing, False).Messages)
				tForm.ShowDialog()
				Return True
			End If

		Catch ex As System.Runtime.InteropServices.COMException
			' A COM error while reading the project's protection is only traced, and the function
			' then returns False.
			Trace.WriteLine("BExMenu.VBAProjectProtected: " & ex.Message)
			Trace.Flush()
		End Try

		Return False
	End Function

	Private Shared Sub RegisterEvents()
		' Each call adds another set of subscriptions, so calls must be paired with
		' UnRegisterEvents, which removes exactly the handlers added here.
		AddHandler BExUserInteraction.UserInteractionInitiated, AddressOf UserInteraction_Initiated
		AddHandler BExUserInteraction.UserInteractionCompleted, AddressOf UserInteraction_Completed

		AddHandler BExCommunication.CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged

		' These two events let the menu attach and detach mode-switch handlers on every BEx
		' application instance as it is created or disposed.
		AddHandler BExExcelApplication.ApplicationDisposed, AddressOf BExExcelApplication_OnApplicationDisposed
		AddHandler BExExcelApplication.NewApplicationConstructed, AddressOf BExExcelApplication_OnNewApplicationConstructed

		AddHandler BExConnect.Connect.BeforeClose, AddressOf BExConnect_BeforeClose
		AddHandler BExConnect.Connect.WorkbookActivate, AddressOf BExConnect_WorkbookActivate
		AddHandler BExConnect.Connect.WorkbookClosed, AddressOf BExConnect_WorkbookClosed
		AddHandler BExConnect.Connect.WorkbookNew, AddressOf BExConnect_WorkbookNew
		AddHandler BExConnect.Connect.WorkbookOpen, AddressOf BExConnect_WorkbookOpen
	End Sub

	Private Shared Sub UnRegisterEvents()
		RemoveHandler BExUserInteraction.UserInteractionInitiated, AddressOf UserInteraction_Initiated
		RemoveHandler BExUserInteraction.UserInteractionCompleted, AddressOf UserInteraction_Completed

		RemoveHandler BExCommunication.CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged

		RemoveHandler BExExcelApplication.ApplicationDisposed, AddressOf BExExcelApplication_OnApplicationDisposed
		RemoveHandler BExExcelApplication.NewApplicationConstructed, AddressOf BExExcelApplication_OnNewApplicationConstructed

		RemoveHandler BExConnect.Connect.BeforeClose, AddressOf BExConnect_BeforeClose
		RemoveHandler BExConnect.Connect.WorkbookActivate, AddressOf BExConnect_WorkbookActivate
		RemoveHandler BExConnect.Connect.WorkbookClosed, AddressOf BExConnect_WorkbookClosed
		RemoveHandler BExConnect.Connect.WorkbookNew, AddressOf BExConnect_WorkbookNew
		RemoveHandler BExConnect.Connect.WorkbookOpen, AddressOf BExConnect_WorkbookOpen
	End Sub


	'Excel Events
	Private Shared Sub BExConnect_BeforeClose()
		'Once
		'Save upon closure of the document.

		Save()
	End Sub

	''' <summary>
	''' Activating, closing, creating or opening a workbook each force a menu update through
	''' UserInteraction_UpdateBExMenu.
	''' </summary>
	Private Shared Sub BExConnect_WorkbookActivate(ByVal iWorkbook As Object)

		'Multiple
		'When you activate a workbook.

		UserInteraction_UpdateBExMenu()
	End Sub
	Private Shared Sub BExConnect_WorkbookClosed(ByVal iWorkbookname As String)

		'Multiple
		'When you close a workbook.

		UserInteraction_UpdateBExMenu()
	End Sub
	Private Shared Sub BExConnect_WorkbookNew(ByVal iWorkbook As Object)

		'Multiple
		'When you create a new workbook.

		UserInteraction_UpdateBExMenu()
	End Sub
	Private Shared Sub BExConnect_WorkbookOpen(ByVal iWorkbook As Object)

		'Multiple
		'When you open a workbook.

		UserInteraction_UpdateBExMenu()
	End Sub

	Private Shared Sub BExExcelApplication_OnNewApplicationConstructed(ByVal iApplication As BExExcelApplication)
		' Switching between analysis and design mode on this application refreshes the menu.
		AddHandler iApplication.SwitchToAnalysisMode, AddressOf UserInteraction_UpdateBExMenu
		AddHandler iApplication.SwitchToDesignMode, AddressOf UserInteraction_UpdateBExMenu
	End Sub
	Private Shared Sub BExExcelApplication_OnApplicationDisposed(ByVal iApplication As BExExcelApplication)
		' The same handlers are removed when the application is disposed, so it no longer calls
		' into the menu.
		RemoveHandler iApplication.SwitchToAnalysisMode, AddressOf UserInteraction_UpdateBExMenu
		RemoveHandler iApplication.SwitchToDesignMode, AddressOf UserInteraction_UpdateBExMenu
	End Sub


	'User Interaction Events
	Private Shared Sub UserInteraction_Initiated()
		' Starting an interaction only marks the menu as stale; the rebuild waits until
		' interactions complete.
		pUpdateBExMenu = True
	End Sub
	Private Shared Sub UserInteraction_Completed()
		Dim tBExWorkbook As BExExcelApplication = CType(BExConnect.BExWorkbook(Nothing, False), BExExcelApplication)
		Dim tNotSaved As Boolean
		' Despite its name, tNotSaved holds the workbook's Saved value. It is restored after
		' Update, so rebuilding the menu does not change whether Excel considers the workbook
		' saved.
		If (tBExWorkbook IsNot Nothing) Then tNotSaved = tBExWorkbook.Workbook.Saved

		' Update runs only when every user interaction has completed and a change is pending, so
		' with nested interactions only the last completion rebuilds the menu.
		If (BExUserInteraction.AllUserInteractionsAreCompleted AndAlso pUpdateBExMenu) Then Update()

		If (tBExWorkbook IsNot Nothing) Then tBExWorkbook.Workbook.Saved = tNotSaved
	End Sub
	Private Shared Sub UserInteraction_UpdateBExMenu()
		' Setting the flag first makes the following completion check rebuild the menu whenever no
		' interaction is still running.
		pUpdateBExMenu = True
		UserInteraction_Completed()
	End Sub


	'BEx Events
	Private Shared Sub CommunicationFactory_MainConnectionChanged(ByVal iArguments As BExCommunication.BExCommunicationEventArgs)
		Try
			' An OutOfMemoryException from Update is swallowed and the flag is set, so the next
			' completed interaction runs Update again.
			Update()
		Catch ex As OutOfMemoryException
			pUpdateBExMenu = True
		End Try
	End Sub

	Partial Friend Class CMD
		Private pMacro As String
	End Class

End Class
