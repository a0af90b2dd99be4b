''' <summary>A cell of a result grid: 1-based X and Y, the value as text, its value type (N, C, blank), cell type and query cell.</summary>
Public Class BExDeSer_GridS
    Public X As Integer
    Public Y As Integer
    Public DATA As String
    Public VALTYPE As String
    Public DATACELLTYPE As BExGrid.BExCellType
    <Xml.Serialization.XmlIgnore()> Public Cell As BExCell
End Class
