' Brings a workbook onto local disk so Excel can open it: either downloads it by workbook id from
' the server or extracts a default workbook embedded in the assembly when no id is given. The main
' routine gathers extension code, size and description, then asks the server to OPEN the workbook
' and writes the returned bytes to a file. GetFilename builds that file's name and path under
' BExFileUtilities.Workbooks, adding an extension and avoiding names of workbooks already open.
' OpenWorkbookGetWorkbookId picks the id, showing the open dialog if none is supplied. Timing and
' transferred bytes are reported through AddStatisticInfo1.
Option Strict Off
Option Explicit On

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common
Imports dramevel.bi.et.BExOpenSaveServices

Partial Public Class BExExcelApplication
    Inherits BExApplication

#Region "open"

    ''' <summary>
    ''' On return cLocalFileName holds the full path of the written file, eExcelName the workbook
    ''' name and eRevision the server revision when one was sent. Early returns can skip the
    ''' download entirely: one reuses a newer local copy of the same size, and one uses a file the
    ''' server wrote to the temp path.
    ''' </summary>
    Private Shared Sub OpenWorkbookGetTheMimeAndStoreItOnTemp(ByVal iWbid As String, ByRef cLocalFileName As String, ByRef eExcelName As String, ByRef eRevision As Integer)

        Dim newCommunication As BExParameter
        Dim newXLSFileStream As Byte() = Nothing
        Dim newDBFileStream As Byte() = Nothing
        Dim newByte As Byte
        Dim newRevision As String = ""
        Dim newLFileName As String = ""
        Dim eLength As String = "" 'size of the Workbook as stored in the database
        Dim eSysFileName As String = ""
        Dim eMimeExt As String = ""
        Dim eAllZero As Boolean
        Dim newOutputFileName As String = ""

        Dim newTraceErr1 As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim newTraceErr2 As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim newFileStream As IO.FileStream
        Dim newStatTicks As Double
        Dim eOutString As String
        ' A non-empty id means a server workbook; an empty id falls to the Else branch that uses
        ' the embedded default workbook.
        If iWbid <> "" Then

            '---------------------------------------------------
            If Not CommunicationFactory.SAPConnection.CheckServerVersion("70015") Then

                '---------------------------------------------------
                eSysFileName = "00"
                newStatTicks = DateTime.Now.Ticks
            Else

                '---------------------------------------------------------------
                'for setting so using APC we need another copy of the workbook on the disk
                '-------------------------------------------------------------------------
                If BExUtil.isActiveANA_CACHE_WORKBOOK Then
                    newCommunication = New BExParameter
                    newCommunication.Add("APPLICATION", 0, "GET_WORKBOOK_PROPERTIES")
                    newCommunication.Add("WORKBOOK_ID", 0, iWbid)

                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(newCommunication.ToString, eOutString, newDBFileStream, newTraceErr2, Nothing)
                    api.BExApplication.AddStatisticInfo1(BExStatisticEventID.network, BExStatisticHandleType.xls, 0D, BExStatisticHandle.xlsNo.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)
                    newStatTicks = DateTime.Now.Ticks


                    Dim doc As System.Xml.XmlDocument

                    doc = New System.Xml.XmlDocument
                    ' XML that does not parse leaves doc Nothing, so the cache check is skipped
                    ' and the workbook is downloaded as usual.
                    Try
                        Call doc.LoadXml(eOutString)
                    Catch eex As Exception
                        doc = Nothing
                    End Try

                    If Not doc Is Nothing Then
                        Dim wbNode As System.Xml.XmlElement
                        ' Expects the workbook element as the first child of the first child of
                        ' the root. Any of the five selected nodes missing would end in a null
                        ' reference.
                        wbNode = CType(doc.DocumentElement.ChildNodes(0).ChildNodes(0), Xml.XmlElement)
                        eSysFileName = wbNode.SelectSingleNode("EXTENSION").InnerText
                        eLength = wbNode.SelectSingleNode("FILESIZE").InnerText
                        cLocalFileName = wbNode.SelectSingleNode("DESCRIPTION").InnerText


                        Dim eTime As String = wbNode.SelectSingleNode("TIMESTMP").InnerText
                        Dim eServerTime As String = wbNode.SelectSingleNode("SYS_TIMESTMP").InnerText

                        ' A non-Nothing result is the message to show. It means Excel cannot open
                        ' this format, so the user sees it and the open is aborted.
                        eMimeExt = CanExcelSupportWorkbookFormat(GetWorkbookExtensionFromCode(eSysFileName))
                        If Not eMimeExt Is Nothing Then
                            MsgBox(eMimeExt, MsgBoxStyle.Critical)
                            Throw New WorkbookNotSupportedByExcelException
                        End If

                        eExcelName = ""
                        ' Naming is done here so the cache check below looks at the same path the
                        ' download would write to. Because eExcelName is then non-empty, the later
                        ' GetFilename call is skipped.
                        GetFilename(iWbid, eSysFileName, cLocalFileName, eExcelName)


                        If System.IO.File.Exists(cLocalFileName) Then
                            Dim localFileTime As DateTime
                            localFileTime = My.Computer.FileSystem.GetFileInfo(cLocalFileName).CreationTimeUtc


                            '---------------------------------------------------------------------------------------
                            'see BExExcelApplication.SaveWorkbookAsHTML/SaveWorkbookGetMimeWriteItToTheDatabase how
                            'the timestamp is set. In this procedure some text functions are used but in VBA only 
                            'Left, right and mid functions. so some code is necessary to convert the text to a datetime
                            '-------------------------------------------------------------------------------------------
                            Dim serverTimeMapi As DateTime
                            ' Both timestamps are read as 14 digits, yyyyMMddHHmmss.
                            serverTimeMapi = New DateTime(
                                CType(eTime.Substring(0, 4), Integer),
                                CType(eTime.Substring(4, 2), Integer),
                                CType(eTime.Substring(6, 2), Integer),
                                CType(eTime.Substring(8, 2), Integer),
                                CType(eTime.Substring(10, 2), Integer),
                                CType(eTime.Substring(12, 2), Integer))

                            Dim serverTimeLocalDB As DateTime
                            serverTimeLocalDB = New DateTime(
                                CType(eServerTime.Substring(0, 4), Integer),
                                CType(eServerTime.Substring(4, 2), Integer),
                                CType(eServerTime.Substring(6, 2), Integer),
                                CType(eServerTime.Substring(8, 2), Integer),
                                CType(eServerTime.Substring(10, 2), Integer),
                                CType(eServerTime.Substring(12, 2), Integer))

                            Dim clientTime As DateTime = DateTime.UtcNow

                            ' The client-minus-server clock difference shifts the local file's
                            ' creation time onto the server clock. Example: SYS_TIMESTMP 12:00:00
                            ' and client UTC 12:05:00 give a 5-minute skew, so a file created at
                            ' 11:55 maps to 11:50. A TIMESTMP of 11:40 is older, meaning the
                            ' workbook was not saved after the local copy was made.
                            If serverTimeMapi < localFileTime - (clientTime - serverTimeLocalDB) Then
                                Dim fileSize As Integer = CType(My.Computer.FileSystem.GetFileInfo(cLocalFileName).Length, Integer)
                                ' FILESIZE must match the local file's length exactly before the
                                ' local copy is trusted. Otherwise execution continues to a fresh
                                ' download that overwrites it.
                                If CType(eLength, Double) = fileSize Then
                                    ' Elapsed ticks divided by 10,000,000 gives seconds, e.g.
                                    ' 25,000,000 ticks gives 2.5.
                                    Dim micSecs As Decimal = New Decimal((DateTime.Now.Ticks - newStatTicks) / 10000000)
                                    api.BExApplication.AddStatisticInfo1(BExStatisticEventID.open_workbook, BExStatisticHandleType.none, micSecs, "", 0, 0)
                                    Return
                                End If
                            End If
                        End If
                    End If

                Else
                    newCommunication = New BExParameter
                    newCommunication.Add("APPLICATION", 0, "GET_WORKBOOK_FILE_EXT")
                    newCommunication.Add("WORKBOOK_ID", 0, iWbid)

                    ' The extension code comes back in the output string argument; the same slot
                    ' later returns the size and the description.
                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(newCommunication.ToString, eSysFileName, newDBFileStream, newTraceErr2, Nothing)
                    api.BExApplication.AddStatisticInfo1(BExStatisticEventID.network, BExStatisticHandleType.xls, 0D, BExStatisticHandle.xlsNo.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)

                    eMimeExt = CanExcelSupportWorkbookFormat(GetWorkbookExtensionFromCode(eSysFileName))
                    If Not eMimeExt Is Nothing Then
                        MsgBox(eMimeExt, MsgBoxStyle.Critical)
                        Throw New WorkbookNotSupportedByExcelException
                    End If

                    newCommunication = New BExParameter
                    newCommunication.Add("APPLICATION", 0, "GET_WORKBOOK_FILE_SIZE")
                    newCommunication.Add("WORKBOOK_ID", 0, iWbid)

                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(newCommunication.ToString, eLength, newDBFileStream, newTraceErr2, Nothing)
                    api.BExApplication.AddStatisticInfo1(BExStatisticEventID.network, BExStatisticHandleType.xls, 0D, BExStatisticHandle.xlsNo.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)

                    '----------------------
                    newCommunication = New BExParameter
                    newCommunication.Add("APPLICATION", 0, "SERVICES")
                    newCommunication.Add("CMD", 0, "GET_WORKBOOK_DESCRIPTION")
                    newCommunication.Add("WORKBOOK_ID", 0, iWbid)

                    CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(newCommunication.ToString, newLFileName, newDBFileStream, newTraceErr2, api.BExApplication.StatisticInfo)
                    api.BExApplication.AddStatisticInfo1(BExStatisticEventID.network, BExStatisticHandleType.xls, 0D, BExStatisticHandle.xlsNo.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)

                    newStatTicks = DateTime.Now.Ticks

                    ' Replaces whatever name the caller passed in. GetFilename later validates it
                    ' and moves it under the Workbooks folder.
                    cLocalFileName = newLFileName ' Use name from database as filename, ignore 'Save As' in Open File Dialog
                End If

            End If

            '-----------------------------

            newCommunication = New BExParameter

            ' A fresh GUID path in the temp folder is sent as PATH, so the server has a unique
            ' target if it writes the file itself. The check after the download looks for that
            ' file.
            Dim eGuid As String = BExGUID.GetGuid25()
            newOutputFileName = System.String.Concat(BExConnect.Temp, "\", eGuid)
            newCommunication.Add("PATH", newOutputFileName)
            newCommunication.Add("APPLICATION", "OPEN")
            newCommunication.Add("WORKBOOK_ID", iWbid)

            Try
                ' The output string carries the revision and the byte array carries the workbook
                ' content.
                CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(newCommunication.ToString, newRevision, newXLSFileStream, newTraceErr1, api.BExApplication.StatisticInfo)

                If Not CStr(newRevision) = "" Then
                    eRevision = CInt(newRevision)
                End If
                api.BExApplication.AddStatisticInfo1(BExStatisticEventID.network, BExStatisticHandleType.xls, 0D, BExStatisticHandle.xlsNo.ToString, 0, CommunicationFactory.SAPConnection.BytesTransferred)
            Catch nco As BExRfcException
                ' A communication failure during OPEN is rethrown as a connection-lost exception
                ' carrying the original.
                Throw New BExApplication.BExConnectionLostException(nco, Nothing)
            End Try

            ' Size stays empty on the version-fallback path and when the properties XML failed to
            ' parse. The received buffer length then stands in for it.
            If eLength = "" Then eLength = newXLSFileStream.Length.ToString

            '----------------Check if we really got a return-string
            eAllZero = True
            ' An empty or all-zero buffer counts as no content. In that case the file the server
            ' may have written to the GUID temp path is used instead.
            For Each newByte In newXLSFileStream
                If Not newByte = 0 Then
                    eAllZero = False
                    Exit For
                End If
            Next
            If eAllZero Then
                Try
                    eAllZero = False
                    If System.IO.File.Exists(newOutputFileName) Then

                        ' The temp file is used in place under its GUID name, so no copy, rename
                        ' or statistics step follows.
                        cLocalFileName = newOutputFileName
                        eExcelName = eGuid
                        Return
                    Else
                        eAllZero = True
                    End If
                Catch
                    ' Any error while probing the temp file is treated as not found.
                    eAllZero = True
                End Try
            End If
            If eAllZero Then
                Throw New WorkbookNotFound
            End If

        Else
            newStatTicks = DateTime.Now.Ticks
            Dim newStream As IO.Stream = Nothing
            Dim newAssembly As System.Reflection.Assembly
            newAssembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim eDefaultExcelVersion As String = cXLS
            ' Excel 12 and later get the macro-enabled default unless the user setting forces the
            ' old format. Excel 12 alone uses the separate 2007 resource prefix.
            If BExConnect.ExcelVersion >= 12 And Not BExUserSettings.UseXLSFileFormat Then
                eDefaultExcelVersion = cXLSM
            End If
            If BExConnect.ExcelVersion = 12 Then
                newStream = newAssembly.GetManifestResourceStream(System.String.Concat(cDefaultWorkbook_2007, eDefaultExcelVersion))
            Else
                newStream = newAssembly.GetManifestResourceStream(System.String.Concat(cDefaultWorkbook, eDefaultExcelVersion))
            End If
            If (newStream Is Nothing) Then
                Throw New Exception("BExExcelApplication.OpenWOrkbookGetTheMimeAndStoreItOnTemp: 01")
            Else
                ' ReDim takes the upper bound, so Length - 1 gives an array of exactly Length
                ' bytes.
                ReDim newXLSFileStream(CInt(newStream.Length - 1))
                newStream.Read(newXLSFileStream, 0, CInt(newStream.Length))
                If BExConnect.ExcelVersion < 12 Then
                    ' Extension code "00" goes with the cXLS resource and "01" with cXLSM,
                    ' matching the choice made above, so GetFilename appends the matching
                    ' extension.
                    eSysFileName = "00"
                    eLength = newStream.Length.ToString()
                Else
                    If BExUserSettings.UseXLSFileFormat Then
                        eSysFileName = "00"
                        eLength = newStream.Length.ToString()
                    Else
                        eSysFileName = "01"
                        eLength = newStream.Length.ToString
                    End If
                End If
                newStream.Close()
            End If
        End If


        ' Only paths that have not named the file yet reach this call: the version fallback, the
        ' non-cache branch and the default workbook.
        If eExcelName = "" Then
            GetFilename(iWbid, eSysFileName, cLocalFileName, eExcelName)
        End If

        ' Characters that are invalid in a path are removed from the whole path, not only from the
        ' file-name part.
        Dim invalidChars As Char() = IO.Path.GetInvalidPathChars
        For Each invalidChar As Char In invalidChars
            cLocalFileName = cLocalFileName.Replace(CStr(invalidChar), "")
        Next

        'Save data to temp-file
        If System.IO.File.Exists(cLocalFileName) Then
            Try
                ' The old file is removed before writing. If it is locked or access is denied, a
                ' new GUID name in the Workbooks folder is used instead. The program only fails if
                ' that path also exists and cannot be deleted, and the first exception is
                ' attached.
                IO.File.Delete(cLocalFileName)
            Catch ioEx As IO.IOException
                eExcelName = BExGUID.GetGuid25() & GetWorkbookExtensionFromCode(eSysFileName)
                cLocalFileName = BExFileUtilities.Workbooks & "\" & eExcelName
                If System.IO.File.Exists(cLocalFileName) Then
                    Try
                        IO.File.Delete(cLocalFileName)
                    Catch ex As IO.IOException
                        Throw New Exception("CriticalProgramError", ioEx)
                    End Try
                End If
            Catch ex As UnauthorizedAccessException
                eExcelName = BExGUID.GetGuid25() & GetWorkbookExtensionFromCode(eSysFileName)
                cLocalFileName = BExFileUtilities.Workbooks & "\" & eExcelName
                If System.IO.File.Exists(cLocalFileName) Then
                    Try
                        IO.File.Delete(cLocalFileName)
                    Catch ioEx As IO.IOException
                        Throw New Exception("CriticalProgramError", ex)
                    End Try
                End If
            End Try
        End If
        ' File.Create truncates any existing file at this path.
        newFileStream = System.IO.File.Create(cLocalFileName)

        If (CommunicationFactory.SAPConnection.CheckServerVersion("70015")) Then

            'Use only the length which is returned for smart-compression. Then write only these bytes
            Dim eLen As Long = newXLSFileStream.Length
            ' Unparsable, overflowing or non-positive sizes are ignored. Example: a 8192-byte
            ' buffer with size "6000" writes 6000 bytes, while size "abc" writes all 8192.
            If (Not (eLength Is Nothing)) Then
                Try
                    Dim eLenNew As Long = Long.Parse(eLength)
                    If (eLenNew > 0) Then
                        eLen = eLenNew
                    End If
                Catch ex1 As System.ArgumentNullException

                Catch ex2 As System.FormatException

                Catch ex3 As System.OverflowException

                End Try
            End If
            newFileStream.Write(newXLSFileStream, 0, CInt(eLen))

        Else
            newFileStream.Write(newXLSFileStream, 0, newXLSFileStream.Length)
        End If

        newFileStream.Close()
        ' The written file is registered through BExFileUtilities.AddFile only when workbook
        ' caching is off.
        If Not BExUtil.isActiveANA_CACHE_WORKBOOK Then
            BExFileUtilities.AddFile(cLocalFileName)
        End If
        ' Uses the start tick of whichever path ran, so the figure covers the download and the
        ' write, in seconds.
        Dim newMicSecs As Decimal = New Decimal((DateTime.Now.Ticks - newStatTicks) / 10000000)
        api.BExApplication.AddStatisticInfo1(BExStatisticEventID.open_workbook, BExStatisticHandleType.none, newMicSecs, "", 0, 0)
    End Sub


    ''' <summary>
    ''' Example: description "Sales", with no matching extension for the code, becomes cExcelName
    ''' "Sales" plus the extension GetWorkbookExtensionFromCode returns, stored in Workbooks\. With
    ''' an empty description, the workbook id is used as the base name.
    ''' </summary>
    Private Shared Sub GetFilename(ByVal iWbid As String, ByVal iExtensionCode As String, ByRef cLocalFileName As String, ByRef cExcelName As String)
        Dim newExtension As String = cXLS
        If cLocalFileName = "" Then
            cExcelName = iWbid
            cLocalFileName = BExFileUtilities.Workbooks & "\" & cExcelName
        Else
            Call MakeValidFileName(cLocalFileName)
            cExcelName = cLocalFileName
            cLocalFileName = BExFileUtilities.Workbooks & "\" & cLocalFileName
        End If


        ' The extension is appended both when the name has none and when its extension does not
        ' fit the code. In the second case the old extension stays in front of the new one.
        If Not BExExcelApplication.IsWorkbookNameWithExtension(cExcelName) Then
            newExtension = GetWorkbookExtensionFromCode(iExtensionCode)
            cExcelName = cExcelName & newExtension
            cLocalFileName = cLocalFileName & newExtension
        ElseIf Not BExExcelApplication.IsWorkbookNameHasValidExtension(cExcelName, iExtensionCode) Then
            newExtension = GetWorkbookExtensionFromCode(iExtensionCode)
            cExcelName = cExcelName & newExtension
            cLocalFileName = cLocalFileName & newExtension
        End If



        ' Excel cannot hold two open workbooks with the same name, so a clash with an open
        ' workbook swaps in a GUID name. The late-bound .name access relies on Option Strict Off.
        For Each newObj As Object In BExConnect.ExcelApplication.workbooks
            If newObj.name = cExcelName Then
                cExcelName = BExGUID.GetGuid25() & GetWorkbookExtensionFromCode(iExtensionCode)
                cLocalFileName = BExFileUtilities.Workbooks & "\" & cExcelName
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns the id to open and, when the dialog was used, the chosen workbook's title through
    ''' cWorkbookTitle.
    ''' </summary>
    Private Shared Function OpenWorkbookGetWorkbookId(ByVal iWorkbookID As String, Optional ByRef cWorkbookTitle As String = "") As String
        Dim newObjID As String = ""
        Dim newOsResult As OSOpenResult
        Dim newSelectedObject As OSObjectInformation

        newSelectedObject = New OSObjectInformation
        Call BExConnect.LogOn()
        If Not CommunicationFactory.Connected Then
            ' Not being connected after LogOn returns Nothing, and no dialog is shown.
            OpenWorkbookGetWorkbookId = Nothing : Exit Function
        End If
        If iWorkbookID = "" Then
            Try
                BExConnect.ExcelApplication.Cursor = 2 ' vbAppStarting
                ' The Finally block restores the default cursor even if the dialog throws.
                newOsResult = BExHelpWindows.OpenWorkbook(0)
            Finally
                BExConnect.ExcelApplication.Cursor = -4143 'vbDefault
            End Try

            ' A Nothing result, e.g. from a dialog with no selection, leaves the id empty and the
            ' title unchanged.
            If Not newOsResult Is Nothing Then

                newSelectedObject = newOsResult.SelectedObjectInfo
                newObjID = newSelectedObject.ObjKey
                cWorkbookTitle = newSelectedObject.ObjText
            End If

            If Not newObjID = "" Then
                ' Only a real selection is stored in the user settings' object list.
                BExUserSettings.AddObject(newSelectedObject)
            End If
        Else
            ' A given id is passed through as-is, without dialog, lookup or title.
            newObjID = iWorkbookID
        End If

        OpenWorkbookGetWorkbookId = newObjID
    End Function
#End Region

End Class
