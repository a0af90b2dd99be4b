''' <summary>
''' Excel stand-in: the text frame of a shape, newer form: its text through TextRange.
''' </summary>
Public Class TextFrame2
    Private ReadOnly pShape As Shape

    Friend Sub New(ByVal iShape As Shape)
        pShape = iShape
    End Sub

    Public ReadOnly Property TextRange As TextRange2
        Get
            Return New TextRange2(pShape)
        End Get
    End Property
End Class
