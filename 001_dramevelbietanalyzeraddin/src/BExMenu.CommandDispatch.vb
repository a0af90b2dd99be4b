Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.addin.util
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExApplication
Imports dramevel.bi.et.BExAnalyzerLib
Imports dramevel.bi.et.common.BExCommon
Imports Microsoft.Office.Core

Imports dramevel.bi.et.common.BExControls
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api.ControlManager
Imports dramevel.bi.et.analyzer.api.BExDesignElement


Partial Friend NotInheritable Class BExMenu
	'Contstants to identify the Toolbarbuttons

	''' <summary>
	''' Routes a command by its string form, so a toolbar button id such as "BExOpen" reaches
	''' the same branch as the matching CMD member. An unmatched string raises CMDDoesNotExist.
	''' </summary>
	Private Shared Sub Process(ByVal iCMD As CMD)
		' Only Case Else sets this flag. The throw is held back until after the Select so that
		' pCurrentlyProcessingCMD can be reset first.
		Dim lCMDDoesNotExist As Boolean = False

		' Holds the command while its branch runs, so code called from that branch can see which
		' command started it. It is reset to Nothing right after the Select.
		pCurrentlyProcessingCMD = iCMD

		' The match is on the command text, because CMD shadows ToString and iCMD is typed CMD.
		' For example, CMD.Save gives "BExAnalyzer.xla!MenuSave". A CMDOpenWorkbook instance
		' reuses the OpenWorkbook text, so it lands in the same case as the shared field.
		Select Case iCMD.ToString
			' The toolbar constant and the CMD text share this branch. Open does not act directly:
			' it builds a submenu for the current DesignMode.
			Case CMD.Open.ToString, cToolbarButtonOpen
				CreateToolbarNavigationOpenSubMenu(DesignMode)

			Case CMD.OpenQuery.ToString
				' Most branches follow this pattern. The handler is wrapped in a
				' BExUserInteraction.Sub delegate and passed with a step type, and
				' ProcessUserInteraction runs it.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenQuery), BExUserInteraction.BExStepType.OpenQuery)

			Case CMD.OpenWorkbook.ToString
				' A command whose runtime type has the same base type as the built-in member
				' runs the plain handler. Any other command object is passed on to the handler
				' as interaction info.
				If iCMD.GetType.BaseType.Name = CMD.OpenWorkbook.GetType.BaseType.Name Then
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenWorkbook), BExUserInteraction.BExStepType.OpenWorkbook)
				Else
					' A CMDOpenWorkbook arrives here. Its BaseType is CMD, while the shared
					' field's BaseType is CMD's own parent, so the names differ. Its workbook id,
					' description and refresh flag then reach the handler through iCMD.
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.SubUserInteractionInfo(AddressOf ProcessOpenWorkbook), iCMD, BExUserInteraction.BExStepType.OpenWorkbook)
				End If

			Case CMD.OpenWorkbookDirectInput.ToString
				' There is no Else branch, so a command of another base type does nothing and
				' raises no error.
				If iCMD.GetType.BaseType.Name = CMD.OpenWorkbookDirectInput.GetType.BaseType.Name Then
					' The direct-input handler is tagged with the same OpenWorkbook step type as
					' the ordinary open.
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenWorkbookDirect), BExUserInteraction.BExStepType.OpenWorkbook)
				End If

			Case CMD.ShowRequestState.ToString
				' Debug-only browser. It opens only when the registry value is exactly "X";
				' otherwise the command is ignored silently.
				If BExConnect.RegistryGet("DEBUG_FEATURE") = "X" Then
					Dim lhwind As New BEXHWindRequestBrowser

					' The browser is given the current workbook wrapper from BExWorkbook(Nothing,
					' False), which can be Nothing when no workbook is open.
					lhwind.BExApplication = BExConnect.BExWorkbook(Nothing, False)
					lhwind.Show()
				End If

			Case CMD.ShowObjectBrowser.ToString
				' This uses the same DEBUG_FEATURE = "X" gate as the request browser.
				If BExConnect.RegistryGet("DEBUG_FEATURE") = "X" Then

					Dim lhwind As New BEXHWindObjectBrowser

					lhwind.BExApplication = BExConnect.BExWorkbook(Nothing, False)
					lhwind.Show()
				End If

			Case CMD.OpenFromHistory.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenFromHistory), BExUserInteraction.BExStepType.OpenFromHistory)

			Case CMD.Save.ToString, cToolbarButtonSave
				CreateToolbarNavigationSaveSubMenu(DesignMode)

			Case CMD.SaveNewWorkbook.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSaveNewWorkbook), BExUserInteraction.BExStepType.SaveNewWorkbook)

			Case CMD.SaveExistingWorkbook.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSaveExistingWorkbook), BExUserInteraction.BExStepType.SaveExistingWorkbook)

			Case CMD.SaveView.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSaveView), BExUserInteraction.BExStepType.SaveView)

			Case CMD.AssignWorkbookToRole.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessAssignWorkbookToRole), BExUserInteraction.BExStepType.AssignWorkbookToRole)

			Case CMD.PersonalizeWorkbook.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessPersonalizeWorkbook), BExUserInteraction.BExStepType.PersonalizeWorkbook)

			Case CMD.RemovePersonalizedWorkbook.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessRemovePersonalizedWorkbook), BExUserInteraction.BExStepType.RemovePersonalization)

			Case CMD.RefreshSub.ToString
				Dim lBook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)

				' The refresh submenu appears only when connected and the server check passes.
				' Otherwise a plain refresh runs at once.
				If CommunicationFactory.Connected AndAlso BExUtil.CheckServerEnhanceRefreshMenu Then
					' The refresh submenu is built for the current DesignMode, like the Open, Save
					' and Tools submenus.
					CreateToolbarNavigationRefreshSubMenu(DesignMode)
				Else
					' This fallback uses the same handler and step type as CMD.Refresh, so without
					' the submenu RefreshSub acts exactly like Refresh.
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessRefresh), BExUserInteraction.BExStepType.Refresh)
				End If

			Case CMD.Refresh.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessRefresh), BExUserInteraction.BExStepType.Refresh)

			Case CMD.ToggleRefresh.ToString
				' ToggleRefresh is tagged with the Refresh step type, not a step type of its own.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessToggleRefresh), BExUserInteraction.BExStepType.Refresh)

			Case CMD.FullRefresh.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessFullRefresh), BExUserInteraction.BExStepType.FullRefresh)

			Case CMD.SingleQueryRefresh.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSingleQueryRefresh), BExUserInteraction.BExStepType.SingleQueryRefresh)

			Case CMD.RefreshVariables.ToString
				Dim lBook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)

				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessRefreshVariables), BExUserInteraction.BExStepType.RefreshVariables)

			Case CMD.Tools.ToString, cToolbarButtonTools
				' Both the Tools toolbar button and CMD.Tools only build the submenu. The tool
				' commands run when their own CMD comes back through Process.
				CreateToolbarNavigationToolsSubMenu(DesignMode)

			Case CMD.CreateNewQuery.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessCreateNewQuery), BExUserInteraction.BExStepType.CreateNewQuery)

			Case CMD.ChangeQuery.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessChangeQuery), BExUserInteraction.BExStepType.ChangeQuery)

			Case CMD.OpenBroadcaster.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenBroadcaster), BExUserInteraction.BExStepType.OpenBroadcaster)

			Case CMD.OpenPlanningWorkbench.ToString
				If iCMD.GetType.BaseType.Name = CMD.OpenPlanningWorkbench.GetType.BaseType.Name Then
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenPlanningWorkbench), BExUserInteraction.BExStepType.OpenPlanningWorkbench)
				Else
					' This uses the same base-type test as OpenWorkbook. A
					' CMDOpenPlanningWorkbench carries its Postfix to the handler through iCMD,
					' and the plain shared field runs the parameterless form.
					BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.SubUserInteractionInfo(AddressOf ProcessOpenPlanningWorkbench), iCMD, BExUserInteraction.BExStepType.OpenPlanningWorkbench)
				End If

			Case CMD.OpenReportDesigner.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenReportDesigner), BExUserInteraction.BExStepType.OpenReportDesigner)

			Case CMD.OpenWebAnalyzer.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessOpenWebAnalyzer), BExUserInteraction.BExStepType.OpenWebAnalyzer)

			Case CMD.CopySheet.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessCopySheet), BExUserInteraction.BExStepType.CopySheet)

			Case CMD.GlobalSettings.ToString, cToolbarButtonGlobalSettings
				' The GlobalSettings toolbar button opens the settings directly, with no submenu
				' in between, unlike the Open, Save, Tools and About buttons.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessGlobalSettings), BExUserInteraction.BExStepType.GlobalSettings)

			Case CMD.DisplayMessages.ToString
				' Unlike most commands, this runs directly instead of going through
				' BExUserInteraction.ProcessUserInteraction.
				ProcessDisplayMessages()

			Case CMD.ToggleConnection.ToString, cToolbarButtonConnectionConnected, cToolbarButtonConnectionDisConnected
				' Both toolbar states, connected and disconnected, reach the toggle handler. The
				' step type is Disconnect whichever way the toggle goes.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessToggleConnection), BExUserInteraction.BExStepType.Disconnect)

			Case CMD.ConnectionConnect.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessConnectionConnect), BExUserInteraction.BExStepType.Connect)

			Case CMD.ConnectionDisConnect.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessConnectionDisConnect), BExUserInteraction.BExStepType.Disconnect)

			Case CMD.About.ToString, cToolbarButtonAbout
				' Unlike the other submenu builders, the About submenu is built without a
				' DesignMode argument.
				CreateToolbarNavigationAboutSubMenu()

			Case CMD.Help.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessHelp), BExUserInteraction.BExStepType.ShowHelp)

			Case CMD.DisplayAboutInfo.ToString, cToolbarButtonSplash
				' The splash toolbar button and DisplayAboutInfo both show the about information
				' through the same handler.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessDisplayAboutInfo), BExUserInteraction.BExStepType.ShowAbout)

			Case CMD.ToggleDesignMode.ToString
				' There are three entry points for the mode: a toggle, plus two explicit switches
				' with step types SwitchToDesignTime and SwitchToRunTime.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessToggleDesignRuntimeMode), BExUserInteraction.BExStepType.ToggleDesignMode)

			Case CMD.SwitchToDesignMode.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSwitchToDesignMode), BExUserInteraction.BExStepType.SwitchToDesignTime)

			Case CMD.SwitchToRuntimeMode.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessSwitchToRuntimeMode), BExUserInteraction.BExStepType.SwitchToRunTime)

			Case CMD.InsertControlGrid.ToString
				' Each insert command maps one-to-one to a handler and its own Insert step type.
				' Adding a control type needs a new CMD field, a case here and a handler.
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlGrid), BExUserInteraction.BExStepType.InsertGrid)

			Case CMD.InsertControlNavigation.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlNavigation), BExUserInteraction.BExStepType.InsertNavPane)

			Case CMD.InsertControlFilter.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlFilter), BExUserInteraction.BExStepType.InsertFilter)

			Case CMD.InsertControlButton.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlButton), BExUserInteraction.BExStepType.InsertButton)

			Case CMD.InsertControlDropdown.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlDropdown), BExUserInteraction.BExStepType.InsertDropDown)

			Case CMD.InsertControlCheckBox.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlCheckbox), BExUserInteraction.BExStepType.InsertCheckbox)

			Case CMD.InsertControlRadioButton.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlRadioButton), BExUserInteraction.BExStepType.InsertRadioButton)

			Case CMD.InsertControlConditions.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlConditions), BExUserInteraction.BExStepType.InsertConditionList)

			Case CMD.InsertControlExceptions.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlExceptions), BExUserInteraction.BExStepType.InsertExceptionList)

			Case CMD.InsertControlText.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlText), BExUserInteraction.BExStepType.InsertTextElement)

			Case CMD.InsertControlMessages.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessInsertControlMessages), BExUserInteraction.BExStepType.InsertMessageList)

			Case CMD.WorkbookProperties.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessWorkbookProperties), BExUserInteraction.BExStepType.ShowWorkbookSettings)

			Case CMD.ProcessPropertiesDialogOfControlItem.ToString
				BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.Sub(AddressOf ProcessPropertiesDialogOfControlItem), BExUserInteraction.BExStepType.ShowPropertiesDialog)

			Case CMD.ToolsUpdate.ToString
				' Menu updates run directly with the current DesignMode and do not go through
				' the user-interaction wrapper.
				UpdateMenuSubMenuTools(DesignMode)

			Case CMD.ControlsUpdate.ToString, CMD.Controls.ToString
				' Controls and ControlsUpdate both rebuild the controls submenu for the current
				' DesignMode.
				UpdateMenuSubMenuControls(DesignMode)

			Case CMD.ToggleTraceMode.ToString
				ProcessToggleTraceMode()

			Case CMD.ContextMenuForSelectedCell.ToString
				' This runs the add-in's own right-click handling on the active sheet and the
				' current selection, with no real mouse event.
				BExConnect.Connect.ExcelInterface.SheetBeforeRightClick(BExConnect.ExcelApplication.ActiveSheet, BExConnect.ExcelApplication.Selection, False)

			Case Else
				' Any text not listed above ends here, including toolbar strings that have no
				' case.
				lCMDDoesNotExist = True
		End Select
		' Cleared before the unknown-command exception, so the field is empty when that
		' exception reaches the caller.
		pCurrentlyProcessingCMD = Nothing

		If lCMDDoesNotExist Then
			' CMDDoesNotExist is Private to BExMenu, so code outside this class can catch it only
			' as System.Exception.
			Throw New CMDDoesNotExist
		End If
	End Sub

	''' <summary>
	''' Turning tracing on calls AddListener each time. Turning it off only clears the flag.
	''' </summary>
	Private Shared Sub ProcessToggleTraceMode()
		If BExExcelTraceListener.TraceActive Then
			BExExcelTraceListener.TraceActive = False
		Else
			BExExcelTraceListener.TraceActive = True
			' The flag is set before AddListener is called, so the listener setup already sees
			' TraceActive as True.
			BExExcelTraceListener.AddListener()
		End If
	End Sub


	''' <summary>
	''' Needs an open workbook and a live connection. Either early return leaves pUpdateBExMenu
	''' unchanged.
	''' </summary>
	Private Shared Sub ProcessAssignWorkbookToRole()
		' The workbook check runs first, so without a workbook no connection check happens.
		If BExConnect.WorkbookExists = False Then
			Return
		End If

		' When CheckAndProcessIsConnected reports False, the assignment is skipped.
		If CheckAndProcessIsConnected() = False Then
			Return
		End If

		' BExWorkbook(Nothing, False) is used here without a null test, because the WorkbookExists
		' check above must pass before this line runs.
		BExConnect.BExWorkbook(Nothing, False).AssignWorkbookToRole()
		' Set only after the assignment call returns, so a failing assignment does not request
		' a menu update.
		pUpdateBExMenu = True
	End Sub

	''' <summary>
	''' Without a workbook or a data provider for the active cell, the designer starts with an
	''' empty query name and GUID.
	''' </summary>
	Private Shared Sub ProcessChangeQuery()
		' BExWorkbook can return Nothing, which is why lBook is checked before
		' DataProviderForActiveCell is read.
		Dim lBook As BExExcelApplication = BExConnect.BExWorkbook(Nothing, False)
		Dim lQuery As String = ""
		Dim lQueryGUID As String = ""

		' Example: a workbook is open but the active cell lies outside every data provider. Both
		' strings stay "", and the designer still starts, with no query.
		If lBook IsNot Nothing Then
			If lBook.DataProviderForActiveCell IsNot Nothing Then
				lQuery = lBook.DataProviderForActiveCell.Query
				lQueryGUID = lBook.DataProviderForActiveCell.GenUniId
			End If
		End If

		' The designer is started on every path. Only its query name and GUID arguments depend on
		' the checks above.
		BExTools.StartQueryDesigner(lQuery, lQueryGUID)
	End Sub

	''' <summary>
	''' When already connected this returns at once, so the command never starts a second logon.
	''' </summary>
	Private Shared Sub ProcessConnectionConnect()
		' connect
		If CommunicationFactory.Connected Then Exit Sub

		' Only BExConnectionLostException is caught and shown. Any other logon exception
		' propagates to the caller.
		Try
			BExConnect.LogOn()
		Catch lConnectionLostException As BExConnectionLostException
			' After the error box is shown the method returns normally, so Process goes on to
			' reset pCurrentlyProcessingCMD.
			BExTools.ShowServerErrorBox(lConnectionLostException)
		End Try
	End Sub

	''' <summary>
	''' Like the connect handler, this checks CommunicationFactory.Connected before doing anything
	''' else.
	''' </summary>
	Private Shared Sub ProcessConnectionDisConnect()
		' disconnect

		If CommunicationFactory.Connected = False Then Exit Sub

		' Disconnecting shows system information with the stored logon-GUI and debug-level
		' settings. It does nothing when there is no connection.
		BExSystemProperties.ShowSystemInformation(True, BExUserSettings.LogOnWithGUIAttached, BExUserSettings.DebugLevel)
	End Sub
End Class
