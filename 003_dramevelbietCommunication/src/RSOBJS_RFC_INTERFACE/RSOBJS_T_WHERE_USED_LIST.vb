Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Where-used list of an object.</summary>
    Public Class RSOBJS_T_WHERE_USED_LIST
        Inherits BExTable(Of Object)
    End Class

End Namespace
