''' <summary>A display attribute as the workbook and query views keep it.</summary>
Public Class BExDeSer_Atr
    Public IOBJNM As String
    Public ATTRINM As String
    Public VISIBLE As String
    Public POSIT As Integer
    Public PRESENTATION As String
    Public TEXTTYPE As String
End Class
