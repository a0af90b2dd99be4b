''' <summary>Carries the connection that became current; Nothing means disconnected.</summary>
Public Class BExCommunicationEventArgs
    Inherits EventArgs

    Public ReadOnly Property Connection As BExSAPConnection

    Public Sub New(ByVal iConnection As BExSAPConnection)
        Connection = iConnection
    End Sub
End Class
