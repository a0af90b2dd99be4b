Imports System.Xml

''' <summary>The jump targets of a request, read from the RECEIVER elements of its query definition.</summary>
Public Class BExRecieverList
    Implements IEnumerable

    Private pRequest As BExRequest

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Private ReadOnly Property Recievers As List(Of BExReciever)
        Get
            ' Rebuilt from the definition on every access, so Count and each enumeration parse the
            ' RECEIVER elements again and create new BExReciever objects; without a definition the
            ' list is empty.
            If pRequest.Definition Is Nothing Then Return New List(Of BExReciever)
            Return (From lElement As XmlElement In pRequest.Definition.SelectNodes("RECEIVER") Select New BExReciever(pRequest, lElement)).ToList
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Recievers.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates a fresh list, so the current definition is always reflected.
        Return Recievers.GetEnumerator
    End Function

End Class
