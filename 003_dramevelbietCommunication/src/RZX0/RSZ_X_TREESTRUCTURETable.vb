Namespace RZX0

    ''' <summary>The folder tree of the control texts call.</summary>
    Public Class RSZ_X_TREESTRUCTURETable
        Inherits BExTable(Of Object)
    End Class

End Namespace
