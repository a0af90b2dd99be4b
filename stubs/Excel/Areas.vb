''' <summary>
''' Excel stand-in: the rectangular areas of a range, each a range.
''' </summary>
Public Class Areas
    Inherits ExcelCollection(Of Range)

    Friend Sub New(ByVal iAreas As IEnumerable(Of Range))
        Items.AddRange(iAreas)
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Range) As String
        Return iItem.Address()
    End Function
End Class
