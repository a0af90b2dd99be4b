''' <summary>
''' Excel stand-in: the custom XML parts stored with a workbook, or those of one namespace (the
''' namespace of a part's root element). Adding to either adds to the workbook.
''' </summary>
Public Class CustomXMLParts
    Inherits ExcelCollection(Of CustomXMLPart)

    Private ReadOnly pWorkbook As Workbook
    Private ReadOnly pNamespace As String

    Friend Sub New(ByVal iWorkbook As Workbook, ByVal iNamespace As String)
        MyBase.New(If(iNamespace Is Nothing, Nothing, iWorkbook.CustomXMLParts.Items))
        pWorkbook = iWorkbook
        pNamespace = iNamespace
    End Sub

    Protected Overrides Function KeyOf(ByVal iItem As CustomXMLPart) As String
        Return iItem.NamespaceURI
    End Function

    Friend Overrides Function Listed() As List(Of CustomXMLPart)
        If pNamespace Is Nothing Then Return Items
        Return Items.Where(Function(p) p.NamespaceURI = pNamespace).ToList()
    End Function

    Public Function SelectByNamespace(ByVal NamespaceURI As String) As CustomXMLParts
        Return New CustomXMLParts(pWorkbook, NamespaceURI)
    End Function

    ''' <summary>Stores a part; its text must be well-formed XML.</summary>
    Public Function Add(Optional ByVal XML As String = Nothing) As CustomXMLPart
        Dim lPart As New CustomXMLPart(pWorkbook, XML)
        Items.Add(lPart)
        pWorkbook.Saved = False
        Return lPart
    End Function
End Class
