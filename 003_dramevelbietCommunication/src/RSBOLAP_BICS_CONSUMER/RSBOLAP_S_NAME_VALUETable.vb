Namespace RSBOLAP_BICS_CONSUMER

    ''' <summary>Names and values (the service description of a query view request).</summary>
    Public Class RSBOLAP_S_NAME_VALUETable
        Inherits BExTable(Of RSBOLAP_S_NAME_VALUE)
    End Class

End Namespace
