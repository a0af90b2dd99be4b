''' <summary>
''' Excel stand-in: the windows of a workbook, or of all open workbooks.
''' </summary>
Public Class Windows
    Inherits ExcelCollection(Of Window)

    Friend Sub New(ByVal iWindows As IEnumerable(Of Window))
        Items.AddRange(iWindows)
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As Window) As String
        Return iItem.Caption
    End Function
End Class
