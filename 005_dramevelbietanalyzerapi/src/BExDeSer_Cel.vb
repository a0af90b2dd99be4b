''' <summary>The settings of a query cell as the workbook and query views keep them.</summary>
Public Class BExDeSer_Cel
    Public ELTUID1 As String
    Public ELTUID2 As String
    Public EMPHASIS As String
    Public SCALING As Integer
    Public PRECISION As Integer
    Public APPLYTORESULTS As String
    Public CUMULATE As String
    Public PERCENTLEVEL As String
    Public LOCALAGGREGATION As String
    Public DIRECTION As String
    Public SORT As String
End Class
