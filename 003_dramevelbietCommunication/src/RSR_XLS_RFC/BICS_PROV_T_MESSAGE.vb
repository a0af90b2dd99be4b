Namespace RSR_XLS_RFC

    ''' <summary>Messages returned by the net interface.</summary>
    Public Class BICS_PROV_T_MESSAGE
        Inherits BExTable(Of BICS_PROV_MESSAGE)
    End Class

End Namespace
