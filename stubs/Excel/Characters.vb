''' <summary>
''' Excel stand-in: a run of characters of a shape's text, with its font (the stand-in draws no
''' text, so the font is kept with the run only).
''' </summary>
Public Class Characters
    Public ReadOnly Property Font As New Font()
End Class
