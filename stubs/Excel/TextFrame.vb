''' <summary>
''' Excel stand-in: the text frame of a shape.
''' </summary>
Public Class TextFrame
    Public Property AutoSize As Boolean

    Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
        Return New Characters()
    End Function
End Class
