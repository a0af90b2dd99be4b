Imports dramevel.bi.et.Communication.RSFEC

''' <summary>Function group RSFEC: writes front-end data.</summary>
Public Interface IRSFEC
    Property SAPConnection() As BExSAPConnection
    Sub InitPrepare()
    Sub RSFEC_DATA_WRITE(ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSFECTable)
End Interface
