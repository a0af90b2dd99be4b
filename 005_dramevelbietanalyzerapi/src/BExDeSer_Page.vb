Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports dramevel.bi.et.analyzer.api.variables

''' <summary>
''' The stored design of an application (written into the workbook): its settings, data providers
''' with their request state, variables and items. As text it is XML with the root PAGE, or that
''' XML compressed (GZip) in Base64.
''' </summary>
<XmlRoot("PAGE")> _
Public Structure BExDeSer_Page
    Public VERSION As String
    Public Properties As BExDeSer_Properties()
    Public DataProviders As BExDeSer_DataProvider()
    Public VariableContainer As BExDeSer_VariableContainer
    Public Items As BExDeSer_Item()

    Private Shared ReadOnly psSerializer As New XmlSerializer(GetType(BExDeSer_Page))

    ''' <summary>The page as text: XML (with its declaration), or with iCompress its GZip in Base64.</summary>
    Friend Shared Function ToText(ByVal iPage As BExDeSer_Page, ByVal iCompress As Boolean) As String
        Dim lWriter As New StringWriter
        psSerializer.Serialize(lWriter, iPage)
        If Not iCompress Then Return lWriter.ToString
        Using lBuffer As New MemoryStream
            Using lZip As New GZipStream(lBuffer, CompressionMode.Compress)
                Dim lBytes() As Byte = Text.Encoding.UTF8.GetBytes(lWriter.ToString)
                lZip.Write(lBytes, 0, lBytes.Length)
            End Using
            Return Convert.ToBase64String(lBuffer.ToArray)
        End Using
    End Function

    ''' <summary>Reads a page written by ToText; text ahead of the Base64 (an XML declaration) is skipped.</summary>
    Friend Shared Function FromText(ByVal iText As String) As BExDeSer_Page
        Dim lText As String = iText.Trim
        If lText.StartsWith("<?xml") AndAlso lText.IndexOf("<PAGE") < 0 Then lText = lText.Substring(lText.IndexOf("?>") + 2).Trim
        If Not lText.StartsWith("<") Then
            Using lZip As New GZipStream(New MemoryStream(Convert.FromBase64String(lText)), CompressionMode.Decompress)
                lText = New StreamReader(lZip, Text.Encoding.UTF8).ReadToEnd
            End Using
        End If
        Return CType(psSerializer.Deserialize(New StringReader(lText)), BExDeSer_Page)
    End Function
End Structure
