''' <summary>An item in the stored design: its name and attributes.</summary>
Public Structure BExDeSer_Item
    Public Name As String
    Public Properties As BExDeSer_ItemProp()

    ''' <summary>The item's attributes as the parameter that creates it.</summary>
    Friend Shared Function ToParameter(ByVal iItem As BExDeSer_Item) As BExParameter
        Dim lParameter As New BExParameter
        For Each lProperty As BExDeSer_ItemProp In iItem.Properties
            lParameter.Add(lProperty.Name, lProperty.Index, lProperty.Value)
        Next
        If Not lParameter.Exist("ITEM_NAME") Then lParameter.Add("ITEM_NAME", iItem.Name)
        Return lParameter
    End Function
End Structure
