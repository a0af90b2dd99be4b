Namespace RSBOLAP_BICS_CONSUMER

    ''' <summary>A name and its value.</summary>
    Public Class RSBOLAP_S_NAME_VALUE
        Public Property NAME As String
        Public Property VALUE As String
    End Class

End Namespace
