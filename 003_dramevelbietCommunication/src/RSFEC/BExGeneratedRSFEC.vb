Imports SAP.Middleware.Connector

Namespace RSFEC

    ''' <summary>Proxy of function group RSFEC.</summary>
    Public Class BExGeneratedRSFEC
        Inherits BExGeneratedProxy

        ''' <summary>
        ''' Sends the rows of I_T_DATA and reads back only the return code. The table is not
        ''' refreshed after the call, even though it is ByRef.
        ''' </summary>
        Public Sub RSFEC_DATA_WRITE(ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSFECTable)
            Dim lFunction As IRfcFunction = CreateFunction("RSFEC_DATA_WRITE")
            SetTable(lFunction, "I_T_DATA", I_T_DATA)
            Invoke(lFunction, "RSFEC_DATA_WRITE")
            ' CInt raises InvalidCastException if the exported value cannot be converted to an
            ' Integer.
            E_SUBRC = CInt(GetExport(lFunction, "E_SUBRC"))
        End Sub

    End Class

End Namespace
