' Drives an add-in workbook's macros from .NET for the workbooks it tracks. One shared instance
' loads that add-in on first use and keeps a shared list of open workbook names. Refresh,
' expand/collapse, handle clearing and log-off all go through CallMacro, which activates the
' workbook's active sheet and runs the named macro. Open records a name and may refresh it, while
' Close clears its handles, drops it and logs off once the list is empty. A main-connection change
' either reconnects or clears every handle and logs off.
Option Explicit On

Imports dramevel.bi.et.Communication

Public Class BEx3xWorkbookViewer

    ''' <summary>
    ''' Created lazily by Instance; the constructor is private, so this is the only instance.
    ''' </summary>
    Private Shared p3xViewer As BEx3xWorkbookViewer = Nothing
    Private p3xAnalyzer As Object = Nothing
    ''' <summary>
    ''' Names passed to Open. Duplicates are kept, and Remove in Close drops only the first match,
    ''' so a workbook opened twice keeps the list non-empty after one Close.
    ''' </summary>
    Private Shared pWbList As ArrayList = New ArrayList()

    Public Shared ReadOnly Property Instance() As BEx3xWorkbookViewer
        Get
            If p3xViewer Is Nothing Then
                p3xViewer = New BEx3xWorkbookViewer
            End If
            Instance = p3xViewer
        End Get
    End Property

    Private Sub New()
        ' When the add-in isn't loaded, the lookup throws and p3xAnalyzer stays Nothing, so the
        ' load path below runs.
        Try
            p3xAnalyzer = BExConnect.ExcelApplication.Workbooks("sapbex.xla")
        Catch ex As Exception

        End Try
        If p3xAnalyzer Is Nothing Then
            Dim path As String = BExConnect.ExcelApplication.Workbooks("BExAnalyzer.xla").Path
            Try
                ' Events are off while opening so other workbook-open handlers don't fire; Finally
                ' turns them back on even if opening fails.
                BExConnect.ExcelApplication.EnableEvents = False
                BExConnect.ExcelApplication.Workbooks.Open(path & "\sapbex.xla")
                p3xAnalyzer = BExConnect.ExcelApplication.Workbooks("sapbex.xla")
                Try
                    BExConnect.ExcelApplication.CommandBars("Business Explorer").Visible = False
                Catch ex As Exception

                End Try
            Catch ex As Exception
                ' do nothing here
            Finally
                BExConnect.ExcelApplication.EnableEvents = True
            End Try
        End If
        ' The constructor runs once, so this handler is attached once.
        AddHandler CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged
    End Sub

    Public Sub Connect()
        If CommunicationFactory.SAPConnection IsNot Nothing Then
            CommunicationFactory.SAPConnection.ComConnection.Copy()

            CallMacro("sapBEXinitConnection")
        End If
    End Sub

    Public Sub Disconnect()
        ' Four Nothings plus True make CallMacro run the macro with no arguments and return its
        ' real result instead of True.
        Dim SAPBEXgConn As Object = CallMacro("SAPBEXGetConnection", Nothing, Nothing, Nothing, Nothing, True)

        If Not SAPBEXgConn Is Nothing AndAlso _
            SAPBEXgConn.IsConnected Then
            SAPBEXgConn.LogOff()
        End If
    End Sub

    Public Sub ClearHandles()
        For Each lWbName As String In pWbList
            ClearHandle(lWbName)
        Next
    End Sub

    Public Sub ClearHandle(ByVal iWbName As String)
        Dim lWb As Object = Nothing
        Try
            lWb = BExConnect.ExcelApplication.Workbooks(iWbName)
        Catch ex As Exception

        End Try
        If lWb IsNot Nothing Then
            ' Positionally this passes lWb and True as macro arguments, not as iWorkbook, so no
            ' sheet is activated first.
            CallMacro("dialOutClearHandles", Nothing, lWb, True)
        End If
    End Sub

    Public Sub Open(ByVal iApp As BExExcelApplication, Optional ByVal iDoNotRefresh As Boolean = False)
        pWbList.Add(iApp.Workbook.Name)
        If Not iDoNotRefresh AndAlso IsRefreshOnOpen(iApp.Workbook) Then
            Refresh(iApp)
        End If
    End Sub

    Public Sub Close(ByVal iApp As BExExcelApplication)
        Me.Close(iApp.Workbook.Name)
    End Sub

    Public Sub Close(ByVal iWbName As String)
        If pWbList.Contains(iWbName) Then
            ClearHandle(iWbName)
            pWbList.Remove(iWbName)
            If pWbList.Count = 0 Then
                Disconnect()
            End If
            ' Marking the workbook saved stops Excel prompting about the changes the macros made.
            BExConnect.ExcelApplication.Workbooks(iWbName).Saved = True
        End If
    End Sub

    Public Sub Refresh(ByVal iApp As BExExcelApplication)
        CallMacro("queryRefresh", iApp.Workbook)
    End Sub

    Public Sub RefreshWithVariables(ByVal iApp As BExExcelApplication)
        CallMacro("queryRefreshNewVars", iApp.Workbook)
    End Sub

    Public Sub ExpandCollapse(ByVal iApp As BExExcelApplication)
        CallMacro("ExpandColapseKeyHandler", iApp.Workbook)
    End Sub

    ''' <summary>
    ''' Picks the Run call by the last non-Nothing parameter: with only iParam2 set it still passes
    ''' iParam1, even as Nothing. Errors are only traced, and without iResultRequested the result is
    ''' True whether or not the macro succeeded.
    ''' </summary>
    Private Function CallMacro(ByVal iMacroName As String, Optional ByVal iWorkbook As Object = Nothing, _
                               Optional ByVal iParam1 As Object = Nothing, Optional ByVal iParam2 As Object = Nothing, _
                               Optional ByVal iParam3 As Object = Nothing, Optional ByVal iResultRequested As Boolean = False) As Object
        Dim lResult As Object = Nothing
        Try
            If iWorkbook IsNot Nothing Then
                Dim lSheet As Object
                lSheet = iWorkbook.ActiveSheet
                lSheet.Activate()
            End If
            If iParam3 IsNot Nothing Then
                lResult = BExConnect.ExcelApplication.Run("sapbex.xla!" & iMacroName, iParam1, iParam2, iParam3)
            ElseIf iParam2 IsNot Nothing Then
                lResult = BExConnect.ExcelApplication.Run("sapbex.xla!" & iMacroName, iParam1, iParam2)
            ElseIf iParam1 IsNot Nothing Then
                lResult = BExConnect.ExcelApplication.Run("sapbex.xla!" & iMacroName, iParam1)
            Else
                lResult = BExConnect.ExcelApplication.Run("sapbex.xla!" & iMacroName)
            End If
        Catch ex As Exception
            Diagnostics.Trace.WriteLine("BEx3xWorkbookViewer.CallMacro: error calling sapbex.xla!" & iMacroName)
        End Try
        Return If(iResultRequested, lResult, True)
    End Function

#Region "BEx Communication Events"

    Private Sub CommunicationFactory_MainConnectionChanged(ByVal iEventArgs As dramevel.bi.et.Communication.BExCommunicationEventArgs)
        If CommunicationFactory.Connected Then
            Connect()
        Else
            ClearHandles()
            Disconnect()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Scans the query list sheet from row 4 while column 3 is non-empty, and returns True only if
    ''' every such row has TRUE in column 21, in any case. For example, TRUE, TRUE, FALSE in rows 4
    ''' to 6 gives False. No rows or a missing sheet also gives False.
    ''' </summary>
    Private Function IsRefreshOnOpen(ByVal iWb As Object) As Boolean
        If iWb Is Nothing Then
            Return False
        End If
        Dim lResult As Boolean = False
        Try
            Dim lSheet As Object = iWb.Sheets("SAPBEXqueries")
            Dim r As Integer = 4
            Dim lValue As String
            Do Until CStr(lSheet.cells(r, 3).value) = ""
                lValue = CStr(lSheet.cells(r, 21).value)
                If UCase(lValue) = UCase("TRUE") Then
                    lResult = True
                Else
                    lResult = False
                    Exit Do
                End If
                r += 1
            Loop
        Catch ex As Exception
            Return False
        End Try
        Return lResult
    End Function

End Class
