Namespace RZX0

    ''' <summary>A row of the query definition table HIER_INFO.</summary>
    Public Class RSZ_X_HIER_INFO
        Public Property ELTUID As String
    End Class

End Namespace
