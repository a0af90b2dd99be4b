''' <summary>Wrapper of function group RSWAD. The add-in calls none of its function modules, so it only holds the connection.</summary>
Friend Class RSWADrfc
    Implements IRSWAD

    Private Shared mConnection As BExSAPConnection

    Public Property SAPConnection() As BExSAPConnection Implements IRSWAD.SAPConnection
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
