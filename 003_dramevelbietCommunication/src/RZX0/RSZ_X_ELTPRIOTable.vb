Namespace RZX0

    ''' <summary>The query definition table ELTPRIO.</summary>
    Public Class RSZ_X_ELTPRIOTable
        Inherits BExTable(Of RSZ_X_ELTPRIO)
    End Class

End Namespace
