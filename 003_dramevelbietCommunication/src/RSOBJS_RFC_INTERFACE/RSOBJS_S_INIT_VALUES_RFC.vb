Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Values of the repository initialisation.</summary>
    Public Class RSOBJS_S_INIT_VALUES_RFC
    End Class

End Namespace
