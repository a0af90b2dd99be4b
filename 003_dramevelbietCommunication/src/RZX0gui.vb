''' <summary>Function group RZX0 for the front-end GUI communication method: no backend is reached through it here, so it answers as standalone does.</summary>
Friend Class RZX0gui
    Inherits RZX0standalone
End Class
