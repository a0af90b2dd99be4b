''' <summary>A line of a condition or exception: InfoObject (1STRUC for a structure line), members, sign, option, values, alert level.</summary>
Public Class BExDeSer_Fac
    Public IOBJNM As String
    Public ELTUID1 As String
    Public ELTUID2 As String
    Public SIGN As String
    Public OPT As String
    Public LOW As String
    Public HIGH As String
    Public ALERTLEVEL As Integer
End Class
