Namespace RZX0

    ''' <summary>A row of the query definition table SELECT.</summary>
    Public Class RSZ_X_SELECT
        Public Property ELTUID As String
    End Class

End Namespace
