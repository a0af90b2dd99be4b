Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Search settings of a node query.</summary>
    Public Class RSOBJS_S_SEARCH_PARAMS
    End Class

End Namespace
