''' <summary>Wrapper of function group RRXWS. The add-in calls none of its function modules, so it only holds the connection.</summary>
Friend Class RRXWSrfc
    Implements IRRXWS

    Private Shared mConnection As BExSAPConnection

    Public Property SAPConnection() As BExSAPConnection Implements IRRXWS.SAPConnection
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
