Imports Microsoft.Win32
Imports dramevel.bi.et.Communication

''' <summary>
''' Feature checks: the backend's switches come from the custom properties of the system
''' information that the connection reads at logon (a switch is on when its value is "X"), the
''' front end's switches from the user's registry.
''' </summary>
Public NotInheritable Class BExUtil

    Private Const cRegistryKey As String = "Software\SAP\BEx\Analyzer"

    ''' <summary>The engine's trace: the common trace under the engine's name.</summary>
    Public Class BExTrace
        Inherits dramevel.bi.et.common.BExTrace
    End Class

    Private Sub New()
    End Sub

    ''' <summary>Set by the application: its workbook is trusted.</summary>
    Friend Shared Trusted As Boolean

    ''' <summary>
    ''' The folder for the engine's temporary files, without a trailing separator: the trusted
    ''' folder (environment variable BW) for a trusted workbook, else the temp folder.
    ''' </summary>
    Public Shared ReadOnly Property Temp() As String
        Get
            Dim lFolder As String = If(Trusted, Environment.GetEnvironmentVariable("BW"), Nothing)
            If String.IsNullOrEmpty(lFolder) Then lFolder = IO.Path.GetTempPath
            Return lFolder.TrimEnd(IO.Path.DirectorySeparatorChar, "\"c)
        End Get
    End Property

    ''' <summary>A value of the user's registry key of the add-in is "X".</summary>
    Public Shared Function CheckRegistryFlag(ByVal iName As String) As Boolean
        Return RegistryValue(iName) = "X"
    End Function

    Private Shared Function RegistryValue(ByVal iName As String) As String
        Try
            Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey(cRegistryKey, False)
                If lKey Is Nothing OrElse lKey.GetValue(iName) Is Nothing Then Return ""
                Return lKey.GetValue(iName).ToString.ToUpper
            End Using
        Catch ex As Security.SecurityException
            Return ""
        Catch ex As UnauthorizedAccessException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The connected backend's property iName has the value iValue: a custom property (the
    ''' switches of the system information's property bag) with iCustomProperty, else a system
    ''' property. False while not connected.
    ''' </summary>
    Public Shared Function CheckServerFlag(ByVal iName As String, ByVal iValue As String, Optional ByVal iCustomProperty As Boolean = False) As Boolean
        If Not CommunicationFactory.Connected Then Return False
        If iCustomProperty Then
            Return CommunicationFactory.SAPConnection.CustomPropertyGet(iName) = iValue
        End If
        Return CommunicationFactory.SAPConnection.SystemPropertyGet(iName) = iValue
    End Function

    Private Shared Function IsActive(ByVal iSwitch As String) As Boolean
        Return CheckServerFlag(iSwitch, "X", True)
    End Function

    ''' <summary>The connected backend's version is iMinimumVersion or later.</summary>
    Public Shared Function CheckServerVersion(ByVal iMinimumVersion As String) As Boolean
        Return CommunicationFactory.Connected AndAlso CommunicationFactory.SAPConnection.CheckServerVersion(iMinimumVersion)
    End Function

    ''' <summary>
    ''' A backend switch, else the registry value of the same name when iFromRegistry: "X" is on,
    ''' another value off, no value gives iDefault.
    ''' </summary>
    Public Shared Function ResolveParameter(ByVal iName As String, ByVal iDefault As Boolean, ByVal iFromRegistry As Boolean) As Boolean
        Dim lValue As String = ""
        If CommunicationFactory.Connected Then lValue = CommunicationFactory.SAPConnection.CustomPropertyGet(iName)
        If lValue = "" AndAlso iFromRegistry Then lValue = RegistryValue(iName)
        If lValue = "" Then Return iDefault
        Return lValue = "X"
    End Function

    Public Shared Function CheckServerSingleDPRefresh() As Boolean
        Return IsActive("ANA_SINGLEDPREFR")
    End Function

    Public Shared ReadOnly Property CheckServerEnhanceRefreshMenu() As Boolean
        Get
            Return IsActive("ANA_ENHANCE_REFRESH_MENU")
        End Get
    End Property

    Public Shared ReadOnly Property IsReadModePRequired() As Boolean
        Get
            Return IsActive("ANA_READ_MODE_P")
        End Get
    End Property

    Public Shared ReadOnly Property IsRRMXQueryVariable() As Boolean
        Get
            Return IsActive("ANA_RRMX_VARIABLE")
        End Get
    End Property

    Public Shared ReadOnly Property isActive700_ANA_01_VAR_MESS() As Boolean
        Get
            Return IsActive("ANA_01_VAR_MESS")
        End Get
    End Property

    Public Shared ReadOnly Property isActive700_ANA_02_GLOB_VARIANTS() As Boolean
        Get
            Return IsActive("ANA_02_GLOB_VARIANTS")
        End Get
    End Property

    Public Shared ReadOnly Property isActive_USE_OPTIMIZE_STORAGE() As Boolean
        Get
            Return IsActive("USE_OPTIMIZE_STORAGE")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_ALLOW_DP_SORT() As Boolean
        Get
            Return IsActive("ANA_ALLOW_DP_SORT")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_ALLOW_STR_SORT() As Boolean
        Get
            Return IsActive("ANA_ALLOW_STR_SORT")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_CACHE_WORKBOOK() As Boolean
        Get
            Return IsActive("ANA_CACHE_WORKBOOK")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_DESIGNMODE_OPT() As Boolean
        Get
            Return IsActive("ANA_DESIGNMODE_OPT")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_DONT_OVERWRITEWB() As Boolean
        Get
            Return IsActive("ANA_DONT_OVERWRITEWB")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_DP_COPY_PROMPT() As Boolean
        Get
            Return IsActive("ANA_DP_COPY_PROMPT")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_NON_EXIST_MDVAL() As Boolean
        Get
            Return IsActive("ANA_NON_EXIST_MDVAL")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_PROCESS_DELTAS() As Boolean
        Get
            Return IsActive("ANA_PROCESS_DELTAS")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_SET_REFRESH_OPEN() As Boolean
        Get
            Return IsActive("ANA_SET_REFRESH_OPEN")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_SHOW_COMMENTS() As Boolean
        Get
            Return IsActive("ANA_SHOW_COMMENTS")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_SHOW_VALUES_HIER() As Boolean
        Get
            Return IsActive("ANA_SHOW_VALUES_HIER")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_SINGLEDPREFR_NEW() As Boolean
        Get
            Return IsActive("ANA_SINGLEDPREFR_NEW")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_USE_COMPRESSION() As Boolean
        Get
            Return IsActive("ANA_USE_COMPRESSION")
        End Get
    End Property

    Public Shared ReadOnly Property isActiveANA_USE_SIDGRIDDELTA() As Boolean
        Get
            Return IsActive("ANA_USE_SIDGRIDDELTA")
        End Get
    End Property

End Class
