''' <summary>
''' Excel stand-in: the print settings of a sheet.
''' </summary>
Public Class PageSetup
    Public Property PrintArea As String = ""
    Public Property PrintTitleRows As String = ""
    Public Property PrintTitleColumns As String = ""
End Class
