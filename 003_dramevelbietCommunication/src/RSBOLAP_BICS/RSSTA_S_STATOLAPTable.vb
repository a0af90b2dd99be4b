Namespace RSBOLAP_BICS

    ''' <summary>OLAP statistics.</summary>
    Public Class RSSTA_S_STATOLAPTable
        Inherits BExTable(Of Object)
    End Class

End Namespace
