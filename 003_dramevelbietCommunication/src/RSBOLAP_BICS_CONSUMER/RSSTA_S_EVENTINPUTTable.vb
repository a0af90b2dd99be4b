Namespace RSBOLAP_BICS_CONSUMER

    ''' <summary>Statistic events sent along with a request.</summary>
    Public Class RSSTA_S_EVENTINPUTTable
        Inherits BExTable(Of Object)
    End Class

End Namespace
