''' <summary>
''' Excel stand-in: chart sheets, embedded charts and ActiveX controls (Workbook.Charts,
''' Worksheet.ChartObjects, Worksheet.OLEObjects). The stand-in draws no charts and holds no
''' ActiveX controls, so these lists are empty and a lookup fails as in Excel.
''' </summary>
Public Class Charts
    Inherits ExcelCollection(Of Object)

    Protected Overrides Function KeyOf(ByVal iItem As Object) As String
        Return ""
    End Function
End Class
