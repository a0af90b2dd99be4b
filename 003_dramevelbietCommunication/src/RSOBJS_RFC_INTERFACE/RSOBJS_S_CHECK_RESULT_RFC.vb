Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Result of a check.</summary>
    Public Class RSOBJS_S_CHECK_RESULT_RFC
        ''' <summary>
        ''' All four fields are strings, EXISTS included, so the existence flag comes back as text.
        ''' </summary>
        Public Property EXISTS As String
        Public Property OBJKEY As String
        Public Property TEXT As String
        Public Property OWNER As String
    End Class

End Namespace
