' Forwards view-definition requests to a shared RFC proxy and turns the returned definition bytes
' into an XmlDocument. The connection and the proxy are Shared, so every instance uses the
' destination last assigned through SAPConnection. BICS_GET_Serialized_Queryview builds on the
' same proxy call: it packs the query name into a one-row property table, maps Booleans to and
' from "X"/"" flag strings, and parses the returned bytes. Proxy exceptions go through
' BExRfcErrorHandling.ThrowBExRfcException.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports dramevel.bi.et.client
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication.RSBOLAP_BICS_CONSUMER
Friend Class RSBOLAP_BICS_CONSUMERrfc
    Implements IRSBOLAP_BICS_CONSUMER

    Private Shared mConnection As BExSAPConnection
    Private Shared mFUGR As New BExGeneratedRSBOLAP_BICS_CONSUMER

    Private Function pFUGR() As BExGeneratedRSBOLAP_BICS_CONSUMER
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements IRSBOLAP_BICS_CONSUMER.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            ' The proxy's destination is read from the connection once, here; if the connection
            ' later switches destination, the proxy keeps the old one until this setter runs
            ' again.
            mConnection = value
            If value Is Nothing Then
                mFUGR.NCoDestination = Nothing
            Else
                mFUGR.NCoDestination = mConnection.NCoDestination
            End If
        End Set
    End Property

    Public Sub InitPrepare() Implements IRSBOLAP_BICS_CONSUMER.InitPrepare
    End Sub

    Public Shared Sub Prepare()
    End Sub

    Public Sub BICS_CONS_GET_VIEW_DEFINITION(ByVal iApplySampleVariables As String, ByRef eDefinition() As Byte, ByRef eMaxMessageType As String, ByRef eHasInputVariables As String, ByRef eRequiresVariableInput As String, ByRef etMessage As BICS_PROV_MESSAGETable, ByRef itServiceDescProperties As RSBOLAP_S_NAME_VALUETable, ByRef itStatisticInfo As RSSTA_S_EVENTINPUTTable) Implements IRSBOLAP_BICS_CONSUMER.BICS_CONS_GET_VIEW_DEFINITION
    'This RfcCall is generated from SAP Function module RSB_OLAP_BICS_CONS_GET_VIEW
        If etMessage Is Nothing Then
            ' Nothing tables are replaced with empty ones, so the proxy always receives an object
            ' and ByRef callers get a table back.
            etMessage = New BICS_PROV_MESSAGETable
        End If
        If itServiceDescProperties Is Nothing Then
            itServiceDescProperties = New RSBOLAP_S_NAME_VALUETable
        End If
        If itStatisticInfo Is Nothing Then
            itStatisticInfo = New RSSTA_S_EVENTINPUTTable
        End If
        Try
            ' Proxy arguments are positional and ordered differently from this method's
            ' parameters, with has-input-variables before max-message-type, so keep this order
            ' when editing.
            pFUGR.BICS_CONS_GET_VIEW_DEFINITION(iApplySampleVariables, eDefinition, eHasInputVariables, eMaxMessageType, eRequiresVariableInput, etMessage, itServiceDescProperties, itStatisticInfo)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Function BICS_GET_Serialized_Queryview(ByVal iQueryname As String, ByVal iType As String, ByRef eMaxMessageType As String, ByRef etMessage As BICS_PROV_MESSAGETable, Optional ByVal iReplaceMustVariables As Boolean = True, Optional ByRef eHasInputVariables As Boolean = False, Optional ByRef eRequiresVariableInput As Boolean = False) As XmlDocument Implements IRSBOLAP_BICS_CONSUMER.BICS_GET_Serialized_Queryview
        Dim lDefinition() As Byte = Nothing
        Dim lHasInputVariables As String
        Dim lNameValue As RSBOLAP_S_NAME_VALUE
        Dim lStream As MemoryStream
        Dim lResult As XmlDocument
        Dim lRequiresVariableInput As String
        Dim ltServiceDescProperties As New RSBOLAP_S_NAME_VALUETable
        lResult = New XmlDocument
        If etMessage Is Nothing Then
            etMessage = New BICS_PROV_MESSAGETable
        End If
        lNameValue = New RSBOLAP_S_NAME_VALUE
        lNameValue.NAME = iType
        lNameValue.VALUE = iQueryname
        ltServiceDescProperties.Add(lNameValue)
        ' The caller's incoming Boolean seeds the flag string, e.g. True gives "X" and False gives
        ' ""; the proxy result overwrites it below.
        lHasInputVariables = CStr(IIf(eHasInputVariables, "X", ""))
        lRequiresVariableInput = CStr(IIf(eRequiresVariableInput, "X", ""))
        Try
            pFUGR.BICS_CONS_GET_VIEW_DEFINITION(CStr(IIf(iReplaceMustVariables, "X", "")), lDefinition, lHasInputVariables, eMaxMessageType, lRequiresVariableInput, etMessage, ltServiceDescProperties, Nothing)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
        ' Only an exact "X" counts as True; any other string, including a single space, gives
        ' False.
        eHasInputVariables = (lHasInputVariables = "X")
        eRequiresVariableInput = (lRequiresVariableInput = "X")
        ' Three outcomes: Nothing bytes leave lResult as an empty XmlDocument, a zero-length array
        ' returns Nothing, and any other bytes are parsed as XML, where malformed content makes
        ' Load throw.
        If lDefinition IsNot Nothing Then
            If lDefinition.Length > 0 Then
                lStream = New MemoryStream(lDefinition)
                lResult.Load(lStream)
            Else
                lResult = Nothing
            End If
        End If
        Return lResult
    End Function

End Class
