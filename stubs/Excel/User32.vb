''' <summary>
''' Excel stand-in: its calls into the window system, the user32 stand-in (stubs/user32,
''' libuser32.so): it makes Excel's windows known there, sends them the mouse's messages and
''' hears of the popup menus shown.
''' </summary>
Friend Module User32
    Friend Declare Function StandInWindow Lib "user32" (ByVal hwnd As Integer, ByVal parent As Integer, ByVal cls As String, ByVal text As String) As Integer
    Friend Declare Function SetWindowTextA Lib "user32" (ByVal hwnd As Integer, ByVal text As String) As Integer
    Friend Declare Function SendMessageA Lib "user32" (ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Friend Delegate Sub MenuShown(ByVal line As String)
    Friend Declare Sub StandInMenuListener Lib "user32" (ByVal listener As MenuShown)
    ''' <summary>Each popup menu shown, for the user who is to choose in it.</summary>
    Friend ReadOnly MenuListener As MenuShown = Sub(iLine) Program.Log("context menu: " & iLine)
End Module
