Namespace RZX0

    ''' <summary>A row of the query definition table ELTPRIO.</summary>
    Public Class RSZ_X_ELTPRIO
        Public Property ELTUID As String
    End Class

End Namespace
