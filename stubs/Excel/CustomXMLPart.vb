''' <summary>
''' Excel stand-in: one custom XML part of a workbook, its text kept as given.
''' </summary>
Public Class CustomXMLPart
    Private ReadOnly pWorkbook As Workbook

    Friend Sub New(ByVal iWorkbook As Workbook, ByVal iXml As String)
        pWorkbook = iWorkbook
        XML = If(iXml, "")
        Try
            Using lReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New IO.StringReader(XML))
                lReader.MoveToContent()
                NamespaceURI = lReader.NamespaceURI
            End Using
        Catch ex As System.Xml.XmlException
            Throw ExcelError.Com("The XML of the part is not well-formed: " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property XML As String
    Friend ReadOnly NamespaceURI As String

    Public Sub Delete()
        pWorkbook.CustomXMLParts.Items.Remove(Me)
        pWorkbook.Saved = False
    End Sub
End Class
