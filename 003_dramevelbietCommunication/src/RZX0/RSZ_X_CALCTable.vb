Namespace RZX0

    ''' <summary>The query definition table CALC.</summary>
    Public Class RSZ_X_CALCTable
        Inherits BExTable(Of RSZ_X_CALC)
    End Class

End Namespace
