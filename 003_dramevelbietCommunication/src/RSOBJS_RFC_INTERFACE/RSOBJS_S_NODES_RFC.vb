Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>A node of the object tree.</summary>
    Public Class RSOBJS_S_NODES_RFC
    End Class

End Namespace
