Namespace RSWAD

    ''' <summary>Messages returned while building web addresses.</summary>
    Public Class BICS_PROV_T_MESSAGE
        Inherits BExTable(Of RSR_XLS_RFC.BICS_PROV_MESSAGE)
    End Class

End Namespace
