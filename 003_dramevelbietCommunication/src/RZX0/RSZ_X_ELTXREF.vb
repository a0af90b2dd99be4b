Namespace RZX0

    ''' <summary>A row of the query definition table ELTXREF.</summary>
    Public Class RSZ_X_ELTXREF
        Public Property SELTUID As String
    End Class

End Namespace
