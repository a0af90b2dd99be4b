''' <summary>Function group RSWAD (web application design).</summary>
Public Interface IRSWAD
    Property SAPConnection() As BExSAPConnection
End Interface
