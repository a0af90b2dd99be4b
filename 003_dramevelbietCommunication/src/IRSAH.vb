''' <summary>Function group RSAH.</summary>
Public Interface IRSAH
    Property SAPConnection() As BExSAPConnection
End Interface
