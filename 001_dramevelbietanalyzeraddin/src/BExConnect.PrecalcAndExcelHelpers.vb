' Members of the BEx analyzer Excel add-in class that run a precalculation refresh of a workbook,
' forward formatting and lookup work to macros in BExAnalyzer.xla through ExcelApplication.Run,
' and tear the add-in down. The refresh finds the workbook's BExExcelApplication, applies either a
' variant or a variables table, synchronizes with the backend, renders, breaks the link to the
' add-in file and saves under a named semaphore. The macro wrappers differ in error handling: some
' log and continue, others wrap the error as "CriticalProgramError". The shared Dispose calls
' DisposeInst on the shared instance before removing the global exception and connection handlers.
' TRACE is defined so the System.Diagnostics.Trace calls are compiled in.
#Const TRACE = True

Imports System.Configuration.Install

Imports dramevel.bi.et.analyzer.api
Imports System.Threading
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api.variables
Imports System.Reflection

''' <summary>
''' 		main implementation of the BEx analyzer as an addin to microsoft excel
''' </summary>
''' <remarks>
''' </remarks>
Partial Public NotInheritable Class BExConnect

    ''' <summary>
    ''' Returns True only when the workbook was synchronized, rendered and saved. cTrace receives
    ''' the accumulated trace text on every exit. When iVariant is empty, iVariables must be a
    ''' DataTable; Nothing makes the Rows access throw, and the outer Catch turns that into False.
    ''' </summary>
    Public Function MenuRefreshPrecalc(ByVal iVariables As Object, ByVal iFileName As String, ByRef cTrace As String, Optional ByVal iVariant As String = "") As Boolean
        Try
            Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Start")
            Trace.Flush()

            ' This appends, but every later assignment replaces cTrace with a fresh trace string
            ' instead of appending.
            cTrace = cTrace & BExExcelTraceListener.getTraceString

            Dim lErrorMessagesTypeCorrect As Boolean
            ' Keeps only the short name, because workbooks are looked up by name:
            ' "C:\dir\Book1.xls" gives index 6 + 1 = 7 and "Book1.xls". A name without a backslash
            ' gives -1 + 1 = 0 and stays whole.
            Dim lFileShortName As Integer = iFileName.LastIndexOf("\") + 1
            iFileName = iFileName.Substring(lFileShortName)

            Connect.SetPrecalculation()

            If dramevel.bi.et.Communication.CommunicationFactory.Connected = False Then
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Not Connected")
                cTrace = BExExcelTraceListener.getTraceString
                Trace.Flush()
                Return False
            End If

            ' With no active sheet, the named workbook is activated before its BEx application is
            ' looked up.
            If ExcelApplication.ActiveSheet Is Nothing Then
                ExcelApplication.Workbooks(iFileName).Activate()
            End If

            Dim lBExApp As BExExcelApplication = BExExcelApplication.BExApplication(iFileName)
            If lBExApp Is Nothing Then
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Failed To Load " & iFileName)
                Trace.Flush()
                cTrace = BExExcelTraceListener.getTraceString
                Return False
            End If

            ' The original setting is saved here and restored just before rendering, which happens
            ' only on the success path.
            Dim lProcessVariableOnRefresh As Boolean = lBExApp.Properties.ProcessVariableOnRefresh

            Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Process Variables On Refresh = " & lProcessVariableOnRefresh)
            Trace.Flush()

            ' A variant takes precedence over the variables table. Supplying variables clears the
            ' variant and forces ProcessVariableOnRefresh to True, so the values from SetVariables
            ' are processed during the synchronize. Each row must have the columns VNAM, SIGN,
            ' OPT, LOW and HIGH. A missing column throws, and the outer Catch turns that into
            ' False.
            If String.IsNullOrEmpty(iVariant) = False Then
                lBExApp.VariantUseDefault = False
                lBExApp.VariantToUse = iVariant
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Variant " & iVariant)
                Trace.Flush()
            ElseIf CType(iVariables, DataTable).Rows.Count > 0 Then
                lBExApp.VariantUseDefault = False
                lBExApp.VariantToUse = ""
                lBExApp.Properties.ProcessVariableOnRefresh = True
                lBExApp.SetVariables(CType(iVariables, DataTable))
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: After Set Variables")
                Dim lCounter As Integer = 0
                For Each lrow As DataRow In CType(iVariables, DataTable).Rows
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Variable-" & lCounter & ": " & lrow("VNAM") & " " & lrow("SIGN") & " " & lrow("OPT") & " " & lrow("LOW") & " " & lrow("HIGH"))
                    lCounter = lCounter + 1
                Next
                Trace.Flush()
            Else
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Neither Variables Nor Variant Used")
                Trace.Flush()
            End If

            ' Assigning True drives the backend refresh. The property is read back below, and a
            ' False value there means the refresh did not happen.
            lBExApp.Synchronize = True

            If lBExApp.Messages.Count > 0 Then
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: " & lBExApp.Messages.Count() & " messages exist")
                For Each lMessage As BExMessage In lBExApp.Messages
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc: " & CType(lMessage.MsgTy, Integer) & " " & lMessage.Arbgb & " " & lMessage.TextNR & " " & lMessage.Text)
                    ' A single message of type EX is enough to mark the refresh as failed, even
                    ' when the synchronize itself reported success.
                    If lMessage.MsgTy = BExMessage.MessageType.EX Then
                        lErrorMessagesTypeCorrect = True
                    End If
                Next
                Trace.Flush()
            End If
            If lErrorMessagesTypeCorrect = True Then
                lBExApp.Synchronize = False
            End If

            If lBExApp.Synchronize = False Then
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Application Not Refreshed")
                Trace.Flush()
                cTrace = BExExcelTraceListener.getTraceString
                Return False
            Else
                lBExApp.Properties.ProcessVariableOnRefresh = lProcessVariableOnRefresh

                lBExApp.Render()
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: After Render")
                Trace.Flush()

                ' Each window of the refreshed workbook is made visible before the save.
                For Each lWindow As Object In lBExApp.Workbook.windows
                    lWindow.visible = True
                Next

                Try
                    ' Removes the workbook's Excel links (link type 1) to BExAnalyzer.xla in the
                    ' add-in's folder. A failure is only traced, and the save still goes ahead.
                    Dim lLinkString As String = ExcelApplication.Workbooks(cBExAnalyzer).Path
                    lBExApp.Workbook.breaklink(lLinkString + "\BExAnalyzer.xla", 1)
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc: After calling breaklink")
                    Trace.Flush()
                Catch ex As Exception
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc: Calling breaklink failed")
                    Trace.Flush()
                End Try
                ' Suppresses Excel prompts during the save. The setting is not restored in this
                ' method.
                ExcelApplication.DisplayAlerts = False
                Dim oSemaphore As Semaphore = Nothing
                ' The named semaphore with a count of 1 is system-wide, so every process that uses
                ' the name cLockSaveExcel saves one at a time. WaitOne blocks without a timeout.
                ' The Finally block releases and closes the semaphore even if the save throws, and
                ' that exception then reaches the outer Catch and returns False.
                oSemaphore = New System.Threading.Semaphore(1, 1, cLockSaveExcel)
                Call oSemaphore.WaitOne()
                Try
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc:Entering the semaphore for Save Excel ")
                    Trace.Flush()
                    lBExApp.Workbook.save()
                    Trace.WriteLine("BExConnect.MenuRefreshPrecalc:Exiting the semaphore for Save Excel ")
                    Trace.Flush()
                Finally
                    oSemaphore.Release()
                    oSemaphore.Close()
                End Try
                Trace.WriteLine("BExConnect.MenuRefreshPrecalc: After Save")
                Trace.Flush()
                cTrace = BExExcelTraceListener.getTraceString
            End If
        Catch ex As Exception
            ' Any exception from the steps above ends the refresh with False after the full
            ' exception details are traced.
            Trace.WriteLine("BExConnect.MenuRefreshPrecalc: " & ControlChars.Cr & ex.ToString & ControlChars.Cr & ex.Message & ControlChars.Cr & ex.StackTrace)
            Trace.Flush()
            cTrace = BExExcelTraceListener.getTraceString
            Return False
        End Try

        Trace.WriteLine("BExConnect.MenuRefreshPrecalc: End")
        Trace.Flush()
        cTrace = BExExcelTraceListener.getTraceString
        ' The statistics step is closed only after a successful refresh, and only while the
        ' connection is still up.
        If dramevel.bi.et.Communication.CommunicationFactory.Connected = True Then
            dramevel.bi.et.Communication.CommunicationFactory.RSR_XLS_RFC.StatisticStepClose(BExApplication.StatisticInfo, Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs only for Excel versions strictly between "10.0" and "12.0". For example "11.0" passes,
    ''' while "10.0" and "12.0" do not.
    ''' </summary>
    Public Shared Sub CopyManifest()
        If ExcelApplication.Version > "10.0" _
            And ExcelApplication.version < "12.0" Then
            Try
                Dim lFilePath As String
                ' With theming disallowed, any EXCEL.EXE.manifest beside Excel is deleted.
                ' Otherwise the embedded resource is written there only when the file is absent,
                ' so an existing manifest is never overwritten.
                If BExUserSettings.DoNotAllowTheming = True Then
                    lFilePath = ExcelApplication.Path & "\" & "EXCEL.EXE.manifest"
                    If System.IO.File.Exists(lFilePath) Then
                        System.IO.File.Delete(lFilePath)
                    End If
                Else
                    lFilePath = ExcelApplication.Path & "\" & "EXCEL.EXE.manifest"
                    If System.IO.File.Exists(lFilePath) = False Then
                        'File not present, copy from embedded resource
                        Dim lAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                        Using lFileStream As System.IO.Stream = lAssembly.GetManifestResourceStream("EXCEL.EXE.manifest")
                            Using lDestFileStream As System.IO.FileStream = System.IO.File.Create(lFilePath)
                                ' A Visual Basic array bound is an upper index, so the buffer
                                ' holds Length + 1 bytes, and writing Length - 1 of the array
                                ' writes exactly Length bytes. For example, a 100-byte resource
                                ' gives a 101-element array, of which 100 bytes are written.
                                Dim lByteArray(CInt(lFileStream.Length)) As Byte
                                lFileStream.Read(lByteArray, 0, CInt(lFileStream.Length))
                                lDestFileStream.Write(lByteArray, 0, lByteArray.Length - 1)
                                lDestFileStream.Close()
                            End Using
                        End Using
                    End If

                End If
            Catch e As Exception
                ' File and resource errors are traced and not rethrown, so startup continues
                ' without the manifest.
                BExExcelTraceListener.WriteExceptionToTrace(e)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hands the factory's current connection to callers as an untyped Object.
    ''' </summary>
    Public Function GetConnection() As Object
        Return dramevel.bi.et.Communication.CommunicationFactory.SAPConnection
    End Function

    ''' <summary>
    ''' The style lookup is a probe only. A COM error, such as a missing style, is traced and the
    ''' macro still runs. Any other exception becomes "CriticalProgramError".
    ''' </summary>
    Friend Shared Sub AssignStyle(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String, ByVal iStyleName As String)
        Dim lStyle As Object
        Try
            lStyle = ExcelApplication.Workbooks(iWorkbookName).Styles(iStyleName)
        Catch ex As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            Trace.WriteLine("BExConnect.AssignStyle: System.Runtime.InteropServices.COMException" & ex.Message)
        Catch ex2 As Exception
            Throw New Exception("CriticalProgramError", ex2)
        End Try

        Try
            ExcelApplication.Run("BExAnalyzer.xla!AssignStyle", iWorkbookName, iWorksheetName, iRangeAddress, iStyleName)
        Catch ex As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            Trace.WriteLine("BExConnect.AssignStyle: System.Runtime.InteropServices.COMException" & ex.Message)
        Catch ex2 As Exception
            Throw New Exception("CriticalProgramError", ex2)
        End Try
    End Sub

    Friend Shared Sub AutoFitRanges(ByVal iWorkbookName As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
        Try
            ' Passes the list separator on to the macro. Any exception is traced only, so callers
            ' get no failure signal.
            ExcelApplication.Run("BExAnalyzer.xla!AutoFitRanges", iWorkbookName, iSheetName, iRangeAddress, ListSeparator)
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            Trace.WriteLine("BExConnect.AutoFitRanges: Exception" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the workbook name is forwarded to the macro. Any failure is rethrown as
    ''' "CriticalProgramError".
    ''' </summary>
    Friend Shared Sub CloseWorkbook(ByVal iWorkbookName As String, Optional ByVal iSaveChanges As Boolean = True)
        Try
            ExcelApplication.RUN("BExAnalyzer.xla!CloseWorkbook", iWorkbookName)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the one-element array declared here after the macro call. On a COM error the code
    ''' traces the error code, waits 500 ms and still returns the array. Other exceptions become
    ''' "CriticalProgramError".
    ''' </summary>
    Friend Shared Function CreateArray(ByVal iCount As Integer) As Object
        Dim lArray(0) As Object
        Try
            ExcelApplication.Run("BExAnalyzer.xla!CreateArray", iCount, lArray)
        Catch ex As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            Trace.WriteLine("BExConnect.CreateArray: System.Runtime.InteropServices.COMException" & ex.ErrorCode)
            Thread.Sleep(500)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
        Return (lArray)
    End Function

    ''' <summary>
    '''   dispose applicaion
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub Dispose()
        ' Events are turned off first, so Excel event handlers do not run while the add-in is
        ' being torn down.
        EnableEvents = False

        BExExcelTraceListener.SaveTraceSetting()
        BExUserSettings.Save()

        ' The add-in installation state is written back only if it changed during the session.
        If (pAddinStartInstalled <> pAddinCurrentInstalled) Then
            AddinInstalled = pAddinCurrentInstalled
        End If

        ' The instance releases its COM objects before the shared reference is dropped.
        pConnect.DisposeInst()
        pConnect = Nothing
        BExStatusBar.Dispose()

        ' The disposed flag is set before the global exception and connection handlers are
        ' detached.
        pHandlerDisposed = True

        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_UnhandledException
        RemoveHandler System.Windows.Forms.Application.ThreadException, AddressOf Application_ThreadException
        RemoveHandler BExApplication.BackendConnectionCut, AddressOf BExApplication_BackendConnectionCut

        'dispose temp objects
        BExFileUtilities.Dispose()

        ' The closing entry is written after all cleanup, and the flush pushes it to the trace
        ' output.
        BExExcelTraceListener.WriteLine("BExAnalyzer Closed")
        System.Diagnostics.Trace.Flush()
    End Sub

    ''' <summary>
    ''' Releases each BEx workbook's COM reference before the Excel application object itself, then
    ''' disposes the Excel interface and drops the logon reference.
    ''' </summary>
    Private Sub DisposeInst()
        For Each lBExApp As BExExcelApplication In BExExcelApplication.BExExcelAppList.Values
            Connect.ExcelInterface.ReleaseComObject(lBExApp.Workbook)
        Next

        Connect.ExcelInterface.ReleaseComObject(pExcel)
        pExcel = Nothing

        pExcelInterface.dispose()
        pExcelInterface = Nothing
        pBExNCo3Logon = Nothing
    End Sub

    ''' <summary>
    ''' Any error is traced and swallowed, so callers cannot tell a failed search from a normal one.
    ''' </summary>
    Friend Shared Sub FindLF(ByRef iRange As Object, ByRef eRange As Object)
        Try
            ExcelApplication.Run("BExAnalyzer.xla!FindLF", iRange, eRange)
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same log-and-continue handling as FindLF, applied to the macro that continues the
    ''' search.
    ''' </summary>
    Friend Shared Sub FindNextLF(ByRef iRange As Object, ByRef eRange As Object)
        Try
            ExcelApplication.Run("BExAnalyzer.xla!FindNextLF", iRange, eRange)
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any failure in the formatting macro is rethrown as "CriticalProgramError".
    ''' </summary>
    Friend Shared Sub FormatRanges(ByVal iWorkbookName As String, ByVal iWorksheetName As String, ByVal iRangeAddress As String, ByVal itFormats As Object)
        Try
            ExcelApplication.Run("BExAnalyzer.xla!FormatRanges", iWorkbookName, iWorksheetName, iRangeAddress, itFormats)
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only COM exceptions are caught and traced here. Any other exception goes to the caller.
    ''' </summary>
    Friend Shared Sub FormatRanges1(ByVal iWorksheet As Object, ByVal itAddress() As String, ByVal itFormats() As String, ByVal itVBFormats() As String)
        Try
            ExcelApplication.Run("BExAnalyzer.xla!FormatRanges1", iWorksheet, itAddress, itFormats, itVBFormats)
        Catch ex As COMException
            Trace.WriteLine("BExItemGrid.RenderFormats1: " & ex.Message)
        End Try
    End Sub

End Class
