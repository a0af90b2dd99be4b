Imports dramevel.bi.et.common
Imports SAP.Middleware.Connector

''' <summary>Turns the connector's exceptions into the add-in's own.</summary>
Public Class BExRfcErrorHandling

    ''' <summary>
    ''' A broken connection invalidates the current connection and becomes a BExRfcRuntimeException;
    ''' every other failure becomes a BExRfcException.
    ''' </summary>
    Public Shared Sub ThrowBExRfcException(ByVal iException As Exception)
        BExTrace.WriteException("BExRfcErrorHandling: ", iException)
        If TypeOf iException Is RfcCommunicationException OrElse TypeOf iException Is RfcLogonException Then
            BExSAPConnection.RaiseEvent_InvalidateConnection(CommunicationFactory.SAPConnection)
            Throw New BExRfcRuntimeException(iException.Message, iException)
        End If
        Throw New BExRfcException(iException.Message, iException)
    End Sub

End Class
