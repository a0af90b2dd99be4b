''' <summary>Function group RRXWS (web services).</summary>
Public Interface IRRXWS
    Property SAPConnection() As BExSAPConnection
End Interface
