Namespace RZX0

    ''' <summary>Import parameters of the control texts call.</summary>
    Public Class RSZ_X_CTG_IPARAMSTable
        Inherits BExTable(Of Object)
    End Class

End Namespace
