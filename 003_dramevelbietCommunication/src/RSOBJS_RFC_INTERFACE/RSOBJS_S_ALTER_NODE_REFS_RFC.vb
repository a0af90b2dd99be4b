Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a node reference change.</summary>
    Public Class RSOBJS_S_ALTER_NODE_REFS_RFC
    End Class

End Namespace
