Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Properties of the nodes.</summary>
    Public Class RSOBJS_T_NODE_PROPERTIES
        Inherits BExTable(Of Object)
    End Class

End Namespace
