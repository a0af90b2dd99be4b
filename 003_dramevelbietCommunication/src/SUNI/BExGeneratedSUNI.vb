Imports SAP.Middleware.Connector

Namespace SUNI

    ''' <summary>Proxy of function group SUNI.</summary>
    Public Class BExGeneratedSUNI
        Inherits BExGeneratedProxy

        ''' <summary>True when the backend knows the function module; it answers an unknown name with the exception FUNCTION_NOT_EXIST. The version outputs are not delivered.</summary>
        Public Function FUNCTION_EXISTS(ByVal iFuncName As String, ByRef eTypeVersion As String, ByRef eImportVersion As String, ByRef eExportVersion As String, ByRef eTableVersion As String) As Boolean
            Dim lFunction As IRfcFunction = CreateFunction("FUNCTION_EXISTS")
            SetImport(lFunction, "FUNCNAME", iFuncName)
            Try
                Invoke(lFunction, "FUNCTION_EXISTS")
            Catch ex As RfcAbapException When ex.Key = "FUNCTION_NOT_EXIST"
                Return False
            End Try
            Return True
        End Function

    End Class

End Namespace
