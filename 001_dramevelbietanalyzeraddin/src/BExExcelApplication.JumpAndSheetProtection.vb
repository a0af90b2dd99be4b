' Connects a workbook to the add-in's VBA API and drives jumps, updates and worksheet protection
' for one workbook's BEx application. AttachVBACode first makes sure the API type library is
' referenced, then that a standard module exposes a BEx function, so workbook macros can reach
' this object. The shared table psDic, keyed by workbook object, is queried and trimmed by the
' shared helpers. FrontendUpdate and Process wrap the base class, showing a lost connection in a
' dialog and wrapping any other error as CriticalProgramError. Jump turns a receiver into a
' browser URL or an opened query, and the protection methods lock or unlock the used worksheets
' with the stored password.
Option Explicit On

#Const TRACE = True

Imports Microsoft.Win32
Imports System.CodeDom
Imports System.Runtime.InteropServices

Partial Public Class BExExcelApplication
	Inherits dramevel.bi.et.analyzer.api.BExApplication


    'Dictionary containing List of Running Excel Application


	Public Sub AttachVBACode()

		' Both failure paths here end in an AddFromFile call, so a missing reference is added
		' whether it shows up as Nothing or as a COMException from Item.
		Try
			'Check whether Reference is added.
			'Line will throw COMException if Reference is not added
			If Workbook.VBProject.References.Item(cBexApiTlbName) Is Nothing Then
				Trace.WriteLine("BExExcelApplication.AttachVBACode: Adding Reference to file: " & BExConnect.Location)
				Workbook.VBProject.References.AddFromFile(BExConnect.Location())
			End If
		Catch ex As COMException
			Trace.WriteLine("BExExcelApplication.AttachVBACode: Adding Reference to file: " & BExConnect.Location)
			Try
				' If this second attempt also fails, no reference can be added and the error is
				' raised as CriticalProgramError.
				Workbook.VBProject.References.AddFromFile(BExConnect.Location())
			Catch ex2 As COMException
				Trace.WriteLine("BExExcelApplication.AttachVBACode:" + ex.Message + " " + BExConnect.Location)
				Throw New Exception("CriticalProgramError", ex2)
			End Try
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try

		' The lookup is only an existence test; VBComp from this block is never used.
		Try
			Dim VBComp As Object = Workbook.VBProject.VBComponents.Item("BExInterfaceModule")
		Catch lex As IndexOutOfRangeException
            'Excel 2000 and Excel 2002 locale German: Internal Type Library Reference was deleted -> add again
			Dim VBComp As Object = Workbook.VBProject.VBComponents.Add(1) '1 = vbext_ct_StdModule
			VBComp.Name = "BExInterfaceModule"
			Dim vbcode As New System.Text.StringBuilder
			vbcode.Append("Public Function BEx() As BExApplication" + vbLf)
			vbcode.Append("  Set BEx = Application.Run(""BExAnalyzer.xla!GetBEx"",thisworkbook)" + vbLf)
			vbcode.Append("End Function" + vbLf)
			VBComp.CodeModule.AddFromString(vbcode.ToString)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try
	End Sub

	Public Shared Function Contains(ByVal iName As String) As Boolean
		' The name is first resolved to a workbook object through Excel's Workbooks collection,
		' because psDic is keyed by workbook objects rather than by names.
		Return psDic.Contains(BExConnect.ExcelApplication.Workbooks(iName))
	End Function

	Public Shared Function BExExcelAppList() As Hashtable
		' Returns the shared table itself, so changes made by the caller affect psDic.
		Return psDic
	End Function


    ''' <summary>
    ''' Removes Workbook form Diction using as key
    ''' </summary>
    ''' <param name="iWorkbook">Excel engine workbook</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Shared Function ReleaseWorkbok(ByVal iWorkbook As Object) As Boolean
		Try
			' The key must be the same workbook object that was used when the entry was added.
			psDic.Remove(iWorkbook)
		Catch ex As System.Runtime.InteropServices.COMException
			'Item was not removed as befor
			BExExcelTraceListener.WriteExceptionToTrace(ex)
		End Try
	End Function


	Public Overloads Overrides Sub FrontendUpdate(Optional ByVal iNewThread As Boolean = False, Optional ByVal iDoNotReadData As Boolean = False, Optional ByVal iDataProviders As ArrayList = Nothing)

		' When a new thread is requested, only this object is handed to BExThreads, and
		' iDoNotReadData and iDataProviders are not passed on.
		If iNewThread Then
			BExThreads.ProcessFrontendUpdate(Me, True)
		Else
			Try
				MyBase.FrontendUpdate(iDoNotReadData:=iDoNotReadData, iDataProviders:=iDataProviders)
			Catch ex As dramevel.bi.et.analyzer.api.BExApplication.BExConnectionLostException
                ' A lost server connection is reported to the user and not rethrown, so the caller
                ' continues as if the update ended.
                BExTools.ShowServerErrorBox(ex)
			Catch ex As Exception
		        Throw New Exception("CriticalProgramError", ex)
			End Try
		End If
	End Sub


    ''' <summary>
    ''' Provides URL for Jump invocation
    ''' </summary>
    ''' <param name="iReceiverType">Type of the receiver</param>
    ''' <param name="iReceiverContext">Receiver it self as object which implement BExDeSer_RriContext</param>
    ''' <remarks></remarks>
	Public Overrides Sub Jump(ByVal iReceiverType As dramevel.bi.et.analyzer.api.BExReciever.BExType, ByVal iReceiverContext As dramevel.bi.et.analyzer.api.BExDeSer_RriContext)

		Dim lUrl As String = ""
		Dim lOSInformation As New dramevel.bi.et.BExOpenSaveServices.OSObjectInformation
		' A receiver with a URL and no component ID is always treated as a URL target, whatever
		' iReceiverType is.
		If iReceiverContext.COMPID = "" And iReceiverContext.URL <> "" Then
			'Target receiver is an URL -> check whether it starts with "/" and add protocol and servername
			If iReceiverContext.URL.StartsWith("/") Then
				'the URL starts with "/"
				If Communication.CommunicationFactory.SAPConnection.PortalURLPrefix <> "" Then
					lUrl = Communication.CommunicationFactory.SAPConnection.PortalURLPrefix + iReceiverContext.URL
				ElseIf Communication.CommunicationFactory.SAPConnection.HttpsPrefix <> "" Then
					lUrl = Communication.CommunicationFactory.SAPConnection.HttpsPrefix + iReceiverContext.URL
				ElseIf Communication.CommunicationFactory.SAPConnection.HttpPrefix <> "" Then
					lUrl = Communication.CommunicationFactory.SAPConnection.HttpPrefix + iReceiverContext.URL
				End If
			Else
				'the URL is complete
				lUrl = iReceiverContext.URL
			End If
		Else
			Select Case iReceiverType
				Case dramevel.bi.et.analyzer.api.BExReciever.BExType.Document
                    ' A Document receiver without a component ID does nothing.
                    If iReceiverContext.COMPID <> "" Then 'workbook
                        'Workbook is reciever of the jump
                        'Create OSObjectinformation because of call of OpenQuery()
                        lOSInformation.ObjTechName = iReceiverContext.COMPID
                        ' A workbook receiver is opened with ObjType 12 (BExObjectType.Query). lUrl
                        ' stays empty here, so the browser launch below is skipped.
                        lOSInformation.ObjType = dramevel.bi.et.common.BExObjects.BExObjectType.Query
                        OpenQuery(lOSInformation, iReceiverContext.PARAM_NAME, iReceiverContext.PARAM_VALUE)
                    End If
				' An explicit URL takes precedence over a template ID.
				Case Else
                    'check whether url was specified in UI
					If iReceiverContext.URL <> "" Then
						lUrl = iReceiverContext.URL
					ElseIf iReceiverContext.TEMPLATE_ID <> "" Then 'webtemplate
                        'Webtemplate is reciever of the jump
						'Create URL to webtemplate
						If Communication.CommunicationFactory.SAPConnection.HttpsPrefix <> "" Then
							' HTTPS is preferred over HTTP; the portal prefix is not used for
							' templates.
							lUrl = Communication.CommunicationFactory.SAPConnection.HttpsPrefix + "/SAP/BW/BEX?TEMPLATE_ID=" + iReceiverContext.TEMPLATE_ID
						ElseIf Communication.CommunicationFactory.SAPConnection.HttpPrefix <> "" Then
							lUrl = Communication.CommunicationFactory.SAPConnection.HttpPrefix + "/SAP/BW/BEX?TEMPLATE_ID=" + iReceiverContext.TEMPLATE_ID
						End If
						'Support Jump with parameters for webtemplate
						If lUrl <> "" And iReceiverContext.PARAM_NAME <> "" Then
							' The parameter is appended only when a template URL was built. For
							' example, template T1 with parameter N=V ends in
							' "TEMPLATE_ID=T1&VAR_NAME=N&VAR_VALUE=V".
							lUrl = lUrl + "&VAR_NAME=" + iReceiverContext.PARAM_NAME + "&VAR_VALUE=" + iReceiverContext.PARAM_VALUE
						End If
					End If
			End Select
		End If

		If lUrl <> "" Then
			Dim lUri As System.Uri = Nothing
			' Only absolute http or https URLs are passed to Process.Start. Anything else,
			' including a relative URL left without a prefix, is only traced.
			If Not System.Uri.TryCreate(lUrl, System.UriKind.Absolute, lUri) OrElse (lUri.Scheme <> System.Uri.UriSchemeHttp AndAlso lUri.Scheme <> System.Uri.UriSchemeHttps) Then
				'URL is invalid
				Trace.WriteLine("BExExcelApplication.Jump: invalid URL " & lUrl)
			Else
				Try
	                Diagnostics.Process.Start(lUrl)
				Catch ex As InvalidOperationException
					'URL is invalid
					Trace.WriteLine("BExExcelApplication.Jump: invalid URL " & lUrl)
					Trace.WriteLine("BExExcelApplication.Jump: " & ex.Message)
				Catch ex As Exception
		            ' Other start failures are traced and not rethrown, so a failed jump never
		            ' interrupts the caller.
		            BExExcelTraceListener.WriteExceptionToTrace(ex)
				End Try
			End If
		End If

	End Sub


	Public Overloads Overrides Sub Process(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
		Try
			If Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.Background Then
				' In background mode, screen updating is off while the base processing runs. The
				' Finally block sets it back to True, not to its earlier value, even when the base
				' call throws.
				BExConnect.ExcelApplication.ScreenUpdating = False
				Try
					MyBase.Process(iParameter)
				Finally
					BExConnect.ExcelApplication.ScreenUpdating = True
				End Try
			Else
				MyBase.Process(iParameter)
			End If
		Catch cex As dramevel.bi.et.analyzer.api.BExApplication.BExConnectionLostException
			BExTools.ShowServerErrorBox(cex)
		Catch ex As Exception
			Throw New Exception("CriticalProgramError", ex)
		End Try
	End Sub


	Public Function CheckAndProcessPasswordValidation() As Boolean
		' The repository sheet is checked together with the used worksheets.
		Dim lWorksheets As Hashtable = UsedWorksheets
		If RepositorySheet IsNot Nothing Then lWorksheets.Add(RepositorySheet.Name, RepositorySheet)
		Dim lSheet As Object
		' lProtected starts true whenever workbook protection is configured, so an unvalidated
		' password makes the result False even if no sheet is protected.
		Dim lProtected As Boolean = Properties.ProtectWB

		If Properties.ProtectWB Then
			If Not PasswordValidated Then
				Dim lPasswordDialog As New BExPassword(Me)
				' The password dialog runs before the sheets are touched. Each protected sheet is
				' then unlocked and locked again with the stored password, which proves that the
				' password matches that sheet.
				lPasswordDialog.ShowDialog()
				For Each lSheet In lWorksheets.Values
					If lSheet.ProtectContents Then
						Try
							lSheet.Unprotect(Properties.Password)
							lSheet.Protect(Password:=Properties.Password, DrawingObjects:=True, Contents:=True)
						Catch ex As COMException
							' One sheet whose password does not match marks the whole workbook as
							' not validated.
							PasswordValidated = False
							Messages.AddRenderMessage("Worksheet " & lSheet.Name & " is protected without supplying password.", dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExExcelApplication : Unprotect", "127", "RSR_EXCEL_RUNTIME", False, lSheet.Name, "", "", "")
						End Try
					End If
				Next
			End If
		Else
			' Without workbook protection, any protected sheet counts as protected. For example,
			' one protected sheet with PasswordValidated False returns False, while no protected
			' sheets returns True.
			For Each lSheet In lWorksheets.Values
				If lSheet.ProtectContents Then
					lProtected = True
					Messages.AddRenderMessage("Worksheet " & lSheet.Name & " is protected without supplying password.", dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExExcelApplication : Unprotect", "127", "RSR_EXCEL_RUNTIME", False, lSheet.Name, "", "", "")
				End If
			Next
		End If

		If lProtected AndAlso Not PasswordValidated Then
			Return False
		Else
			Return True
		End If
	End Function


	Public Sub Protect(Optional ByVal iCheckPasswordProtection As Boolean = False, Optional ByVal iDrawingObjects As Boolean = False)
		Dim lWorksheets As Hashtable
		Dim lSheet As Object
		' With the default argument the sheets are always protected. Passing True protects them
		' only when workbook protection is configured.
		If Properties.ProtectWB Or Not iCheckPasswordProtection Then
			Try
				lWorksheets = UsedWorksheets
				' Only UsedWorksheets are protected; unlike Unprotect, the repository sheet is not
				' added here.
				For Each lSheet In lWorksheets.Values
					Try
						lSheet.Protect(Password:=Properties.Password, DrawingObjects:=iDrawingObjects, Contents:=True)
					Catch ex As COMException
						' A sheet that cannot be protected is traced and skipped, and the loop
						' continues with the next sheet.
						Trace.WriteLine("BExExcelApplication.Protect: " & ex.Message)
					Catch ex As Exception
						Throw New Exception("CriticalProgramError", ex)
					End Try
				Next
			Catch ex As COMException
				Trace.WriteLine("BExExcelApplication.Protect: " & ex.Message)
			End Try
		End If
	End Sub


	Public Sub Unprotect()
		Dim lSheet As Object
		Dim lWorksheets As Hashtable
		Try
			lWorksheets = UsedWorksheets
			If RepositorySheet IsNot Nothing Then lWorksheets.Add(RepositorySheet.Name, RepositorySheet)
			' Structure protection is only reported; it is not removed.
			If Workbook.ProtectStructure Then Messages.AddRenderMessage(BExAddInTexts.WorkbookStructureIsProtected, dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExExcelApplication : Unprotect", "131", "RSR_EXCEL_RUNTIME", False, "", "", "", "")
			For Each lSheet In lWorksheets.Values
				Try
					' With workbook protection and a non-empty password, every sheet is
					' unprotected regardless of its current state.
					If Properties.ProtectWB And Properties.Password <> "" Then
						lSheet.Unprotect(Properties.Password)
					ElseIf lSheet.ProtectContents Then
						Try
							' Otherwise only sheets that are already protected are tried. A
							' failure adds a warning for that sheet and processing continues.
							lSheet.UnProtect(Properties.Password)
						Catch ex As Exception
							Trace.WriteLine("BExExcelApplication.Unprotect: " & Name & " -- " & ex.StackTrace)
							Messages.AddRenderMessage("Worksheet " & lSheet.Name & " is protected without supplying password.", dramevel.bi.et.analyzer.api.BExMessage.MessageType.Warning, "BExExcelApplication : Unprotect", "127", "RSR_EXCEL_RUNTIME", False, lSheet.Name, "", "", "")
						End Try
					End If
				Catch ex As COMException
					Trace.WriteLine("BExExcelApplication.Unprotect: " & ex.Message)
				End Try
			Next
		Catch ex As COMException
			Trace.WriteLine("BExExcelApplication.Unprotect: " & ex.Message)
		End Try
	End Sub
End Class
