Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Nodes of the object tree.</summary>
    Public Class RSOBJS_T_NODES_RFC
        Inherits BExTable(Of RSOBJS_S_NODES_RFC)
    End Class

End Namespace
