Namespace RZX0

    ''' <summary>The query definition table COMPIC.</summary>
    Public Class RSZ_X_COMPICTable
        Inherits BExTable(Of RSZ_X_COMPIC)
    End Class

End Namespace
