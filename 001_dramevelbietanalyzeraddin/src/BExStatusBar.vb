' Lets a double-click on Excel's status bar open the pending-messages popup, and follows the start
' and end of remote calls. For versions below 12, Initialize finds the status bar child window by
' its class name and subclasses it, so NewWindowProc sees each message before passing it on to the
' saved procedure. For 12 and later, it listens to BExWindow's StatusBarDoubleClick instead. Hook
' and UnHook switch the subclassing on and off, and Dispose undoes the path Initialize took.
' SetStatusBar subscribes to the communication events: a start launches a delayed background
' thread, and an end closes the cancel popup and stops that thread.
Imports System.Threading
Imports dramevel.bi.et.api
Imports dramevel.bi.et.analyzer.public_services
Imports dramevel.bi.et.common

Friend NotInheritable Class BExStatusBar


    Private Sub New()
    End Sub
    ''' <summary>
    ''' Lets OnRFcEnded run the popup's Close on the popup's own UI thread through Control.Invoke.
    ''' </summary>
    Delegate Sub FormClose()

    ''' <summary>
    ''' These are standard Win32 values: GetWindow commands for the first child, the first sibling
    ''' and the next sibling, and the left-button double-click message.
    ''' </summary>
    Private Const cGW_CHILD As Integer = 5
    Private Const cGW_HWNDFIRST As Integer = 0
    Private Const cGW_HWNDNEXT As Integer = 2
    Private Const cWM_LBUTTONDBLCLK As Integer = &H203

    ''' <summary>
    ''' Index passed to SetWindowLong to replace a window's procedure.
    ''' </summary>
    Private Const cGWL_WNDPROC As Integer = -4
    Private Const WM_USER As Long = &H400&
    ''' <summary>
    ''' Holds the procedure that was in place before subclassing; NewWindowProc forwards every
    ''' message to it, and UnHook and Dispose restore it.
    ''' </summary>
    Private Shared psOldWindowProc As Integer
    Private Shared psStatsBarHandle As Integer
    ''' <summary>
    ''' Kept in a shared field so the delegate handed to native code stays referenced, and is not
    ''' collected, while the window still calls it.
    ''' </summary>
    Private Shared psDelegate As BExWinAPI.SubClassProcDelegate
    Private Shared pshooked As Boolean

    Private Shared psMainWindow As BExWindow

    Friend Shared Sub Dispose()
        ' The delegate exists only on the pre-12 path, so only that path restores the saved window
        ' procedure.
        If psDelegate IsNot Nothing Then
            BExWinAPI.SetWindowLongFromPointer(psStatsBarHandle, cGWL_WNDPROC, psOldWindowProc)
            pshooked = False
        End If
        psDelegate = Nothing
        ' On the 12-and-later path, the static event handler is detached before the window wrapper
        ' is disposed.
        If psMainWindow IsNot Nothing Then
            RemoveHandler BExWindow.StatusBarDoubleClick, AddressOf DoubleClick
            psMainWindow.Dispose()
        End If
    End Sub


    Private Shared Function GetWindowsHandleOfChildFromClass(ByVal iParentWindowHandle As IntPtr, ByVal iName As String) As IntPtr
        ' Passed as the buffer length to GetClassName32, which limits how many characters of each
        ' class name are read.
        Dim lStrArraySize As Long = 7
        Dim lHwnd As IntPtr
        Dim lClassName As String = New String(vbNullChar, 255)
        Dim lName As New System.Text.StringBuilder


        ' Moves to the first child and then to the first window at that level; every later
        ' candidate is reached through GW_HWNDNEXT.
        lHwnd = BExWinAPI.GetWindow32(iParentWindowHandle, cGW_CHILD)    'hwnd is first Child

        'Call GetClassName to get the Control's Class and it's Hwnd
        lHwnd = BExWinAPI.GetWindow32(lHwnd, cGW_HWNDFIRST)
        BExWinAPI.GetClassName32(lHwnd, lClassName, lStrArraySize)

        ' The buffer is padded with null characters, so only the characters before the first null
        ' form the name that is compared.
        For Each lLetter As Char In lClassName

            If lLetter <> vbNullChar Then
                lName.Append(lLetter)
            Else
                Exit For
            End If

        Next

        If lName.ToString = iName Then Return lHwnd


        ' Walks the siblings until GetWindow returns a zero handle; if no class name matches, the
        ' result is IntPtr.Zero.
        Do While Not (lHwnd.Equals(IntPtr.Zero))
            lHwnd = BExWinAPI.GetWindow32(lHwnd, cGW_HWNDNEXT)
            lName = New System.Text.StringBuilder

            BExWinAPI.GetClassName32(lHwnd, lClassName, lStrArraySize)


            For Each lLetter As Char In lClassName

                If lLetter <> vbNullChar Then
                    lName.Append(lLetter)
                Else
                    Exit For
                End If

            Next

            If lName.ToString = iName Then Return lHwnd

        Loop

        Return IntPtr.Zero

    End Function


    Friend Shared Sub Initialize()

        ' Implement the double-click event for double-clicking the Excel status bar for the sub-classed window proc
        ' Sub-classing the status bar window is used for Excel versions before Excel 2007 (Ver 12.0)
        If BExConnect.ExcelVersion < 8 Then
            ' Versions below 8 look for the child class "EXCEL8", and versions 8 to 11 look for
            ' "EXCEL4".
            psStatsBarHandle = GetWindowsHandleOfChildFromClass(BExConnect.ExcelWindow.Handle, "EXCEL8")

            ' Set the delegate
            psDelegate = New BExWinAPI.SubClassProcDelegate(AddressOf NewWindowProc)

            ' Sub class the StatusBar window and set the message address to the function handler NewWindowProc
            psOldWindowProc = BExWinAPI.SetWindowLong(psStatsBarHandle, cGWL_WNDPROC, psDelegate)

        ElseIf BExConnect.ExcelVersion < 12 Then
            psStatsBarHandle = GetWindowsHandleOfChildFromClass(BExConnect.ExcelWindow.Handle, "EXCEL4")


            ' Set the delegate
            psDelegate = New BExWinAPI.SubClassProcDelegate(AddressOf NewWindowProc)

            ' Sub class the StatusBar window and set the message address to the function handler NewWindowProc
            psOldWindowProc = BExWinAPI.SetWindowLong(psStatsBarHandle, cGWL_WNDPROC, psDelegate)

        Else ' Excel 2007 and higher

            'Initialize method of BExWindow is not required as it is already loading before in Startup event in BExStartService
            psMainWindow = New BExWindow(BExConnect.HWND)
            AddHandler BExWindow.StatusBarDoubleClick, AddressOf DoubleClick
        End If

    End Sub


    ''' <summary>
    ''' The flag stops a second install. The return value is discarded, so psOldWindowProc keeps the
    ''' procedure saved by Initialize.
    ''' </summary>
    Friend Shared Sub Hook()
        If Not pshooked Then
            Dim lPrevious As Integer
            lPrevious = BExWinAPI.SetWindowLong(psStatsBarHandle, cGWL_WNDPROC, psDelegate)
            pshooked = True
        End If
    End Sub


    ''' <summary>
    ''' Runs for every message sent to the subclassed status bar, and always chains to the saved
    ''' procedure so Excel still handles the message, double-clicks included.
    ''' </summary>
    Friend Shared Function NewWindowProc(ByVal iWindowHandle As Integer, ByVal iMessage As Integer, ByVal iwParam As Integer, ByVal ilParam As Integer) As Integer
        Try
            ' Call the event when a double click event occurs
            If iMessage = cWM_LBUTTONDBLCLK Then
                DoubleClick()
            End If

            ' Return to the default window procedure
            Return BExWinAPI.CallWindowProc(psOldWindowProc, iWindowHandle, iMessage, iwParam, ilParam)
        Catch ex As Exception
            ' The error is logged and then rethrown wrapped, so a failure inside the window
            ' procedure is not silently swallowed.
            Trace.WriteLine("BExStatusBar.CriticalProgramError: " & ex.ToString & vbCr & ex.StackTrace)
            Trace.Flush()
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Function


    Friend Shared Sub DoubleClick()
        ' Does nothing without an active workbook. With no messages, only versions below 12 show
        ' the information box.
        If BExConnect.ActiveWorkbookName <> "" Then
            If BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True).Messages.Count = 0 Then
                If BExConnect.ExcelVersion < 12 Then
                    MsgBox(BExAddInTexts.CurrentlyThereAreNoMessages, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                End If
            Else
                ' The popup is modal, so the status bar is reset only after the user closes it.
                Dim lRef As Form = New BExMessagePopup(BExExcelApplication.BExApplication(BExConnect.ActiveWorkbookName, True).Messages)

                lRef.ShowDialog()
                BExConnect.ResetStatusBar()
            End If
        End If
    End Sub


    Private Shared psform As BExCancelPopup

    Private Shared psToSync As String = "ToSync"
    Private Shared psProgressVisible As Boolean

    Private Shared psThread As Thread
    Private Shared psRFCEnded As Boolean

    ''' <summary>
    ''' A delay of 0 turns the delayed thread off. Otherwise a new thread is started for each call;
    ''' for example, a delay of 3 makes it sleep 3000 ms.
    ''' </summary>
    Private Shared Sub OnRFCStarted(ByVal iName As String, ByVal iTag As Object)
        If BExUserSettings.CancelPopupDelay = 0 Then Exit Sub

        psThread = New Thread(AddressOf StartProgress)
        psToSync = "ToBeSynced"
        psRFCEnded = False
        psThread.Start()

    End Sub

    Private Shared Sub StartProgress()

        ' Removing the handler before adding it leaves exactly one subscription, however many
        ' calls have started threads.
        RemoveHandler Application.ThreadException, AddressOf OnGuiUnhandledException
        AddHandler Application.ThreadException, AddressOf OnGuiUnhandledException

        'Sleep method of the Thread Class
        Thread.Sleep(BExUserSettings.CancelPopupDelay * 1000)
        If Communication.CommunicationFactory.Connected Then
        End If

    End Sub

    Private Shared Sub OnGuiUnhandledException(ByVal iSender As Object, ByVal iEventArgs As ThreadExceptionEventArgs)
        Trace.WriteLine("BExStatusBar.OnGuiUnhandledException: " & iEventArgs.Exception.Message & vbCr & iEventArgs.Exception.StackTrace)
        Trace.Flush()
    End Sub


    ''' <summary>
    ''' Returns early under the same zero-delay rule as OnRFCStarted, so both handlers treat the
    ''' setting the same way.
    ''' </summary>
    Private Shared Sub OnRFcEnded(ByVal iName As String, ByVal iTag As Object)

        If BExUserSettings.CancelPopupDelay = 0 Then Exit Sub

        Try
            If Communication.CommunicationFactory.Connected Then

                If psform IsNot Nothing Then
                    ' Close must run on the thread that created the form, so it is marshalled with
                    ' Invoke.
                    psform.Invoke(New FormClose(AddressOf psform.Close))
                End If
            End If
            psform = Nothing
            psThread.Abort()
        Catch ex As System.InvalidOperationException
            Trace.WriteLine("BExStatusBar.OnRFcEnded: " & ex.Message & vbCr & ex.StackTrace)
            psform = Nothing

            If psThread IsNot Nothing AndAlso psThread.IsAlive Then
                psThread.Abort()
            End If
        End Try

    End Sub

    Friend Shared Sub SetStatusBar()
        ' Each call adds another pair of subscriptions, so this should run only once.
        AddHandler Communication.CommunicationFactory.RFCStarted, AddressOf OnRFCStarted
        AddHandler Communication.CommunicationFactory.RFCEnded, AddressOf OnRFcEnded

    End Sub


    Friend Shared Sub UnHook()
        ' Restores the saved procedure only while the status bar is hooked, which leaves the pair
        ' balanced for a later Hook.
        If pshooked Then
            Dim lPrevious As Integer
            lPrevious = BExWinAPI.SetWindowLongFromPointer(psStatsBarHandle, cGWL_WNDPROC, psOldWindowProc)
            pshooked = False
        End If

    End Sub

End Class
