''' <summary>
''' Excel stand-in: one document property.
''' </summary>
Public Class DocumentProperty
    Friend Sub New(ByVal iName As String, ByVal iType As Integer, ByVal iValue As Object)
        Name = iName
        Type = iType
        Value = iValue
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As Integer
    Public Property Value As Object
End Class
