Namespace RZX0

    ''' <summary>A row of the query definition table ELTDIR.</summary>
    Public Class RSZ_X_ELTDIR
        Public Property ELTUID As String
    End Class

End Namespace
