''' <summary>
''' Excel stand-in: the shape behind a drawing object.
''' </summary>
Public Class ShapeRange
    Private ReadOnly pShape As Shape

    Friend Sub New(ByVal iShape As Shape)
        pShape = iShape
    End Sub

    Public Property LockAspectRatio As Integer
        Get
            Return pShape.LockAspectRatio
        End Get
        Set(ByVal value As Integer)
            pShape.LockAspectRatio = value
        End Set
    End Property
End Class
