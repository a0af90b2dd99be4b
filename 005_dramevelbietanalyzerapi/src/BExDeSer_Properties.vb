''' <summary>A named setting in the stored design (of the workbook, or of a request).</summary>
Public Structure BExDeSer_Properties
    Public ID As String
    Public VALUE As String

    ''' <summary>The settings of a dictionary (ID to value) as stored records.</summary>
    Friend Shared Function FromDictionary(ByVal iValues As IDictionary(Of String, String)) As BExDeSer_Properties()
        Return iValues.Select(Function(e) New BExDeSer_Properties With {.ID = e.Key, .VALUE = e.Value}).ToArray
    End Function

    ''' <summary>Puts stored records (none: Nothing) into a dictionary of settings.</summary>
    Friend Shared Sub ToDictionary(ByVal iProperties As BExDeSer_Properties(), ByVal cValues As IDictionary(Of String, String))
        If iProperties Is Nothing Then Return
        For Each lProperty As BExDeSer_Properties In iProperties
            If lProperty.ID <> "" Then cValues(lProperty.ID) = If(lProperty.VALUE, "")
        Next
    End Sub
End Structure
