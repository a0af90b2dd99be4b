Namespace RSBOLAP_BICS_CONSUMER

    ''' <summary>Messages returned by the query view function.</summary>
    Public Class BICS_PROV_MESSAGETable
        Inherits BExTable(Of RSR_XLS_RFC.BICS_PROV_MESSAGE)
    End Class

End Namespace
