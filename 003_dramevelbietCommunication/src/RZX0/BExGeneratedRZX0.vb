Imports SAP.Middleware.Connector

Namespace RZX0

    ''' <summary>Proxy of function group RZX0.</summary>
    Public Class BExGeneratedRZX0
        Inherits BExGeneratedProxy

        ''' <summary>
        ''' Sends no imports; after Invoke it reads six scalar exports as strings and fills etCVERS
        ''' from ET_CVERS. The outputs here run in alphabetical order, unlike
        ''' IRZX0.rszx_scsiGetSystemInfo, so RZX0rfc passes them by position in this order.
        ''' </summary>
        Public Sub RSZ_X_SCSI_GET_SYSTEM_INFO(ByRef eClient As String, ByRef eCodepage As String, ByRef eHost As String, ByRef eKernelRelease As String, ByRef eRelease As String, ByRef eSystemId As String, ByRef etCVERS As CVERSTable)
            Dim lFunction As IRfcFunction = CreateFunction("RSZ_X_SCSI_GET_SYSTEM_INFO")
            ' Exports and tables hold the backend's answer only after Invoke, so every read comes
            ' after it.
            Invoke(lFunction, "RSZ_X_SCSI_GET_SYSTEM_INFO")
            eClient = CStr(GetExport(lFunction, "E_CLIENT"))
            eCodepage = CStr(GetExport(lFunction, "E_CODEPAGE"))
            eHost = CStr(GetExport(lFunction, "E_HOST"))
            eKernelRelease = CStr(GetExport(lFunction, "E_KERNEL_RELEASE"))
            eRelease = CStr(GetExport(lFunction, "E_RELEASE"))
            eSystemId = CStr(GetExport(lFunction, "E_SYSTEM_ID"))
            GetTable(lFunction, "ET_CVERS", etCVERS)
        End Sub

        ''' <summary>
        ''' The object name and type and the tables IT_IPARAMS and IT_OPERATORS are set before
        ''' Invoke. After it, four exports and the tables ET_CONTROL_TEXTS, ET_EPARAMS and ET_TREE
        ''' are read. itIParams is ByRef but is only sent.
        ''' </summary>
        Public Sub RSZ_X_CONTROL_TEXTS_GET(ByVal iObjectName As String, ByVal iObjectType As String, ByRef eCaption As String, ByRef eCount As Integer, ByRef eShowFolders As String, ByRef eShowHistory As String, ByRef etControlTexts As RSZ_X_CONTROL_TEXTTable, ByRef etEParams As RSZ_X_CTG_EPARAMSTable, ByRef itIParams As RSZ_X_CTG_IPARAMSTable, ByRef itOperators As BExTable, ByRef etTree As RSZ_X_TREESTRUCTURETable)
            Dim lFunction As IRfcFunction = CreateFunction("RSZ_X_CONTROL_TEXTS_GET")
            SetImport(lFunction, "I_OBJECT_NAME", iObjectName)
            SetImport(lFunction, "I_OBJECT_TYPE", iObjectType)
            SetTable(lFunction, "IT_IPARAMS", itIParams)
            SetTable(lFunction, "IT_OPERATORS", itOperators)
            Invoke(lFunction, "RSZ_X_CONTROL_TEXTS_GET")
            eCaption = CStr(GetExport(lFunction, "E_CAPTION"))
            ' CInt converts E_COUNT. A value it cannot convert throws here, and RZX0rfc hands that
            ' exception to BExRfcErrorHandling.
            eCount = CInt(GetExport(lFunction, "E_COUNT"))
            eShowFolders = CStr(GetExport(lFunction, "E_SHOW_FOLDERS"))
            eShowHistory = CStr(GetExport(lFunction, "E_SHOW_HISTORY"))
            GetTable(lFunction, "ET_CONTROL_TEXTS", etControlTexts)
            GetTable(lFunction, "ET_EPARAMS", etEParams)
            GetTable(lFunction, "ET_TREE", etTree)
        End Sub

        ''' <summary>
        ''' I_MODE is sent as is; E_SUBRC comes back through CInt and the messages fill etMessages.
        ''' </summary>
        Public Sub RSZ_X_MESSAGES_GET(ByVal iMode As String, ByRef eSubrc As Integer, ByRef etMessages As RRX_MESGTable)
            Dim lFunction As IRfcFunction = CreateFunction("RSZ_X_MESSAGES_GET")
            SetImport(lFunction, "I_MODE", iMode)
            Invoke(lFunction, "RSZ_X_MESSAGES_GET")
            eSubrc = CInt(GetExport(lFunction, "E_SUBRC"))
            GetTable(lFunction, "ET_MESSAGES", etMessages)
        End Sub

    End Class

End Namespace
