''' <summary>Function group RS_BEX_REPORT_RFC.</summary>
Public Interface IRS_BEX_REPORT_RFC
    Property SAPConnection() As BExSAPConnection
End Interface
