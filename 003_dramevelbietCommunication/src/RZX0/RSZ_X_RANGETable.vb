Namespace RZX0

    ''' <summary>The query definition table RANGE.</summary>
    Public Class RSZ_X_RANGETable
        Inherits BExTable(Of RSZ_X_RANGE)
    End Class

End Namespace
