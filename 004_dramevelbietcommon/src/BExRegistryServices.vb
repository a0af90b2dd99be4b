Imports Microsoft.Win32

''' <summary>Reads the add-in's switches from the registry.</summary>
Public Class BExRegistryServices

    ''' <summary>The value iName in the subkey iSubKey of the add-in's user key (the one its user settings use); iDefault when it is not there.</summary>
    Public Shared Function RegistryGet(ByVal iSubKey As String, ByVal iName As String, ByVal iDefault As String) As String
        Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\" & iSubKey)
            If lKey Is Nothing Then Return iDefault
            Return CStr(lKey.GetValue(iName, iDefault))
        End Using
    End Function

    ''' <summary>The default value of the class key iKey\iEntry; "" when it is not there.</summary>
    Public Shared Function registryEntry(ByVal iKey As String, ByVal iEntry As String, ByVal iWritable As Boolean) As String
        Using lKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(iKey & "\" & iEntry, iWritable)
            If lKey Is Nothing Then Return ""
            Return CStr(lKey.GetValue("", ""))
        End Using
    End Function

End Class
