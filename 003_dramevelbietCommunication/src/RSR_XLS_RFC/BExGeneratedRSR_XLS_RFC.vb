Imports SAP.Middleware.Connector

Namespace RSR_XLS_RFC

    ''' <summary>Proxy of function group RSR_XLS_RFC.</summary>
    Public Class BExGeneratedRSR_XLS_RFC
        Inherits BExGeneratedProxy

        ''' <summary>
        ''' cBinary is both sent and read back, so the caller's array is overwritten with whatever
        ''' the backend exports. itStatisticInfo is Nothing when the wrapper's TryCast finds no
        ''' BExTable.
        ''' </summary>
        Public Sub RSR_NET_INTERFACE(ByVal iParameter As String, ByRef eString As String, ByRef cBinary() As Byte, ByRef etMessages As BICS_PROV_T_MESSAGE, ByVal itStatisticInfo As BExTable)
            Dim lFunction As IRfcFunction = CreateFunction("RSR_NET_INTERFACE")
            SetImport(lFunction, "I_PARAMETER", iParameter)
            SetImport(lFunction, "C_BINARY", cBinary)
            SetTable(lFunction, "IT_STATISTIC_INFO", itStatisticInfo)
            Invoke(lFunction, "RSR_NET_INTERFACE")
            eString = CStr(GetExport(lFunction, "E_STRING"))
            ' Reading C_BINARY back after Invoke is what makes this parameter a two-way channel.
            cBinary = CType(GetExport(lFunction, "C_BINARY"), Byte())
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

    End Class

End Namespace
