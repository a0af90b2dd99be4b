''' <summary>Wrapper of function group RZX2. The add-in calls none of its function modules, so it only holds the connection.</summary>
Friend Class RZX2rfc
    Implements IRZX2

    Private Shared mConnection As BExSAPConnection

    Public Property SAPConnection() As BExSAPConnection Implements IRZX2.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
        End Set
    End Property

    Public Sub InitPrepare()
    End Sub

End Class
