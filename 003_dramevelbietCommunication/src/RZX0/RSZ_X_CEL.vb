Namespace RZX0

    ''' <summary>A row of the query definition table CEL.</summary>
    Public Class RSZ_X_CEL
        Public Property ELTUID As String
    End Class

End Namespace
