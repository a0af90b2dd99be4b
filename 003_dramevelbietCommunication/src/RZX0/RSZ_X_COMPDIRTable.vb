Namespace RZX0

    ''' <summary>The query definition table COMPDIR.</summary>
    Public Class RSZ_X_COMPDIRTable
        Inherits BExTable(Of RSZ_X_COMPDIR)
    End Class

End Namespace
