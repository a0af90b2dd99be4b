' Forwards a data-write request to a shared RFC proxy; because the connection and the proxy are
' Shared, a SAPConnection set on any instance applies to all of them.
Imports dramevel.bi.et.Communication.RSFEC
Public Class RSFECrfc
    Implements IRSFEC

    Private Shared mConnection As BExSAPConnection
    Private Shared mFUGR As New BExGeneratedRSFEC

    Private Function pFUGR() As BExGeneratedRSFEC
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements IRSFEC.SAPConnection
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

    Public Sub InitPrepare() Implements IRSFEC.InitPrepare
        ' Prepare has an empty body, so this call does nothing.
        Prepare()
    End Sub

    Public Shared Sub Prepare()
    End Sub

    Public Sub RSFEC_DATA_WRITE(ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSFECTable) Implements IRSFEC.RSFEC_DATA_WRITE
    'This RfcCall is generated from SAP Function module RSFEC_DATA_WRITE
        If I_T_DATA Is Nothing Then
            ' A Nothing table becomes an empty one, and since the parameter is ByRef the caller
            ' receives it back; E_SUBRC carries the return code the proxy sets.
            I_T_DATA = New RSFECTable
        End If
        Try
            pFUGR.RSFEC_DATA_WRITE(E_SUBRC, I_T_DATA)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

End Class
