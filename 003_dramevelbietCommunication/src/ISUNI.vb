''' <summary>Function group SUNI: whether a function module exists.</summary>
Public Interface ISUNI
    Property SAPConnection() As BExSAPConnection
    Function FUNCTION_EXISTS(ByVal iFuncName As String) As Boolean
End Interface
