Namespace RZX0

    ''' <summary>The query definition table SELECT.</summary>
    Public Class RSZ_X_SELECTTable
        Inherits BExTable(Of RSZ_X_SELECT)
    End Class

End Namespace
