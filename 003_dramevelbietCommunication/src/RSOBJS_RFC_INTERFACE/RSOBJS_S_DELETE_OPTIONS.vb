Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Options of a delete.</summary>
    Public Class RSOBJS_S_DELETE_OPTIONS
    End Class

End Namespace
