''' <summary>A serialized condition (TYPE C) or exception (TYPE E) of a request: id, text, state and its definition XML.</summary>
Public Class BExDeSer_Con
    Public ELTUID As String = ""
    Public TYPE As String = "C"
    Public TEXT As String = ""
    Public ACTIVE As String = ""
    Public [STATIC] As String = ""
    Public DEFINITION As String = ""
End Class
