Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Input of a node query.</summary>
    Public Class RSOBJS_S_INPUT_PARAMS
    End Class

End Namespace
