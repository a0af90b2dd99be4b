Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Display values of the repository initialisation.</summary>
    Public Class RSOBJS_T_DISP_VALUES_RFC
        Inherits BExTable(Of Object)
    End Class

End Namespace
