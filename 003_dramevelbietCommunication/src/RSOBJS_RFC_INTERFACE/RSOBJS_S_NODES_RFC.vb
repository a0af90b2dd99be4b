Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>A node of the object tree.</summary>
    Public Class RSOBJS_S_NODES_RFC
        ''' <summary>
        ''' Each node carries its own NODEID and a PARENTID. RSOBJS_S_INPUT_PARAMS also takes a
        ''' NODEID, so a node's id can start the next node query. All twelve fields, CHANGED
        ''' included, are strings.
        ''' </summary>
        Public Property NODEID As String
        Public Property PARENTID As String
        Public Property OBJTYPE As String
        Public Property SUBOBJTYPE As String
        Public Property TECHNAME As String
        Public Property OBJKEY As String
        Public Property TEXT As String
        Public Property ATTRKEY As String
        Public Property ATTRTEXT As String
        Public Property OWNER As String
        Public Property CHANGED As String
        Public Property FOLDER As String
    End Class

End Namespace
