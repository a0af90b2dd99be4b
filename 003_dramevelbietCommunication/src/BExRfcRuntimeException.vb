''' <summary>The connection to the backend broke down during a call (communication or logon failure).</summary>
Public Class BExRfcRuntimeException
    Inherits Exception

    Public Sub New(ByVal iMessage As String, ByVal iInnerException As Exception)
        MyBase.New(iMessage, iInnerException)
    End Sub
End Class
