Namespace RZX0

    ''' <summary>An installed software component and its support package level.</summary>
    Public Class CVERS
        Public Property COMPONENT As String
        Public Property EXTRELEASE As String
    End Class

End Namespace
