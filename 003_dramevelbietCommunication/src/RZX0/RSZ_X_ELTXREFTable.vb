Namespace RZX0

    ''' <summary>The query definition table ELTXREF.</summary>
    Public Class RSZ_X_ELTXREFTable
        Inherits BExTable(Of RSZ_X_ELTXREF)
    End Class

End Namespace
