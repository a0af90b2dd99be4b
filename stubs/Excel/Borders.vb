''' <summary>
''' Excel stand-in: the borders of a style, or of the cells of a range, by edge (7 left, 8 top,
''' 9 bottom, 10 right); LineStyle sets the four edges at once.
''' </summary>
Public Class Borders
    Friend ReadOnly Edges As New Dictionary(Of Integer, Border)
    ''' <summary>The workbook whose palette gives the edges' colours (a style's).</summary>
    Friend Palette As Workbook
    Private ReadOnly pCells As List(Of Borders)

    Friend Sub New(Optional ByVal iCells As List(Of Borders) = Nothing)
        pCells = iCells
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Border
        Get
            If Index < 5 OrElse Index > 12 Then Throw ExcelError.Com("Unable to get the Item property of the Borders class")
            If pCells IsNot Nothing Then Return New Border(pCells.Select(Function(b) b(Index)).ToList())
            If Not Edges.ContainsKey(Index) Then Edges(Index) = New Border() With {.Palette = Palette}
            Return Edges(Index)
        End Get
    End Property

    Public WriteOnly Property LineStyle As Integer
        Set(ByVal value As Integer)
            For i As Integer = 7 To 10 : Item(i).LineStyle = value : Next
        End Set
    End Property
End Class
