''' <summary>
''' Excel stand-in: a script block of a sheet, its text kept as given.
''' </summary>
Public Class Script
    Friend Sub New(ByVal iId As String)
        Id = iId
    End Sub

    Public ReadOnly Property Id As String
    Public Property ScriptText As String = ""
End Class
