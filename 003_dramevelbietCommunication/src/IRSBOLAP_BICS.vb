Imports dramevel.bi.et.Communication.RSBOLAP_BICS

''' <summary>Function group RSBOLAP_BICS: OLAP statistics.</summary>
Public Interface IRSBOLAP_BICS
    ''' <summary>
    ''' The implementation makes its calls over this connection.
    ''' </summary>
    Property SAPConnection() As BExSAPConnection
    Sub InitPrepare()
    ''' <summary>
    ''' All three tables are passed ByVal, so the caller creates them and reads the results from
    ''' those same instances.
    ''' </summary>
    Sub RSBOLAP_BICS_GET_OLAP_STATISTI(ByVal etMessage As BICS_PROV_MESSAGETable, ByVal etDataManager As RSDDSTATDMTable, ByVal etOlap As RSSTA_S_STATOLAPTable)
End Interface
