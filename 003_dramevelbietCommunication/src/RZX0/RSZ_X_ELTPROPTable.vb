Namespace RZX0

    ''' <summary>The query definition table ELTPROP.</summary>
    Public Class RSZ_X_ELTPROPTable
        Inherits BExTable(Of RSZ_X_ELTPROP)
    End Class

End Namespace
