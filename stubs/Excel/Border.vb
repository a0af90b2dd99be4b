''' <summary>
''' Excel stand-in: one border edge of a style or cell, or the same edge of several cells.
''' </summary>
Public Class Border
    Private ReadOnly pCells As List(Of Border)
    Private pColorIndex As Integer = -4105
    Private pLineStyle As Integer = -4142

    Friend Sub New(Optional ByVal iCells As List(Of Border) = Nothing)
        pCells = iCells
    End Sub

    Public Property ColorIndex As Integer
        Get
            Return If(pCells Is Nothing OrElse pCells.Count = 0, pColorIndex, pCells(0).ColorIndex)
        End Get
        Set(ByVal value As Integer)
            pColorIndex = value
            If pCells IsNot Nothing Then pCells.ForEach(Sub(b) b.ColorIndex = value)
        End Set
    End Property

    ''' <summary>The workbook whose palette gives Color (a style's border).</summary>
    Friend Palette As Workbook

    ''' <summary>The line's colour from the palette (black when automatic).</summary>
    Public ReadOnly Property Color As Integer
        Get
            Return Workbook.PaletteColor(Palette, ColorIndex, 0)
        End Get
    End Property

    Public Property LineStyle As Integer
        Get
            Return If(pCells Is Nothing OrElse pCells.Count = 0, pLineStyle, pCells(0).LineStyle)
        End Get
        Set(ByVal value As Integer)
            pLineStyle = value
            If pCells IsNot Nothing Then pCells.ForEach(Sub(b) b.LineStyle = value)
        End Set
    End Property
End Class
