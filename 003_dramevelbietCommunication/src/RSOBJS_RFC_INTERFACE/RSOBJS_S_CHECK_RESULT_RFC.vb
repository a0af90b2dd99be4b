Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Result of a check.</summary>
    Public Class RSOBJS_S_CHECK_RESULT_RFC
    End Class

End Namespace
