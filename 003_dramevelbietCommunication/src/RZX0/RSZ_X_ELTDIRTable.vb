Namespace RZX0

    ''' <summary>The query definition table ELTDIR.</summary>
    Public Class RSZ_X_ELTDIRTable
        Inherits BExTable(Of RSZ_X_ELTDIR)
    End Class

End Namespace
