Namespace RZX0

    ''' <summary>A row of the query definition table ELTTXT_UI.</summary>
    Public Class RSZ_X_ELTTXT_UI
        Public Property ELTUID As String
    End Class

End Namespace
