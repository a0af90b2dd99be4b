Namespace RZX0

    ''' <summary>Control texts.</summary>
    Public Class RSZ_X_CONTROL_TEXTTable
        Inherits BExTable(Of RSZ_X_CONTROL_TEXT)
    End Class

End Namespace
