Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Search attributes.</summary>
    Public Class RSOBJS_T_SEARCH_ATTR
        Inherits BExTable(Of Object)
    End Class

End Namespace
