Imports SAP.Middleware.Connector

Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Proxy of function group RSOBJS_RFC_INTERFACE.</summary>
    Public Class BExGeneratedRSOBJS_RFC_INTERFACE
        Inherits BExGeneratedProxy

        ''' <summary>
        ''' Delegates to GetNodes with RSOBJS_RFC_GET_NODES and passes the arguments in the order
        ''' GetNodes expects.
        ''' </summary>
        Public Sub RSOBJS_GET_NODES(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef eSubRc As Integer, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef etMessages As BICS_PROV_T_MESSAGE)
            GetNodes("RSOBJS_RFC_GET_NODES", isParams, isSearchParams, itSearchAttributes, eSubRc, etNodeProperties, etNodes, etMessages)
        End Sub

        ''' <summary>
        ''' Works the same as RSOBJS_GET_NODES but calls RSOBJS_RFC_GET_NODES_X. Here
        ''' itSearchAttributes comes last, so callers that pass arguments by position must follow
        ''' this order.
        ''' </summary>
        Public Sub RSOBJS_GET_NODES_X(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef eSubRc As Integer, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR)
            GetNodes("RSOBJS_RFC_GET_NODES_X", isParams, isSearchParams, itSearchAttributes, eSubRc, etNodeProperties, etNodes, etMessages)
        End Sub

        ''' <summary>
        ''' Shared body of both node queries. The one name is used for both CreateFunction and
        ''' Invoke, so the two always match. Only eSubRc is ByRef. The output tables are ByVal, so
        ''' callers see rows only in the instances they passed in, because reassigning a parameter
        ''' here would not reach them.
        ''' </summary>
        Private Sub GetNodes(ByVal iName As String, ByVal isParams As RSOBJS_S_INPUT_PARAMS, ByVal isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByVal itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef eSubRc As Integer, ByVal etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByVal etNodes As RSOBJS_T_NODES_RFC, ByVal etMessages As BICS_PROV_T_MESSAGE)
            Dim lFunction As IRfcFunction = CreateFunction(iName)
            ' The two structures and the search attribute table are set before Invoke, because
            ' values set after the call would not go to the backend.
            SetStructure(lFunction, "IS_PARAMS", isParams)
            SetStructure(lFunction, "IS_SEARCH_PARAMS", isSearchParams)
            SetTable(lFunction, "IT_SEARCH_ATTRIBUTES", itSearchAttributes)
            Invoke(lFunction, iName)
            ' CInt raises InvalidCastException if the exported return code cannot be converted.
            eSubRc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_NODE_PROPERTIES", etNodeProperties)
            GetTable(lFunction, "ET_NODES", etNodes)
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

        ''' <summary>
        ''' Sets the delete options before the parameters. The results are two structures, the check
        ''' result and the new node, followed by the return code, the where-used list and the
        ''' messages.
        ''' </summary>
        Public Sub RSOBJS_ALTER_NODE_REFS(ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef isParams As RSOBJS_S_ALTER_NODE_REFS_RFC, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef esNewNode As RSOBJS_S_NODES_RFC, ByRef eSubRc As Integer, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE)
            Dim lFunction As IRfcFunction = CreateFunction("RSOBJS_RFC_ALTER_NODE_REFS")
            SetStructure(lFunction, "IS_DELETE_OPTIONS", isDeleteOptions)
            SetStructure(lFunction, "IS_PARAMS", isParams)
            Invoke(lFunction, "RSOBJS_RFC_ALTER_NODE_REFS")
            GetStructure(lFunction, "ES_CHECK_RESULT", esCheckResult)
            GetStructure(lFunction, "ES_NEW_NODE", esNewNode)
            eSubRc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_WHERE_USED_LIST", etWhereUsedList)
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

        ''' <summary>
        ''' iB4HanaClient is a String here, but the interface declares it Boolean, so a caller
        ''' holding the interface's value has to convert it first.
        ''' </summary>
        Public Sub RSOBJS_INIT(ByRef isParams As RSOBJS_S_INIT_PARAMS_RFC, ByVal iB4HanaClient As String, ByRef esInitParams As RSOBJS_S_INIT_VALUES_RFC, ByRef eSubRc As Integer, ByRef etInitParamsTable As RSOBJS_T_DISP_VALUES_RFC, ByRef etSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etMessages As BICS_PROV_T_MESSAGE)
            Dim lFunction As IRfcFunction = CreateFunction("RSOBJS_RFC_INIT")
            SetStructure(lFunction, "IS_PARAMS", isParams)
            ' The client flag is the only scalar import and travels alongside the IS_PARAMS
            ' structure.
            SetImport(lFunction, "I_B4HANA_CLIENT", iB4HanaClient)
            Invoke(lFunction, "RSOBJS_RFC_INIT")
            GetStructure(lFunction, "ES_INIT_PARAMS", esInitParams)
            eSubRc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_INIT_PARAMS_TABLE", etInitParamsTable)
            ' etSearchAttributes has the same type as itSearchAttributes in the node queries, so
            ' the attributes returned here can be passed straight to GetNodes.
            GetTable(lFunction, "ET_SEARCH_ATTRIBUTES", etSearchAttributes)
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

        ''' <summary>
        ''' The only call in this class that sends a single structure. It reads back the check
        ''' result, the return code, the where-used list and the messages.
        ''' </summary>
        Public Sub RSOBJS_CHECK(ByRef isParams As RSOBJS_S_CHECK_RFC, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef eSubRc As Integer, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE)
            Dim lFunction As IRfcFunction = CreateFunction("RSOBJS_RFC_CHECK")
            SetStructure(lFunction, "IS_PARAMS", isParams)
            Invoke(lFunction, "RSOBJS_RFC_CHECK")
            GetStructure(lFunction, "ES_CHECK_RESULT", esCheckResult)
            eSubRc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_WHERE_USED_LIST", etWhereUsedList)
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

        ''' <summary>
        ''' Sends the same inputs as RSOBJS_ALTER_NODE_REFS, delete options first, but reads back no
        ''' new node.
        ''' </summary>
        Public Sub RSOBJS_DELETE(ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef isParams As RSOBJS_S_DELETE_RFC, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef eSubRc As Integer, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE)
            Dim lFunction As IRfcFunction = CreateFunction("RSOBJS_RFC_DELETE")
            SetStructure(lFunction, "IS_DELETE_OPTIONS", isDeleteOptions)
            SetStructure(lFunction, "IS_PARAMS", isParams)
            Invoke(lFunction, "RSOBJS_RFC_DELETE")
            GetStructure(lFunction, "ES_CHECK_RESULT", esCheckResult)
            eSubRc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_WHERE_USED_LIST", etWhereUsedList)
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

    End Class

End Namespace
