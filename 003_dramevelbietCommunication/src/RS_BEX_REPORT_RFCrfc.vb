''' <summary>Wrapper of function group RS_BEX_REPORT_RFC. The add-in calls none of its function modules, so it only holds the connection.</summary>
Friend Class RS_BEX_REPORT_RFCrfc
    Implements IRS_BEX_REPORT_RFC

    Private Shared mConnection As BExSAPConnection

    Public Property SAPConnection() As BExSAPConnection Implements IRS_BEX_REPORT_RFC.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
        End Set
    End Property

    Public Shared Sub Prepare()
    End Sub

End Class
