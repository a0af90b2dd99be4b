''' <summary>The icons of a result; Item(x, y) with 1-based coordinates gives the icon of that cell or Nothing.</summary>
Public Class BExSymbols
    Implements IEnumerable

    Private pList As New List(Of BExSymbol)

    Friend Sub Add(ByVal iSymbol As BExSymbol)
        pList.Add(iSymbol)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iX As Integer, ByVal iY As Integer) As BExSymbol
        Get
            Return pList.FirstOrDefault(Function(s) s.X = iX AndAlso s.Y = iY)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.GetEnumerator()
    End Function

End Class
