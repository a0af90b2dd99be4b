''' <summary>
''' Excel stand-in: the comment of a cell.
''' </summary>
Public Class Comment
    Private pText As String

    Friend Sub New(ByVal iText As String)
        pText = iText
        Shape = New Shape(Nothing, ShapeKind.TextBox, "Comment")
    End Sub

    Public ReadOnly Property Shape As Shape

    ''' <summary>Without Text: the comment's text. With iText: inserts it at Start (1-based), or replaces all when Start is left out or Overwrite is True.</summary>
    Public Function Text(Optional ByVal iText As Object = Nothing, Optional ByVal Start As Object = Nothing, Optional ByVal Overwrite As Object = Nothing) As String
        If iText IsNot Nothing Then
            If Start Is Nothing Then
                pText = CStr(iText)
            Else
                Dim i As Integer = Math.Min(Math.Max(CInt(Start) - 1, 0), pText.Length)
                Dim lRest As String = If(Overwrite IsNot Nothing AndAlso CBool(Overwrite), pText.Substring(Math.Min(pText.Length, i + CStr(iText).Length)), pText.Substring(i))
                pText = pText.Substring(0, i) & CStr(iText) & lRest
            End If
        End If
        Return pText
    End Function
End Class
