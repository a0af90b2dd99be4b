Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a check.</summary>
    Public Class RSOBJS_S_CHECK_RFC
        ''' <summary>
        ''' Names one object by its type and technical name, as a tree node does.
        ''' </summary>
        Public Property OBJTYPE As String
        Public Property TECHNAME As String
    End Class

End Namespace
