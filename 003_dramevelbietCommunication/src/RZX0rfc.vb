Imports dramevel.bi.et.Communication.RZX0
''' <summary>
''' Wraps the generated proxy for system components, control texts and the messages the backend
''' collected. The connection fields are Shared across all instances.
''' </summary>
Friend Class RZX0rfc
    Implements IRZX0

    ''' <summary>
    ''' Shared: setting SAPConnection on any instance changes it for all RZX0rfc objects, and the
    ''' last value set wins.
    ''' </summary>
    Private Shared mConnection As BExSAPConnection
    ''' <summary>
    ''' One proxy, built when the type is first used, serves every instance. Its NCoDestination
    ''' follows mConnection through the SAPConnection setter.
    ''' </summary>
    Private Shared mFUGR As New BExGeneratedRZX0

    Private Function pFUGR() As BExGeneratedRZX0
        Return mFUGR
    End Function

    ''' <summary>
    ''' The setter keeps the proxy in step with the connection. Nothing clears the proxy's
    ''' destination; any other value copies its NCoDestination.
    ''' </summary>
    Public Property SAPConnection() As BExSAPConnection Implements IRZX0.SAPConnection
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

    ''' <summary>
    ''' Nothing to prepare; calls reach the backend through the destination set by SAPConnection.
    ''' </summary>
    Public Sub InitPrepare() Implements IRZX0.InitPrepare
    End Sub

    ''' <summary>
    ''' etCVERS is created when Nothing, so the proxy has a table to fill. The proxy takes the
    ''' outputs in another order (client, codepage, host, kernel release, release, system id), and
    ''' the call maps them by position.
    ''' </summary>
    Public Sub rszx_scsiGetSystemInfo(ByRef eSystemId As String, ByRef eClient As String, ByRef eHost As String, ByRef eRelease As String, ByRef eKernelRelease As String, ByRef eCodepage As String, ByRef etCVERS As CVERSTable) Implements IRZX0.rszx_scsiGetSystemInfo
    'This RfcCall is generated from Function module RSZ_X_SCSI_GET_SYSTEM_INFO
        If etCVERS Is Nothing Then
            etCVERS = New CVERSTable
        End If
        Try
            pFUGR.RSZ_X_SCSI_GET_SYSTEM_INFO(eClient, eCodepage, eHost, eKernelRelease, eRelease, eSystemId, etCVERS)
        Catch ex As Exception
            ' Any failure of the call, including a failed conversion of an export, is handed to
            ' ThrowBExRfcException.
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The reserved arguments are not sent; the operator table goes along when one is given.
    ''' </summary>
    Public Sub rszxControlTextsGet(ByVal iObjectType As String, ByVal iObjectName As String, ByRef itIParams As RSZ_X_CTG_IPARAMSTable, ByVal iReserved1 As Object, ByVal iReserved2 As Object, ByVal iReserved3 As Object, ByVal iReserved4 As Object, ByVal iReserved5 As Object, ByVal iReserved6 As Object, ByRef eCaption As String, ByRef eShowFolders As String, ByRef eShowHistory As String, ByVal iReserved7 As Object, ByRef etEParams As RSZ_X_CTG_EPARAMSTable, ByRef etControlTexts As RSZ_X_CONTROL_TEXTTable, ByRef itOperators As BExTable, ByRef etTree As RSZ_X_TREESTRUCTURETable, ByRef eCount As Integer) Implements IRZX0.rszxControlTextsGet
    'This RfcCall is generated from Function module RSZ_X_CONTROL_TEXTS_GET
        If itIParams Is Nothing Then
            ' Nothing becomes an empty table here and for the three output tables. itOperators is
            ' passed on as given, Nothing included, and the seven reserved arguments never reach
            ' the proxy.
            itIParams = New RSZ_X_CTG_IPARAMSTable
        End If
        If etEParams Is Nothing Then
            etEParams = New RSZ_X_CTG_EPARAMSTable
        End If
        If etControlTexts Is Nothing Then
            etControlTexts = New RSZ_X_CONTROL_TEXTTable
        End If
        If etTree Is Nothing Then
            etTree = New RSZ_X_TREESTRUCTURETable
        End If
        Try
            ' The proxy takes the name before the type, the reverse of this method's order, so the
            ' first two arguments are swapped here.
            pFUGR.RSZ_X_CONTROL_TEXTS_GET(iObjectName, iObjectType, eCaption, eCount, eShowFolders, eShowHistory, etControlTexts, etEParams, itIParams, itOperators, etTree)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub rszxMessagesGet(ByVal iMode As String, ByRef etMessages As RRX_MESGTable, ByRef eSubrc As Integer) Implements IRZX0.rszxMessagesGet
    'This RfcCall is generated from Function module RSZ_X_MESSAGES_GET
        If etMessages Is Nothing Then
            ' A fresh table replaces Nothing before the proxy fills it; iMode goes to the backend
            ' unchanged.
            etMessages = New RRX_MESGTable
        End If
        Try
            pFUGR.RSZ_X_MESSAGES_GET(iMode, eSubrc, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

End Class
