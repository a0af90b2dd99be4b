Namespace RZX0

    ''' <summary>The query definition table UID_SERVER.</summary>
    Public Class RSZ_X_UID_SERVERTable
        Inherits BExTable(Of RSZ_X_UID_SERVER)
    End Class

End Namespace
