''' <summary>
''' An entry of a command wizard drop-down: the key that becomes the parameter's value, the text
''' the list shows (ToString); the object it stands for is not kept.
''' </summary>
Public Class CWComboEntry

    Private pKey As String
    Private pText As String

    Public Sub New(ByVal iKey As String, ByVal iText As String, ByVal iTag As Object)
        pKey = iKey
        pText = iText
    End Sub

    Public ReadOnly Property Key() As String
        Get
            Return pKey
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return pText
    End Function

End Class
