Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a delete.</summary>
    Public Class RSOBJS_S_DELETE_RFC
    End Class

End Namespace
