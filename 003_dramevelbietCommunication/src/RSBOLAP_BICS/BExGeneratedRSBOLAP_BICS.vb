Imports SAP.Middleware.Connector

Namespace RSBOLAP_BICS

    ''' <summary>Proxy of function group RSBOLAP_BICS.</summary>
    Public Class BExGeneratedRSBOLAP_BICS
        Inherits BExGeneratedProxy

        ''' <summary>The statistics of the session; iHandle (when given) limits them to one data provider.</summary>
        Public Sub RSBOLAP_BICS_GET_OLAP_STATISTI(ByVal etDataManager As RSDDSTATDMTable, ByVal etMessage As BICS_PROV_MESSAGETable, ByVal etOlap As RSSTA_S_STATOLAPTable, ByVal iHandle As String)
            Dim lFunction As IRfcFunction = CreateFunction("RSBOLAP_BICS_GET_OLAP_STATISTI")
            SetImport(lFunction, "I_HANDLE", iHandle)
            Invoke(lFunction, "RSBOLAP_BICS_GET_OLAP_STATISTI")
            GetTable(lFunction, "ET_DATA_MANAGER", etDataManager)
            GetTable(lFunction, "ET_MESSAGE", etMessage)
            GetTable(lFunction, "ET_OLAP", etOlap)
        End Sub

    End Class

End Namespace
