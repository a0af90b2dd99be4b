Namespace RSR_XLS_RFC

    ''' <summary>A backend message: type (S, I, W, E, A), class, number, text and its four variables.</summary>
    Public Class BICS_PROV_MESSAGE
        Public Property Msgty As String
        Public Property Msgid As String
        Public Property Msgno As String
        Public Property Text As String
        Public Property Msgv1 As String
        Public Property Msgv2 As String
        Public Property Msgv3 As String
        Public Property Msgv4 As String
    End Class

End Namespace
