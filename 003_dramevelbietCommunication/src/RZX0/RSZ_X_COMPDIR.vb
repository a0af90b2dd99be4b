Namespace RZX0

    ''' <summary>A row of the query definition table COMPDIR.</summary>
    Public Class RSZ_X_COMPDIR
        Public Property COMPUID As String
    End Class

End Namespace
