''' <summary>The navigation of one dimension as the workbook and query views keep it.</summary>
Public Class BExDeSer_Dim
    Public IOBJNM As String
    Public AXIS As String
    Public POSIT As Integer
    Public PRESENTATION As String
    Public TEXTTYPE As String
    Public SORTTYPE As String
    Public SORTDIRECTION As String
    Public SORTOBJECT As String
    Public SUPPRESSRESULTS As String
    Public RESULTACCESS As String
    Public DETAILS As String
    Public CUMULATION As String
    Public HIERARCHY As String
    Public HIERARCHYACTIVE As String
    Public EXPANDLEVEL As Integer
End Class
