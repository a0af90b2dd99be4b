''' <summary>
''' Excel stand-in: the font of a style, of some characters or of a drawing object.
''' </summary>
Public Class Font
    Public Property Name As String = "Arial"
    Public Property Size As Double = 10
    Public Property Bold As Boolean
    Public Property Italic As Boolean
    Public Property Underline As Integer = -4142
    Public Property Subscript As Boolean
    Public Property Superscript As Boolean
    Public Property ColorIndex As Integer = -4105
    ''' <summary>The workbook whose palette gives Color (a style's font).</summary>
    Friend Palette As Workbook

    ''' <summary>The font's colour from the palette (black when automatic).</summary>
    Public ReadOnly Property Color As Integer
        Get
            Return Workbook.PaletteColor(Palette, ColorIndex, 0)
        End Get
    End Property

    Friend Sub CopyFrom(ByVal iFont As Font)
        Name = iFont.Name : Size = iFont.Size : Bold = iFont.Bold : Italic = iFont.Italic
        Underline = iFont.Underline : Subscript = iFont.Subscript : Superscript = iFont.Superscript : ColorIndex = iFont.ColorIndex
    End Sub
End Class
