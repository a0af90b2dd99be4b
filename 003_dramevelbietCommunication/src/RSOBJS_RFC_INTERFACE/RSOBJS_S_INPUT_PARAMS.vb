Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a node query.</summary>
    Public Class RSOBJS_S_INPUT_PARAMS
        Public Property OBJTYPES As String
        Public Property VIEW As String
        Public Property NODEID As String
    End Class

End Namespace
