''' <summary>
''' A filter line (TYPE F: sign, option, low, high) or a hierarchy node's drill state (TYPE E expanded,
''' C collapsed, LOW the node) of a characteristic, as the workbook and query views keep it.
''' </summary>
Public Class BExDeSer_Drill
    Public IOBJNM As String
    Public TYPE As String
    Public SIGN As String
    Public OPT As String
    Public LOW As String
    Public HIGH As String
End Class
