Namespace RSBOLAP_BICS

    ''' <summary>Messages returned by the OLAP statistics function.</summary>
    Public Class BICS_PROV_MESSAGETable
        Inherits BExTable(Of RSR_XLS_RFC.BICS_PROV_MESSAGE)
    End Class

End Namespace
