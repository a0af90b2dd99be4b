Namespace RSOBJS_RFC_INTERFACE

    ''' <summary>Messages returned by the repository object functions.</summary>
    Public Class BICS_PROV_T_MESSAGE
        Inherits BExTable(Of RSR_XLS_RFC.BICS_PROV_MESSAGE)
    End Class

End Namespace
