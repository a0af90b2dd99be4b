Imports dramevel.bi.et.common


''' <summary>
''' Wraps one RFC destination and caches the backend's system information. Most properties read this
''' cache; only ServerSupportPackage and the debug level methods call the backend again.
''' </summary>
Public Class BExSAPConnection

    ''' <summary>
    ''' These names serve both as keys of the tool mapping and as parameter names sent to the
    ''' backend.
    ''' </summary>
    Public Const C_FRONTEND_TOOL As String = "FRONTEND_TOOL"
    Public Const C_FRONTEND_TOOL_VERSION As String = "FRONTEND_TOOL_VERSION"
    'Does only make sense for Apollo
    Public Const C_DEBUG_LEVEL As String = "DEBUG_LEVEL"
    Public Const ABAP_TRUE As String = "X"

    Private mNCo3RfcDestination As SAP.Middleware.Connector.RfcDestination
    Private mRfcSystemAttributes As SAP.Middleware.Connector.RfcSystemAttributes

    Private mRfcSessionProvider As BExRfcSessionProvider

#Region "SystemInfoMembers"
    ''' <summary>
    ''' Struct which contains the System information
    ''' </summary>
    ''' <remarks>This is a collection of system information retreived with GET_SYSTEM_INFORMATION</remarks>

    Private mSystemInfo As MEMBERS
    Private mSystemProperties As New System.Collections.Specialized.StringDictionary
    Private mProperties As New System.Collections.Specialized.StringDictionary
    Friend pControlTexts As RZX0.RSZ_X_CONTROL_TEXTTable

    Public LockObject As Object

    Public Class PropertyEntry
        Public ID As String
        Public DATA As String
    End Class

    ''' <summary>
    ''' Filled by XmlSerializer from the MEMBERS element, so field names must equal the element
    ''' names. PROPERTY_BAG reads RSFRONTENDINIT items that have ID and DATA children.
    ''' </summary>
    Public Structure MEMBERS
        Public LANGU As String
        Public BWUSER As String
        Public SERVER_VERSION As String
        Public HTTP_PREFIX As String
        Public HTTPS_PREFIX As String
        Public SHOW_FOLDERS As String
        Public SHOW_HISTORY As String
        Public PORTAL_AVAILABLE As String
        Public PORTAL50_AVAILABLE As String
        Public CLIENT As String
        Public HOST As String
        Public SYSID As String
        Public SYSAPRL As String
        Public WAD_START_AUTH As String      ' to test wether the SESSION_TIMEOUT is enabled
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public GUI_ATTACHED As String
        Public CTO_DLG_ACTIVE As String
        Public LOG_SYS_NAME As String
        Public BROADCASTER_AVAILABLE As String
        <System.Xml.Serialization.XmlArray("PROPERTY_BAG"), System.Xml.Serialization.XmlArrayItem("RSFRONTENDINIT")> Public PROPERTY_BAG() As PropertyEntry
        Public DB_CODEPAGE As String
        Public APPL_CODEPAGE As String
        Public NLS_BIDI_PAGE As String
        Public DEFAULT_WORKBOOK As String
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public DEFAULT_WORKBOOK_TITLE As String
        Public BC_USE_3X_WEBRUNTIME As String
        Public BC_NO_PRECALC_SERVER As String
        Public BC_NO_PORTAL_CONNECTED As String
        Public PORTAL_RFCDEST As String
        Public PORTAL_SYSTEM_NAME As String
        Public PORTAL_IS_DEFAULT_PORTAL As String
        Public PORTAL_URL_PREFIX As String
        Public PORTAL_KM_RM_PREFIX As String
        Public PORTAL_KM_SERVICE_URL As String
        Public PORTAL_KM_BI_PAGE_CACHE As String

        ' Theses are only required for Runtime purpose but they are adjacent to the portal settings 
        ' thus retrieved and cached at the same time
        Public BI_RUNTIME_URL_PREFIX As String

        'Identification of 3R-Systems via WEBDYNPRO_URL_PREFIX
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public WEBDYNPRO_URL_PREFIX As String
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public SYSTEM_CATEGORY As String
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public IS_CONTENT_SYSTEM As String
        ' if set PFCG_IN_PROCESS can be retrieved 
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public CAN_CHANGE_PFCG_ROLES As String
        ' if set PFCG actions does not allowed 
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public NGAP_SYSTEM As String
        ' workaround Portal Bug
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public ORIGINAL_DEFAULT_WORKBOOK As String
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public IS_SYSTEM_CHANGEABLE As String

        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public USER_DEBUG_SETTING As String
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public CURRENT_DEBUG_SETTING As String

        ' if set to X, then this requires the explicit conversion code so that we use SAP user settings for date number formatting
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public MASK_DATE As String ' "MM/dd/yyyy" (Date mask, e.g.)
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public MASK_TIME As String  ' "HH:mm:ss" (Time mask, e.g.)
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public DCPCHAR As String   '  "."  (Decimal separator)
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public GROUPCHAR As String  '  ","  (Group separator)
        <System.Xml.Serialization.XmlElement(IsNullable:=False)> Public PLANNING_MODELER_URL As String
    End Structure
#End Region

#Region "Private Destination"
    Friend Property NCoDestination As SAP.Middleware.Connector.RfcDestination
        Get
            Return mNCo3RfcDestination
        End Get
        Set(ByVal value As SAP.Middleware.Connector.RfcDestination)
            mNCo3RfcDestination = value
        End Set
    End Property

    Friend ReadOnly Property RfcSystemAttributes As SAP.Middleware.Connector.RfcSystemAttributes
        Get
            ' Read once from the destination and cached. While no destination is set it stays
            ' Nothing and is retried on the next access. After Close, the cached value is still
            ' returned.
            If mRfcSystemAttributes Is Nothing And Not NCoDestination Is Nothing Then
                mRfcSystemAttributes = NCoDestination.SystemAttributes
            End If
            Return mRfcSystemAttributes
        End Get
    End Property

    Public Function GetNCoDestination() As SAP.Middleware.Connector.RfcDestination
        Return NCoDestination
    End Function

    ''' <summary>The connection as the legacy workbooks take it over (see Copy).</summary>
    Public ReadOnly Property ComConnection() As BExSAPConnection
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Puts the system, system number and application server on the logon pad's clipboard (HKCU\Software\SAP\SAPLogon\Clipboard), where a legacy workbook's logon takes them from.</summary>
    Public Sub Copy()
        Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\SAP\SAPLogon\Clipboard")
        lKey.SetValue("System", BWSystem)
        lKey.SetValue("SystemNumber", NCoDestination.SystemNumber)
        lKey.SetValue("ApplicationServer", NCoDestination.AppServerHost)
        lKey.Close()
    End Sub

#End Region

#Region "InitBex"
    ''' <summary>
    ''' Failures while reading system information are traced, log off and are rethrown. The text pool check only
    ''' runs after a successful read.
    ''' </summary>
    Public Sub ObtainSystemInformationandCheckVersion(Optional ByRef iToolVersionMapping As Hashtable = Nothing, Optional ByVal iKeepStatisticInfo As Boolean = False, Optional ByVal iDebugLevel As BExDebugLevel = BExDebugLevel.useDefault)
        Dim lStartTime As Long

        Try
            lStartTime = DateTime.Now.Ticks
            GetSystemInformation(iToolVersionMapping, iKeepStatisticInfo, iDebugLevel)
        Catch lException As Exception
            BExTrace.WriteException("GetSystemInformation failed: ", lException)
            CommunicationFactory.LogOff()
            Throw lException
        End Try

        lStartTime = DateTime.Now.Ticks

        'lets check the consistency loginLanguage and textpool
        BExTextPool.CheckAfterLogin(ServerVersion, BWLanguage, pControlTexts)

    End Sub

    Friend Sub Close()
        If Not mNCo3RfcDestination Is Nothing Then
            ' The context is ended while the destination is still referenced. Because of the
            ' Nothing check, a second Close does nothing.
            SAP.Middleware.Connector.RfcSessionManager.EndContext(mNCo3RfcDestination)
            mNCo3RfcDestination = Nothing
            Dim mySessionProviderToDestoy As SAP.Middleware.Connector.ISessionProvider = mRfcSessionProvider
            SAP.Middleware.Connector.RfcSessionManager.UnregisterSessionProvider(mySessionProviderToDestoy)
        End If
    End Sub

    Public Sub New(ByVal iNCo3RfcDestination As SAP.Middleware.Connector.RfcDestination)
        ' This constructor stops in the debugger when one is attached, and it sets no session
        ' provider.
        If System.Diagnostics.Debugger.IsAttached Then
            System.Diagnostics.Debugger.Break()
        End If
        mNCo3RfcDestination = iNCo3RfcDestination
        ' Callers lock on LockObject, which is the connection itself.
        LockObject = Me
    End Sub

    Public Sub New(ByVal iNCo3RfcDestination As SAP.Middleware.Connector.RfcDestination, ByVal iRfcSessionProvider As BExRfcSessionProvider)
        mNCo3RfcDestination = iNCo3RfcDestination
        mRfcSessionProvider = iRfcSessionProvider
        LockObject = Me
    End Sub

    ''' <summary>
    ''' Builds a connection from the given system data without calling the backend;
    ''' GetSystemInformation would replace that data.
    ''' </summary>
    Friend Sub New(ByVal iNCo3RfcDestination As SAP.Middleware.Connector.RfcDestination, ByVal iSystemInfoSimulated As MEMBERS)
        mNCo3RfcDestination = iNCo3RfcDestination
        mSystemInfo = iSystemInfoSimulated
        LockObject = Me
    End Sub


    Public ReadOnly Property IsGUIAttached() As Boolean
        Get
            ' Only an exact "X" counts.
            Return (mSystemInfo.GUI_ATTACHED = "X")
        End Get
    End Property
#End Region ' InitBex

#Region "functions for system information"
    Public ReadOnly Property BWSystem() As String
        Get
            Return mSystemInfo.SYSID
        End Get
    End Property

    ''' <summary>
    ''' Returns the System this frontend component is connected to.
    ''' </summary>
    ''' <value>The full qualified name of the system as string (name_host_number).</value>
    Public ReadOnly Property BWAppServer() As String
        Get
            Return NCoDestination.AppServerHost
        End Get
    End Property


    ''' <summary>
    ''' Returns the Logical systemname this frontend component is connected to.
    ''' </summary>
    ''' <value>The Logical system name.</value>
    Public ReadOnly Property BWLogSystemName() As String
        Get
            Return mSystemInfo.LOG_SYS_NAME
        End Get
    End Property

    ''' <summary>
    ''' Returns the SAP user under which this frontend component is logged in
    ''' </summary>
    ''' <value>The BW user as string</value>
    ''' <remarks>This is always in upper case</remarks>
    Public ReadOnly Property BWUser() As String
        Get
            Return mSystemInfo.BWUSER
        End Get
    End Property

    ''' <summary>
    ''' Returns the client the connection is opened in
    ''' </summary>
    ''' <value>The BW client as string</value>
    Public ReadOnly Property BWClient() As String
        Get
            Return mSystemInfo.CLIENT
        End Get
    End Property

    ''' <summary>
    ''' Applies CInt to the client text, so "001" gives 1, while empty or non-numeric text throws.
    ''' </summary>
    Public ReadOnly Property BWClientInteger As Integer
        Get
            Return CInt(BWClient)
        End Get
    End Property
    ''' <summary>
    ''' Returns the logon language of the connection
    ''' </summary>
    ''' <value>The BW logon language as string</value>
    ''' <remarks>This is always in upper case</remarks>
    Public ReadOnly Property BWLanguage() As String
        Get
            Return mSystemInfo.LANGU
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of the application server
    ''' </summary>
    ''' <value>The name of the application server</value>
    Public ReadOnly Property BWHost() As String
        Get
            Return mSystemInfo.HOST
        End Get
    End Property
    ''' <summary>
    ''' Shows if the Query/Folder view is supported
    ''' </summary>
    ''' <value>Boolean stating if the Query/Folder view is supported or not</value>
    ''' <remarks>False just in pre (3.5) BW Releases</remarks>
    Public ReadOnly Property ShowFolders() As Boolean
        Get
            ' Any non-empty value counts as set, not only "X"; Nothing counts as empty.
            Return mSystemInfo.SHOW_FOLDERS <> ""
        End Get
    End Property


    '''<summary>
    ''' Shows if the History for Reporting Objects is supported
    ''' </summary>
    ''' <value>Boolean stating if the showing of the history is supported or not</value>
    ''' <remarks>False just in pre (3.6) BW Releases</remarks>
    Public ReadOnly Property ShowHistory() As Boolean
        Get
            Return mSystemInfo.SHOW_HISTORY <> ""
        End Get
    End Property

    '''<summary>
    ''' Returns true if currently a Context Transport Organizer Dialogue is active
    ''' </summary>
    ''' <value>Boolean stating if CTO is active </value>
    Public ReadOnly Property CTODlgActive() As Boolean
        Get
            Return mSystemInfo.CTO_DLG_ACTIVE <> ""
        End Get
    End Property


    ''' <summary>
    ''' Returns wether the logon language is written from right to left
    ''' </summary>
    ''' <value>True for a right-to-left language</value>
    Public ReadOnly Property BWisRTLLanguage() As Boolean
        Get
            Return mSystemInfo.NLS_BIDI_PAGE = "R"
        End Get
    End Property


    ''' <summary>
    ''' Returns wether the connected SAP system is a Content system or not. 
    ''' </summary>
    ''' <value>True if connected system is content system.</value>
    Public ReadOnly Property BWIsContentSystem() As Boolean
        Get
            Return mSystemInfo.IS_CONTENT_SYSTEM = "X"
        End Get
    End Property

    ''' <summary>
    ''' Returns wether the connected SAP system is a System of the SAP category (Attribute: SYSTEM_CATEGORY)
    ''' </summary>
    ''' <value>True if the system category is SAP or not set.</value>
    Public ReadOnly Property BWIsSAPSystem() As Boolean
        Get
            ' True for "SAP", for empty and for Nothing, which VB compares as empty. Any other
            ' category, for example "CUS", is False.
            Return Not (mSystemInfo.SYSTEM_CATEGORY <> "SAP" AndAlso mSystemInfo.SYSTEM_CATEGORY <> "")
        End Get
    End Property

    ''' <summary>
    ''' Returns wether the connected SAP system is a System from the customers own ABAP namespace (Attribute: SYSTEM_CATEGORY)
    ''' </summary>
    ''' <value>True if connected system is in customers ABAP namespace.</value>
    Public ReadOnly Property BWIsCustomerSystem() As Boolean
        Get
            Return mSystemInfo.SYSTEM_CATEGORY = "CUS"
        End Get
    End Property

    Public ReadOnly Property CanChangePFCGRoles() As Boolean
        Get
            Return mSystemInfo.CAN_CHANGE_PFCG_ROLES = "X"
        End Get
    End Property

    ''' <summary>
    ''' Returns wether the connected SAP system is an EPI System, so based on NGAP
    ''' </summary>
    ''' <value>True if connected system is EPI system.</value>
    Public ReadOnly Property NGAP_SYSTEM() As Boolean
        Get
            Return mSystemInfo.NGAP_SYSTEM = "X"
        End Get
    End Property


    Public ReadOnly Property IsSystemChangeable As Boolean
        Get
            'IS_SYSTEM_CHANGEABLE might be empty for older backends which does not support this check
            If mSystemInfo.IS_SYSTEM_CHANGEABLE Is Nothing Then
                Return True
            End If
            Return mSystemInfo.IS_SYSTEM_CHANGEABLE = "X"
        End Get
    End Property

    '''<summary>
    ''' Returns the decimal seperator defined in the user settings
    ''' </summary>
    ''' <value>string contains decimal seperator </value>
    Public ReadOnly Property NumberDecimalSeperator() As String
        Get
            ' The backend separator is used only when the server passes the support package 17
            ' check and the value was delivered. Otherwise the current thread's culture decides,
            ' so the result can differ between threads.
            If CheckServerVersion("17", "17") Then
                If mSystemInfo.DCPCHAR IsNot Nothing Then
                    Return mSystemInfo.DCPCHAR
                End If
            End If
            Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Get
    End Property
    '''<summary>
    ''' Returns the group seperator defined in the user settings
    ''' </summary>
    ''' <value>string contains group seperator </value>
    Public ReadOnly Property NumberGroupSeperator() As String
        Get
            ' Same rule as NumberDecimalSeperator, applied to the group separator.
            If CheckServerVersion("17", "17") Then
                If mSystemInfo.GROUPCHAR IsNot Nothing Then
                    Return mSystemInfo.GROUPCHAR
                End If
            End If
            Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator
        End Get
    End Property
    '''<summary>
    ''' Returns the masks used for formating date  defined in the user settings
    ''' </summary>
    ''' <value>string contains mask for formating date</value>
    Public ReadOnly Property DateMask() As String
        Get
            ' A delivered mask is ignored when the server fails the version check.
            If CheckServerVersion("17", "17") Then
                If mSystemInfo.MASK_DATE IsNot Nothing Then
                    ' Lower-casing and then restoring M turns the backend mask into a .NET
                    ' pattern. For example, "MM/DD/YYYY" becomes "mm/dd/yyyy" and then
                    ' "MM/dd/yyyy", where M is month and d and y are day and year.
                    Return mSystemInfo.MASK_DATE.ToLower().Replace("m"c, "M"c)
                End If
            End If
            'return date as per local system format 
            Return System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        End Get
    End Property

    Public ReadOnly Property PlanningModellerURL() As String
        Get
            Return mSystemInfo.PLANNING_MODELER_URL
        End Get
    End Property


    ''' <summary>
    ''' Returns the codepage assigned to the DB it is Unicode or Ascii
    ''' </summary>
    ''' <value>The codepage as string.</value>
    Public ReadOnly Property BWCodepageDB() As String
        Get
            ' Falls back to the destination's own codepage when the backend delivered none. The
            ' result is Nothing only when neither source is available.
            If mSystemInfo.DB_CODEPAGE Is Nothing AndAlso Not NCoDestination Is Nothing Then
                Return NCoDestination.Codepage
            End If
            Return mSystemInfo.DB_CODEPAGE
        End Get
    End Property

    ''' <summary>
    ''' Returns the UrlPrefix for Application Server under webdynpro.
    ''' </summary>
    ''' <value>The Url as string.</value>
    Public ReadOnly Property WebDynproUrlPrefix() As String
        Get
            Return mSystemInfo.WEBDYNPRO_URL_PREFIX
        End Get
    End Property

    ''' <summary>
    ''' Returns the codepage assigned to the Frontend
    ''' </summary>
    ''' <value>The codepage as string.</value> Returns the iso codepage of the frontend presentation layer
    Public ReadOnly Property BWCodepageAppl() As String
        Get
            Return mSystemInfo.APPL_CODEPAGE
        End Get
    End Property

    ' iso codepages:  UTF-7/UCS-2       DB/UCS-1
    ' 4102           1100/0000 0000   UTF-7 database
    ' 4102           1100/0000 0000   UTF-7 application server
    ' 4103           1103/0000 0000   UTF-7 database with extended character set
    ' 4103           1103/0000 0000   UTF-7 application server with extended character set
    ' 4110           1110/0000 0040   UTF-8 database
    ' 4110           1110/0000 0040   UTF-8 application server 
    ' 4120           1120/0000 0040   UTF-8 presentations


    Public ReadOnly Property isUnicodeABAPStack() As Boolean
        Get
            If BWCodepageDB Is Nothing Then
                BExTrace.WriteLine("Unicode cannot be determined, assume none")
                Return False
            End If
            'Char-Check for readability
            Select Case BWCodepageDB(0)
                Case "4"c
                    'We have a unicode DB
                    Select Case BWCodepageDB
                        'Test if DB is supported
                        Case "4102"
                            'UFT-7
                        Case "4103"
                            'UFT-7/SMP
                        Case "4110"
                            'UTF-8
                        Case "4120"
                            'UTF-8/SMP 
                        Case Else
                            Return False
                    End Select
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property ServerVersion() As String
        Get
            Return mSystemInfo.SERVER_VERSION
        End Get
    End Property

    Public ReadOnly Property ServerRelease() As String
        Get
            ' StringDictionary returns Nothing for a missing key, as on the older path where no
            ' properties are read.
            Return mProperties.Item("SYSTEM_RELEASE")
        End Get
    End Property
    Public ReadOnly Property ServerReleaseBW() As String
        Get
            Return mProperties.Item("SYSTEM_BW_RELEASE")
        End Get
    End Property
    Public Enum B4HanaModeValues
        Strict
        Prepare
        Standard
        StructMode = Strict
        Available = Strict
        B4HanaModeDeactivated = Strict
        standalone = Strict
        PrepareMode = Prepare
        B4HanaModeB4H5 = Prepare
        eActive = Prepare
        active = Prepare
        none = Strict
        B4HANAMODE_NONE = Strict
    End Enum
    Public ReadOnly Property B4HanaMode() As B4HanaModeValues
        'from S4 Backend which is connected to HANA (not more than one BW)
        Get
            Dim lResult As String = mProperties.Item("B4HANAMODE")
            Select Case lResult
                Case "STRICT"
                    Return B4HanaModeValues.Strict
                Case "PREPARE"
                    Return B4HanaModeValues.Prepare
                Case "STANDARD"
                    Return B4HanaModeValues.Standard
                ' Both missing and unknown values give Standard here.
                Case Else
                    ' unknown result set standard as default
                    Return B4HanaModeValues.Standard
            End Select
        End Get
    End Property

    Public Enum B4HanaWadModeValues
        AllowedWithRestrictions
        Forbidden
        Standard
    End Enum
    Public ReadOnly Property B4HanaWadMode() As B4HanaWadModeValues
        'from Framework
        Get
            Dim lResult As String = mProperties.Item("B4HWAD")
            Select Case lResult
                Case "FORBIDDEN"
                    Return B4HanaWadModeValues.Forbidden
                ' The older and newer constant names map to the same value.
                Case "ALLOWED_WITH_RESTRICTIONS", "RESTRICTIONS" 'Compatibility reasons B4Hana 1.0 had not ALLOWED_WITH_RESTRICTIONS as const, so we can release planning easily, subsequent versions of B4Hana have new value
                    Return B4HanaWadModeValues.AllowedWithRestrictions
                ' A missing key gives Nothing, which VB's Select Case matches against "", so a
                ' missing key also ends up as Standard.
                Case "STANDARD", "ALLOWED", "" 'Compatibility reasons B4Hana 1.0 had not STANDARD as const, so we can deliver new clients which have standard set in the BW, subsequent versions of B4Hana have new value
                    Return B4HanaWadModeValues.Standard
                ' Any other value falls back to the restricted mode.
                Case Else
                    ' unknown result set to restriction to stay conform with backend restriction
                    Return B4HanaWadModeValues.AllowedWithRestrictions
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Can a T-LOGO type be used in publish or other operations 
    ''' </summary>
    ''' <value>boolean  </value>
    Public ReadOnly Property IsTlogoSupported(ByVal Tlogo As String) As Boolean
        Get
            ' Only these five types are known. Any other type, and any flag other than exactly
            ' "X", gives False.
            Select Case Tlogo
                Case "BITM"
                    If mProperties.Item("TLOGO_BITM_SUPPORTED") = "X" Then
                        Return True
                    End If
                Case "BTMP"
                    If mProperties.Item("TLOGO_BTMP_SUPPORTED") = "X" Then
                        Return True
                    End If
                Case "ERPT"
                    If mProperties.Item("TLOGO_ERPT_SUPPORTED") = "X" Then
                        Return True
                    End If
                Case "THEM"
                    If mProperties.Item("TLOGO_THEM_SUPPORTED") = "X" Then
                        Return True
                    End If
                Case "XLWB"
                    If mProperties.Item("TLOGO_XLWB_SUPPORTED") = "X" Then
                        Return True
                    End If
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property WAD_VALIDATE_TNTITEM As String
        Get
            Return mProperties.Item("WAD_VALIDATE_TNTITEM")
        End Get
    End Property

    Public ReadOnly Property IsNW70ServerOrHigher() As Boolean
        Get
            Return CheckServerVersion("40A00")
        End Get
    End Property

    ''' <summary>
    ''' The minimum itself is capped: any argument sorting above "70016" returns False whatever the
    ''' server reports. A Nothing ServerVersion compares as empty, so "40A00" against Nothing is
    ''' False.
    ''' </summary>
    Public Function CheckServerVersion(ByVal iMinimumVersion As String) As Boolean
        Return iMinimumVersion <= "70016" AndAlso ServerVersion >= iMinimumVersion
    End Function

    ''' <summary>
    ''' Compares against separate minimums for the 700 and 701 code lines. A two-character argument
    ''' is a support package and gets the release prefixed, and a five-character one is used as
    ''' given. Any other length makes the result False. Example: ("17","17") becomes "70017" and
    ''' "70117"; "70018" passes through the 700 branch, "70105" fails both branches, and "70120"
    ''' passes through the 701 branch.
    ''' </summary>
    Public Function CheckServerVersion(ByVal iMinimumVersion700 As String, ByVal iMinimumVersion701 As String) As Boolean
        Dim lMinimumVersion700Long As String = ""
        Dim lMinimumVersion701Long As String = ""
        Dim lPreconditionFulfilled As Boolean = True
        If iMinimumVersion700.Length = 5 Then
            lMinimumVersion700Long = iMinimumVersion700
        Else
            If iMinimumVersion700.Length = 2 Then
                lMinimumVersion700Long = "700" & iMinimumVersion700
            Else
                lPreconditionFulfilled = False
            End If
        End If

        If iMinimumVersion701.Length = 5 Then
            lMinimumVersion701Long = iMinimumVersion701
        Else
            If iMinimumVersion701.Length = 2 Then
                lMinimumVersion701Long = "701" & iMinimumVersion701
            Else
                lPreconditionFulfilled = False
            End If
        End If

        If lPreconditionFulfilled Then
            ' These are plain string comparisons, so they only order correctly while both sides
            ' share the same length and layout. A Nothing ServerVersion compares as an empty
            ' string and fails.
            Return (ServerVersion >= lMinimumVersion700Long AndAlso ServerVersion < "701") OrElse ServerVersion >= lMinimumVersion701Long
        End If

        Return lPreconditionFulfilled

    End Function

    Public ReadOnly Property WADStartAuth() As Boolean
        Get
            Return mSystemInfo.WAD_START_AUTH <> ""
        End Get
    End Property

    Public ReadOnly Property HttpsPrefix() As String
        Get
            If mSystemInfo.HTTPS_PREFIX Is Nothing Then
                Return ""
            End If
            ' Nothing becomes empty and the value is trimmed, so WithHTTP and WithHTTPS are True
            ' only for a non-blank prefix.
            Return mSystemInfo.HTTPS_PREFIX.Trim
        End Get
    End Property

    Public ReadOnly Property HttpPrefix() As String
        Get
            If mSystemInfo.HTTP_PREFIX Is Nothing Then
                Return ""
            End If
            Return mSystemInfo.HTTP_PREFIX.Trim
        End Get
    End Property

    Friend ReadOnly Property BI_RUNTIME_URL_PREFIX() As String
        Get
            Return mSystemInfo.BI_RUNTIME_URL_PREFIX
        End Get
    End Property

    Public ReadOnly Property PortalURLPrefix() As String
        Get
            If mSystemInfo.PORTAL_URL_PREFIX Is Nothing Then
                Return ""
            End If
            ' Unlike the HTTP prefixes, this one is not trimmed.
            Return mSystemInfo.PORTAL_URL_PREFIX
        End Get
    End Property

    Public ReadOnly Property WithHTTP() As Boolean
        Get
            Return Len(HttpPrefix) > 0
        End Get
    End Property

    Public ReadOnly Property WithHTTPS() As Boolean
        Get
            Return Len(HttpsPrefix) > 0
        End Get
    End Property


    Friend ReadOnly Property PORTAL_RFCDEST() As String
        Get
            Return mSystemInfo.PORTAL_RFCDEST
        End Get
    End Property

    Friend ReadOnly Property PORTAL_IS_DEFAULT_PORTAL() As String
        Get
            Return mSystemInfo.PORTAL_IS_DEFAULT_PORTAL
        End Get
    End Property

    Friend ReadOnly Property PORTAL_SYSTEM_NAME() As String
        Get
            Return mSystemInfo.PORTAL_SYSTEM_NAME
        End Get
    End Property

    ''' <summary>
    ''' Returns the defaultWorkbook
    ''' Just useful after logon
    ''' </summary>
    ''' <value>The DefaultWorkbook or empty sting.</value>
    ''' <remarks>the getter and setter for this property should be private but do not have VB.Net syntax for it </remarks>
    Public Property OriginalDefaultWorkbook() As String
        Get
            Return mSystemInfo.ORIGINAL_DEFAULT_WORKBOOK
        End Get
        Set(ByVal Value As String)
            mSystemInfo.ORIGINAL_DEFAULT_WORKBOOK = Value
        End Set
    End Property

    Public Property DefaultWorkbook() As String
        Get
            Return mSystemInfo.DEFAULT_WORKBOOK
        End Get
        Set(ByVal Value As String)
            mSystemInfo.DEFAULT_WORKBOOK = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the title of the defaultWorkbook
    ''' Just useful after logon
    ''' </summary>
    ''' <value>The title of the DefaultWorkbook or empty sting.</value>
    ''' <remarks>the setter for this property should be private but do not have VB.Net syntax for it </remarks>
    Public Property DefaultWorkbookTitle() As String
        Get
            Return mSystemInfo.DEFAULT_WORKBOOK_TITLE
        End Get
        Set(ByVal Value As String)
            mSystemInfo.DEFAULT_WORKBOOK_TITLE = Value
        End Set
    End Property

    Public ReadOnly Property UserDebugSetting() As BExDebugLevel
        Get
            Return StringToDebugLevel(mSystemInfo.USER_DEBUG_SETTING)
        End Get
    End Property
    Public ReadOnly Property CurrentDebugSetting() As BExDebugLevel
        Get
            Return StringToDebugLevel(mSystemInfo.CURRENT_DEBUG_SETTING)
        End Get
    End Property
    Public ReadOnly Property TraceInfoStringShort() As String
        Get
            ' Uses only stored values and no destination members, so it still works after Close.
            Return BWLogSystemName & "/" & BWClient & "/" & BWSystem & "/" & BWHost & "/" & ServerVersion & "/" & BWLanguage & "/GUI=" & IsGUIAttached.ToString
        End Get
    End Property

    Public ReadOnly Property TraceInfoStringLong() As String
        Get
            ' Reads NCoDestination and RfcSystemAttributes directly, so it needs a destination and
            ' throws once Close has dropped it.
            Return "System            = " & BWSystem & vbCrLf & _
                        "LogSystem         = " & BWLogSystemName & vbCrLf & _
                        "Client            = " & BWClient & vbCrLf & _
                        "BWHost            = " & BWHost & vbCrLf & _
                        "BW Server Version = " & ServerVersion & vbCrLf & _
                        "LANG              = " & BWLanguage & vbCrLf & _
                        "IsUnicodeABAPStack= " & isUnicodeABAPStack.ToString & vbCrLf & _
                        "UC/App/DB-Codepage= " & isUnicodeABAPStack.ToString & "/" & BWCodepageAppl & "/" & BWCodepageDB & vbCrLf & _
                        "RFC:OwnCP/PartnerCP=" & RfcSystemAttributes.CodePage & "/" & RfcSystemAttributes.PartnerCodePage & vbCrLf & _
                        "HTTP(s)Prefix     = " & HttpsPrefix & vbCrLf & _
                        "User              = " & BWUser & vbCrLf & _
                        "AppServer         = " & NCoDestination.AppServerHost & vbCrLf & _
                        "SystemNumber      = " & NCoDestination.SystemNumber & vbCrLf & _
                        "SystemRelease     = " & RfcSystemAttributes.PartnerRelease & vbCrLf & _
                        "KernelRel         = " & RfcSystemAttributes.KernelRelease & vbCrLf & _
                        "Language/RTL      = " & BWLanguage & "/" & BWisRTLLanguage & vbCrLf & _
                        "IsGUIAttached     = " & IsGUIAttached.ToString & vbCrLf & _
                        "CTODlgActive      = " & CTODlgActive & vbCrLf & _
                        "Portal RFCDEST    = " & PORTAL_RFCDEST & vbCrLf & _
                        "Portal System Name= " & PORTAL_SYSTEM_NAME & vbCrLf & _
                        "Portal is default = " & (mSystemInfo.PORTAL_IS_DEFAULT_PORTAL = "X").ToString & vbCrLf & _
                        "BIRT URL Prefix   = " & BI_RUNTIME_URL_PREFIX & vbCrLf
        End Get
    End Property

#End Region 'Members for System information

#Region "EventhandlerAsSharedMember"
    ''' <summary>
    ''' These shared events fire for every connection in the process, and handlers find the
    ''' connection in the event args. A handler stays referenced until it is removed.
    ''' </summary>
    Public Shared Event NewValidConnection(ByVal oConnection As BExCommunicationEventArgs)
    Public Shared Event InvalidateConnection(ByVal oConnection As BExCommunicationEventArgs)

    Shared Sub RaiseEvent_NewValidConnection(ByVal iBexSAPCOnnection As BExSAPConnection)
        RaiseEvent NewValidConnection(New BExCommunicationEventArgs(iBexSAPCOnnection))
    End Sub

    Shared Sub RaiseEvent_InvalidateConnection(ByVal iBexSAPCOnnection As BExSAPConnection)
        RaiseEvent InvalidateConnection(New BExCommunicationEventArgs(iBexSAPCOnnection))
    End Sub

#End Region 'EventhandlerAsSharedMember

#Region "getSystemInformationFailed"
    Private Sub GetSystemInformation(Optional ByVal iToolVersionMapping As Hashtable = Nothing, Optional ByVal iKeepStatisticInfo As Boolean = False, Optional ByVal iDebugLevel As BExDebugLevel = BExDebugLevel.useDefault)
        Dim lStartTime As Long = DateTime.Now.Ticks
        Dim lParameter As New BExParameter 'replace RFC_INIT_BEX in BExSAPConnection
        Dim lRetXMLServer As String
        Dim lMsgServer As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim lXMLDocument As New Xml.XmlDocument
        ' Both function wrappers are pointed at this connection before probing. Otherwise the
        ' FUNCTION_EXISTS checks and the RFC call below would go to whatever connection they held
        ' before.
        CommunicationFactory.SUNI.SAPConnection = Me
        CommunicationFactory.RSR_XLS_RFC.SAPConnection = Me

        ' There are three outcomes. Either the XML-based system information service answers, or
        ' the older control-texts call does. If neither exists, the destination is released and
        ' ForeignSystem is thrown.
        If CommunicationFactory.SUNI.FUNCTION_EXISTS("RS_SYSTEM_INFORMATION") Then
            'RS2 Backend is available
            lParameter.Add("APPLICATION", "SERVICES")
            lParameter.Add("CMD", "GET_SYSTEM_INFORMATION")
            Dim lValue As String
            If iKeepStatisticInfo Then
                lValue = "X"
            Else
                lValue = ""
            End If

            lParameter.Add("KEEP_STATISTIC", lValue)
            ' useDefault is -1, so a debug level is only sent when the caller chose one
            ' explicitly.
            If iDebugLevel > -1 Then
                lParameter.Add(BExSAPConnection.C_DEBUG_LEVEL, CInt(iDebugLevel).ToString)
            End If


            ' Without a mapping, this application's prefix and entry assembly version are sent.
            ' With a mapping, both tool parameters are sent only when both keys exist and the
            ' version is a String; otherwise neither is sent. A name that is not a String goes out
            ' as Nothing.
            If iToolVersionMapping Is Nothing Then
                lParameter.Add(BExSAPConnection.C_FRONTEND_TOOL, BExTrace.APPPrefix)
                lParameter.Add(BExSAPConnection.C_FRONTEND_TOOL_VERSION, BExTrace.GetEntryAssemblyFileVersion)
            Else
                Dim lToolName As String
                Dim lToolVersion As String
                If iToolVersionMapping.ContainsKey(BExSAPConnection.C_FRONTEND_TOOL) Then
                    Dim lValueTool As Object
                    lValueTool = iToolVersionMapping.Item(BExSAPConnection.C_FRONTEND_TOOL)
                    If TypeOf lValueTool Is String Then
                        lToolName = CStr(lValueTool)
                    End If
                    If iToolVersionMapping.ContainsKey(BExSAPConnection.C_FRONTEND_TOOL_VERSION) Then
                        Dim lValueVersion As Object
                        lValueVersion = iToolVersionMapping.Item(BExSAPConnection.C_FRONTEND_TOOL_VERSION)
                        If TypeOf lValueVersion Is String Then
                            lToolVersion = CStr(lValueVersion)

                            lParameter.Add(BExSAPConnection.C_FRONTEND_TOOL, lToolName)
                            lParameter.Add(BExSAPConnection.C_FRONTEND_TOOL_VERSION, lToolVersion)
                        End If
                    End If

                End If
            End If

            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lRetXMLServer, Nothing, lMsgServer, Nothing)

            ' LoadXml rejects text that does not start with markup, so a leading byte-order mark
            ' is removed first.
            lRetXMLServer = BExFileServices.StripBOM(lRetXMLServer)
            lXMLDocument.LoadXml(lRetXMLServer)

            Dim lNodelist As Xml.XmlNodeList
            lNodelist = lXMLDocument.GetElementsByTagName("MEMBERS")
            ' Fills the raw dictionary before deserializing. Both steps take the first MEMBERS
            ' element, so the reply must contain at least one.
            ExtractSystemPropertiesIntoDictionary(lNodelist)
            ' parse xmlreturn into structure member
            Dim lXMLTextReader As New System.Xml.XmlTextReader(lNodelist.Item(0).OuterXml, System.Xml.XmlNodeType.Element, Nothing)

            Dim lXMLSerializer As New System.Xml.Serialization.XmlSerializer(mSystemInfo.GetType)

            ' Replaces the whole structure, so values set earlier are lost: debug settings,
            ' workbook changes or simulated data. Elements without a matching field are ignored,
            ' and missing elements leave their field Nothing.
            mSystemInfo = CType(lXMLSerializer.Deserialize(lXMLTextReader), BExSAPConnection.MEMBERS)

            'Special magic for NW70 
            mSystemInfo.ORIGINAL_DEFAULT_WORKBOOK = mSystemInfo.DEFAULT_WORKBOOK

            Dim lPropertyEntry As BExSAPConnection.PropertyEntry
            ' The first entry for an ID wins and later duplicates are dropped; the debugger stops
            ' on them when attached. mProperties is never cleared here, so on a repeated call the
            ' entries from the earlier call keep their values. StringDictionary keys are
            ' case-insensitive, so IDs differing only in case count as duplicates.
            For Each lPropertyEntry In mSystemInfo.PROPERTY_BAG
                If Not mProperties.ContainsKey(lPropertyEntry.ID) Then
                    mProperties.Add(lPropertyEntry.ID, lPropertyEntry.DATA)
                Else
                    If System.Diagnostics.Debugger.IsAttached Then
                        System.Diagnostics.Debugger.Break()
                    End If
                End If
                'Fix for SP < 17 In This SPs, the function module RS_SYSTEM_INFORMATION still exists (sp 16) when changing this line check delivered components in BEx Analyzer
            Next
            ' Reads the version through CommunicationFactory.SAPConnection rather than this
            ' instance. Below "70007", roles count as changeable regardless of what the backend
            ' sent.
            If CommunicationFactory.SAPConnection.ServerVersion < "70007" Then
                mSystemInfo.CAN_CHANGE_PFCG_ROLES = "X"
            End If
            'With a rather old classic support this value to empty ""
            mSystemInfo.NGAP_SYSTEM = IIf(mSystemInfo.SYSAPRL > "800", "X", "").ToString()

        ElseIf CommunicationFactory.SUNI.FUNCTION_EXISTS("RSZ_X_CONTROL_TEXTS_GET") Then
            ' for example for BW350 which also must support 30B
            mSystemInfo = GetSystemInformation3x()
        Else
            ' Foreign System: remove the Backend-Destination
            If Not mNCo3RfcDestination Is Nothing Then
                SAP.Middleware.Connector.RfcSessionManager.EndContext(mNCo3RfcDestination)
                mNCo3RfcDestination = Nothing
                Dim mySessionProviderToDestroy As SAP.Middleware.Connector.ISessionProvider = mRfcSessionProvider
                SAP.Middleware.Connector.RfcSessionManager.UnregisterSessionProvider(mySessionProviderToDestroy)
            End If
            Throw New ForeignSystem
        End If

    End Sub


''' <summary>
''' Thrown when neither system information function exists, or when the control texts deliver no
''' tree.
''' </summary>
Public Class ForeignSystem : Inherits SystemException
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "The current system is not a BW System"
        End Get
    End Property
End Class


#End Region ' getSystemInformationFailed

#Region "Source Release"
    Public ReadOnly Property ServerSupportPackage() As Integer
        Get
            Dim lExtRelease As Integer = 0
            Dim lString As String
            Dim lItab As RZX0.CVERSTable
            Dim lCVERS As RZX0.CVERS

            ' The support package is cached in mProperties on first read. When no SAP_BW row is
            ' found, nothing is cached, 0 is returned and the next read calls the backend again.
            ' CInt throws if EXTRELEASE is not numeric; the cached branch checks with IsNumeric
            ' and returns 0 instead.
            If Not mProperties.ContainsKey("SP_LEVEL_SAP_BW") Then
                CommunicationFactory.RZX0.rszx_scsiGetSystemInfo(Nothing, Nothing, Nothing, _
                                            Nothing, Nothing, Nothing, lItab)
                If lItab.Count > 0 Then
                    For Each lCVERS In lItab
                        If lCVERS.COMPONENT = "SAP_BW" Then
                            lExtRelease = CInt(lCVERS.EXTRELEASE)
                            mProperties.Add("SP_LEVEL_SAP_BW", lExtRelease.ToString)
                            Exit For
                        End If
                    Next
                End If
            Else
                lString = mProperties.Item("SP_LEVEL_SAP_BW")
                If IsNumeric(lString) Then
                    lExtRelease = CInt(lString)
                End If
            End If
            Return lExtRelease
        End Get
    End Property
#End Region 'Source Release

#Region "System Properties"
    ''' <summary>
    ''' Clears first, then adds one entry per direct child of the first node, mapping the element
    ''' name to its full inner text. StringDictionary.Add throws on a duplicate name, compared
    ''' case-insensitively, so a reply repeating a child element fails here.
    ''' </summary>
    Private Sub ExtractSystemPropertiesIntoDictionary(ByVal iNodelist As Xml.XmlNodeList)
        Dim lCounter As Integer = 0
        mSystemProperties.Clear()
        For Each lNode As Xml.XmlNode In iNodelist.Item(0).ChildNodes
            If lNode.HasChildNodes Then
                lCounter = lNode.ChildNodes.Count
            End If
            mSystemProperties.Add(lNode.Name, lNode.InnerText)
            lCounter = 0
        Next
    End Sub

    ''' <summary>
    ''' This path fills neither mSystemProperties nor mProperties. As a result, SystemPropertyGet
    ''' and CustomPropertyGet return "" and the properties read from mProperties see missing keys.
    ''' </summary>
    Private Function GetSystemInformation3x() As MEMBERS
        Dim lControlTextIParams As New RZX0.RSZ_X_CTG_IPARAMSTable
        ' pControlTexts is only assigned here. On the service path it keeps its previous value
        ' when it is passed to the text pool check.
        pControlTexts = New RZX0.RSZ_X_CONTROL_TEXTTable
        Dim lControlText As RZX0.RSZ_X_CONTROL_TEXT

        Dim lCaption As String
        Dim lTemp As String
        Dim lTempHistory As String

        Dim lTreestructure As RZX0.RSZ_X_TREESTRUCTURETable

        Dim lMembers As New MEMBERS
        Dim lcountertexts As Integer

        Dim lControlTextEParams As New RZX0.RSZ_X_CTG_EPARAMSTable
        lTreestructure = New RZX0.RSZ_X_TREESTRUCTURETable

        CommunicationFactory.RZX0.rszxControlTextsGet("", "", lControlTextIParams, _
                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                                       lCaption, lTemp, lTempHistory, Nothing, _
                                       lControlTextEParams, pControlTexts, BExCompatibility.OperatorTable, lTreestructure, lcountertexts)

        ' An empty tree structure means the backend is not treated as a BW system. The session is
        ' logged off before ForeignSystem is thrown.
        If lTreestructure.Count = 0 Then
            Throw New ForeignSystem
        End If

        For Each lControlText In pControlTexts
            Select Case lControlText.TARGETID
                Case "SYUNAME"
                    lMembers.BWUSER = lControlText.Caption
                Case "SYLANGUISO"
                    lMembers.LANGU = lControlText.Caption
                Case "SYMANDT"
                    lMembers.CLIENT = lControlText.Caption
                Case "SYHOST"
                    lMembers.HOST = lControlText.Caption
                Case "SYSYSID"
                    lMembers.SYSID = lControlText.Caption
                Case "SYSAPRL"
                    lMembers.SYSAPRL = lControlText.Caption
            End Select
        Next

        Dim lControlTextEParam As RZX0.RSZ_X_CTG_EPARAMS
        ' Only the first export row is used, so the call must return at least one.
        lControlTextEParam = lControlTextEParams.Item(0)
        lMembers.SERVER_VERSION = lControlTextEParam.SERVER_VERSION
        lMembers.LOG_SYS_NAME = lControlTextEParam.LOG_SYS_NAME
        lMembers.BROADCASTER_AVAILABLE = lControlTextEParam.BROADCASTER_AVAILABLE
        lMembers.CTO_DLG_ACTIVE = lControlTextEParam.CTO_DLG_ACTIVE
        lMembers.HTTPS_PREFIX = lControlTextEParam.HTTPS_PREFIX

        lMembers.PORTAL50_AVAILABLE = lControlTextEParam.PORTAL50_AVAILABLE
        lMembers.PORTAL_AVAILABLE = lControlTextEParam.PORTAL_AVAILABLE

        ' The older path delivers no GUI flag, so a GUI is always assumed.
        lMembers.GUI_ATTACHED = "X"
        lMembers.WAD_START_AUTH = lControlTextEParam.WAD_START_AUTH
        lMembers.SHOW_FOLDERS = lTemp
        lMembers.SHOW_HISTORY = lTempHistory
        ' An empty array rather than Nothing, so enumerating PROPERTY_BAG does not fail.
        lMembers.PROPERTY_BAG = New PropertyEntry() {}
        Return lMembers

    End Function

    ''' <summary>
    ''' Returns the value (string) of a system property with a given id.
    ''' </summary>
    ''' <param name="iId">The id of the property.</param>
    ''' <value>The value.</value>
    ''' <remarks>If no property with the given id exists, the function returns 
    ''' the empty string.</remarks>
    Public Function SystemPropertyGet(ByVal iId As String) As String
        ' A missing id gives "", unlike ServerRelease, which returns Nothing for a missing key.
        If mSystemProperties.ContainsKey(iId) Then
            Return mSystemProperties(iId)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the value (string) of a custom property with a given id.
    ''' </summary>
    ''' <param name="iId">The id of the property.</param>
    ''' <value>The value.</value>
    ''' <remarks>If no property with the given id exists, the function returns 
    ''' the empty string.</remarks>
    Public Function CustomPropertyGet(ByVal iId As String) As String
        If mProperties.ContainsKey(iId) Then
            Return mProperties(iId)
        Else
            Return ""
        End If
    End Function

    ''' <summary>Whether the backend lets a front-end tool work with it (property TOOL_ACCESS_&lt;tool&gt; is "X").</summary>
    Public Function IsBExSupported(ByVal iTool As String) As Boolean
        Return CustomPropertyGet("TOOL_ACCESS_" & iTool) = "X"
    End Function

    ''' <summary>The backend's text for a tool it does not let in: which tool to use instead (property BEX_ACCESS_TOOL).</summary>
    Public ReadOnly Property BExAccessTool() As String
        Get
            Return CustomPropertyGet("BEX_ACCESS_TOOL")
        End Get
    End Property
#End Region ' System Properties

#Region " DebugLevel"
    ''' <summary>
    ''' -1 is never sent to the backend; the other values go out as their integer text.
    ''' </summary>
    Public Enum BExDebugLevel
        useDefault = -1
        endUser = 1
        customerDebug = 2
        sapDebug = 3
        sapDetailDebug = 4
        eUndefined = useDefault
        None = endUser
        Details = customerDebug
        ALL_MESSAGES = sapDetailDebug
        lcr = endUser
        lca = customerDebug
        lwa = sapDebug
        len = sapDetailDebug
    End Enum

    Public Enum BExNCo3TraceLevel
        NoTrace = 0
        Level1 = 1
        Level2 = 2
        Level3 = 3
        Level4 = 4
    End Enum

    ''' <summary>
    ''' The root name and field names must match the reply's OUTPUT element and its children
    ''' exactly, because XML names are case-sensitive.
    ''' </summary>
    <System.Xml.Serialization.XmlRoot("OUTPUT")> _
    Public Structure GetDebugLevelReturnType
        Public user_setting As String
        Public current_probclass As String
    End Structure

    Public Sub GetDebugLevelSettings()
        Dim lRetXMLDebugLevel As String
        Dim lNodelist As Xml.XmlNodeList
        Dim lStartTime As Long = DateTime.Now.Ticks
        Dim lParameter As New BExParameter
        Dim lMsgServer As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim lXMLDocument As New Xml.XmlDocument
        System.Diagnostics.Trace.WriteLine("BExSAPConnection.GetDebugLevel")
        Dim lGetDebugLevelReturnType As GetDebugLevelReturnType
        ' Only runs on backends at or above "70016"; otherwise both debug settings keep their
        ' previous values.
        If CheckServerVersion("70016") Then
            lParameter.Add("APPLICATION", "SERVICES")
            lParameter.Add("CMD", "DEBUG_LEVEL_GET")

            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lRetXMLDebugLevel, Nothing, lMsgServer, Nothing)
            ' A tick is 100 ns, so dividing by 1,000,000 gives tenths of a second: 25,000,000
            ' ticks print as 25, which is 2.5 s.
            System.Diagnostics.Trace.WriteLine("BExSAPConnection.GetDebugLevel (RSR_XLS_NET_INTERFACE)): " & ((DateTime.Now.Ticks - lStartTime) / 1000000.0).ToString)
            lRetXMLDebugLevel = BExFileServices.StripBOM(lRetXMLDebugLevel)
            lXMLDocument.LoadXml(lRetXMLDebugLevel)
            lNodelist = lXMLDocument.GetElementsByTagName("OUTPUT")
            If lNodelist.Count > 0 Then
                Dim lMessage As String = lNodelist.Item(0).OuterXml
                ' parse xmlreturn into structure member
                Dim lXMLTextReader As New System.Xml.XmlTextReader(lMessage, System.Xml.XmlNodeType.Element, Nothing)

                Dim lXMLSerializer As New System.Xml.Serialization.XmlSerializer(lGetDebugLevelReturnType.GetType)

                lGetDebugLevelReturnType = CType(lXMLSerializer.Deserialize(lXMLTextReader), GetDebugLevelReturnType)

                mSystemInfo.USER_DEBUG_SETTING = lGetDebugLevelReturnType.user_setting
                mSystemInfo.CURRENT_DEBUG_SETTING = lGetDebugLevelReturnType.current_probclass
            End If
        End If

    End Sub

    Public Sub SetDebugLevel(ByVal iDebugLevel As BExDebugLevel)
        Dim lRetXMLDebugLevel As String
        Dim lStartTime As Long = DateTime.Now.Ticks
        Dim lParameter As New BExParameter
        Dim lMsgServer As RSR_XLS_RFC.BICS_PROV_T_MESSAGE
        Dim lXMLDocument As New Xml.XmlDocument
        System.Diagnostics.Trace.WriteLine("BExSAPConnection.SetDebugLevel: " & iDebugLevel.ToString)
        ' useDefault leaves the backend as it is, so no call is made.
        If iDebugLevel = BExDebugLevel.useDefault Then
            Exit Sub
        End If

        If CheckServerVersion("70016") Then
            lParameter.Add("APPLICATION", "SERVICES")
            lParameter.Add("CMD", "DEBUG_LEVEL_SET")
            lParameter.Add(C_DEBUG_LEVEL, CInt(iDebugLevel).ToString)
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lRetXMLDebugLevel, Nothing, lMsgServer, Nothing)
            System.Diagnostics.Trace.WriteLine("BExSAPConnection.SetDebugLevel (RSR_XLS_NET_INTERFACE)): " & ((DateTime.Now.Ticks - lStartTime) / 1000000.0).ToString)
            mSystemInfo.CURRENT_DEBUG_SETTING = CInt(iDebugLevel).ToString
        End If


    End Sub

    ''' <summary>
    ''' Only the first character counts: "3" and "3X" both give sapDebug. Nothing, empty or any
    ''' other leading character gives useDefault.
    ''' </summary>
    Private Shared Function StringToDebugLevel(ByVal iString As String) As BExDebugLevel
        If iString Is Nothing Then
            Return BExDebugLevel.useDefault
        End If
        If iString.StartsWith("1") Then
            Return BExDebugLevel.endUser
        End If
        If iString.StartsWith("2") Then
            Return BExDebugLevel.customerDebug
        End If
        If iString.StartsWith("3") Then
            Return BExDebugLevel.sapDebug
        End If
        If iString.StartsWith("4") Then
            Return BExDebugLevel.sapDetailDebug
        End If
        Return BExDebugLevel.useDefault
    End Function

    Public ReadOnly Property BytesTransferred() As Integer
        Get
            Return CInt(BExGeneratedProxy.BytesTransferred(NCoDestination))
        End Get
    End Property

    Public Class InvalidRequest : Inherits System.Exception
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "This property is only available in pre Apollo releases"
            End Get
        End Property
    End Class

#End Region


End Class 'BExSAPConnection
