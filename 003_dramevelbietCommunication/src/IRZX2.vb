''' <summary>Function group RZX2.</summary>
Public Interface IRZX2
    Property SAPConnection() As BExSAPConnection
End Interface
