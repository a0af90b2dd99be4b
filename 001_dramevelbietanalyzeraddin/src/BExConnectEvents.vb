' Connects the add-in to the server and wraps calls into the host Excel application and its
' BExAnalyzer.xla macros. LogOn connects through CommunicationFactory only when no connection
' exists. It then runs a series of checks: component version, server version, tool access,
' exclusive user and B4HANA mode. On a failed check it logs off and returns, and after the checks
' it loads themes from the backend. The macro and registry wrappers handle failures differently:
' RangeEmpty returns "", Range returns Nothing, and the others trace expected exceptions and
' rewrap anything else as "CriticalProgramError".
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports System.Windows.Forms
Imports tool = dramevel.bi.et.common.BExTools
Imports System.Deployment.Application
Imports dramevel.bi.et.analyzer.api.BExApplication
Imports Microsoft.Win32

Partial Public NotInheritable Class BExConnect

#Region "Member Functions: Friend"

	''' <summary>
	''' Only NullReferenceException and COMException from the macro call are traced and swallowed,
	''' while every other exception becomes "CriticalProgramError", so callers see one exception
	''' type for unexpected failures.
	''' </summary>
	Friend Shared Sub InvokeHookStatusBar()
		Try
			ExcelApplication.Run("BExAnalyzer.xla!HookStatusBar")
		Catch ex As NullReferenceException
			Trace.WriteLine("BExConnect.InvokeHookStatusBar: NullReferenceException" + ex.Message)
		Catch ex As Runtime.InteropServices.COMException
			Trace.WriteLine("BExConnect.InvokeHookStatusBar: System.Runtime.InteropServices.COMException" + ex.Message)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try
	End Sub

	Friend Shared Sub LogOn()

		' Starts False and is handed to the logon call, and it is read afterwards together with
		' the connection state to decide whether the server error popup appears.
		Dim lForeignSystem As Boolean

		Try
			' When a connection already exists, nothing happens at all, so a second call while
			' connected performs no checks and reloads no themes.
			If Not CommunicationFactory.Connected Then
				Trace.WriteLine("BExConnect.Logon: Logon to Server")
				Dim lSAPConnection As BExSAPConnection
				Try
					lSAPConnection = CommunicationFactory.LogOn(BExUserSettings.LogOnWithGUIAttached, _
																ExcelApplication.Hwnd, BExUserSettings.CollectStatisticInformation, _
																lForeignSystem, BExUserSettings.DebugLevel)
				Catch ex As MissingMemberException
					' If the first attempt raises MissingMemberException, the same logon is
					' repeated with the fixed handle value 1 in place of the Excel window handle.
					lSAPConnection = CommunicationFactory.LogOn(BExUserSettings.LogOnWithGUIAttached, _
																1, BExUserSettings.CollectStatisticInformation, _
																lForeignSystem, BExUserSettings.DebugLevel)
				Catch ex As NullReferenceException
					' A NullReferenceException is tolerated only if the connection came up anyway;
					' otherwise it is rethrown as a plain Exception, which none of the outer
					' handlers below catch.
					BExExcelTraceListener.WriteExceptionToTrace(ex)
					If Not CommunicationFactory.Connected Then
						Throw New Exception("A strange NUll Ref")
					End If
				End Try

				' A foreign-system flag without a connection shows message 856 with the generic
				' server error text and ends the logon.
				If lForeignSystem And Not CommunicationFactory.Connected Then
					Trace.WriteLine("BExConnect.Logon: Logon to Server failed")
					Dim lMessageTable As New BICS_PROV_T_MESSAGE()
					Dim lStandard As New BICS_PROV_MESSAGE()
					lStandard.Msgid = "RSR_EXCEL_RUNTIME"
					lStandard.Msgty = "E"
					lStandard.Msgno = "856"
					lStandard.Text = BExAddInTexts.ServerError
					lMessageTable.Add(lStandard)
					Dim lBExMessages As New BExMessages(lMessageTable)
					Dim lUserInterface As New BExMessagePopup(lBExMessages)
					lUserInterface.ShowDialog()
					Return
				End If

				If CommunicationFactory.Connected Then
					' Each failed check from here on calls LogOff before returning, so a rejected
					' logon never leaves the factory connected.
					If Not CommunicationFactory.CheckComponentVersion(dramevel.bi.et.Communication.Application.XLA, Nothing) Then
						CommunicationFactory.LogOff()
						Return
					End If
					If Not CommunicationFactory.SAPConnection.IsNW70ServerOrHigher Then
						' The required version is passed as the text "70000" for the message only;
						' the decision itself comes from IsNW70ServerOrHigher.
						MsgBox(BExAddInTexts.TheBWSystemHasVersionXButTheAnalzyerRequiresVersionY( _
							CommunicationFactory.SAPConnection.ServerVersion, "70000"), MsgBoxStyle.Exclamation, BExAddInTexts.BusinessExplorer)
						CommunicationFactory.LogOff()
						Return
					End If
					' When the server property is "X", tool access is restricted, and the server
					' must confirm that BEXANALYZER is supported or the server's access text is
					' shown and the session is closed.
					If CommunicationFactory.SAPConnection.CustomPropertyGet("BEX_APPS_ACCESS") = "X" Then
						If Not CommunicationFactory.SAPConnection.IsBExSupported("BEXANALYZER") Then
							MsgBox(CommunicationFactory.SAPConnection.BExAccessTool)
							CommunicationFactory.LogOff()
							Return
						End If
					End If

					Dim lExclusiveUser As String = CommunicationFactory.SAPConnection.CustomPropertyGet("ANA_EXCLUSIVE_USER")
					Dim lAllow As Boolean = False
					' An empty property or "*" lets every user through. Otherwise the lowercased,
					' trimmed list is searched for the lowercased BW user as a substring. For
					' example, with "USER1,USER2", user USER3 is not found, lAllow becomes True
					' and the logon is refused, while USER2 passes; a user name contained inside
					' another entry also matches.
					If Not lExclusiveUser = "" Then
						lExclusiveUser = lExclusiveUser.ToLower().Trim()
						If Not lExclusiveUser = "*" Then
							If lExclusiveUser.IndexOf(CommunicationFactory.SAPConnection.BWUser.ToLower()) < 0 Then lAllow = True
						End If
					End If
					If lAllow Then
						MsgBox(BExAddInTexts.BWServerDeactivatedThisVersionOfAnalyzer, MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
						CommunicationFactory.LogOff()
						Return
					End If

					'check B4HANA Mode
					If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.StructMode Then
						' Struct mode shows two information messages and then logs off, so no
						' session continues in this mode.
						Trace.WriteLine("BExConnect.Logon: BW System is in B4HANA Struct Mode! Maintenance and Creation of Workbook and Theme Objects not Allowed!")
						Dim lMessageTable As New BICS_PROV_T_MESSAGE()
						Dim lStandard_1 As New BICS_PROV_MESSAGE()
						lStandard_1.Msgid = "RSB4HANA"
						lStandard_1.Msgty = "I"
						lStandard_1.Msgno = "034"
						lStandard_1.Text = BExAddInTexts.B4HanaModeXLWB
						lMessageTable.Add(lStandard_1)
						Dim lStandard_2 As New BICS_PROV_MESSAGE()
						lStandard_2.Msgid = "RSB4HANA"
						lStandard_2.Msgty = "I"
						lStandard_2.Msgno = "035"
						lStandard_2.Text = BExAddInTexts.B4HanaModeTHEM
						lMessageTable.Add(lStandard_2)
						Dim lBExMessages As New BExMessages(lMessageTable)
						Dim lUserInterface As New BExMessagePopup(lBExMessages)
						lUserInterface.ShowDialog()
						CommunicationFactory.LogOff()
						Return
					ElseIf CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.PrepareMode Then
						' Prepare mode only informs the user that the object cannot be saved and
						' keeps the connection, falling through to the theme load below.
						Trace.WriteLine("BExConnect.Logon: BW System is in B4HANA Prepare Mode! Creation of Workbook and Theme Objects not Allowed!")
						Dim lMessageTable As New BICS_PROV_T_MESSAGE()
						Dim lStandard_1 As New BICS_PROV_MESSAGE()
						lStandard_1.Msgid = "RSB4HANA"
						lStandard_1.Msgty = "I"
						lStandard_1.Msgno = "032"
						lStandard_1.Text = BExAddInTexts.B4HanaModeObjectCannotBeSaved("XLWB")
						lMessageTable.Add(lStandard_1)
						Dim lBExMessages As New BExMessages(lMessageTable)
						Dim lUserInterface As New BExMessagePopup(lBExMessages)
						lUserInterface.ShowDialog()

					End If
					'end of check B4Hana mode

					Try
						Trace.WriteLine("BExConnect.Logon: Load BExThemes from Server")
						BExThemes.LoadFromBackend()
					Catch ex As TypeInitializationException
						' A failing static initializer surfaces as TypeInitializationException, so
						' its inner exception is wrapped as a lost connection for the error
						' dialog; the connection is not logged off here.
						Dim ex1 As BExConnectionLostException = New BExConnectionLostException(ex.InnerException, Nothing)
						Dim lError As BExServerError = New BExServerError(ex1)
						lError.ShowDialog()
						Return
					Catch ex As BExRfcException
						Dim ex1 As BExConnectionLostException = New BExConnectionLostException(ex, Nothing)
						Dim lError As BExServerError = New BExServerError(ex1)
						lError.ShowDialog()
						Return
					End Try

				End If

			End If

		Catch ex As BExSAPConnection.ForeignSystem
			' A foreign-system exception only shows an information box, and no message popup or
			' logoff follows.
			MsgBox(BExAddInTexts.TheSystemIsNotABWSystem, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
		Catch ex As BExRfcRuntimeException
			' The popup shows the server error text and the exception text under message 856.
			Dim lMessageTable As New BICS_PROV_T_MESSAGE()
			Dim lStandard As New BICS_PROV_MESSAGE()
			lStandard.Msgid = "RSR_EXCEL_RUNTIME"
			lStandard.Msgty = "E"
			lStandard.Msgno = "856"
			lStandard.Text = BExAddInTexts.ServerError
			lMessageTable.Add(lStandard)

			lStandard = New BICS_PROV_MESSAGE()
			lStandard.Msgid = "RSR_EXCEL_RUNTIME"
			lStandard.Msgty = "E"
			lStandard.Msgno = "856"
			lStandard.Text = ex.Message
			lMessageTable.Add(lStandard)
			Dim lBExMessages As New BExMessages(lMessageTable)
			Dim lUserInterface As New BExMessagePopup(lBExMessages)
			lUserInterface.ShowDialog()
			Return
		Catch ex As BExConnectionLostException
			' A lost connection anywhere in the logon sequence ends in the shared server error
			' box.
			Call BExTools.ShowServerErrorBox(ex)

		End Try

	End Sub


	Friend Shared Function Range(ByVal iRangeAddress As String) As Object
		Try
			' Only COMException is caught and traced, turning the failure into a Nothing result;
			' other exceptions reach the caller.
			Return ExcelApplication.Range(iRangeAddress)
		Catch ex As Runtime.InteropServices.COMException
			Trace.WriteLine("BExConnect.Range: " + ex.Message)
		End Try
		Return Nothing
	End Function


	'''<summary>
	''' Returns a given ranges' column count.
	''' </summary>
	''' <param name="iRange">The range object whose column count we want to determine.</param>
	''' <returns>The column count.</returns>
	''' <remarks>Returns 0 if iRange is Nothing.</remarks>
	Friend Shared Function RangeColumnsCount(ByVal iRange As Object) As Integer

		If iRange Is Nothing Then
			Return 0
		End If

		Return iRange.Columns.Count()

	End Function

	Friend Shared Function RangeEmpty(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String) As String
		Try
			' Any exception yields "", so an empty result can mean either the macro's own answer
			' or a failed call.
			Return ExcelApplication.Run("BExAnalyzer.xla!RangeEmpty", iWorkbookName, iWorksheetName, iRangeAddress)
		Catch ex As Exception
			BExExcelTraceListener.WriteExceptionToTrace(ex)
			Trace.WriteLine("BExConnect.RangeEmpty: Exception" + ex.Message)
			Return ""
		End Try
	End Function

	Friend Shared Function RangeFromPoint(ByRef lActiveWindow As Object) As Object
		' Problem : Left, Width : Point , ActiveWindow.RangeFromPoint erwartet aber TwipsX
		' Daher wird die Koordinate X umgerechnet.

		Try
			Dim lPoint As Point
			lPoint = System.Windows.Forms.Cursor.Position

			' Problem: In einer mehrseitigen Excel-Kalkulationstabelle gab es an der angegebenen Bildschirmposition kein Ergebnis.
			' Wenn RangeFromPoint aufgerufen wird, muss als X- Koordinate ein Point-Wert übergeben werden.
			' Wenn aber das englische Excel in der Einstellung RightToLeft erzeugt wird, wird als X- Koordinate ein Twip-Wert erzeugt, der nicht konvertiert wurde.
			If lActiveWindow.DisplayRightToLeft = False Then
				' For left-to-right windows, the screen cursor coordinates are passed unchanged.
				Return lActiveWindow.RangeFromPoint(lPoint.X, lPoint.Y)
			End If

			Dim lDpiX As Double
			Dim lPointX As Double
			Dim lBreite As Double

			Dim lExcelApp As Object = lActiveWindow.Application
			' The same factor scales the width and every Left offset below, so all horizontal
			' values are converted the same way before the X coordinate is mirrored from the right
			' edge.
			lDpiX = 1.3255
			lPointX = lPoint.X
			lBreite = 0
			' Example with the application not maximized, Left=100, Width=1000, a maximized window
			' and cursor X=500: lBreite=1100 and lPointX=500-132.55=367.45, so the X passed on is
			' 1100*1.3255-367.45=1090.6.
			If lExcelApp.WindowState = ExcelWindowState.xlMaximized Then
				lBreite = lExcelApp.Width
			Else
				lBreite = lExcelApp.Width + lExcelApp.Left
				lPointX = lPointX - (lExcelApp.Left * lDpiX)
			End If
			If lActiveWindow.WindowState <> ExcelWindowState.xlMaximized Then
				' A non-maximized window narrows the width by the space to its right, (application
				' width minus window right edge), and moves the cursor X by the window's own Left
				' offset.
				lBreite = lBreite - (lExcelApp.Width - (lActiveWindow.Left + lActiveWindow.Width))
				lPointX = lPointX - (lActiveWindow.Left * lDpiX)
			End If
			Return lActiveWindow.RangeFromPoint((lBreite * lDpiX) - lPointX, lPoint.Y)

		Catch ex As Exception
			' Any failure, including late-bound calls on a window without these members, is traced
			' and returns Nothing.
			BExExcelTraceListener.WriteExceptionToTrace(ex)
			Return Nothing
		End Try
	End Function

	Friend Shared Function RegistryGet(ByVal iSubKeyName As String) As String
		Dim lKey As RegistryKey = Nothing
		Try
			' The key is opened read-only under HKEY_CURRENT_USER; a missing key or missing value
			' both return "".
			lKey = Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\Analyzer", False)
			If lKey Is Nothing Then Return ""
			If lKey.GetValue(iSubKeyName) Is Nothing Then Return ""
			Return lKey.GetValue(iSubKeyName).ToString
		Catch ex As Security.SecurityException
			BExExcelTraceListener.WriteExceptionToTrace(ex)
			Trace.WriteLine("BExConnect.RegistryGet: System.Security.SecurityException" + ex.Message)
		Catch ex As UnauthorizedAccessException
			BExExcelTraceListener.WriteExceptionToTrace(ex)
			Trace.WriteLine("BExConnect.RegistryGet: System.UnauthorizedAccessException" + ex.Message)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		Finally
			' Closing in Finally releases the key on every path, including the early returns and
			' the rethrown critical error.
			If lKey IsNot Nothing Then lKey.Close()
		End Try
		Return ""
	End Function


	Friend Shared Sub RenderBorders(ByVal iWorkBookName As String, ByVal iWorksheetName As String, ByVal iAddress As String())
		Try
			' The whole address array goes to the macro in a single call.
			ExcelApplication.Run("BExAnalyzer.xla!RenderBorders", iWorkBookName, iWorksheetName, iAddress)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try
	End Sub

	Friend Shared Sub Run(ByVal iFunction As String)
		Try
			' The macro is run by the given name alone, with no arguments, and any failure is
			' rewrapped as "CriticalProgramError".
			ExcelApplication.Run(iFunction)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try
	End Sub


#End Region

End Class
