Namespace RZX0

    ''' <summary>The query definition table ELTATTR.</summary>
    Public Class RSZ_X_ELTATTRTable
        Inherits BExTable(Of RSZ_X_ELTATTR)
    End Class

End Namespace
