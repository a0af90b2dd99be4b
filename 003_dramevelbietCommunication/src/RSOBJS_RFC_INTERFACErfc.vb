' Exposes repository-node operations by forwarding each call to one shared RFC proxy. Every method
' follows the same steps: it replaces each Nothing structure or table parameter with an empty
' instance, so the proxy never receives Nothing and ByRef callers get an object back, then it
' calls the proxy and passes any exception to BExRfcErrorHandling.ThrowBExRfcException. The
' connection and the proxy are Shared, so a SAPConnection set on any instance redirects all of
' them. Proxy arguments are positional and ordered differently from the public signatures, so
' check the parameter order against the proxy when editing.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.Communication.RSOBJS_RFC_INTERFACE
Friend Class RSOBJS_RFC_INTERFACErfc
    Implements IRSOBJS_RFC_INTERFACE

    ''' <summary>
    ''' Shared across instances and read back only by the SAPConnection getter, while the proxy
    ''' keeps the destination it was given in the setter.
    ''' </summary>
    Private Shared mConnection As BExSAPConnection
    Private Shared mFUGR As New BExGeneratedRSOBJS_RFC_INTERFACE

    Private Function pFUGR() As BExGeneratedRSOBJS_RFC_INTERFACE
        Return mFUGR
    End Function

    Public Property SAPConnection() As BExSAPConnection Implements IRSOBJS_RFC_INTERFACE.SAPConnection
        Get
            Return mConnection
        End Get
        Set(ByVal value As BExSAPConnection)
            ' Assigning Nothing also detaches the proxy from any destination; otherwise the
            ' destination is taken from the connection once, at assignment time.
            mConnection = value
            If value Is Nothing Then
                mFUGR.NCoDestination = Nothing
            Else
                mFUGR.NCoDestination = mConnection.NCoDestination
            End If
        End Set
    End Property

    Public Sub RSOBJS_GET_NODES(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_GET_NODES
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_GET_NODES
        If isParams Is Nothing Then
            ' The input structures and the search-attribute table are ByRef too, so a Nothing
            ' argument comes back to the caller as an empty instance.
            isParams = New RSOBJS_S_INPUT_PARAMS
        End If
        If isSearchParams Is Nothing Then
            isSearchParams = New RSOBJS_S_SEARCH_PARAMS
        End If
        If itSearchAttributes Is Nothing Then
            itSearchAttributes = New RSOBJS_T_SEARCH_ATTR
        End If
        If etNodes Is Nothing Then
            etNodes = New RSOBJS_T_NODES_RFC
        End If
        If etNodeProperties Is Nothing Then
            etNodeProperties = New RSOBJS_T_NODE_PROPERTIES
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' In positional proxy order, eSubRc comes fourth and etNodes follows etNodeProperties,
            ' unlike this method's signature.
            pFUGR.RSOBJS_GET_NODES(isParams, isSearchParams,
                                   itSearchAttributes, eSubRc, etNodeProperties,
                                   etNodes, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub RSOBJS_GET_NODES_X(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_GET_NODES_X
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_GET_NODES_X
        If isParams Is Nothing Then
            ' This uses the same Nothing-to-empty defaulting as RSOBJS_GET_NODES, applied before
            ' the proxy call so that no argument reaches it as Nothing.
            isParams = New RSOBJS_S_INPUT_PARAMS
        End If
        If isSearchParams Is Nothing Then
            isSearchParams = New RSOBJS_S_SEARCH_PARAMS
        End If
        If itSearchAttributes Is Nothing Then
            itSearchAttributes = New RSOBJS_T_SEARCH_ATTR
        End If
        If etNodes Is Nothing Then
            etNodes = New RSOBJS_T_NODES_RFC
        End If
        If etNodeProperties Is Nothing Then
            etNodeProperties = New RSOBJS_T_NODE_PROPERTIES
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' This variant's proxy expects yet another order, with the search attributes last and
            ' the messages right after eSubRc.
            pFUGR.RSOBJS_GET_NODES_X(isParams, isSearchParams,
                                     eSubRc, etMessages, etNodeProperties,
                                     etNodes, itSearchAttributes)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub RSOBJS_ALTER_NODE_REFS(ByRef isParams As RSOBJS_S_ALTER_NODE_REFS_RFC, ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef esNewNode As RSOBJS_S_NODES_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_ALTER_NODE_REFS
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_ALTER_NODE_REFS
        If isParams Is Nothing Then
            isParams = New RSOBJS_S_ALTER_NODE_REFS_RFC
        End If
        If isDeleteOptions Is Nothing Then
            isDeleteOptions = New RSOBJS_S_DELETE_OPTIONS
        End If
        If esCheckResult Is Nothing Then
            ' Output structures such as the check result and the new node are created empty when
            ' Nothing, so the proxy can fill them and ByRef returns them to the caller.
            esCheckResult = New RSOBJS_S_CHECK_RESULT_RFC
        End If
        If esNewNode Is Nothing Then
            esNewNode = New RSOBJS_S_NODES_RFC
        End If
        If etWhereUsedList Is Nothing Then
            etWhereUsedList = New RSOBJS_T_WHERE_USED_LIST
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' Delete options go before the alter parameters in the proxy call, the reverse of this
            ' method's signature.
            pFUGR.RSOBJS_ALTER_NODE_REFS(isDeleteOptions, isParams, esCheckResult, esNewNode, eSubRc, etWhereUsedList, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub RSOBJS_INIT(ByRef isParams As RSOBJS_S_INIT_PARAMS_RFC, ByRef esInitParams As RSOBJS_S_INIT_VALUES_RFC, ByRef etInitParamsTable As RSOBJS_T_DISP_VALUES_RFC, ByRef etSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer, Optional ByRef iB4HanaClient As Boolean = False) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_INIT
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_INIT
        Dim lB4HanaClient As String = CStr(IIf(iB4HanaClient, "X", " "))
        If isParams Is Nothing Then
            isParams = New RSOBJS_S_INIT_PARAMS_RFC
        End If
        If esInitParams Is Nothing Then
            esInitParams = New RSOBJS_S_INIT_VALUES_RFC
        End If
        If etInitParamsTable Is Nothing Then
            etInitParamsTable = New RSOBJS_T_DISP_VALUES_RFC
        End If
        If etSearchAttributes Is Nothing Then
            etSearchAttributes = New RSOBJS_T_SEARCH_ATTR
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' The flag goes second, between the input structure and the init-values structure;
            ' eSubRc receives the proxy's return code.
            pFUGR.RSOBJS_INIT(isParams, lB4HanaClient, esInitParams, eSubRc, etInitParamsTable, etSearchAttributes, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub RSOBJS_CHECK(ByRef isParams As RSOBJS_S_CHECK_RFC, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_CHECK
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_CHECK
        If isParams Is Nothing Then
            isParams = New RSOBJS_S_CHECK_RFC
        End If
        If esCheckResult Is Nothing Then
            esCheckResult = New RSOBJS_S_CHECK_RESULT_RFC
        End If
        If etWhereUsedList Is Nothing Then
            etWhereUsedList = New RSOBJS_T_WHERE_USED_LIST
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' eSubRc sits between the check result and the where-used list in the proxy call.
            pFUGR.RSOBJS_CHECK(isParams, esCheckResult, eSubRc, etWhereUsedList, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

    Public Sub RSOBJS_DELETE(ByRef isParams As RSOBJS_S_DELETE_RFC, ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer) Implements IRSOBJS_RFC_INTERFACE.RSOBJS_DELETE
    'This RfcCall is generated from SAP Function module RSOBJS_RFC_DELETE
        If isParams Is Nothing Then
            isParams = New RSOBJS_S_DELETE_RFC
        End If
        If isDeleteOptions Is Nothing Then
            isDeleteOptions = New RSOBJS_S_DELETE_OPTIONS
        End If
        If esCheckResult Is Nothing Then
            esCheckResult = New RSOBJS_S_CHECK_RESULT_RFC
        End If
        If etWhereUsedList Is Nothing Then
            etWhereUsedList = New RSOBJS_T_WHERE_USED_LIST
        End If
        If etMessages Is Nothing Then
            etMessages = New BICS_PROV_T_MESSAGE
        End If
        Try
            ' As in RSOBJS_ALTER_NODE_REFS, the delete options come before the parameters
            ' structure in the proxy call.
            pFUGR.RSOBJS_DELETE(isDeleteOptions, isParams, esCheckResult, eSubRc, etWhereUsedList, etMessages)
        Catch ex As Exception
            BExRfcErrorHandling.ThrowBExRfcException(ex)
        End Try
    End Sub

End Class
