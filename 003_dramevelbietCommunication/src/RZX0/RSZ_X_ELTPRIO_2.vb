Namespace RZX0

    ''' <summary>A row of the query definition table ELTPRIO_2.</summary>
    Public Class RSZ_X_ELTPRIO_2
        Public Property ELTUID As String
    End Class

End Namespace
