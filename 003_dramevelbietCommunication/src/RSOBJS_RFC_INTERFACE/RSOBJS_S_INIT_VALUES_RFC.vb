Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Values of the repository initialisation.</summary>
    Public Class RSOBJS_S_INIT_VALUES_RFC
        Public Property USER_HAS_ROLES As String
    End Class

End Namespace
