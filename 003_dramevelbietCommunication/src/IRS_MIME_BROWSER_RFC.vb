''' <summary>Function group RS_MIME_BROWSER_RFC.</summary>
Public Interface IRS_MIME_BROWSER_RFC
    Property SAPConnection() As BExSAPConnection
End Interface
