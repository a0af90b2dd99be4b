''' <summary>One attribute of an item in the stored design: its name, index and value.</summary>
Public Structure BExDeSer_ItemProp
    Public Name As String
    Public Index As Integer
    Public Value As String

    Friend Sub New(ByVal iName As String, ByVal iIndex As Integer, ByVal iValue As String)
        Name = iName
        Index = iIndex
        Value = iValue
    End Sub
End Structure
