' Forwards an OLAP statistics request to a shared RFC proxy whose destination follows the Shared
' SAPConnection property, so all instances use the same connection. Failures are routed through
' BExRfcErrorHandling.ThrowBExRfcException.
Imports dramevel.bi.et.Communication.RSBOLAP_BICS
Friend Class RSBOLAP_BICSrfc
    Implements IRSBOLAP_BICS

    Private Shared mConnection As BExSAPConnection
    Private Shared mFUGR As New BExGeneratedRSBOLAP_BICS

    Private Function pFUGR() As BExGeneratedRSBOLAP_BICS
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements IRSBOLAP_BICS.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            mConnection = value
            If value Is Nothing Then
                mFUGR.NCoDestination = Nothing
            Else
                mFUGR.NCoDestination = mConnection.NCoDestination
            End If
        End Set
    End Property

    Public Sub InitPrepare() Implements IRSBOLAP_BICS.InitPrepare
    End Sub

    Public Shared Sub Prepare()
    End Sub

    ''' <summary>
    ''' A fresh table is created only for an argument passed as Nothing, and Nothing is
    ''' sent as the fourth proxy argument.
    ''' </summary>
    Public Sub RSBOLAP_BICS_GET_OLAP_STATISTI(ByVal etMessage As BICS_PROV_MESSAGETable, ByVal etDataManager As RSDDSTATDMTable, ByVal etOlap As RSSTA_S_STATOLAPTable) Implements IRSBOLAP_BICS.RSBOLAP_BICS_GET_OLAP_STATISTI
    'This RfcCall is generated from SAP Function module RSBOLAP_BICS_GET_OLAP_STATISTICS
        If etMessage Is Nothing Then etMessage = New BICS_PROV_MESSAGETable
        If etDataManager Is Nothing Then etDataManager = New RSDDSTATDMTable
        If etOlap Is Nothing Then etOlap = New RSSTA_S_STATOLAPTable
        Try
            ' The proxy takes the data-manager table before the message table, unlike this
            ' method's parameters. Because the parameters are ByVal, rows the proxy adds reach the
            ' caller only through tables the caller passed in; tables created above stay local to
            ' this call.
            pFUGR.RSBOLAP_BICS_GET_OLAP_STATISTI(etDataManager, etMessage, etOlap, Nothing)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

End Class
