''' <summary>
''' Excel stand-in: the text of a shape.
''' </summary>
Public Class TextRange2
    Private ReadOnly pShape As Shape

    Friend Sub New(ByVal iShape As Shape)
        pShape = iShape
    End Sub

    Public Property Text As String
        Get
            Return pShape.Text
        End Get
        Set(ByVal value As String)
            pShape.Text = value
        End Set
    End Property
End Class
