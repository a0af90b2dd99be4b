''' <summary>
''' Excel stand-in: its calls into the window system, the user32 stand-in (stubs/user32,
''' libuser32.so): it makes Excel's windows known there and sends them the mouse's messages.
''' </summary>
Friend Module User32
    Friend Declare Function StandInWindow Lib "user32" (ByVal hwnd As Integer, ByVal parent As Integer, ByVal cls As String, ByVal text As String) As Integer
    Friend Declare Function SetWindowTextA Lib "user32" (ByVal hwnd As Integer, ByVal text As String) As Integer
    Friend Declare Function SendMessageA Lib "user32" (ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
End Module
