Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Search settings of a node query.</summary>
    Public Class RSOBJS_S_SEARCH_PARAMS
        Public Property SEARCH_STRING As String
    End Class

End Namespace
