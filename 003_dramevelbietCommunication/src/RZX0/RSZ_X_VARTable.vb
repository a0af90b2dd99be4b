Namespace RZX0

    ''' <summary>The query definition table VAR.</summary>
    Public Class RSZ_X_VARTable
        Inherits BExTable(Of RSZ_X_VAR)
    End Class

End Namespace
