Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of the repository initialisation.</summary>
    Public Class RSOBJS_S_INIT_PARAMS_RFC
        Public Property OBJTYPES As String
    End Class

End Namespace
