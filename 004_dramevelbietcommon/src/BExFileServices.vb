''' <summary>Helpers for text read from files and from the backend.</summary>
Public Class BExFileServices

    ''' <summary>Removes a leading byte-order mark, so that the text starts with its markup.</summary>
    Public Shared Function StripBOM(ByVal iText As String) As String
        If iText Is Nothing Then Return iText
        Return iText.TrimStart(ChrW(&HFEFF))
    End Function

End Class
