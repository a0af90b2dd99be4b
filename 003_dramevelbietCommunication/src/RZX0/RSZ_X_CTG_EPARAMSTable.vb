Namespace RZX0

    ''' <summary>Export parameters of the control texts call.</summary>
    Public Class RSZ_X_CTG_EPARAMSTable
        Inherits BExTable(Of RSZ_X_CTG_EPARAMS)
    End Class

End Namespace
