' Saves the open workbook to a temporary file and uploads its bytes to the server, and handles
' right-clicks on items in design mode. DoWorkbookSaving hides all workbook windows and saves a
' copy under a GUID-based temp name. It then restores the windows, reads the file back as bytes,
' and builds a parameter list from the data providers' unique IDs and default views. It sends the
' parameters and bytes through the RFC interface and deletes the temp file. The two shared
' extension checks compare a workbook name against the Excel extension constants, and
' DesignModeRightClick tracks which item shape was clicked.
Option Explicit On

Imports System.IO
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.XPath

Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.addin.generatedAll
Imports dramevel.bi.et.analyzer.generatedAll

Partial Public Class BExExcelApplication
    Inherits BExApplication

    '   METHODS
    '   -------

#Region " Private Methods "

    ''****************************************************************************************
    ''Name:          DoWorkbookSaving
    ''Type:          Method of Class BExExcelApplication
    ''Purpose:       Saves the opened Workbook on the server. Creates a File of the opened
    ''               Workbook in its current format.
    ''****************************************************************************************
    Private Function DoWorkbookSaving(ByVal cWorkbookId As String, ByVal cWorkbookText As String, ByVal cRole As String) As Boolean
        Dim i As Integer
        Dim lProvider As BExDataProvider
        Dim byteData As Byte()
        Dim rParameter As BExParameter
        Dim lDataCount As Integer
        Dim lViewCount As Integer
        Dim lDpGeneratedUniqueIDs As SortedList
        Dim lKey As String
        Dim lReturnCode As String
        Dim lMsgs As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim lConnectionName As String
        Dim lDialogResult As DialogResult
        Dim lWorksheetsCount As Integer
        Dim lWorksheetIndex As Integer
        Dim lDpDefaultViews As SortedList
        Dim lExcelWorkbook As Object
        Dim lSheetName As String

        lReturnCode = ""
        lMsgs = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE()

        ' do not save without a workbook title
        If cWorkbookText = "" Then
            ' Leaving here returns the Boolean default False, so nothing is saved or uploaded and
            ' the workbook ID is left unchanged.
            Exit Function
        End If

        If cWorkbookId = "" Then
            ' A blank ID means a new workbook, so a fresh 25-character GUID becomes its server ID
            ' and also its temp file name.
            cWorkbookId = BExGUID.GetGuid25()
        End If
        Me.Properties.WorkbookId = cWorkbookId
        Me.Description = cWorkbookText

        lConnectionName = BExConnect.Temp
        If lConnectionName.EndsWith("\") Then
            lConnectionName &= cWorkbookId & GetExcelExtension()
        Else
            lConnectionName &= "\" & cWorkbookId & GetExcelExtension()
        End If

        Try
            If (IO.File.Exists(lConnectionName)) Then
                IO.File.Delete(lConnectionName)
            End If
        Catch ioe As IOException
            ' If the stale temp file cannot be deleted, a second, unrelated GUID is used for the
            ' file name only; the workbook ID sent to the server stays cWorkbookId.
            lConnectionName = BExConnect.Temp & "\" & BExGUID.GetGuid25() & GetExcelExtension()
        End Try

        BExConnect.ExcelApplication.ScreenUpdating = False
        lExcelWorkbook = Workbook
        lSheetName = lExcelWorkbook.ActiveSheet.Name
        For i = 1 To lExcelWorkbook.Windows.Count
            ' Re-checks the count each pass so hiding a window cannot index past the end if the
            ' collection shrinks.
            If i > lExcelWorkbook.Windows.Count Then Exit For
            lExcelWorkbook.Windows(i).Visible = False
        Next i
        ' Hiding the windows can change the active sheet, so the sheet remembered before the loop
        ' is re-selected.
        SetActiveSheet(lSheetName)

        If BExConnect.ExcelVersion < 12 Then
            ' The flag is raised only while SaveAs runs and lowered right after, so other code can
            ' tell this save apart from a user save.
            Me.pInsideServerSave = True
            Try
                Workbook.SaveAs(Filename:=lConnectionName)
            Catch
                ' If the plain SaveAs throws, the save is retried with an explicit XLS file
                ' format.
                Workbook.SaveAs(Filename:=lConnectionName, FileFormat:=ExcelFileFormat.xlExcelXLS)
            End Try
            Me.pInsideServerSave = False
        Else
            Me.pInsideServerSave = True
            Workbook.CheckCompatibility = False
            Try
                ' Passes the workbook's own FileFormat so the temp copy keeps its current format.
                Workbook.Saveas(filename:=lConnectionName, FileFormat:=CInt(lExcelWorkbook.FileFormat))
            Catch lfe As Exception
                'Bei falscher FileFormat Spezifikation eine neue Meldung und neu Saveas mit FileFormatEigentlich
                'Das Problem hier ist, das bei einem neueren Excel .xlsm Makros nicht gespeichert werden duerfen
                Dim lSaveLabel As String = BExAddInTexts.SaveWorkbookWithMacro
                Dim lSaveMessage As String = BExAddInTexts.SavingWithMacro
                lDialogResult = MessageBox.Show(lSaveMessage, lSaveLabel, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                ' If the user declines or the old-format save fails, the windows are made visible
                ' again, screen updating is restored and the function returns False without uploading.
                If lDialogResult = DialogResult.Yes Then
                    Try
                        Workbook.SaveAs(Filename:=lConnectionName, FileFormat:=ExcelFileFormat.xlExcelXLS)
                    Catch
                        lDialogResult = DialogResult.No
                    End Try
                End If
                If lDialogResult <> DialogResult.Yes Then
                    Me.pInsideServerSave = False
                    'All Worksheets sichtbar schalten
                    lWorksheetsCount = lExcelWorkbook.Windows.Count
                    For lWorksheetIndex = 1 To lWorksheetsCount
                        lExcelWorkbook.Windows(lWorksheetIndex).Visible = True
                    Next lWorksheetIndex

                    lExcelWorkbook.Sheets(lSheetName).Activate()
                    BExConnect.ExcelApplication.ScreenUpdating = True
                    Exit Function
                End If
            End Try
            Me.pInsideServerSave = False
        End If
        ' Every window hidden before saving is shown again and the remembered sheet is
        ' re-activated before upload.
        With lExcelWorkbook
            lWorksheetsCount = .Windows.Count
            For lWorksheetIndex = 1 To lWorksheetsCount
                .Windows(lWorksheetIndex).Visible = True
            Next lWorksheetIndex
            .Sheets(lSheetName).Activate()
        End With
        BExConnect.ExcelApplication.ScreenUpdating = True

        ' The file is read only after SaveAs has finished, so the bytes hold the saved workbook.
        byteData = GetBytesFromFile(lConnectionName)

        rParameter = New BExParameter()
        lDataCount = 0

        lDpGeneratedUniqueIDs = New SortedList()
        lViewCount = 0
        lDpDefaultViews = New SortedList()

        ' Both SortedLists are keyed by provider name, so the values come out in name order; two
        ' providers with the same name make Add throw.
        For Each lProvider In Me.DataProviders
            If lProvider.GenUniId <> "" Then
                lDpGeneratedUniqueIDs.Add(lProvider.Name, lProvider.GenUniId)
            End If

            If lProvider.View <> "" Then
                lDpDefaultViews.Add(lProvider.Name, lProvider.View)
            End If
        Next

        ' Indexes run from 0 upward in key order, so providers "B" (ID X) and "A" (ID Y) give
        ' GENUNIID 0 = Y and GENUNIID 1 = X.
        For Each lKey In lDpGeneratedUniqueIDs.Keys
            rParameter.Add("GENUNIID", lDataCount, CStr(lDpGeneratedUniqueIDs(lKey)))
            lDataCount = lDataCount + 1
        Next

        If lDpDefaultViews.Count > 0 Then
            For Each lKey In lDpDefaultViews.Keys
                ' Views get their own counter, so VIEWNM indexes start at 0 whatever the GENUNIID
                ' count.
                rParameter.Add("VIEWNM", lViewCount, CStr(lDpDefaultViews(lKey)))
                lViewCount = lViewCount + 1
            Next
        End If

        Me.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.AnalysisMode

        rParameter.Add("APPLICATION", "SAVE_NEW_WORKBOOK")
        rParameter.Add("WORKBOOK_ID", cWorkbookId)
        rParameter.Add("WORKBOOK_TITLE", cWorkbookText)
        rParameter.Add("SYSTEM_ID", CommunicationFactory.SAPConnection.BWSystem)
        rParameter.Add("WORKBOOK_NAME", Me.Name)

        ' Extension code and byte size are sent only when the server passes this version check.
        If CommunicationFactory.SAPConnection.CheckServerVersion("70015") Then
            rParameter.Add("WORKBOOK_FILE_EXT", GetWorkbookExtensionCode())
            rParameter.Add("WORKBOOK_FILE_SIZE", CStr(byteData.Length()))
        End If

        If BExUtil.isActive700_ANA_02_GLOB_VARIANTS Then
            rParameter.Add("PARENT_TYPE", CStr(CInt(Me.ParentType)))
            rParameter.Add("PARENT_NAME", Me.ParentName)
        End If

        ' Sends the parameter string with the file bytes; server messages come back in lMsgs, and
        ' the return code is written to lReturnCode.
        CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(rParameter.ToString, lReturnCode, byteData, lMsgs, api.BExApplication.StatisticInfo)
        api.BExApplication.AddStatisticInfo1(api.BExApplication.BExStatisticEventID.WorkbookSave, api.BExApplication.BExStatisticHandleType.Detailed, 0, api.BExApplication.BExStatisticHandle.NOHANDLE.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)

        ' After the upload, the workbook is treated as server-loaded with the ID that was just
        ' sent.
        Me.pLoadedFromServer = True
        Me.pWorkbookID = cWorkbookId
        BExConnect.ExcelApplication.ActiveWorkbook.windows(1).caption = cWorkbookText
        BExFileUtilities.Delete(lConnectionName)
        ' Marking the workbook saved stops Excel from asking about unsaved changes that came only
        ' from the temp SaveAs.
        Workbook.Saved = True
        ' Server messages are shown in a modal popup before True is returned; an empty list shows
        ' nothing.
        If lMsgs.Count > 0 Then
            Dim lMsgscoll As BExMessages
            lMsgscoll = New BExMessages(lMsgs)
            Dim frm As New BExMessagePopup(lMsgscoll)
            frm.ShowDialog()
        End If
        Return True
    End Function

    ''****************************************************************************************
    ''Name:          IsWorkbookNameWithExtension
    ''Type:          Class Function of Class BExExcelApplication
    ''Purpose:       Check if Workbook Name ends with strings ".xls", ".xlsb", ".xlsm", ".xlsx".
    ''****************************************************************************************
    Private Shared Function IsWorkbookNameWithExtension(ByVal cWorkbookText As String) As Boolean
        ' Each test is a plain EndsWith against one constant, so the first suffix that matches
        ' returns True and any other name returns False.
        If cWorkbookText.EndsWith(cXLS) Then
            Return True
        ElseIf (cWorkbookText.EndsWith(cXLSB)) Then
            Return True
        ElseIf (cWorkbookText.EndsWith(cXLSM)) Then
            Return True
        ElseIf (cWorkbookText.EndsWith(cXLSX)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''****************************************************************************************
    ''Name:          IsWorkbookNameHasValidExtension
    ''Type:          Class Function of Class BExExcelApplication
    ''Purpose:       Check if Workbook Name ends with valid extension name of ExcelFileFormat.
    ''****************************************************************************************
    Private Shared Function IsWorkbookNameHasValidExtension(ByVal iWorkbookName As String, ByVal iServerExtensionCode As String) As Boolean
        ' Maps the server's extension code to the one suffix the name must end with: "02" to
        ' cXLSB, "01" to cXLSM, "03" to cXLSX.
        Select Case iServerExtensionCode
            Case "02"
                Return iWorkbookName.EndsWith(cXLSB)
            Case "01"
                Return iWorkbookName.EndsWith(cXLSM)
            Case "03"
                Return iWorkbookName.EndsWith(cXLSX)
            Case Else
                ' Any other code, including an empty one, is checked against cXLS.
                Return iWorkbookName.EndsWith(cXLS)
        End Select
    End Function

    ''****************************************************************************************
    ''Name:          DesignModeRightClick
    ''Type:          Class Method of Class BExExcelApplication
    ''Purpose:       Raise Right Click Associated Task Event.
    ''****************************************************************************************
    Private Sub DesignModeRightClick(ByVal iRange As Object)
        Dim handled As Boolean
        Dim newSelectedItem As BExExcelItem = Nothing
        Dim inSelectedObject As Boolean

        BExConnect.ExcelApplication.ScreenUpdating = False
        ' The range is selected first so Excel's selection matches the range before the item
        ' shapes are checked.
        iRange.Select()
        ' Stops at the first item whose shape covers the range; if no item matches,
        ' inSelectedObject stays False even though the loop variable holds the last item.
        For Each newSelectedItem In Me.Items
            inSelectedObject = newSelectedItem.ShapeOverRange(iRange)
            If inSelectedObject Then Exit For
        Next

        If inSelectedObject Then
            ' The event is raised only when the clicked item was already selected, so the first
            ' right-click on an item just selects it and a second one raises it.
            If Me.pSelectedItem Is newSelectedItem Then
                ' Rotation of the item's design control is set to 0 before the right-click event
                ' is raised.
                Me.pSelectedItem.DesignShape.Control.Rotation = 0
                Me.RaiseBeforeRightClick(Me.WorkbookName, iRange.parent.name, iRange, handled)
            End If
            Me.pSelectedItem = newSelectedItem
        Else
            ' A click outside every item shape clears the selection.
            Me.pSelectedItem = Nothing
        End If
        BExConnect.ExcelApplication.ScreenUpdating = True
    End Sub

#End Region

End Class
