''' <summary>A variable value line kept with a request (pages of VERSION 1): variable, characteristic, text and the line.</summary>
Public Class BExDeSer_Var
    Inherits variables.BExDeSer_VariableValues
    Public IOBJNM As String = ""
    Public VTXT As String = ""
End Class
