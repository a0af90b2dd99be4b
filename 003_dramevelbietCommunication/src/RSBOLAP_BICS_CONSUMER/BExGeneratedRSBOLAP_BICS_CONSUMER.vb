Imports SAP.Middleware.Connector

Namespace RSBOLAP_BICS_CONSUMER

    ''' <summary>Proxy of function group RSBOLAP_BICS_CONSUMER.</summary>
    Public Class BExGeneratedRSBOLAP_BICS_CONSUMER
        Inherits BExGeneratedProxy

        ''' <summary>
        ''' Calls the backend function RSB_OLAP_BICS_CONS_GET_VIEW, whose name differs from this
        ''' method's. Only the sample-variables flag and two tables are sent, and everything else is
        ''' read back after Invoke.
        ''' </summary>
        Public Sub BICS_CONS_GET_VIEW_DEFINITION(ByVal iApplySampleVariables As String, ByRef eDefinition() As Byte, ByRef eHasInputVariables As String, ByRef eMaxMessageType As String, ByRef eRequiresVariableInput As String, ByRef etMessage As BICS_PROV_MESSAGETable, ByRef itServiceDescProperties As RSBOLAP_S_NAME_VALUETable, ByRef itStatisticInfo As RSSTA_S_EVENTINPUTTable)
            Dim lFunction As IRfcFunction = CreateFunction("RSB_OLAP_BICS_CONS_GET_VIEW")
            SetImport(lFunction, "I_APPLY_SAMPLE_VARIABLES", iApplySampleVariables)
            SetTable(lFunction, "IT_SERVICE_DESC_PROPERTIES", itServiceDescProperties)
            ' itStatisticInfo is only sent. It is never read back, even though it is passed ByRef.
            SetTable(lFunction, "IT_STATISTIC_INFO", itStatisticInfo)
            Invoke(lFunction, "RSB_OLAP_BICS_CONS_GET_VIEW")
            ' E_DEFINITION is cast straight to a byte array. The three flags are converted with
            ' CStr, so they stay strings and do not become Booleans.
            eDefinition = CType(GetExport(lFunction, "E_DEFINITION"), Byte())
            eHasInputVariables = CStr(GetExport(lFunction, "E_HAS_INPUT_VARIABLES"))
            eMaxMessageType = CStr(GetExport(lFunction, "E_MAX_MESSAGE_TYPE"))
            eRequiresVariableInput = CStr(GetExport(lFunction, "E_REQUIRES_VARIABLE_INPUT"))
            GetTable(lFunction, "ET_MESSAGE", etMessage)
        End Sub

    End Class

End Namespace
