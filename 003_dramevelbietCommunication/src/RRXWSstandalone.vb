''' <summary>Function group RRXWS without a backend; it only holds the connection, as the RFC wrapper does.</summary>
Friend Class RRXWSstandalone
    Inherits RRXWSrfc
End Class
