''' <summary>
''' Excel stand-in: an add-in and whether it is installed (loaded whenever Excel starts).
''' </summary>
Public Class AddIn
    Friend Sub New(ByVal iName As String, ByVal iFullName As String, ByVal iInstalled As Boolean)
        Name = iName
        FullName = iFullName
        Installed = iInstalled
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property FullName As String
    Public Property Installed As Boolean
End Class
