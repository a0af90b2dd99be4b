''' <summary>Function group RZX0 for the file communication method: no backend is reached, so it answers as standalone does.</summary>
Friend Class RZX0file
    Inherits RZX0standalone
End Class
