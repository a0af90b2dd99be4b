''' <summary>
''' Excel stand-in: the control settings of a shape.
''' </summary>
Public Class ControlFormat
    Public Property PrintObject As Boolean = True
End Class
