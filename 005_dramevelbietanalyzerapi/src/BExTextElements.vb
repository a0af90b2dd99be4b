''' <summary>The text elements of a result.</summary>
Public Class BExTextElements
    Implements IEnumerable

    Private pList As New List(Of BExTextElement)

    ''' <summary>
    ''' The element is built here from its parts. The value type defaults to Unknown. Elements keep
    ''' the order they were added in, and an ID that is already present is added again.
    ''' </summary>
    Friend Sub Add(ByVal iID As String, ByVal iCaption As String, ByVal iValue As String, ByVal iSymbolType As BExTextElement.BExSymbolType, Optional ByVal iValueType As BExTextElement.BExValueType = BExTextElement.BExValueType.Unknown)
        pList.Add(New BExTextElement(iID, iCaption, iValue, iSymbolType, iValueType))
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the BExTextElement items in the order they were added.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.GetEnumerator()
    End Function

End Class
