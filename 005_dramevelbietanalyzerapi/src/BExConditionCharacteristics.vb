''' <summary>The characteristic assignment of a condition.</summary>
Public Class BExConditionCharacteristics
    Implements IEnumerable

    Private pRequest As BExRequest
    Friend List As New List(Of BExConditionCharacteristic)

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Sub DeleteAll()
        List.Clear()
    End Sub

    ''' <summary>Adds "" (independent), 1ROW, 1COLUMN or a characteristic's InfoObject.</summary>
    Public Sub NewCharacteristic(ByVal iName As String)
        ' Each entry is built with the request, so a name other than "", 1ROW or 1COLUMN is looked
        ' up in its dimensions when added; the same name can be added twice.
        List.Add(New BExConditionCharacteristic(pRequest, iName))
    End Sub

    Public Sub DeleteCharacteristic(ByVal iName As String)
        ' Removes every entry with that name; an unknown name changes nothing.
        List.RemoveAll(Function(c) c.Name = iName)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates a copy, so the list can be changed during a For Each.
        Return List.ToList.GetEnumerator
    End Function

End Class
