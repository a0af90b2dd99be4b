''' <summary>Unique names for data providers, shapes, files and themes.</summary>
Public Class BExGUID

    ''' <summary>A new GUID written in 25 characters: its 128 bits as a base-36 number (0-9, A-Z).</summary>
    Public Shared Function GetGuid25() As String
        Const cDigits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim lBytes As Byte() = Guid.NewGuid.ToByteArray
        Dim lResult(24) As Char
        For lPos As Integer = 24 To 0 Step -1
            Dim lRemainder As Integer = 0
            For i As Integer = 0 To lBytes.Length - 1
                Dim lValue As Integer = lRemainder * 256 + lBytes(i)
                lBytes(i) = CByte(lValue \ 36)
                lRemainder = lValue Mod 36
            Next
            lResult(lPos) = cDigits(lRemainder)
        Next
        Return New String(lResult)
    End Function

End Class
