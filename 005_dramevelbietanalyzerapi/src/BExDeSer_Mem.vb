''' <summary>A structure member as the workbook and query views keep it (a local formula with its term).</summary>
Public Class BExDeSer_Mem
    Public IOBJNM As String
    Public ELTUID As String
    Public POSIT As Integer
    Public TEXT As String
    Public VISIBLE As String
    Public FORMULA As String
    Public EMPHASIS As String
    Public SCALING As Integer
    Public PRECISION As Integer
End Class
