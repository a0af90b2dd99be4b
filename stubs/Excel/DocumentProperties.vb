''' <summary>
''' Excel stand-in: the built-in or the custom document properties of a workbook.
''' </summary>
Public Class DocumentProperties
    Inherits ExcelCollection(Of DocumentProperty)

    Private ReadOnly pBuiltin As Boolean

    Friend Sub New(ByVal iBuiltin As Boolean, ByVal iNames As IEnumerable(Of String))
        pBuiltin = iBuiltin
        Items.AddRange(iNames.Select(Function(n) New DocumentProperty(n, 4, "")))
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As DocumentProperty) As String
        Return iItem.Name
    End Function

    ''' <summary>A custom property (Type 4 text, 1 number, 2 yes/no, 3 date); a name in use raises Excel's error.</summary>
    Public Function Add(ByVal Name As String, ByVal LinkToContent As Boolean, ByVal Type As Integer, ByVal Value As Object) As DocumentProperty
        If pBuiltin OrElse Find(Name) IsNot Nothing Then Throw ExcelError.Com("The property " & Name & " cannot be added")
        Dim lProperty As New DocumentProperty(Name, Type, Value)
        Items.Add(lProperty)
        Return lProperty
    End Function
End Class
