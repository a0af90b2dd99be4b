' Upgrades an older BEx workbook and wraps user actions in shared before-and-after steps.
' GetWorkbookProperties removes the old add-in's sheet protection and collects ID/VALUE property
' records. AdaptWorkbookAPIs rewrites VBA references from sapbex.xla! to BExAnalyzer.xla! and
' reports whether any module mentions SAPBEXonRefresh. BExExcelRangeComparer orders "row-col" keys
' row by row. BExUserInteraction runs one delegate between DoBeforeUserInteraction and
' DoAfterUserInteraction, which share a static counter of open interactions that decides when
' messages, the status bar and the statistics step are finalised.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExUtil
Imports dramevel.bi.et.Communication

Partial Public Class BExUpgradeService

#Region "Upgrade Workbook"

	''' <summary>
	''' Both upgrade functions report errors through this field's Messages inside their Catch
	''' blocks, so it must be assigned before either function can fail.
	''' </summary>
	Private Shared pExcelApplication As BExExcelApplication


	''' <summary>
	''' Errors are caught as a whole, so the caller receives the records collected up to the failure
	''' plus a render message. Each iDPSaveAndReuseVar entry is expected as "name|flag".
	''' </summary>
	Private Shared Function GetWorkbookProperties(ByVal iWorkbook As Object, _
	 ByVal iRefreshExitExists As Boolean, ByVal iRefreshonOpen As Boolean, ByVal iDPSaveAndReuseVar As ArrayList) As dramevel.bi.et.analyzer.api.BExDeSer_Properties()

		Dim alProps As New System.Collections.ArrayList
		Dim mTDX As dramevel.bi.et.analyzer.api.BExDeSer_Properties
		Dim mIAName As Object
		Dim bProtected As Boolean = False
		Dim sSheetName As String
		Dim sPassword As String = ""
		Dim sIsSaveandReuseVar As String
		Dim sIsSavaandReuseVarValue() As String
		Dim iSaveandReuseVar As Integer = 0
		Trace.WriteLine("")
		Trace.WriteLine("Set the Workbook Properties: Begin...")

		Try
			' A name containing SAPBEXprtctPW, in any case, marks a sheet protected by the old
			' add-in. For a sheet-scoped name, the sheet part is the text before "!".
			For Each mIAName In CType(iWorkbook.names, IEnumerable)
				If InStr(1, mIAName.name, "SAPBEXprtctPW", CompareMethod.Text) Then
					bProtected = True
					' InStr gives the 1-based position of "!", so minus one is the prefix length.
					' Example: "'My ''Data'''!SAPBEXprtctPW" gives "'My ''Data'''". Stripping the
					' outer quotes and collapsing doubled quotes then gives "My 'Data'".
					sSheetName = CType(mIAName.Name, String).Substring(0, InStr(1, mIAName.name, "!", CompareMethod.Text) - 1)
					If sSheetName.StartsWith("'") Then
						sSheetName = sSheetName.Remove(0, 1)
					End If
					If sSheetName.EndsWith("'") Then
						sSheetName = sSheetName.Remove(sSheetName.Length - 1, 1)
					End If
					sSheetName = sSheetName.Replace("''", "'")
					' Keeps the value from index 3 up to, but not including, its last character; a
					' 10-character value yields 6 characters. A value shorter than 4 characters
					' throws, and the outer handler then skips every property that follows.
					sPassword = CStr(mIAName.value).Substring(3, CStr(mIAName.value).Length - 4)

					' A sheet that cannot be unprotected is only traced, and the loop continues
					' with the next name.
					Try
						iWorkbook.Worksheets(sSheetName).Unprotect(sPassword)
					Catch ex As Exception
						Trace.WriteLine("============================ ERRORS!! ===========================")
						Trace.WriteLine("Worksheet : " + sSheetName + " : Unable to remove the SAP Protection using the stored password")
						Trace.WriteLine("Maybe the sheet is protected using Excel's inherent protection & not the 3.x BEx Analyzer's SAP protection")
						Trace.WriteLine(ex.Message)
						Trace.WriteLine(ex.StackTrace)
						Trace.WriteLine("=================================================================")
					End Try
				End If
			Next

			' The protection records are added once per workbook, and sPassword holds only the
			' last matching name's password.
			If bProtected Then
				mTDX.ID = "PROTECT_WORKBOOK"
				mTDX.VALUE = "X"
				alProps.Add(mTDX)

				mTDX.ID = "WORKBOOK_PASSWORD"
				mTDX.VALUE = sPassword
				alProps.Add(mTDX)

			End If

			' This record is added whenever no earlier step threw, and its value is the integer 1
			' rather than a string flag.
			mTDX.ID = "STYLE_UPDATE_MODE"
			mTDX.VALUE = 1
			alProps.Add(mTDX)

			If iRefreshExitExists Then
				mTDX.ID = "REFRESH_EXIT_MACRO"
				mTDX.VALUE = "SAPBEXonRefresh"
				alProps.Add(mTDX)
			End If

			If iRefreshonOpen Then
				mTDX.ID = "REFRESH_WB_ON_OPEN"
				mTDX.VALUE = "X"
				alProps.Add(mTDX)
			End If
			'Set the flag to recreate variablesand  process variables 
			iSaveandReuseVar = 0
			' Example: {"DP1|true", "DP2|False"} gives SAVENREUSE-DP1 = "X", SAVENREUSE-DP2 = ""
			' and PROCESS_VARIABLE = "X". With an empty list, PROCESS_VARIABLE is not added at
			' all. An entry without "|" throws at index 1 and ends the collection.
			If iDPSaveAndReuseVar.Count > 0 Then
				For Each sIsSaveandReuseVar In iDPSaveAndReuseVar
					sIsSavaandReuseVarValue = sIsSaveandReuseVar.Split("|")
					mTDX.ID = "SAVENREUSE-" & sIsSavaandReuseVarValue(0)
					If sIsSavaandReuseVarValue(1).ToUpper.Equals("TRUE") = True Then
						mTDX.VALUE = "X"
						iSaveandReuseVar += 1
					Else
						mTDX.VALUE = ""
					End If
					alProps.Add(mTDX)
				Next
				mTDX.ID = "PROCESS_VARIABLE"
				mTDX.VALUE = IIf(iSaveandReuseVar > 0, "X", "")
				alProps.Add(mTDX)
			End If

		Catch ex As Exception
			Trace.WriteLine("============================ ERRORS!! ===========================")
			Trace.WriteLine("Error while reading the workbook properties")
			Trace.WriteLine(ex.Message)
			Trace.WriteLine(ex.StackTrace)
			Trace.WriteLine("=================================================================")

			pExcelApplication.Messages.AddRenderMessage("Problems while Upgrading Workbook Properties", _
			 dramevel.bi.et.analyzer.api.BExMessage.MessageType.Erroneous, _
			 "BexUpgradeService : GetWorkbookProperties", _
			 "105", "RSR_EXCEL_RUNTIME", True)
		End Try

		Trace.WriteLine("Set the Workbook Properties: Finished")
		' ToArray with a type builds a typed array and needs every stored element to be of that
		' type.
		Return CType(alProps.ToArray(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Properties)), dramevel.bi.et.analyzer.api.BExDeSer_Properties())
	End Function


	''' <summary>
	''' Reading VBProject needs programmatic access to the VBA project. If that fails, the outer
	''' handler reports message 114 and the function returns False.
	''' </summary>
	Private Shared Function AdaptWorkbookAPIs(ByVal iWorkbook As Object) As Boolean
		Dim mVBCs As Object
		Dim lRef As Integer
		Dim lCount As Integer
		Dim iCodeSnippet As String
		Dim bFound As Boolean
		Dim bCheckRefreshFunctionName As Boolean = False
		Trace.WriteLine("")
		Trace.WriteLine("Adapting the APIs : Begin...")

		Try
			For Each mVBCs In CType(iWorkbook.VBProject.VBComponents, IEnumerable)
				Try
					If mVBCs.codemodule.find("sapbex.xla!", 1, 1, -1, -1) Then
						lCount = mVBCs.CodeModule.CountOfLines
						While lCount
							iCodeSnippet = mVBCs.CodeModule.Lines(lCount, 1)
							lRef = InStr(1, iCodeSnippet, "sapbex.xla!", CompareMethod.Text)
							While lRef
								' The 11 characters at lRef are the exact-case text that matched
								' "sapbex.xla!". Replace swaps every copy of that casing, and
								' InStr then looks for other casings. Example: "x =
								' SAPBEX.XLA!Run" becomes "x = BExAnalyzer.xla!Run". The
								' replacement text cannot match again, so the loop ends.
								iCodeSnippet = iCodeSnippet.Replace(iCodeSnippet.Substring(lRef - 1, 11), "BExAnalyzer.xla!")
								lRef = InStr(1, iCodeSnippet, "sapbex.xla!", CompareMethod.Text)
								bFound = True
							End While

							If bFound Then
								' Only changed lines are written back, and bFound is reset so the
								' next line starts clean.
								mVBCs.CodeModule.ReplaceLine(lCount, iCodeSnippet)
								bFound = False
							End If
							lCount -= 1
						End While
					End If
					' This check runs even when no rewrite happened, so any component containing
					' the macro name makes the result True.
					If mVBCs.codemodule.find("SAPBEXonRefresh", 1, 1, -1, -1) Then
						bCheckRefreshFunctionName = True
					End If
				Catch ex As Exception
					Trace.WriteLine("============================ ERRORS!! ===========================")
					Trace.WriteLine("Errors occurred while adapting the old SAPBEX APIs")
					Trace.WriteLine(ex.Message)
					Trace.WriteLine(ex.StackTrace)
					Trace.WriteLine("=================================================================")

					pExcelApplication.Messages.AddRenderMessage("Problems while upgrading the 3.x Analyzer APIs", _
					 dramevel.bi.et.analyzer.api.BExMessage.MessageType.Erroneous, _
					 "BExUpgradeService : AdaptWorkbookAPIs", _
					 "104", "RSR_EXCEL_RUNTIME", True)
				End Try
			Next
		Catch ex As Exception
			Trace.WriteLine("============================ ERRORS!! ===========================")
			Trace.WriteLine("Most probably Access to VBA Project denied")
			Trace.WriteLine(ex.Message)
			Trace.WriteLine("=================================================================")


			pExcelApplication.Messages.AddRenderMessage("Access to VBA Project denied", _
			 dramevel.bi.et.analyzer.api.BExMessage.MessageType.Erroneous, _
			 "BExUpgradeService : AdaptWorkbookAPIs", _
			 "114", "RSR_EXCEL_RUNTIME", True)

		End Try
		Trace.WriteLine("Adapting the APIs : Finished")
		Return bCheckRefreshFunctionName
	End Function

#End Region


End Class


#Region "Utility"

''' <summary>
''' Keys look like "row-col", for example "3-12", and are compared as numbers. "2-5" sorts before
''' "2-10", which a plain string comparison would reverse. A key whose parts are not numeric makes
''' CInt throw.
''' </summary>
Class BExExcelRangeComparer

	Implements IComparer(Of KeyValuePair(Of String, String))

	Public Function Compare(ByVal iX As System.Collections.Generic.KeyValuePair(Of String, String), ByVal iY As System.Collections.Generic.KeyValuePair(Of String, String)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of String, String)).Compare

		Dim iXRow As Integer = CInt(iX.Key.Split("-")(0))
		Dim iXCol As Integer = CInt(iX.Key.Split("-")(1))

		Dim iYRow As Integer = CInt(iY.Key.Split("-")(0))
		Dim iYCol As Integer = CInt(iY.Key.Split("-")(1))

		If (iXRow < iYRow) Or (iXRow = iYRow And iXCol < iYCol) Then
			Return -1
		ElseIf iXRow = iYRow And iXCol = iYCol Then
			Return 0
		Else
			Return 1
		End If
	End Function
End Class

NotInheritable Class BExUserInteraction
	'This is not the exact enum, This is for message displayed.
	Enum BExStepType
		DoubleClick
		ValueHelp
		OpenQuery
		OpenWorkbook
		OpenFromHistory
		SaveNewWorkbook
		CreateNewQuery
		SaveExistingWorkbook
		SaveView
		AssignWorkbookToRole
		ChangeQuery
		Refresh
		RefreshVariables
		RemovePersonalization
		PersonalizeWorkbook
		CopySheet
		OpenPlanningWorkbench
		Connect
		Disconnect
		OpenBroadcaster
		ShowHelp
		OpenReportDesigner
		OpenWebAnalyzer
		GlobalSettings
		ShowAbout
		ToggleDesignMode
		SwitchToDesignTime
		SwitchToRunTime
		InsertGrid
		InsertFilter
		InsertNavPane
		InsertButton
		InsertDropDown
		InsertConditionList
		InsertExceptionList
		InsertCheckbox
		InsertRadioButton
		InsertTextElement
		InsertMessageList
		ShowWorkbookSettings
		ShowPropertiesDialog
		IconClicked
		ShowContextMenu
		Drop
		RRMX
		RightClick
		FullRefresh
		SingleQueryRefresh
	End Enum

	Private pSubDelegate As [Sub]
	Private pSubUserInteractionInfoDelegate As SubUserInteractionInfo
	Private pUserInteractionInfo As Object = Nothing
	Private pMethodName As String = ""
	''' <summary>
	''' Shared count of interactions in progress: DoBeforeUserInteraction increments it and
	''' DoAfterUserInteraction decrements it. A value above zero means this call is nested inside
	''' another one.
	''' </summary>
	Private Shared pUserInteraction As Integer = 0

	''' <summary>
	''' Sub
	''' </summary><remarks>
	''' </remarks>
	Delegate Sub [Sub]()

	''' <summary>
	''' SubUserInteractionInfo
	''' </summary><remarks>
	''' </remarks>
	Delegate Sub SubUserInteractionInfo(ByVal iUserInteractionInfo As Object)

	''' <summary>
	''' UserInteractionInitiatedEventHandler
	''' </summary><remarks>
	''' </remarks>
	Friend Shared Event UserInteractionInitiated()

	''' <summary>
	''' UserInteractionCompletedEventHandler
	''' </summary><remarks>
	''' </remarks>
	Friend Shared Event UserInteractionCompleted()

	''' <summary>
	''' Any value of zero or less counts as completed.
	''' </summary>
	Friend Shared ReadOnly Property AllUserInteractionsAreCompleted() As Boolean
		Get
			If pUserInteraction <= 0 Then
				Return True
			End If
			Return False
		End Get
	End Property

	''' <summary>
	''' New
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iSubDelegate">Sub-Delegaete</param>
	Friend Sub New(ByVal iSubDelegate As [Sub])
		' The method name is used only in trace labels. With a Nothing delegate the name stays "",
		' and Process still runs the before and after steps without invoking anything.
		pSubDelegate = iSubDelegate
		If Not (pSubDelegate Is Nothing) Then
			pMethodName = pSubDelegate.Method.Name
		End If
	End Sub

	''' <summary>
	''' New
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iSubUserInteractionInfoDelegate">Sub-UserInteractionInfo</param>
	''' <param name="iUserInteractionInfo">User-Interaction-Info</param>
	Friend Sub New(ByVal iSubUserInteractionInfoDelegate As SubUserInteractionInfo, ByVal iUserInteractionInfo As Object)
		pSubUserInteractionInfoDelegate = iSubUserInteractionInfoDelegate
		pUserInteractionInfo = iUserInteractionInfo
		If Not (pSubUserInteractionInfoDelegate Is Nothing) Then
			pMethodName = pSubUserInteractionInfoDelegate.Method.Name
		End If
	End Sub

	''' <summary>
	''' Process
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iStepName">Step-Name</param>
	Friend Sub Process(ByVal iStepName As String)
		BExTrace.StartTrace("BExUserInteraction: " & pMethodName, True)
		Try

			Dim bCLearMessage As Boolean = True
			Dim bShowMessage As Boolean = True
			' A nested interaction keeps the messages gathered by the interaction around it.
			If pUserInteraction > 0 Then
				bCLearMessage = False
			End If

			If iStepName = "DoubleClick" Then
				bCLearMessage = False
			End If

			'If user is clicking on pager buttons.
			'ERR button is clicked. 
			If Not pSubDelegate Is Nothing AndAlso Not pSubDelegate.Target Is Nothing AndAlso TypeOf pSubDelegate.Target Is BExShape Then
				Dim mShape As BExShape = CType(pSubDelegate.Target, BExShape)
				If mShape.Command.StartsWith("Scroll") Or mShape.Command = "ERR" Then
					bCLearMessage = False
					bShowMessage = False
				End If
			End If
			'End of JIra

			DoBeforeUserInteraction(iStepName, bCLearMessage)

			BExTrace.StartTrace("BExUserInteraction.Process", False)
			Try
				If Not pSubDelegate Is Nothing Then
					pSubDelegate.Invoke()
				ElseIf Not pSubUserInteractionInfoDelegate Is Nothing Then
					pSubUserInteractionInfoDelegate.Invoke(pUserInteractionInfo)
				End If
			Catch ex As BExApplication.BExConnectionLostException
				Dim mBExServerError As New BExServerError(ex)
				mBExServerError.Show()
				CommunicationFactory.LogOff()
			Catch ex As Exception
				' The counter is decremented here before rethrowing, because the normal call below
				' is skipped.
				DoAfterUserInteraction(bShowMessage)
				Throw
			End Try
			BExTrace.EndTrace("BExUserInteraction.Process")
			DoAfterUserInteraction(bShowMessage)
		Catch ex As BExApplication.BExConnectionLostException
			Dim mBExServerError As Form = New BExServerError(ex)
			mBExServerError.ShowDialog()
			' The cursor is reset here because an exception raised in the surrounding steps may
			' have bypassed DoAfterUserInteraction.
			BExConnect.Cursor = BExConnect.MousePointer.Default
		Catch ex As Exception
			' Any other failure is passed on wrapped as CriticalProgramError; a failure of the
			' invoked action runs DoAfterUserInteraction first.
			Throw New Exception("CriticalProgramError", ex)
		End Try
		' Skipped whenever an exception is rethrown as CriticalProgramError.
		BExTrace.EndTrace("BExUserInteraction: " & pMethodName)
	End Sub

	''' <summary>
	''' ProcessUserInteraction
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iSubDelegate">Sub-Delegaete</param>
	''' <param name="iStepType">Step-Type</param>
	Friend Shared Sub ProcessUserInteraction(ByVal iSubDelegate As [Sub], ByVal iStepType As BExStepType)
		' Shared entry point in which the enum member's name becomes the step name.
		Dim mBExUserInteraction As New BExUserInteraction(iSubDelegate)
		mBExUserInteraction.Process(iStepType.ToString)
	End Sub

	''' <summary>
	''' ProcessUserInteraction
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iSubUserInteractionInfoDelegate">Sub-UserInteractionInfo</param>
	''' <param name="iUserInteractionInfo">User-Interaction-Info</param>
	''' <param name="iStepType">Step-Type</param>
	Friend Shared Sub ProcessUserInteraction(ByVal iSubUserInteractionInfoDelegate As SubUserInteractionInfo, ByVal iUserInteractionInfo As Object, ByVal iStepType As BExStepType)
		Dim mBExUserInteraction As New BExUserInteraction(iSubUserInteractionInfoDelegate, iUserInteractionInfo)
		mBExUserInteraction.Process(iStepType.ToString)
	End Sub

	''' <summary>
	''' Sub
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iShowMessagePopup">Show-Message</param>
	Private Sub DoAfterUserInteraction(Optional ByVal iShowMessagePopup As Boolean = True)
		BExTrace.StartTrace("BExUserInteraction.DoAfterUserInteraction", False)
		' The decrement comes first, so the message handling below acts only once the outermost
		' interaction finishes. In any other state, the status bar is reset.
		pUserInteraction -= 1
		Dim mBExWorkbook As BExExcelApplication = Nothing
		If BExConnect.ActiveWorkbookName <> "" Then
			mBExWorkbook = BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True)
		End If
		If AllUserInteractionsAreCompleted AndAlso Not mBExWorkbook Is Nothing AndAlso Not mBExWorkbook.Messages Is Nothing AndAlso mBExWorkbook.Messages.Count > 0 Then
			If BExConnect.ExcelVersion >= 12 Then
				BExConnect.SetStatusBar(BExAddInTexts.ThereAreMessages)
			Else
				BExConnect.SetStatusBar(BExAddInTexts.ThereAreMessageDoubleClickToDisplay)
			End If
			' A popup needs the caller's permission, the user setting, and either the navigation
			' block or the grid flag set while IsNotDone is False.
			If iShowMessagePopup AndAlso (BExUserSettings.DisplayMessagesAutomatically AndAlso _
			 ((BExExcelApplication.IsNavBlockIntersected And Not BExExcelApplication.IsNotDone) Or _
			 (BExExcelApplication.IsGridIntersected And Not BExExcelApplication.IsNotDone))) Then
				Dim mBExMessagePopup As New BExMessagePopup(mBExWorkbook.Messages)
				mBExMessagePopup.ShowDialog()
			End If
		Else
			BExConnect.ResetStatusBar()
		End If
		' These flags are set back to True after every interaction. A later popup therefore
		' requires IsNotDone to be cleared again before that interaction completes.
		BExExcelApplication.IsNavBlockIntersected = True
		BExExcelApplication.IsGridIntersected = True
		BExExcelApplication.IsNotDone = True

		RaiseEvent UserInteractionCompleted()

		BExConnect.Cursor = BExConnect.MousePointer.Default
		BExTrace.EndTrace("BExUserInteraction.DoAfterUserInteraction")
		Try
			' The statistics step opened in DoBeforeUserInteraction is closed only when the
			' counter reaches zero. RFC failures here are shown as a lost-connection dialog
			' instead of propagating.
			If CommunicationFactory.Connected AndAlso pUserInteraction = 0 Then
				CommunicationFactory.RSR_XLS_RFC.StatisticStepClose(BExApplication.StatisticInfo, Nothing)
			End If
		Catch ex As BExRfcException
			Dim mBExConnectionLostException As New BExApplication.BExConnectionLostException(ex, Nothing)
			Dim mBExServerError As Form = New BExServerError(mBExConnectionLostException)
			mBExServerError.ShowDialog()
		Catch ex As BExRfcRuntimeException
			Dim mBExConnectionLostException As New BExApplication.BExConnectionLostException(ex, Nothing)
			Dim mBExServerError As Form = New BExServerError(mBExConnectionLostException)
			mBExServerError.ShowDialog()
		End Try
	End Sub

	''' <summary>
	''' Sub
	''' </summary><remarks>
	''' </remarks>
	''' <param name="iStepName">Step-Name</param>
	''' <param name="iClearMessages">ClearMessages</param>
	Private Sub DoBeforeUserInteraction(ByVal iStepName As String, Optional ByVal iClearMessages As Boolean = True)
		BExTrace.StartTrace("BExUserInteraction.DoBeforeUserInteraction", False)
		' Opens a statistics step of type Action named after the step; the outermost
		' DoAfterUserInteraction closes it.
		pUserInteraction += 1
		BExConnect.SetStatusBar(BExAddInTexts.AnalyzerIsProcessing)

		' start new overall step, step type: Action
		BExApplication.AddStatisticInfo1(BExApplication.BExStatisticEventID.OverallProcessingStep, _
		 BExApplication.BExStatisticHandleType.Action, _
		 0, _
		 iStepName, _
		 0, 0)
		BExConnect.Cursor = BExConnect.MousePointer.Wait
		Dim mBExWorkbook As BExExcelApplication = BExConnect.BExWorkbook()
		If Not mBExWorkbook Is Nothing Then
			' The clear flag computed in Process reaches the active workbook here.
			mBExWorkbook.BeforeUserInteraction(iClearMessages)
		End If
		RaiseEvent UserInteractionInitiated()
		BExTrace.EndTrace("BExUserInteraction.DoBeforeUserInteraction")
	End Sub

End Class

#End Region
