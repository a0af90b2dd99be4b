Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a check.</summary>
    Public Class RSOBJS_S_CHECK_RFC
    End Class

End Namespace
