Imports dramevel.bi.et.Communication.RSOBJS_RFC_INTERFACE

''' <summary>Function group RSOBJS_RFC_INTERFACE: browsing, checking and deleting repository objects.</summary>
Public Interface IRSOBJS_RFC_INTERFACE
    Property SAPConnection() As BExSAPConnection
    ''' <summary>
    ''' Every operation here returns the backend messages in etMessages and a return code in eSubRc.
    ''' The generated proxy orders its parameters differently, so arguments must be mapped by role.
    ''' </summary>
    Sub RSOBJS_GET_NODES(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer)
    ''' <summary>
    ''' Takes the same parameters as RSOBJS_GET_NODES. The generated proxy sends both to one routine
    ''' and changes only the backend function name.
    ''' </summary>
    Sub RSOBJS_GET_NODES_X(ByRef isParams As RSOBJS_S_INPUT_PARAMS, ByRef isSearchParams As RSOBJS_S_SEARCH_PARAMS, ByRef itSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etNodes As RSOBJS_T_NODES_RFC, ByRef etNodeProperties As RSOBJS_T_NODE_PROPERTIES, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer)
    ''' <summary>
    ''' Takes delete options like RSOBJS_DELETE and returns a check result and a where-used list. It
    ''' also returns the node that results from the change.
    ''' </summary>
    Sub RSOBJS_ALTER_NODE_REFS(ByRef isParams As RSOBJS_S_ALTER_NODE_REFS_RFC, ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef esNewNode As RSOBJS_S_NODES_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer)
    ''' <summary>
    ''' Here iB4HanaClient is an optional Boolean that defaults to False, but the generated proxy
    ''' takes it as a String.
    ''' </summary>
    Sub RSOBJS_INIT(ByRef isParams As RSOBJS_S_INIT_PARAMS_RFC, ByRef esInitParams As RSOBJS_S_INIT_VALUES_RFC, ByRef etInitParamsTable As RSOBJS_T_DISP_VALUES_RFC, ByRef etSearchAttributes As RSOBJS_T_SEARCH_ATTR, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer, Optional ByRef iB4HanaClient As Boolean = False)
    ''' <summary>
    ''' Unlike alter and delete, a check takes no delete options.
    ''' </summary>
    Sub RSOBJS_CHECK(ByRef isParams As RSOBJS_S_CHECK_RFC, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer)
    Sub RSOBJS_DELETE(ByRef isParams As RSOBJS_S_DELETE_RFC, ByRef isDeleteOptions As RSOBJS_S_DELETE_OPTIONS, ByRef esCheckResult As RSOBJS_S_CHECK_RESULT_RFC, ByRef etWhereUsedList As RSOBJS_T_WHERE_USED_LIST, ByRef etMessages As BICS_PROV_T_MESSAGE, ByRef eSubRc As Integer)
End Interface
