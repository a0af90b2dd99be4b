Namespace RZX0

    ''' <summary>A row of the query definition table ELTATTR.</summary>
    Public Class RSZ_X_ELTATTR
        Public Property ELTUID As String
    End Class

End Namespace
