Namespace RZX0

    ''' <summary>Export parameters of the control texts call.</summary>
    Public Class RSZ_X_CTG_EPARAMS
        ''' <summary>
        ''' Every field stays a String as ET_EPARAMS delivers it; even the availability and active
        ''' fields are not converted to Boolean.
        ''' </summary>
        Public Property SERVER_VERSION As String
        Public Property LOG_SYS_NAME As String
        Public Property BROADCASTER_AVAILABLE As String
        Public Property CTO_DLG_ACTIVE As String
        Public Property HTTPS_PREFIX As String
        Public Property PORTAL50_AVAILABLE As String
        Public Property PORTAL_AVAILABLE As String
        Public Property WAD_START_AUTH As String
    End Class

End Namespace
