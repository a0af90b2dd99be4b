Namespace RZX0

    ''' <summary>A row of the query definition table UID_SERVER.</summary>
    Public Class RSZ_X_UID_SERVER
        Public Property VIRTUAL As String
    End Class

End Namespace
