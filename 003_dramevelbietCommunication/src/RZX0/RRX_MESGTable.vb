Namespace RZX0

    ''' <summary>Collected backend messages.</summary>
    Public Class RRX_MESGTable
        Inherits BExTable(Of RRX_MESG)
    End Class

End Namespace
