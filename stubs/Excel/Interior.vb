''' <summary>
''' Excel stand-in: the fill of a style.
''' </summary>
Public Class Interior
    Public Property ColorIndex As Integer = -4142
    ''' <summary>The workbook whose palette gives Color (the style's).</summary>
    Friend Palette As Workbook

    ''' <summary>The fill's colour from the palette (white without a fill).</summary>
    Public ReadOnly Property Color As Integer
        Get
            Return Workbook.PaletteColor(Palette, ColorIndex, &HFFFFFF)
        End Get
    End Property
End Class
