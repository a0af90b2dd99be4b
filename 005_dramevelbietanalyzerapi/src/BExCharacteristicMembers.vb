
''' <summary>The master data of a characteristic as the backend serves it: each value's texts and attribute values.</summary>
Public Class BExCharacteristicMembers
    Implements IEnumerable

    Public Enum BExLookUp
        cNotFound = 0
        cPosFiltered = 1
    End Enum

    Private pDimension As BExDimension
    ''' <summary>
    ''' Both dictionaries are keyed by the value key. Read fills both, but AddValue fills only
    ''' pValues, so structure members have no attribute values.
    ''' </summary>
    Private pValues As New Dictionary(Of String, BExDimension.CharacteristicValue)
    Private pAttributeValues As New Dictionary(Of String, Dictionary(Of String, String))

    Friend Sub New(ByVal iDimension As BExDimension)
        pDimension = iDimension
    End Sub

    ''' <summary>Reads the VALUE elements of a GET_MASTER_DATA reply.</summary>
    Friend Sub Read(ByVal iMasterData As XmlElement)
        ' A repeated KEY overwrites the earlier entry. Read never clears, so a second reply adds
        ' to or replaces the values per key.
        For Each lValue As XmlElement In iMasterData.SelectNodes("VALUE")
            Dim lKey As String = lValue.GetAttribute("KEY")
            Dim lMember As New BExDimension.CharacteristicValue(BExDimension.BExDimensionTextType.DEFAULT, BExDimension.BExDimensionPresentation.TEXT)
            lMember.CharacteristicValueInternal = lKey
            ' The backend key serves as both the internal and the external value.
            lMember.CharacteristicValueExternal = lKey
            lMember.ShortText = lValue.GetAttribute("SHORT")
            lMember.MiddleText = lValue.GetAttribute("MEDIUM")
            lMember.LongText = lValue.GetAttribute("LONG")
            pValues(lKey) = lMember
            Dim lAttributes As New Dictionary(Of String, String)
            For Each lAttribute As XmlElement In lValue.SelectNodes("ATTR")
                lAttributes(lAttribute.GetAttribute("NAME")) = lAttribute.GetAttribute("VALUE")
            Next
            pAttributeValues(lKey) = lAttributes
        Next
    End Sub

    ''' <summary>A value without master data of its own (a structure member).</summary>
    Friend Sub AddValue(ByVal iKey As String, ByVal iText As String)
        Dim lMember As New BExDimension.CharacteristicValue(BExDimension.BExDimensionTextType.DEFAULT, BExDimension.BExDimensionPresentation.TEXT)
        lMember.CharacteristicValueInternal = iKey
        lMember.CharacteristicValueExternal = iKey
        ' The text goes into the middle text only; short and long texts stay unset.
        lMember.MiddleText = iText
        pValues(iKey) = lMember
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pValues.Count
        End Get
    End Property

    ''' <summary>Enumerates the values as DictionaryEntry (key, CharacteristicValue).</summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The list is a snapshot, so the dictionary can change during a For Each. Its order is the
        ' dictionary's, not SortKeys' as in Keys.
        Return pValues.Select(Function(p) New DictionaryEntry(p.Key, p.Value)).ToList.GetEnumerator()
    End Function

    Friend ReadOnly Property Keys As IEnumerable(Of String)
        Get
            ' The order comes from the dimension's SortKeys, not from insertion.
            Return pDimension.SortKeys(pValues.Keys)
        End Get
    End Property

    ''' <summary>
    ''' Finds the key of a value given as key or as one of its texts. Returns cPosFiltered and the key
    ''' in eKey when found, else cNotFound and eKey unchanged.
    ''' </summary>
    Public Function ResolveKey(ByVal iValue As String, ByRef eKey As String) As BExLookUp
        If iValue Is Nothing Then Return BExLookUp.cNotFound
        ' An exact key match is tried before any text, using the dictionary's default comparer, so
        ' keys match case-sensitively.
        If pValues.ContainsKey(iValue) Then
            eKey = iValue
            Return BExLookUp.cPosFiltered
        End If
        ' Texts then match case-insensitively in the current culture: "north" finds a value whose
        ' middle text is "North". When several values share a text, the first in dictionary order
        ' wins.
        For Each lValue As BExDimension.CharacteristicValue In pValues.Values
            If String.Equals(lValue.ShortText, iValue, StringComparison.CurrentCultureIgnoreCase) OrElse _
               String.Equals(lValue.MiddleText, iValue, StringComparison.CurrentCultureIgnoreCase) OrElse _
               String.Equals(lValue.LongText, iValue, StringComparison.CurrentCultureIgnoreCase) Then
                eKey = lValue.CharacteristicValueInternal
                Return BExLookUp.cPosFiltered
            End If
        Next
        Return BExLookUp.cNotFound
    End Function

    ''' <summary>The text of a value; a value without master data shows its key.</summary>
    Friend Function Text(ByVal iKey As String, ByVal iTextType As BExDimension.BExDimensionTextType) As String
        Dim lValue As BExDimension.CharacteristicValue = Nothing
        ' An unknown or Nothing key comes back as itself, so the key is shown in place of a text.
        If iKey IsNot Nothing AndAlso pValues.TryGetValue(iKey, lValue) Then Return lValue.Text(iTextType)
        Return iKey
    End Function

    Friend Function AttributeValue(ByVal iKey As String, ByVal iAttribute As String) As String
        Dim lAttributes As Dictionary(Of String, String) = Nothing
        Dim lValue As String = ""
        ' An unknown key gives "". For a known key without the attribute, TryGetValue resets
        ' lValue to Nothing, so Nothing is returned.
        If iKey IsNot Nothing AndAlso pAttributeValues.TryGetValue(iKey, lAttributes) Then lAttributes.TryGetValue(iAttribute, lValue)
        Return lValue
    End Function

    ''' <summary>
    ''' Both keys are always set. Texts are copied only for a known key; otherwise iValue keeps the
    ''' texts it had.
    ''' </summary>
    Friend Sub Fill(ByVal iValue As BExDimension.CharacteristicValue, ByVal iKey As String)
        Dim lValue As BExDimension.CharacteristicValue = Nothing
        iValue.CharacteristicValueInternal = iKey
        iValue.CharacteristicValueExternal = iKey
        If pValues.TryGetValue(iKey, lValue) Then
            iValue.ShortText = lValue.ShortText
            iValue.MiddleText = lValue.MiddleText
            iValue.LongText = lValue.LongText
        End If
    End Sub

End Class
