' Part of BExExcelApplication that declares the event delegate types, file constants, helper
' exceptions and small structures, and handles workbook saving, BEx name cleanup, connection
' changes and the drag-and-drop setting. The before-save handler puts the workbook into analysis
' mode, persists the application state and stores the workbook name as a custom document property.
' A plain save of a workbook under the BExFileUtilities.Workbooks folder is turned into a Save As
' dialog, with pSpecialSaveAs guarding the nested save. Follow-up work (ReSaveWorkbook,
' AdaptCaption) is queued through Excel's OnTime so it runs after the event returns.
Imports System.Data.OleDb

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.common.debug



Partial Public Class BExExcelApplication
	Inherits BExApplication

	Public Delegate Sub CodeGenerationEventHandler()
	Public Delegate Sub SwitchToAnalysisModeEventHandler()
	Public Delegate Sub SwitchToDesignModeEventHandler()
	Friend Delegate Sub PostProcesSaveEventHandler()
	Public Delegate Sub F4ValueHelpEventHandler(ByVal iSheetName As String, ByVal iRangeAddress As String, ByRef cHandled As Boolean)
	Public Delegate Sub IsInRangeEventHandler(ByVal iRange As Object, ByRef eItem As BExExcelItem)
	Public Delegate Sub WrapTextEventHandler()
	Public Delegate Sub AfterAutofitEventHandler()
	Public Delegate Sub DoubleClickEventHandler(ByVal iSheetName As String, ByVal iRangeAddress As String, ByRef cCancel As Boolean)
	Public Delegate Sub SheetBeforeRightClickEventHandler(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean)
	Public Delegate Sub SelectionChangedEventHandler(ByVal iSheetName As String, ByVal iRangeAddress As String)
	Public Delegate Sub SheetChangedEventHandler(ByVal iSheetName As String, ByVal iRangeAddress As String)
	Public Delegate Sub ButtonClickEventHandler(ByVal iButtonName As String)
	Public Delegate Sub ApplicationDisposedEventHandler(ByVal iApplication As BExExcelApplication)
	Public Delegate Sub NewApplicationConstructedEventHandler(ByVal iApplication As BExExcelApplication)
	Public Delegate Sub ProtectSheetEventHandler()

#Region "Excel File extension constants"
	Public NotInheritable Class ExcelFileExtension
#Region "Workbooks"
		Public Const xls As String = ".xls"
		Public Const xlsx As String = ".xlsx"
		Public Const xlsb As String = ".xlsb"
		Public Const xlsm As String = ".xlsm"
#End Region

		Private Sub New()
			MyBase.New()
		End Sub
	End Class
#End Region

	Friend Class WorkbookNotFound
		Inherits Exception

		Friend Sub New()
		End Sub
	End Class

	Friend Class WorkbookNotSupportedByExcelException
		Inherits Exception

		Friend Sub New()
		End Sub
	End Class

#Region "Excel Native Enums"
	Public Enum BExDefaultWorkbookType
		Unchanged = 0
		Current = 1
		Standard = 2
		SAP = 3
	End Enum

	Public Enum BExHasMacrosAttached
		[True] = 0
		[False] = 1
		NoAccessToProject = 2
	End Enum

	''' <summary>
	''' Values mirror Excel's XlFileFormat numbers, so xlExcel5 and xlExcel7 share 39 and cannot be
	''' told apart by value.
	''' </summary>
	Public Enum ExcelFileFormat
		xlExcel2 = 16
		xlExcel3 = 29

		xlExcel4 = 33

		xlExcel5 = 39

		xlExcel7 = 39

		xlExcel9795 = 43

		xlExcel8 = 56

		xlExcel12 = 50

		xlOpenXMLWorkbook = 51

		xlOpenXMLWorkbookMacroEnabled = 52

		xlExcelXLS = -4143

		xlCSV = 6

		xlCSVMSDOS = 24

		xlTextMSDOS = 21

		xlTextWindows = 20

		xlUnicodeText = 42

		xlCurrentPlatformText = -4158
	End Enum
#End Region

#Region "pInsideServerSave variableHandling"
#End Region

	''' <summary>
	''' Returns at once while pSpecialSaveAs is set, which is the case during the SaveAs issued
	''' further down, so that nested save skips all of this processing. Setting cCancel to True
	''' stops Excel's own save.
	''' </summary>
	Friend Sub BExConnect_WorkbookBeforeSave(ByRef cCancel As Boolean, ByVal iSaveAsUI As Boolean)
        If pSpecialSaveAs Then
            Exit Sub
        End If

		' The workbook is brought into analysis mode before PersistApplication stores its state.
		If Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.ModeDesign Then
			SwitchModeToAnalysisMode()
		End If
		FrontendVersionInfo = GetFrontendVersionInfo()
		If BExUtil.isActiveANA_USE_COMPRESSION Then
			UseCompression = True
		End If
		PersistApplication()

		' If adding the property raises a COMException, the value is written to an existing
		' property of that name instead; a second failure is ignored.
		Try
			Workbook.CustomDocumentProperties.Add("BExAnalyzer_OldName", False, PropertyType.String, WorkbookName)
		Catch ex As System.Runtime.InteropServices.COMException
			Try
				Workbook.CustomDocumentProperties("BExAnalyzer_OldName").Value = WorkbookName
			Catch ex2 As System.Runtime.InteropServices.COMException
				' Do nothing.
			End Try
		End Try

		' -1 = xlSheetVisible
		If pWorkbook.Activesheet IsNot Nothing Then
			' When the active sheet is hidden, the first visible worksheet found is activated, so
			' the workbook is not saved with a hidden sheet active.
			If pWorkbook.Activesheet.Visible <> cxlSheetVisible Then
				For Each sheet In pWorkbook.Worksheets
					If sheet.Visible = cxlSheetVisible Then
						sheet.Activate()
						Exit For
					End If
				Next
			End If
		End If

		' Only a plain save (no Save As dialog) of a workbook under the BExFileUtilities.Workbooks
		' path is redirected, and only outside ReSaveWorkbook, server saves and precalculation.
		If Not iSaveAsUI AndAlso Not pInSideReSaveWorkbookMethod AndAlso CStr(Workbook.path).StartsWith(BExFileUtilities.Workbooks) AndAlso Not pInsideServerSave AndAlso Not Precalculation Then
			If pSpecialSaveAs = False Then
                Dim fileName As String = BExConnect.ExcelApplication.GetSaveAsFilename
                ' GetSaveAsFilename yields False when the dialog is cancelled, hence the
                ' comparison with "False". Whether or not a file was chosen, cCancel is set
                ' afterwards, so Excel's own save never runs on this path.
                If fileName <> "" AndAlso fileName <> False.ToString And pSpecialSaveAs = False Then
                    Dim path As String = Workbook.path
                    Dim tmp As Boolean = pSpecialSaveAs
                    Try
                        ' The flag makes the BeforeSave raised by this SaveAs return immediately.
                        ' On a COMException the error is shown, the earlier flag value is restored
                        ' and the handler leaves before any scheduling.
                        pSpecialSaveAs = True
                        Workbook.SaveAs(Filename:=fileName)
                        Workbook.saved = True
                        ' Once saved to a file the user picked, the workbook no longer counts as
                        ' loaded from the server.
                        pLoadedFromServer = False
                        pSpecialSaveAs = False
                    Catch ex As Runtime.InteropServices.COMException
                        MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Microsoft Office Excel")
                        pSpecialSaveAs = tmp
                        Exit Sub
                    End Try
                End If
                cCancel = True
            End If
		Else
			' A Save As through the dialog that is not cancelled also clears the server origin.
			If iSaveAsUI And Not cCancel And Not pInSideReSaveWorkbookMethod Then
				pLoadedFromServer = False
			End If
		End If

		' One-shot flag, cleared before the workbook is closed.
		If pClosedNonSaved Then
			pClosedNonSaved = False
			CloseWorkbook(Workbook, cCancel)
		End If

		pFileFormat = Workbook.fileformat
        ' OnTime with Now queues the procedure to run after this event completes. ReSaveWorkbook
        ' is queued only when the save goes ahead and is not itself a re-save, which keeps it from
        ' queuing itself again.
        If Not pInSideReSaveWorkbookMethod And Not cCancel Then
            BExConnect.ExcelApplication.OnTime(EarliestTime:=Now, Procedure:="ReSaveWorkbook", Schedule:=True)
        End If

        BExConnect.ExcelApplication.OnTime(EarliestTime:=Now, Procedure:="AdaptCaption", Schedule:=True)
	End Sub

	''' <summary>
	''' Removes workbook names containing "BEx" in two passes: first those not used by any current
	''' item, then those whose range address is empty or cannot be resolved.
	''' </summary>
	Private Sub DeleteObsoleteNames()
		Dim iNames As Integer = Workbook.names.count
		Trace.WriteLine("Currently " & CStr(iNames) & " names in the workbook " & Workbook.name & " .")
		' save all names necessary for the BEx Analyzer
		' (the ones in the current BEx Item list)
		Dim lItemName As New Hashtable()

		Dim lItem As BExExcelItem

		' The Hashtable serves as a set of item ExcelNames; empty names are skipped and duplicates
		' are stored once, and the stored value is never read.
		For Each lItem In Items
			' PROBLEM: identical ExcelNames possible or not if ok, get rid of them by loop as hash
			If lItem.ExcelName = "" Then
				' no name
			ElseIf lItemName.Contains(lItem.ExcelName) Then
				' all ready in the Hash > do noting
			Else
				lItemName.Add(lItem.ExcelName, "test")
			End If

		Next

		For Each lExcelName In Workbook.Names
			' theoratically all names #BEx could now be deleted
			' but as we have problems, make the step into 2 parts

			If InStr(lExcelName.name, "BEx") Then
				' ok, find all BEx names an make sure they all are deleted
				' only if they are not in our Hash yet
				If lItemName.Contains(lExcelName.name) Then
					' do nothing
				Else
					BExExcelTraceListener.WriteLine("Deleting 1: " & lExcelName.name)
                    lExcelName.Delete()
                End If

			End If

		Next
		' This pass also deletes names kept by the first pass if their RefersToRange is empty or
		' raises a COMException, as names that do not refer to a range do.
		For Each lExcelName In Workbook.names
			If InStr(lExcelName.name, "BEx") Then
				Try
					If lExcelName.referstorange.address = "" Then
						Trace.WriteLine("Deleting 2: " & lExcelName.name)
                        lExcelName.delete()
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    BExExcelTraceListener.WriteLine("Deleting 3: " & lExcelName.name)
                    lExcelName.delete()
                    ' can theoratically not happen since ovoided by teh hash
                End Try
			End If
		Next
		Trace.WriteLine("The workbook now contains " & Workbook.names.count & " names.")
		' The count is traced only when more than one name was removed.
		If (iNames - Workbook.names.count) > 1 Then
			Trace.WriteLine(iNames - Workbook.names.count & " names have been deleted.")
		End If
        Trace.Flush()
	End Sub

    ''' <summary>
    ''' On connection, the default workbook's technical name and title come from the SAP connection;
    ''' when disconnected they reset to "" and "[]". Design mode is left in either case.
    ''' </summary>
    Protected Overrides Sub CommunicationFactory_MainConnectionChanged(iEventArgs As BExCommunicationEventArgs)
        MyBase.CommunicationFactory_MainConnectionChanged(iEventArgs)

        If CommunicationFactory.Connected Then

            psDefaultWorkbook.ObjTechName = CommunicationFactory.SAPConnection.DefaultWorkbook
            psDefaultWorkbook.ObjText = CommunicationFactory.SAPConnection.DefaultWorkbookTitle
        Else
            psDefaultWorkbook.ObjTechName = ""
            psDefaultWorkbook.ObjText = "[]"
        End If

        If Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.ModeDesign Then
            SwitchModeToAnalysisMode()
        End If

    End Sub

#Region "EventHandler"

	''' <summary>
	''' Hooks or unhooks the drag-and-drop processor to match the AllowDragAndDrop property whenever
	''' it changes.
	''' </summary>
	Private Sub pAppProps_DragDropChanged() Handles pAppProps.DragAndDropChanged
		If Properties.AllowDragAndDrop Then
			DragAndDropProcessor.Hook()
		Else
			DragAndDropProcessor.Unhook()
		End If
	End Sub

#End Region

#Region "Excel Win Api Enums"
	''' <summary>
	''' 4 is the Office type code for a string document property, passed to
	''' CustomDocumentProperties.Add above.
	''' </summary>
	Private Enum PropertyType
		[String] = 4
	End Enum

	Private Enum Visibility
        VeryHidden = 2
	End Enum

#End Region

#Region "Own implemention of missing functionality in Excel API"
	Private Structure Worksheet
		Public Name As String
		Public Visible As Integer
	End Structure

	''' <summary>
	''' Holds a window handle with its original window procedure and the delegate installed in its
	''' place.
	''' </summary>
	Private Structure WindowProcedureTuple
		Public Handle As Integer
		Public OriginalProcedure As Integer
		Public CurrentProcedure As BExWinAPI.SubClassProcDelegate
	End Structure

#End Region

    Friend Structure RangeColumnWidth
        Friend WorksheetName As String
        Friend RangeAddress As String
        Friend ColumnWidth As Integer
    End Structure

    Friend Structure SheetAddress
        Friend WorksheetName As String
        Friend RangeAddress As String
    End Structure

End Class
