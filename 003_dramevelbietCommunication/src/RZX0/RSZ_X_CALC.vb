Namespace RZX0

    ''' <summary>A row of the query definition table CALC.</summary>
    Public Class RSZ_X_CALC
        Public Property ELTUID As String
    End Class

End Namespace
