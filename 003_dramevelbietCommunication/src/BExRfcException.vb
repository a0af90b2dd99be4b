''' <summary>A function module call failed in the backend (an ABAP exception, a bad parameter, ...); the connection is still usable.</summary>
Public Class BExRfcException
    Inherits Exception

    Public Sub New(ByVal iMessage As String)
        MyBase.New(iMessage)
    End Sub

    Public Sub New(ByVal iMessage As String, ByVal iInnerException As Exception)
        MyBase.New(iMessage, iInnerException)
    End Sub
End Class
