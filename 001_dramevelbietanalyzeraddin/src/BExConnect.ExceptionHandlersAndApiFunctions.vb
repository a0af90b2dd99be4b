' Part of BExConnect that handles process-wide exceptions, relays Excel sheet events to
' subscribers, and offers a set of workbook functions that work on items placed in the sheets. The
' unhandled-exception entry points all funnel into Application_UnhandledException, which logs the
' error and shows a message box that can end the process. The SAPBEX functions share one path:
' resolve the workbook with BExConnect.BExWorkbook, find the item under a cell with
' GetItemByRange, act on its data provider or dimension through a BExThreads executer, then set
' Synchronize and call Render. Most of them return -1 when the cell is not usable and 700 when the
' operation itself throws.
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.analyzer.api
Imports System.Threading
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api.BExFilters
Imports dramevel.bi.et.Communication

Partial Public NotInheritable Class BExConnect

    Partial Public Class ExcelCommunication

#Region "*** Variables ***"

#Region "**** Command Bar ****"



#End Region
        Private pCommunicationConnection As Object

        ''' <summary>
        ''' Backing field for IsSaveClicked; it is exposed read-only.
        ''' </summary>
        Private pSaveClicked As Boolean

        ''' <summary>
        ''' Default indexed property, so an ExcelCommunication instance can be indexed by workbook
        ''' name; the lookup is passed straight to BExConnect.BExWorkbook.
        ''' </summary>
        Default Public ReadOnly Property WorkbookBExExcelApplication(ByVal iWorkbookname As String) As BExExcelApplication
            Get
                Return BExConnect.BExWorkbook(iWorkbookname)
            End Get
        End Property

        Public ReadOnly Property IsSaveClicked() As Boolean
            Get
                Return pSaveClicked
            End Get
        End Property

        ''' <summary>
        ''' Constant True; callers cannot switch it off.
        ''' </summary>
        Public ReadOnly Property IsNCo3() As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property NCo3Logon() As BExNCo3Logon
            Get
                Return pBExNCo3Logon
            End Get
        End Property

#End Region
    End Class

    ''' <summary>
    ''' Sheet events are raised only through the private RaiseEvent helpers below.
    ''' </summary>
    Public Event SheetActivate As SheetActivateEventHandler
    Public Event SheetBeforeRightClick As SheetBeforeRightClickEventHandler
    Public Event SheetBeforeDoubleClick As SheetBeforeDoubleClickEventHandler
    Public Event SheetChange As SheetChangeEventHandler
    Public Event SheetSelectionChange As SheetSelectionChangeEventHandler

#Region "application"

    Private Sub RaiseEventSheetActivate(ByVal iSheet As Object)
        RaiseEvent SheetActivate(iSheet)
    End Sub

    ''' <summary>
    ''' cCancel is ByRef, so a handler that sets it to True hands the cancel request back to the
    ''' caller of this helper.
    ''' </summary>
    Private Sub RaiseEventSheetBeforeRightClick(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)
        RaiseEvent SheetBeforeRightClick(iSheet, iRange, cCancel)
    End Sub

    Private Sub RaiseEventSheetBeforeDoubleClick(ByVal iSheet As Object, ByVal iRange As Object, ByRef cCancel As Boolean)
        RaiseEvent SheetBeforeDoubleClick(iSheet, iRange, cCancel)
    End Sub

    Private Sub RaiseEventSheetChange(ByVal iSheet As Object, ByVal iRange As Object)
        RaiseEvent SheetChange(iSheet, iRange)
    End Sub

    Private Sub RaiseEventSheetSelectionChange(ByVal iSheet As Object, ByVal iRange As Object)
        RaiseEvent SheetSelectionChange(iSheet, iRange)
    End Sub

    ''' <summary>
    ''' Logs the stack trace first and flushes, so the trace is written even if what follows fails.
    ''' Once pHandlerDisposed is set, the exception is only logged. Any failure here, including an
    ''' ExceptionObject that is not an Exception, is rethrown wrapped as "CriticalProgramError".
    ''' </summary>
    Private Shared Sub AppDomain_UnhandledException(ByVal iSender As Object, ByVal iEventArgs As System.UnhandledExceptionEventArgs)
        Try
            Trace.WriteLine("BExConnect.BExAppDomainUnhandledException: " & DirectCast(iEventArgs.ExceptionObject, Exception).StackTrace)
            Trace.Flush()
            If pHandlerDisposed Then
                Trace.WriteLine("BExConnect.AppDomainUnhandledException: pHandler is disposed")
                Trace.Flush()
            Else
                Application_UnhandledException(DirectCast(iEventArgs.ExceptionObject, Exception))
            End If
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared sink for AppDomain and thread exceptions. It always writes the exception to the
    ''' trace; the dialog is skipped for ThreadAbortException and while IsPrecalculating is set.
    ''' </summary>
    Friend Shared Sub Application_UnhandledException(ByVal iException As System.Exception)
        BExExcelTraceListener.WriteExceptionToTrace(iException)

        If TypeOf iException Is ThreadAbortException Then
            'this is an Excel Thing to ABORT a Thread while the User is navigating on the GRID(moving column for example) \
            '	do not react to it here
            Exit Sub
        End If

        If Not IsPrecalculating Then
            Dim lMsgBoxMsg As String = BExAddInTexts.BusinessExplorer

            ' Critical alone shows only an OK button, and OK leads to the process kill below.
            Dim lButtonStyle As MsgBoxStyle = MsgBoxStyle.Critical

            Dim lText As String = BExAddInTexts.ACriticalProgramErrorOccurred & vbCr & BExAddInTexts.TheProgramHasToClose
            If BExExcelTraceListener.TraceActive Then
                lText &= vbCr & BExAddInTexts.PleaseReferToTheTraceForFurtherInformation & vbCr & "(" & BExExcelTraceListener.TraceFileName & ")"
            End If
            ' With DEBUG_FEATURE set to "X" the box becomes Yes/No: Yes kills the process, No
            ' returns and lets the program go on.
            If RegistryGet("DEBUG_FEATURE") = "X" Then
                lButtonStyle = MsgBoxStyle.YesNo Or MsgBoxStyle.Critical
                lText &= vbCr & vbCr & "Kill Process?"
            End If
            Dim lResult As MsgBoxResult = MsgBox(lText, lButtonStyle, lMsgBoxMsg)

            If lResult = MsgBoxResult.Ok OrElse lResult = MsgBoxResult.Yes Then
                System.Diagnostics.Process.GetCurrentProcess().Kill()
            ElseIf lResult = MsgBoxResult.Cancel Then
                Dim lInnerException As Exception = iException
                While lInnerException.InnerException IsNot Nothing
                    lInnerException = lInnerException.InnerException
                End While
                Debugger.Break()
            End If
        End If

    End Sub

    Private Shared Sub Application_ThreadException(ByVal iSender As System.Object, _
     ByVal iEventArgs As System.Threading.ThreadExceptionEventArgs)

        Application_UnhandledException(iEventArgs.Exception)

    End Sub

    ''' <summary>
    ''' Builds a one-entry message table of type "A" with empty id and number, wraps it in a
    ''' connection-lost exception around a BExRfcException, and shows it in the server error box.
    ''' </summary>
    Private Shared Sub BExApplication_BackendConnectionCut()
        Dim lMessageItem As New RSR_XLS_RFC.BICS_PROV_MESSAGE

        Dim lMsg As New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        lMessageItem.Msgid = ""
        lMessageItem.Msgno = ""
        lMessageItem.Text = BExAddInTexts.BackendCutTheConnection
        lMessageItem.Msgty = "A"
        lMsg.Add(lMessageItem)

        Dim lBExException As New Global.dramevel.bi.et.analyzer.api.BExApplication.BExConnectionLostException(New BExRfcException(BExAddInTexts.BackendCutTheConnection), lMsg)

        BExTools.ShowServerErrorBox(lBExException)
    End Sub

    ''' <summary>
    ''' Returns the first item, in Items order, whose range lies on the same sheet as iRange and
    ''' overlaps it. Excel's Intersect returns Nothing when the ranges do not overlap. Returns
    ''' Nothing for a Nothing range or when no item overlaps.
    ''' </summary>
    Public Function GetItemByRange(ByVal iWorkbookName As String, ByVal iRange As Object) As BExExcelItem
        Dim lBExExcelApplication As BExExcelApplication
        Dim lBExItem As BExItem
        Dim lInterSect As Object = Nothing

        lBExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)

        If iRange Is Nothing Then
            Return Nothing
        End If

        For Each lBExItem In lBExExcelApplication.Items

            ' Sheets are compared by name first, because Intersect cannot be called on ranges from
            ' different sheets.
            If DirectCast(lBExItem, BExExcelItem).Range.Parent.Name = iRange.Parent.Name Then

                lInterSect = lBExExcelApplication.Workbook.Application.Intersect(DirectCast(lBExItem, BExExcelItem).Range, iRange)
            End If

            If lInterSect IsNot Nothing Then
                Return lBExItem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the range of a grid item, or of a navigation block item when icharName is given,
    ''' that belongs to the named data provider. Returns Nothing when none matches.
    ''' </summary>
    Public Function SAPBEXgetResultRangeByID(ByVal iWorkbookName As String, ByVal iDPName As String, Optional ByVal icharName As String = "") As Object

        Dim lBExExcelApplication As BExExcelApplication
        Dim lItem As BExExcelItem
        Dim lDPName As String = iDPName

        ' Names starting with "SAPBEXq" are mapped to a data provider name stored in the Comment
        ' of the Excel name "WORKBOOK_" plus that id. Any lookup error is ignored and the given
        ' name is kept.
        If iDPName.StartsWith("SAPBEXq") Then
            Try
                lDPName = ExcelApplication.Names("WORKBOOK_" & iDPName).Comment

            Catch ex As COMException
            Catch ex As Exception
            End Try
        End If

        lBExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)

        If icharName = "" Then

            For Each lItem In lBExExcelApplication.Items

                ' LastIndexOf >= 0 only tests that "GRID_" occurs anywhere in the item name.
                If lItem.Name.LastIndexOf("GRID_") >= 0 Then
                    If lItem.DataProvider.Name = lDPName Then
                        Return lItem.Range
                    End If
                End If
            Next
        Else
            For Each lItem In lBExExcelApplication.Items

                ' For a characteristic, the item name must contain "NAVBLOCK_" and end with
                ' icharName, so "0CUSTOMER" matches a name like "..._NAVBLOCK_..._0CUSTOMER".
                If lItem.Name.LastIndexOf("NAVBLOCK_") >= 0 Then
                    If lItem.Name.EndsWith(icharName) Then
                        If lItem.DataProvider.Name = lDPName Then
                            Return lItem.Range
                        End If
                    End If
                End If
            Next

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Any failure, including an unknown workbook name, yields "" instead of an exception.
    ''' </summary>
    Public Function SAPBEXgetWorkbookID(ByVal iWorkbookName As String) As String
        Try
            Return BExConnect.BExWorkbook(iWorkbookName).Properties.WorkbookId

        Catch lException As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Opens the workbook through the menu command pipeline; the returned string is always "".
    ''' </summary>
    Public Function SAPBEXreadWorkbook(ByVal iWorkbookID As String) As String
        Dim lCmdOpenWorkbook As New BExMenu.CMD.CMDOpenWorkbook(iWorkbookID, Nothing, False)
        BExMenu.ProcessCMD(lCmdOpenWorkbook)
        Return ""
    End Function

    ''' <summary>
    ''' Fills iIntValue and iHierValue for the dimension shown at iAtCell and returns -1 if the cell
    ''' is not in a navigation block. A Nothing item from GetItemByRange throws on the DataProvider
    ''' access and also ends in -1. On success no value is assigned, so the Integer default 0 is
    ''' returned.
    ''' </summary>
    Public Function SAPBEXgetFilterValue(ByVal iWorkbookName As String, ByRef iIntValue As String, ByRef iHierValue As String, Optional ByVal iAtCell As Object = Nothing) As Integer
        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)
        Dim lNavBlock As BExItemNavBlock
        Dim lDataProvider As BExDataProvider
        Dim lBExExcelItem As BExExcelItem = GetItemByRange(iWorkbookName, iAtCell)
        Dim lDimension As BExDimension
        Try
            lNavBlock = DirectCast(lBExExcelItem, BExItemNavBlock)
            lDataProvider = lNavBlock.DataProvider
            lDimension = lNavBlock.GetInfoObjectFromLocation(iWorkbookName, iAtCell.Parent.Name, iAtCell.Address)
        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXgetFilterValue : Item cannot be cast to Navigation Block Item: Invalid Cell")
            Return (-1)
        End Try

        ' With more than one filter, both outputs become "*" instead of listing the filters.
        If lDimension.Filters.Count > 1 Then
            iIntValue = "*"
            iHierValue = "*"
        Else

            iIntValue = lDimension.GetFilterText(1000)
            ' The hierarchy node comes from High of the first filter, and only while a hierarchy
            ' is active.
            If lDimension.HierarchyActive AndAlso lDimension.Filters.Count > 0 Then
                iHierValue = lDimension.Filters(0).High
            Else
                iHierValue = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets or removes the filter of the dimension at iAtCell, then re-renders the workbook.
    ''' Returns -1 for an unusable cell, 700 if setting the filter or rendering throws, and the
    ''' Integer default 0 otherwise.
    ''' </summary>
    Public Function SAPBEXsetFilterValue(ByVal iWorkbookName As String, ByVal iIntValue As String, ByVal iHierValue As String, Optional ByVal iAtCell As Object = Nothing) As Integer

        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)
        Dim lNavBlock As BExItemNavBlock
        Dim lDataProvider As BExDataProvider
        Dim lDimension As BExDimension
        Dim lBexFilterDescription As BexFilterDescription
        Dim lFDTList As New ArrayList
        Dim lExec As BExThreads.BExExecuter
        Dim lBExExcelItem As BExExcelItem = GetItemByRange(iWorkbookName, iAtCell)

        Try
            lNavBlock = DirectCast(lBExExcelItem, BExItemNavBlock)
            lDataProvider = lNavBlock.DataProvider
            lDimension = lNavBlock.GetInfoObjectFromLocation(iWorkbookName, iAtCell.Parent.Name, iAtCell.Address)
        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXsetFilterValue : Item cannot be cast to Navigation Block Item: Invalid Cell")
            Return (-1)
        End Try


        Try
            If Not iIntValue = "" Then
                'Set Filter
                lBexFilterDescription.NodeName = iHierValue


                ' A value wrapped as "]value[" is an exclusion with the brackets stripped:
                ' "]1000[" gives EXC "1000". Any other text, including a single "]", is included
                ' as given. The string is not empty here, so both index reads stay in range.
                If iIntValue(0) = "]" And iIntValue(iIntValue.Length - 1) = "[" Then
                    lBexFilterDescription.Sign = BExSign.EXC
                    lBexFilterDescription.Value = iIntValue.Substring(1, iIntValue.Length - 2)

                Else
                    'Set the value
                    lBexFilterDescription.Sign = BExSign.INCL
                    lBexFilterDescription.Value = iIntValue
                End If


                'fill the List
                lFDTList.Add(lBexFilterDescription)

                ' The one-entry list replaces the dimension's filters through the executer.
                lExec = New BExThreads.ProcessSetFilterValuesExecuter(lDimension.Filters, lFDTList)

            Else
                ' An empty value clears the filters, unless the selection is already ALL; then
                ' lExec stays Nothing and nothing runs before the render.
                If Not lDimension.ActiveSelection = BEx.BExAPIEnumerations.BExVarSelOpt.ALL Then
                    lExec = New BExThreads.ProcessRemoveFilterExecuter(lDimension.Filters)
                End If
            End If

            If lExec IsNot Nothing Then
                lExec.Execute()
            End If

            ' Synchronize is set before Render so the sheet shows the changed state.
            lBExExcelApplication.Synchronize = True
            lBExExcelApplication.Render()

        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXsetFilterValue : Could not set the filter value/Problems in Refresh")
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            Return (700)
        End Try

    End Function

    ''' <summary>
    ''' Reports the axis of the dimension at iAtCell: ROW 0, COLUMN 1, FREE 2. Any other axis leaves
    ''' iCurrentState unchanged, and the result is still 0. Returns -1 for an unusable cell.
    ''' </summary>
    Public Function SAPBEXgetDrillState(ByVal iWorkbookName As String, ByRef iCurrentState As Integer, Optional ByVal iAtCell As Object = Nothing) As Integer
        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)
        Dim lNavBlock As BExItemNavBlock
        Dim lDataProvider As BExDataProvider
        Dim lBExExcelItem As BExExcelItem = GetItemByRange(iWorkbookName, iAtCell)
        Dim lDimension As BExDimension
        Try
            lNavBlock = DirectCast(lBExExcelItem, BExItemNavBlock)
            lDataProvider = lNavBlock.DataProvider

            ' The dimension key is the text after the first "_" found at or after index 21 of the
            ' navigation block name. A name without such an underscore makes IndexOf return -1, so
            ' the whole name is used as the key.
            lDimension = lDataProvider.Request.Dimensions(lNavBlock.Name.Substring(lNavBlock.Name.IndexOf("_", 21) + 1))
        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXgetDrillState : Invalid Cell")
            Return (-1)
        End Try

        Select Case lDimension.Axis
            Case BExDimension.BExAxis.FREE
                iCurrentState = 2
            Case BExDimension.BExAxis.COLUMN
                iCurrentState = 1
            Case BExDimension.BExAxis.ROW
                iCurrentState = 0
        End Select

        Return (0)
    End Function

    ''' <summary>
    ''' Moves the dimension at iAtCell to ROW (0), COLUMN (1) or FREE (2), using the same codes that
    ''' SAPBEXgetDrillState returns. Any other value changes nothing but still re-renders and
    ''' returns 0.
    ''' </summary>
    Public Function SAPBEXsetDrillState(ByVal iWorkbookName As String, ByVal iNewState As Integer, Optional ByVal iAtCell As Object = Nothing) As Integer
        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(iWorkbookName)
        Dim lNavBlock As BExItemNavBlock
        Dim lDataProvider As BExDataProvider
        Dim lBExExcelItem As BExExcelItem = GetItemByRange(iWorkbookName, iAtCell)
        Dim lDimension As BExDimension
        Dim lExec As BExThreads.BExExecuter

        Try
            lNavBlock = DirectCast(lBExExcelItem, BExItemNavBlock)
            lDataProvider = lNavBlock.DataProvider

            lDimension = lDataProvider.Request.Dimensions(lNavBlock.Name.Substring(lNavBlock.Name.IndexOf("_", 21) + 1))
        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXgetDrillState : Invalid Cell")
            Return (-1)
        End Try
        Try
            Select Case iNewState
                Case 0
                    lExec = New BExThreads.ProcessExpandExecuter(lDimension, BExDimension.BExAxis.ROW)
                    lExec.Execute()

                Case 1
                    lExec = New BExThreads.ProcessExpandExecuter(lDimension, BExDimension.BExAxis.COLUMN)
                    lExec.Execute()
                Case 2
                    lExec = New BExThreads.ProcessExpandExecuter(lDimension, BExDimension.BExAxis.FREE)
                    lExec.Execute()

            End Select

            lBExExcelApplication.Synchronize = True
            lBExExcelApplication.Render()
        Catch ex As Exception
            Trace.WriteLine("Upgrade Service : SAPBEXgetDrillState : Errors during Setting the Drillstate")
            Trace.WriteLine(ex.Message)
            Return 700
        End Try

        Return 0

    End Function


    ''' <summary>
    ''' Prefixes "XLA: ", then either a 12-hour hh:mm:ss time or a tab, before the text.
    ''' </summary>
    Public Sub WriteToTrace(ByVal iTextLine As String, Optional ByVal iTimeStamp As Boolean = False)
        Trace.WriteLine("XLA: " & IIf(iTimeStamp, Format(Now, "hh:mm:ss") & " ", vbTab & " ") & iTextLine)
    End Sub

    ''' <summary>
    ''' Converts a 1-based two-dimensional variable array into a table with the 21 columns below and
    ''' passes it to the workbook's SetVariables. The workbook is fetched with the second argument
    ''' True.
    ''' </summary>
    Public Sub SetVariables(ByVal iVariables As Object(,), ByVal iFileName As String)

        Dim lBExExcelApplication As BExExcelApplication = BExConnect.BExWorkbook(iFileName, True)
        Dim lgetDP As Boolean
        Dim lDP As String = ""


        'this to create a new Datatable
        Dim lTbl As New Data.DataTable
        Dim lVariableColumns As String() = {"VNAM", _
                                            "VARTYP", _
                                            "VPARSEL", _
                                            "SIGN", _
                                            "OPT", _
                                            "LOW", _
                                            "LOW_EXT", _
                                            "HIGH", _
                                            "HIGH_EXT", _
                                            "LOWTXT", _
                                            "LOWTXT_LEN", _
                                            "HIGHTXT", _
                                            "HIGHTXT_LEN", _
                                            "HRYTXT", _
                                            "HRYTXT_LEN", _
                                            "VTXT", _
                                            "VTXT_LEN", _
                                            "HELP_AVAIL", _
                                            "MSG_NR", _
                                            "IOBJNM", _
                                            "LOW_CMP"}


        'Add the Column with the right names
        For Each lColumnName As String In lVariableColumns
            lTbl.Columns.Add(lColumnName)
        Next

        ' Both loops start at 1, so row 0 and column 0 of the array are skipped; array column i2
        ' fills table column i2 - 1.
        For idx As Integer = 1 To iVariables.GetUpperBound(0)
            Dim lRow As Data.DataRow = lTbl.NewRow


            For i2 As Integer = 1 To iVariables.GetUpperBound(1)

                'For the Reason that the parameters needs to clear the last option
                'to set an optional parameter, but if the filter value should be empty,
                'then also the next parameter should be empty, So DataProvider has to go also.
                'if we get less than 21 parameters with no DP,we have the problem,
                lRow.Item(i2 - 1) = iVariables(idx, i2)
                ' A cell equal to "DATA_PROVIDER" starts a search that carries over to later cells
                ' and rows. The search ends at the first cell that equals "DATA_PROVIDER_1",
                ' contains "DP_", or is read while table column 5 (LOW) is not empty; that cell's
                ' text becomes the data provider name.
                If lRow.Item(i2 - 1).Equals("DATA_PROVIDER") Then
                    lgetDP = True
                End If

                If lgetDP Then
                    If lRow.Item(i2 - 1).Equals("DATA_PROVIDER_1") Or lRow.Item(i2 - 1).ToString.Contains("DP_") Or Not lRow.Item(5).ToString = "" Then
                        lDP = lRow.Item(i2 - 1).ToString
                        lgetDP = False
                    End If
                End If
                ' Empty array cells arrive as DBNull and are stored as "", so the table holds no
                ' DBNull values.
                If lRow.Item(i2 - 1).Equals(System.DBNull.Value) Then
                    lRow.Item(i2 - 1) = ""
                End If
            Next
            lTbl.Rows.Add(lRow)
        Next


        ' When a data provider was found, the variables are applied in ENTERED mode to that
        ' provider; otherwise the default overload is used.
        If lDP <> "" Then
            'change the Selection to ENTERED
            lBExExcelApplication.SetVariables(lTbl, BExVariables.BExStateMode.ENTERED, lDP)
        Else
            lBExExcelApplication.SetVariables(lTbl)
        End If

    End Sub

    ''' <summary>
    ''' Reads the default command of the HTTP protocol in HKEY_CLASSES_ROOT, lowercased with its
    ''' quotes removed. Anything after the last ".exe" is cut off: "c:\app\browser.exe" -- "%1"
    ''' becomes c:\app\browser.exe.
    ''' </summary>
    Private Function GetDefaultBrowser() As String
        Dim lKey As Microsoft.Win32.RegistryKey = Nothing
        Dim lDefaultBrowserPath As String = String.Empty

        ' There is no Catch, so a missing key or value raises an exception to the caller; Finally
        ' still closes the key when it was opened.
        Try
            lKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
            lDefaultBrowserPath = lKey.GetValue(Nothing).ToString.ToLower.Replace("""", "")
            If Not lDefaultBrowserPath.EndsWith("exe") Then
                lDefaultBrowserPath = lDefaultBrowserPath.Substring(0, lDefaultBrowserPath.LastIndexOf(".exe") + 4)
            End If
        Finally
            If lKey IsNot Nothing Then
                lKey.Close()
            End If
        End Try

        Return lDefaultBrowserPath
    End Function

#End Region

End Class
