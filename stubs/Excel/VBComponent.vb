''' <summary>
''' Excel stand-in: a code module of a macro project (Type 1 standard module, 100 document).
''' </summary>
Public Class VBComponent
    Friend Sub New(ByVal iType As Integer)
        Type = iType
    End Sub

    Public Property Name As String
    Public ReadOnly Property Type As Integer
    Public ReadOnly Property CodeModule As New CodeModule()
End Class
