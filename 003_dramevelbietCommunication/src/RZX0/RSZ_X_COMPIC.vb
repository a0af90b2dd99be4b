Namespace RZX0

    ''' <summary>A row of the query definition table COMPIC.</summary>
    Public Class RSZ_X_COMPIC
        Public Property COMPUID As String
    End Class

End Namespace
