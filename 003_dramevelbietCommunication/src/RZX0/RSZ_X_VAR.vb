Namespace RZX0

    ''' <summary>A row of the query definition table VAR.</summary>
    Public Class RSZ_X_VAR
        Public Property VARUNIID As String
    End Class

End Namespace
