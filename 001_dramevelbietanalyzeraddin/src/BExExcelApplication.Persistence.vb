' Saves the add-in application's state inside the Excel workbook and does related workbook
' housekeeping. PersistApplication drops items whose worksheets can no longer be found, serializes
' the application and caches the result in SerString. When the serializer returns a temp file path
' instead of content, HandleHugeWorkbookOffline copies that file into the workbook. If that copy
' fails, offline serialization is used instead. SetActiveSheet records a sheet name in a custom
' document property, and ShowConstructionMessages shows collected messages and disposes the
' application on errors.
Imports BExCommon = dramevel.bi.et.common
Imports BExCommon.TraceHelper
Imports BExConnect
Imports BExCommon.PublicEnums

Imports dramevel.bi.et.analyzer.api
Imports dramevel.excel.formularparser

Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Packaging
Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.CompilerServices

Partial Public Class BExExcelApplication
    Inherits BExApplication

    Private Sub PersistApplication()
        Try
            ' The Saved flag is captured here and restored at the end so that persisting alone
            ' does not leave the workbook marked as modified.
            Dim lSaved As Boolean = pWorkbook.Saved
            Dim lItemsForDelete As New ArrayList
            For Each lItem As BExExcelItem In Items
                Try
                    ' A lookup that returns Nothing or raises any exception marks the item for
                    ' removal.
                    If Not pWorkbook.Sheets(lItem.WorksheetName) Is Nothing Then
                    Else
                        lItemsForDelete.Add(lItem.Name)
                    End If
                Catch ex As COMException
                    lItemsForDelete.Add(lItem.Name)
                Catch ex As NullReferenceException
                    lItemsForDelete.Add(lItem.Name)
                Catch ex As Exception
                    lItemsForDelete.Add(lItem.Name)
                End Try
            Next lItem
            ' Removal is deferred to this second loop so that Items is not changed while it is
            ' being enumerated.
            For Each lItemName As String In lItemsForDelete
                Items.Delete(lItemName)
            Next
            Dim lSer As String = SerializeApplication(Me, True, False, True, Nothing)
            Dim lOfflineXmlFileName As String = BExUtil.Temp & "\MetaData.txt"
            Dim lSerString As String = SerString
            ' This branch runs when the serializer returned the temp file path and that path
            ' differs from the cached SerString.
            If lSer = lOfflineXmlFileName And lSer <> lSerString Then
                Try
                    ' A True result means the copy failed, so the application is serialized with
                    ' SerializeApplicationOffline and that result is cached.
                    If HandleHugeWorkbookOffline(lOfflineXmlFileName) Then
                        lSer = SerializeApplicationOffline(Me, True, False)
                        SerString = lSer
                    End If
                    ' The temp file is deleted whether or not the copy succeeded. An IOException
                    ' here is only traced.
                    File.Delete(lOfflineXmlFileName)
                Catch ex As IOException
                    Trace.WriteLine("BExExcelApplication.PersistApplication01: " & ex.Message)
                End Try
            ElseIf lSerString <> lSer Then
                SerString = lSer
            End If
            pWorkbook.Saved = lSaved
        Catch ex As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExExcelApplication.PersistApplication01: " & ex.Message)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the content of lFileName into the workbook. It returns False on success and True when
    ''' any exception occurs, after closing the reader.
    ''' </summary>
    Private Function HandleHugeWorkbookOffline(ByVal lFileName As String) As Boolean
        Dim lSr As StreamReader = Nothing
        Try
            Dim lRepositorySheet = RepositorySheet
            If lRepositorySheet Is Nothing Then
                lRepositorySheet = RepositorySheet
                If lRepositorySheet Is Nothing Then Exit Function
            End If
            lSr = New StreamReader(lFileName)
            ' For xls workbooks the content goes into the repository sheet's script with id
            ' cRepositoryScript. The existing script is reused, or a new one is added.
            If IsXlsWorkbookFormat() Then
                Dim lHasScript As Boolean = False
                Dim lScript = Nothing
                For Each lScript In lRepositorySheet.Scripts
                    If lScript.Id = cRepositoryScript Then
                        lHasScript = True
                        Exit For
                    End If
                Next
                If lHasScript Then
                    lScript.ScriptText = lSr.ReadToEnd
                Else
                    Try
                        lScript = lRepositorySheet.Scripts.Add(, BExConnect.BExMsoScriptLocation.msoScriptLocationInBody, BExConnect.BExMsoScriptLanguage.msoScriptLanguageOther, cRepositoryScript)
                        lScript.ScriptText = lSr.ReadToEnd
                    Catch UnhauthAccEx As System.UnauthorizedAccessException
                        BExExcelTraceListener.WriteExceptionToTrace(UnhauthAccEx)
                        Trace.WriteLine("BExExcelapplication.SerString: Exception at lRepositorySheet.Scripts.Add")
                        Throw
                    End Try
                End If
            Else
                ' For other formats, every custom XML part in the application namespace is deleted
                ' first, so that only the newly added part remains.
                Dim lCxmlAll = Workbook.CustomXMLParts.SelectByNamespace(cAPPLICATION_XML_NAMESPACE)
                If lCxmlAll.Count > 0 Then
                    For Each lCxml In lCxmlAll
                        lCxml.Delete()
                    Next
                End If
                If Not lSr Is Nothing AndAlso Not lSr.Equals(String.Empty) Then
                    If Me.UseCompression Then
                        ' With compression, the file content is wrapped in a UTF-16 XML
                        ' declaration and an Application root. Without it, the file's first line
                        ' is read and placed before the root element.
                        lCxmlAll.Add("<?xml version=""1.0"" encoding=""utf-16""?><Application xmlns='" & cAPPLICATION_XML_NAMESPACE & "'>" & lSr.ReadToEnd & "</Application>")
                    Else
                        Dim lstr = lSr.ReadLine
                        lCxmlAll.Add(lstr & "<Application xmlns=""http://www.sap.com/ip/bi/bexanalyzer/excel/application"">" & lSr.ReadToEnd & "</Application>")
                    End If
                End If
                DeleteSerializeTextInTextFrame2(lRepositorySheet)
            End If
            lSr.Close()
            HandleHugeWorkbookOffline = False
        Catch ex As Exception
            If Not lSr Is Nothing Then lSr.Close()
            HandleHugeWorkbookOffline = True
        End Try

    End Function

    Private Sub SetActiveSheet(ByVal iSheetName As String)
        Try
            ' Adds the property. If Add raises a COMException, the existing property's value is
            ' overwritten instead. Any failure there becomes CriticalProgramError.
            Workbook.CustomDocumentProperties.Add("BExAnalyzer_Activesheet", False, PropertyType.String, iSheetName)
        Catch ex As System.Runtime.InteropServices.COMException
            Try
                Workbook.CustomDocumentProperties().Item("BExAnalyzer_Activesheet").Value = iSheetName
            Catch ex2 As Exception
                Throw New Exception("CriticalProgramError", ex2)
            End Try
        End Try
    End Sub

    Private Sub ShowConstructionMessages()
        If Messages.Count > 0 Then
            Dim lMessages As New BExMessagePopup(Messages)
            lMessages.ShowDialog()
            ' At Error severity or worse, the application is disposed and removed from psDic.
            ' pNoCreate is raised only for that span.
            If Messages.WorstMessageType >= BExCommon.BExMessageProvider.BExMessageType.Error Then
                pNoCreate = True
                Dispose()
                psDic.Remove(Workbook)
                pNoCreate = False
            End If
            ' Messages are cleared after display so that they are not shown again.
            Messages.ClearAll()
        End If
    End Sub
End Class
