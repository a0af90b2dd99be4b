''' <summary>Where a jump goes: a workbook or query (COMPID), a web template, or a URL, with a parameter.</summary>
Public Structure BExDeSer_RriContext
    Public COMPID As String
    Public TEMPLATE_ID As String
    Public URL As String
    Public PARAM_NAME As String
    Public PARAM_VALUE As String
End Structure
