''' <summary>The current communication method has no implementation of a function group.</summary>
Public Class ExceptionMethodNotSupported
    Inherits Exception

    Public Sub New(ByVal iMethod As String, ByVal iFunctionGroup As String)
        MyBase.New("The communication method " & iMethod & " has no implementation of function group " & iFunctionGroup)
    End Sub
End Class
