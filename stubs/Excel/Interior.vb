''' <summary>
''' Excel stand-in: the fill of a style.
''' </summary>
Public Class Interior
    Public Property ColorIndex As Integer = -4142
End Class
