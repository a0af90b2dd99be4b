Imports System.IO
Imports System.IO.Compression

''' <summary>Compressed texts: the text's bytes, gzip-compressed, in base 64.</summary>
Public Class BExCompression

    Public Shared ReadOnly Property SupportsCompression As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>Unpacks a compressed text; its bytes are read in iEncoding (UTF-8 when Nothing).</summary>
    Public Shared Function DeCompress(ByVal iText As String, ByVal iEncoding As System.Text.Encoding) As String
        If iEncoding Is Nothing Then iEncoding = System.Text.Encoding.UTF8
        Using lZip As New GZipStream(New MemoryStream(Convert.FromBase64String(iText)), CompressionMode.Decompress),
              lReader As New StreamReader(lZip, iEncoding)
            Return lReader.ReadToEnd
        End Using
    End Function

End Class
