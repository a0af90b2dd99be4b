''' <summary>
''' Excel stand-in: the COM errors Excel raises, as the add-in catches them.
''' </summary>
Friend NotInheritable Class ExcelError
    ''' <summary>Excel's application-defined error 1004, also raised for a macro that cannot be run.</summary>
    Friend Const AppDefined As Integer = &H800A03EC
    ''' <summary>Arguments that do not fit the member (DISP_E_TYPEMISMATCH).</summary>
    Friend Const TypeMismatch As Integer = &H80020005

    Friend Shared Function Com(ByVal iMessage As String, Optional ByVal iCode As Integer = AppDefined) As COMException
        Return New COMException(iMessage, iCode)
    End Function
End Class
