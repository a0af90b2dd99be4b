Namespace RZX0

    ''' <summary>The query definition table CEL.</summary>
    Public Class RSZ_X_CELTable
        Inherits BExTable(Of RSZ_X_CEL)
    End Class

End Namespace
