Namespace RSBOLAP_BICS

    ''' <summary>Data manager statistics.</summary>
    Public Class RSDDSTATDMTable
        Inherits BExTable(Of RSDDSTATDM)
    End Class

End Namespace
