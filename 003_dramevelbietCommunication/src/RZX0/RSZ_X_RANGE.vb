Namespace RZX0

    ''' <summary>A row of the query definition table RANGE.</summary>
    Public Class RSZ_X_RANGE
        Public Property ELTUID As String
        Public Property IOBJNM As String
        Public Property [ENUM] As Integer
    End Class

End Namespace
