Namespace RZX0

    ''' <summary>A row of the query definition table ELTPROP.</summary>
    Public Class RSZ_X_ELTPROP
        Public Property ELTUID As String
    End Class

End Namespace
