''' <summary>Function group RZX2 without a backend; it only holds the connection, as the RFC wrapper does.</summary>
Friend Class RZX2standalone
    Inherits RZX2rfc
End Class
