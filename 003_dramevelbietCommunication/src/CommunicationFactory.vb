Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml.Serialization
Imports dramevel.bi.et.common
Imports SAP.LogonControlEx
Imports SAP.Middleware.Connector

Public Class CommunicationFactory

    ''' <summary>
    ''' Error codes compared against RFC return codes; HandleSubRc shows a fixed "RFC call failed"
    ''' box only for RfcErrorCall (20000) and reads backend messages for any other value, including
    ''' 20001 and 20002.
    ''' </summary>
    Public Enum CRfcError
        RfcErrorCall = 20000
        RfcErrorDuringReconnect = 20001
        RfcErrorAfterReconnect = 20002
    End Enum

    Private Const gcRfcError As Int16 = -1

    ' configuration area of the class - > used for internal settings in bexcommunication
    Class BExUserSettings
        ''' <summary>
        ''' Shape that XmlSerializer writes and reads for both storage locations; the public field
        ''' names become the XML element names, so renaming a field makes values saved under the old
        ''' name load as their default False.
        ''' </summary>
        Public Structure UserSettings
            Public LogOnWithGuiAttached As Boolean
            Public KeepStatInfo As Boolean
            <XmlElement(IsNullable:=False)> Public DisplayMessagesAutomatically As Boolean
        End Structure

        ''' <summary>
        ''' The three shared properties only change the in-memory psUserSettings; nothing is
        ''' persisted until Save runs, which every logon method does right after assigning
        ''' LogOnWithGUIAttached and KeepStatInfo.
        ''' </summary>
        Public Shared Property LogOnWithGUIAttached() As Boolean
            Get
                Return psUserSettings.LogOnWithGuiAttached
            End Get
            Set(ByVal value As Boolean)
                psUserSettings.LogOnWithGuiAttached = value
            End Set
        End Property
        Public Shared Property KeepStatInfo() As Boolean
            Get
                Return psUserSettings.KeepStatInfo
            End Get
            Set(ByVal value As Boolean)
                psUserSettings.KeepStatInfo = value
            End Set
        End Property
        Public Shared Property DisplayMessagesAutomatically() As Boolean
            Get
                Return psUserSettings.DisplayMessagesAutomatically
            End Get
            Set(ByVal value As Boolean)
                psUserSettings.DisplayMessagesAutomatically = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the current settings for the whole process; it stays at the structure default (all
        ''' False) when LoadSettings finds nothing it can read.
        ''' </summary>
        Private Shared psUserSettings As UserSettings

        ''' <summary>
        ''' Runs once, on first access to any shared member of BExUserSettings, so the first logon
        ''' or the first parameterless LogOn(IntPtr) already sees the persisted flags; an exception
        ''' LoadSettings does not catch leaves this class unusable for the rest of the process as a
        ''' TypeInitializationException.
        ''' </summary>
        Shared Sub New()
            LoadSettings()
        End Sub

        ''' <summary>
        ''' Reads the machine-wide FIPS policy and caches it in pFIPSEnabled; a value of 0 means
        ''' off, any other number means on. When the policy key is absent, lKey is Nothing, the
        ''' GetValue call throws, the exception is traced, and the previously cached pFIPSEnabled
        ''' (False on the first call) is returned.
        ''' </summary>
        Public Shared Function CheckFIPSEnabled() As Boolean
            'Check if FIPS is enabled or not
            Dim lFIPS As Integer
            Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Lsa\FipsAlgorithmPolicy")
            Try
                ' lFIPS is still 0 here, so a missing "Enabled" value under an existing key is
                ' read as 0 and counts as FIPS off.
                lFIPS = CInt(lKey.GetValue("Enabled", lFIPS))
                If lFIPS = 0 Then
                    pFIPSEnabled = False
                Else
                    pFIPSEnabled = True
                End If
            Catch ex As System.Exception
                Trace.WriteLine(ex)
            Finally
                If Not lKey Is Nothing Then
                    lKey.Close()
                End If
            End Try
            Return pFIPSEnabled
        End Function

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Load order: a settings file in the TEMP folder wins over everything; without it, FIPS on
        ''' means no file is read and only the one-time notice may be shown; otherwise the XML in
        ''' the per-assembly isolated store is read. FileNotFoundException and
        ''' InvalidOperationException, which XmlSerializer raises for malformed XML, are traced and
        ''' leave psUserSettings at its defaults.
        ''' </summary>
        Private Shared Sub LoadSettings()
            Dim lSerializer As New System.Xml.Serialization.XmlSerializer(GetType(UserSettings))
            Dim lStream As IsolatedStorage.IsolatedStorageFileStream
            Try
                Dim lStorageLocation As String = BExCommunicationTempFile
                ' Save deletes this file whenever it writes to isolated storage, so it exists only
                ' while FIPS was on at the last save; its presence alone decides the source, even
                ' if the FIPS policy has since been switched off.
                If File.Exists(lStorageLocation) Then
                    psUserSettings = BExUserSettings.LoadUserSettingsFromTempFile(lStorageLocation)
                Else
                    ' CheckFIPSEnabled also refreshes pFIPSEnabled; FIPSCheck here only informs
                    ' the user, psUserSettings keeps its defaults.
                    If BExUserSettings.CheckFIPSEnabled Then
                        'FIPS Enabled - no reading of cfg files
                        BExUserSettings.FIPSCheck()
                    Else
                        ' FileMode.Open requires an earlier Save to have created the file in the
                        ' user store for this assembly.
                        lStream = New IsolatedStorage.IsolatedStorageFileStream("BExCommunication.xml", FileMode.Open, IsolatedStorage.IsolatedStorageFile.GetUserStoreForAssembly)
                        ' The whole stream is copied into a byte array sized from the stream
                        ' length and deserialized from memory.
                        Dim lByteArray(CInt(lStream.Length) - 1) As Byte
                        lStream.Read(lByteArray, 0, CInt(lStream.Length))
                        Dim lMemoryStream As New MemoryStream(lByteArray)

                        psUserSettings = CType(lSerializer.Deserialize(lMemoryStream), UserSettings)

                    End If
                End If

            Catch e As FileNotFoundException
                Trace.WriteLine("CommunicationFactory.UserSettings.LoadSettings: " & e.Message)
            Catch e As InvalidOperationException
                Trace.WriteLine("CommunicationFactory.UserSettings.LoadSettings: " & e.Message)
            End Try

            ' The stream is closed after both catch blocks so a deserialization failure does not
            ' keep the isolated storage file open.
            If Not lStream Is Nothing Then
                lStream.Close()
            End If
        End Sub

        ''' <summary>
        ''' Shows the FIPS notice at most once per user: the FIPSEvaluated flag is read from
        ''' HKCU\Software\SAP\BEx, and after the box is shown it is set and written back. An empty
        ''' or blank iMsgText is replaced by the built-in text, which includes iMsgNoteNumber.
        ''' </summary>
        Public Shared Sub FIPSCheck(Optional ByVal iMsgText As String = "", Optional ByVal iMsgCaption As String = "Save & Read User Settings", Optional ByVal iMsgNoteNumber As String = "1714573")
            Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx")
            ' If HKCU\Software\SAP\BEx does not exist, the cached FIPSEvaluated is kept. It is
            ' also the default when the value is missing.
            If Not lKey Is Nothing Then
                ' A stored registry value takes precedence over the in-memory flag; when the value
                ' is missing, GetValue returns the current cached flag so nothing changes.
                FIPSEvaluated = CBool(lKey.GetValue("FIPSEvaluated", FIPSEvaluated))
                lKey.Close()
            End If
            If FIPSEvaluated = False Then
                Dim lMsgText As String = iMsgText
                If lMsgText.Trim = "" Then
                    lMsgText = "The local security option 'System cryptography: Use FIPS compliant algorithms for encryption, hashing, and signing' is enabled." & vbCrLf & "As a result, User Settings cannot be handled within the default storage location." & vbCrLf & vbCrLf & "Please see note '" & iMsgNoteNumber & "' for more details."
                End If
                Dim lResMsg As System.Windows.Forms.DialogResult = New System.Windows.Forms.DialogResult
                lResMsg = System.Windows.Forms.MessageBox.Show(lMsgText, iMsgCaption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                ' Set before writing so the notice stays suppressed for this process even when the
                ' registry key is absent and the write below does nothing.
                FIPSEvaluated = True
                WriteFIPSEvaluatedInReg(FIPSEvaluated)
            End If
        End Sub

        ''' <summary>Saves the settings either in the temp folder or in isolated storage</summary>
        ''' <remarks></remarks>
        Friend Shared Sub Save()
            ' Writes psUserSettings to the TEMP folder file when FIPS is on and to isolated
            ' storage otherwise. In both cases the old TEMP file is removed first, which keeps
            ' LoadSettings, which checks the TEMP file before isolated storage, reading whichever
            ' copy was written last. Failures are only traced, so a logon continues even when
            ' settings cannot be saved.
            Dim lUserSettingsSerializer As New System.Xml.Serialization.XmlSerializer(GetType(UserSettings))
            Dim lfile As System.IO.FileStream
            Try
                Dim lTempPath As String = BExUserSettings.BExCommunicationTempPath
                Dim lTempFile As String = BExUserSettings.BExCommunicationTempFile
                Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx")

                ' Registry key is closed here because this branch leaves through Exit Sub before
                ' the later Close.
                If BExUserSettings.CheckFIPSEnabled Then
                    'FIPS is enabled, isolated storage cannot be used for storing user settings
                    'we store them in temp path instead
                    If Not lKey Is Nothing Then
                        lKey.Close()
                    End If
                    ' May show the one-time FIPS notice before the settings are written.
                    BExUserSettings.FIPSCheck()
                    ' CreateDirectory also builds the missing BW\COMMON parents under TEMP.
                    If Not Directory.Exists(lTempPath) Then
                        Directory.CreateDirectory(lTempPath)
                    End If
                    ' The file is deleted and created anew so the serialized XML fully replaces
                    ' any earlier, longer content.
                    If File.Exists(lTempFile) Then
                        File.Delete(lTempFile)
                    End If

                    lfile = File.Create(lTempFile)
                    lUserSettingsSerializer.Serialize(lfile, BExUserSettings.psUserSettings)
                    lfile.Close()

                    Exit Sub
                End If

                'FIPS is not enabled, we check user settings in Isolated Storage
                If Not lKey Is Nothing Then
                    ' With FIPS off, a stored FIPSEvaluated is reset to False, so if the policy is
                    ' switched on again later FIPSCheck shows its notice once more.
                    If Not lKey.GetValue("FIPSEvaluated") Is Nothing Then
                        Call BExUserSettings.WriteFIPSEvaluatedInReg(False)
                    End If
                    lKey.Close()
                End If

                'Case FIPS is not enabled, keep using isolated storage as default
                Dim lStream As New IsolatedStorage.IsolatedStorageFileStream("BExCommunication.xml", FileMode.Create, IsolatedStorage.IsolatedStorageFile.GetUserStoreForAssembly)
                ' Removing the TEMP copy is required: LoadSettings prefers it, so leaving it would
                ' hide the isolated storage settings written just below.
                If File.Exists(lTempFile) Then
                    File.Delete(lTempFile)
                End If
                lUserSettingsSerializer.Serialize(lStream, BExUserSettings.psUserSettings)
                lStream.Close()
            Catch ex As InvalidOperationException
                Trace.WriteLine("CommunicationFactory.Save: " & ex.Message)
                Trace.WriteLine("User Settings Cannot be Saved!")
            Catch exs As System.Exception
                Trace.WriteLine(exs.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Opens HKCU\Software\SAP\BEx for writing; OpenSubKey never creates the key, so when it is
        ''' missing nothing is stored and the flag lives only in memory. A failing SetValue is
        ''' traced and the key is still closed by Finally.
        ''' </summary>
        Public Shared Sub WriteFIPSEvaluatedInReg(ByVal iFIPSEvaluated As Boolean)
            Dim lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx", True)
            If Not lKey Is Nothing Then
                Try
                    lKey.SetValue("FIPSEvaluated", iFIPSEvaluated)
                Catch ex As System.Exception
                    Trace.WriteLine("BExUserSettings.WriteFIPSEvaluatedInReg: System.Exception" & ex.Message)
                    Exit Sub
                Finally
                    lKey.Close()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Built from the TEMP environment variable; if TEMP is not set, VB string concatenation
        ''' treats Nothing as empty and the result is the rooted path "\BW\COMMON\UserSettings". NCo
        ''' trace files are also written to this folder.
        ''' </summary>
        Public Shared ReadOnly Property BExCommunicationTempPath() As String
            Get
                Dim lTemp As String = System.Environment.GetEnvironmentVariable("TEMP")
                Return lTemp & "\BW\COMMON\UserSettings"
            End Get
        End Property
        Public Shared ReadOnly Property BExCommunicationTempFile() As String
            Get
                Return BExCommunicationTempPath & "\BExCommunication.xml"
            End Get
        End Property
        ''' <summary>
        ''' Deserializes the given file and, as a side effect, replaces psUserSettings with the
        ''' result. On any failure the error is traced and the function's own return variable, still
        ''' the structure default with all flags False, is returned, while psUserSettings keeps its
        ''' earlier value.
        ''' </summary>
        Public Shared Function LoadUserSettingsFromTempFile(ByVal iFile As String) As UserSettings
            Dim lSerializer As New System.Xml.Serialization.XmlSerializer(GetType(UserSettings))
            Dim lStream As FileStream
            Try
                lStream = File.OpenRead(iFile)
                LoadUserSettingsFromTempFile = CType(lSerializer.Deserialize(lStream), UserSettings)
                psUserSettings = LoadUserSettingsFromTempFile
                lStream.Close()
            Catch ex As System.Exception
                Trace.WriteLine("CommunicationFactory.UserSettings.LoadUserSettingsFromTempFile: " & ex.Message)
            Finally
                If Not lStream Is Nothing Then
                    lStream.Close()
                End If
            End Try
            Return LoadUserSettingsFromTempFile
        End Function

        ''' <summary>
        ''' Cache for CheckFIPSEnabled; it only changes when that check reads the registry
        ''' successfully or when the FIPSEnabled setter is used.
        ''' </summary>
        Private Shared pFIPSEnabled As Boolean
        ''' <summary>
        ''' FIPSCheck uses this as the fallback when the registry value is missing and sets it True
        ''' once the notice has been shown.
        ''' </summary>
        Private Shared pFIPSEvaluated As Boolean

        Public Shared Property FIPSEnabled() As Boolean
            Get
                Return pFIPSEnabled
            End Get
            Set(ByVal value As Boolean)
                pFIPSEnabled = value
            End Set
        End Property

        Public Shared Property FIPSEvaluated() As Boolean
            Get
                Return pFIPSEvaluated
            End Get
            Set(ByVal value As Boolean)
                pFIPSEvaluated = value
            End Set
        End Property

    End Class
    ' end of CONFIGURATION AREA

    Public Shared ReadOnly Property BExCommunicationVersion() As String
        Get
            ' Returns the AssemblyFileVersion of the assembly that contains this class, or "" when
            ' that attribute is not present.
            Dim lCustAttributes() As Object = Assembly.GetExecutingAssembly. _
                  GetCustomAttributes( _
                      GetType(AssemblyFileVersionAttribute), _
                      False)
            If lCustAttributes.Length > 0 Then
                Return DirectCast(lCustAttributes(0), AssemblyFileVersionAttribute).Version
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Raised with the new connection after every successful logon and with Nothing from LogOff.
    ''' </summary>
    Public Delegate Sub MainConnectionChangedEventHandler(ByVal iArgs As BExCommunicationEventArgs)
    Public Shared Event MainConnectionChanged As MainConnectionChangedEventHandler
    ''' <summary>
    ''' RFCStarted and RFCEnded are raised only through RaiseRFCStarted and RaiseRFCEnded, which are
    ''' Friend, so only code in this assembly can signal the start and end of a call.
    ''' </summary>
    Public Delegate Sub RFCStartedEventHandler(ByVal iName As String, ByVal iTag As Object)

    Public Shared Event RFCStarted As RFCStartedEventHandler
    Public Delegate Sub RFCEndedEventHandler(ByVal iName As String, ByVal iTag As Object)

    Public Shared Event RFCEnded As RFCEndedEventHandler
    ''' <summary>
    ''' Cached proxies, one per function group; each getter below rebuilds or rebinds its field when
    ''' the field is Nothing or bound to a connection other than psConnection.
    ''' </summary>
    Private Shared psRZX0 As IRZX0
    Private Shared psRZX2 As IRZX2
    Private Shared psRSWAD As IRSWAD
    Private Shared psRRXWS As IRRXWS
    Private Shared psRSAH As IRSAH
    Private Shared psRSR_XLS_RFC As IRSR_XLS_RFC
    Private Shared psRSOBJS_RFC_INTERFACE As IRSOBJS_RFC_INTERFACE
    Private Shared psSUNI As ISUNI
    ''' <summary>
    ''' The one current connection shared by all proxies; logons, LogOff, SimulateSystem and the
    ''' SAPConnection setter replace it.
    ''' </summary>
    Private Shared psConnection As BExSAPConnection
    Private Shared psCommunicationMethod As BExCommunicationMethod
    ''' <summary>
    ''' msConnected becomes True on every successful logon and False on LogOff, on SimulateSystem
    ''' and when SAPConnection is set to Nothing; LogOff also sets msConnectionStateChanged to True.
    ''' </summary>
    Private Shared msConnected As Boolean = False
    Private Shared msConnectionStateChanged As Boolean = True

    Private Shared psRS_BEX_REPORT_RFC As IRS_BEX_REPORT_RFC
    Private Shared psRS_MIME_BROWSER_RFC As IRS_MIME_BROWSER_RFC
    Private Shared psRSBOLAP_BICS_CONSUMER As IRSBOLAP_BICS_CONSUMER
    Private Shared psRSFECrfc As IRSFEC
    Private Shared psDefaultBrowser As String

    ''' <summary>
    ''' Replaced with a new parameter set by LogOnWithParametersInternal and by LogOn(IntPtr, ...);
    ''' LogOn(RfcConfigParameters) and LogOn4CrystalReports work on their own set and leave this
    ''' field unchanged.
    ''' </summary>
    Private Shared psNCoRfcConfigParameters As RfcConfigParameters
    ''' <summary>
    ''' Created anew by each successful logon and registered with RfcSessionManager before
    ''' BeginContext, so the context is opened within this provider's session.
    ''' </summary>
    Private Shared psRfcSessionProvider As BExRfcSessionProvider

    ''' <summary>
    ''' Copy of iKeepStatInfo from the last successful logon, exposed through KeepStatisticInfo.
    ''' </summary>
    Private Shared psKeepStatisticInfo As Boolean

    Private Shared psRSBOLAP_BICS As IRSBOLAP_BICS

    ''' <summary>
    ''' Runs on the background thread started by Prepare and warms up the function groups listed in
    ''' fFunctionGroups. The objects it creates are local and dropped after the loop; only the work
    ''' done inside InitPrepare or the shared Prepare methods remains.
    ''' </summary>
    Private Class PrepareLoader
        Friend fFunctionGroups() As EnumFuncGroup

        Public Sub PrepareExec()
            BExTrace.WriteLine("$ Load Started")
            Dim lRRXWS As RRXWSrfc
            Dim lRSAH As RSAHrfc
            Dim lRZX0 As RZX0rfc
            Dim lRZX2 As RZX2rfc
            Dim lRSWAD As RSWADrfc
            Dim lRSOBJS_RFC_INTERFACE As RSOBJS_RFC_INTERFACErfc
            Dim lRSR_XLS_RFC As RSR_XLS_RFCrfc

            Dim lRS_BEX_REPORT_RFC As RS_BEX_REPORT_RFCrfc
            Dim lRS_MIME_BROWER_RFC As RS_MIME_BROWSER_RFCrfc
            Dim lRSFECrfc As RSFECrfc

            Dim lFunctionGroup As EnumFuncGroup

            ' Groups without a Case here, such as RRY1 and RS_ADOB passed by PrepareWAD and
            ' PrepareTW, are skipped without error.
            For Each lFunctionGroup In fFunctionGroups
                Select Case lFunctionGroup
                    Case EnumFuncGroup.RRXWS
                        lRRXWS = New RRXWSrfc
                        lRRXWS.InitPrepare()
                    Case EnumFuncGroup.RSAH
                        lRSAH = New RSAHrfc
                        lRSAH.InitPrepare()
                    Case EnumFuncGroup.RZX0
                        lRZX0 = New RZX0rfc
                        lRZX0.InitPrepare()
                    Case EnumFuncGroup.RZX2
                        lRZX2 = New RZX2rfc
                        lRZX2.InitPrepare()
                    Case EnumFuncGroup.RSWAD
                        lRSWAD = New RSWADrfc
                        lRSWAD.InitPrepare()
                    ' RSOBJS_RFC_INTERFACE is only constructed; no preparation method is called
                    ' for it.
                    Case EnumFuncGroup.RSOBJS_RFC_INTERFACE
                        lRSOBJS_RFC_INTERFACE = New RSOBJS_RFC_INTERFACErfc
                    Case EnumFuncGroup.RSR_XLS_RFC
                        lRSR_XLS_RFC = New RSR_XLS_RFCrfc
                        lRSR_XLS_RFC.InitPrepare()
                    Case EnumFuncGroup.RS_BEX_REPORT_RFC
                        ' For these three groups the preparation is the shared Prepare method of
                        ' the class; the instance created on the line before is not used by it.
                        lRS_BEX_REPORT_RFC = New RS_BEX_REPORT_RFCrfc
                        RS_BEX_REPORT_RFCrfc.Prepare()
                    Case EnumFuncGroup.RS_MIME_BROWSER_RFC
                        lRS_MIME_BROWER_RFC = New RS_MIME_BROWSER_RFCrfc
                        RS_MIME_BROWSER_RFCrfc.Prepare()
                    Case EnumFuncGroup.RSFECrfc
                        lRSFECrfc = New RSFECrfc
                        RSFECrfc.Prepare()
                End Select
            Next
            BExTrace.WriteLine("$ Prepare Load Done")
        End Sub
    End Class

#Region "loading assemblies - invisible by Internal namespace - it's because of the current bad project structure (some clients have direct reference to implementation in RFCccm and RFCcm assemblies)"
    ''' <summary>
    ''' Folder below Common Program Files from which ResolveAssembly loads the two logon control
    ''' assemblies.
    ''' </summary>
    Private Shared ReadOnly Property SapSharedFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "SAP Shared")
        End Get
    End Property

    Private Shared ReadOnly Property LocationLogonControlEx As String
        Get
            Return Path.Combine(SapSharedFolder, "LogonControlEx.dll")
        End Get
    End Property

    Private Shared ReadOnly Property LocationSAPLogonCtrl As String
        Get
            Return Path.Combine(SapSharedFolder, "SAPLogonCtrl.dll")
        End Get
    End Property

    ''' <summary>
    ''' Hooks AssemblyResolve before the first use of any shared member, so the logon control types
    ''' referenced by LogOn can be found in the shared folder when the runtime cannot locate them
    ''' next to the application.
    ''' </summary>
    Shared Sub New()
        AddHandler System.AppDomain.CurrentDomain.AssemblyResolve, New System.ResolveEventHandler(AddressOf ResolveAssembly)
    End Sub

    ''' <summary>
    ''' Runs only after the runtime's normal probing has failed. Returning Nothing hands the failure
    ''' back to the runtime, which then reports the original load error; only the two logon control
    ''' names are loaded here, by exact file path.
    ''' </summary>
    Private Shared Function ResolveAssembly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim lAssemblyName As New System.Reflection.AssemblyName(args.Name)
        Dim lLowerAssemblyName As String = lAssemblyName.Name.ToLower
        ' Satellite resource lookups for any assembly fail here silently, so a missing culture
        ' falls back to neutral resources without reaching the debugger breaks below.
        If lLowerAssemblyName.EndsWith(".resources") Then
            Return Nothing
        End If
        Select Case lLowerAssemblyName
            Case "saplogonctrl"
                ' With a debugger attached, a missing file breaks first; without one, LoadFile
                ' raises for the missing path and the type load fails.
                If Debugger.IsAttached AndAlso Not File.Exists(LocationSAPLogonCtrl) Then
                    Debugger.Break()
                End If
                Return Assembly.LoadFile(LocationSAPLogonCtrl)

            Case "logoncontrolex"
                If Debugger.IsAttached AndAlso Not File.Exists(LocationLogonControlEx) Then
                    Debugger.Break()
                End If
                Return Assembly.LoadFile(LocationLogonControlEx)

            ' These names are left to the runtime without a debugger stop, since the comments mark
            ' their resolution failures as expected during development.
            Case "bexapi"
                'May happen anytime - development environment
                Return Nothing

            Case "bexaddin"
                'May happen anytime - development environment
                Return Nothing

            Case "bexselectorapi"
                'May happen anytime - development environment
                Return Nothing

            Case "bexcommon"
                'May happen anytime - development environment
                Return Nothing

            Case "bexthemes"
                'May happen anytime - development environment
                Return Nothing

            ' Any other unresolved name stops an attached debugger, except generated
            ' ".xmlserializers" assemblies, which XmlSerializer probes for and can do without.
            Case Else
                If Debugger.IsAttached AndAlso Not lLowerAssemblyName.EndsWith(".xmlserializers") _
                AndAlso Not lLowerAssemblyName.EndsWith(".resources") Then
                    Debugger.Break()
                End If
        End Select
        Return Nothing
    End Function
#End Region


    ''' <summary>
    ''' Window handle 1 is passed when no form is given; the statistics flag is always False on this
    ''' path.
    ''' </summary>
    Public Shared Function LogOn(Optional ByVal iForm As System.Windows.Forms.Form = Nothing, _
                          Optional ByVal iWithGUI As Boolean = False, _
                          Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As BExSAPConnection

        If iForm Is Nothing Then
            Return LogOn(CType(1, IntPtr), iWithGUI, False, , iDebugLevel)
        Else
            Return LogOn(iForm.Handle, iWithGUI, False, , iDebugLevel)
        End If
    End Function

    ''' <summary>
    ''' Closes and drops the connection. The cached proxies keep their old objects, but because
    ''' psConnection is now Nothing their SAPConnection no longer matches, so each getter rebinds
    ''' them on the next access.
    ''' </summary>
    Public Shared Sub LogOff()
        If Not psConnection Is Nothing Then
            psConnection.Close()
        End If
        psConnection = Nothing
        msConnected = False
        msConnectionStateChanged = True
        RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(Nothing))
    End Sub

    ''' <summary>
    ''' The handle passed on is always IntPtr 1 regardless of iWHND; eBackEndError is handed through
    ''' ByRef to the target overload, which resets it to False.
    ''' </summary>
    Public Shared Function LogOn(ByVal iWithGUI As Boolean, _
                                 Optional ByVal iWHND As Integer = 1, _
                                 Optional ByVal iKeepStatInfo As Boolean = False, _
                                 Optional ByRef eBackEndError As Boolean = False, _
                                 Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As BExSAPConnection

        Return LogOn(New System.IntPtr(1), iWithGUI, iKeepStatInfo, eBackEndError, iDebugLevel)
    End Function

    ''' <summary>
    ''' Logs on without the logon control, using the given password, window handle 0 and the two
    ''' ticket parts joined into one string; returns True only when a connection was created.
    ''' </summary>
    Public Shared Function LogOnFromVBA(ByVal iWithGUI As Boolean, _
                                        ByVal iUser As String, _
                                        ByVal iPassword As String, _
                                        ByVal iSystemID As String, _
                                        ByVal iAppServer As String, _
                                        ByVal iSysNo As Long, _
                                        ByVal iClient As String, _
                                        ByVal iLanguage As String, _
                                        ByVal iSNCName As String, _
                                        ByVal iSNCQuality As String, _
                                        Optional ByVal iKeepStatInfo As Boolean = False, _
                                        Optional ByVal iTicket As String = "", _
                                        Optional ByVal iTicket2 As String = "", _
                                        Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault, _
                                        Optional ByVal iRouter As String = "") As Boolean
        If LogOnWithParametersInternal(CType(0, IntPtr), False, iWithGUI, iUser, iPassword, iSystemID, iAppServer, iSysNo, iClient, iLanguage, iSNCName, iSNCQuality, iKeepStatInfo, iTicket & iTicket2, iDebugLevel, iRouter) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same parameter path as LogOnWithParametersInternal but through the logon control with an
    ''' empty password; iTicket and iTicket2 are concatenated in that order, e.g. "AB" and "CD"
    ''' become the single ticket "ABCD".
    ''' </summary>
    Public Shared Function LogOnWithParameters(ByVal iWHND As IntPtr, _
                                 ByVal iWithGUI As Boolean, _
                                 ByVal iUser As String, _
                                 ByVal iSystemID As String, _
                                 ByVal iAppServer As String, _
                                 ByVal iSysNo As Long, _
                                 ByVal iClient As String, _
                                 ByVal iLanguage As String, _
                                 ByVal iSNCName As String, _
                                 ByVal iSNCQuality As String, _
                                 Optional ByVal iKeepStatInfo As Boolean = False, _
                                 Optional ByVal iTicket As String = "", _
                                 Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault, _
                                 Optional ByVal iRouter As String = "", _
                                 Optional ByVal iTicket2 As String = "") As BExSAPConnection

        Return LogOnWithParametersInternal(iWHND, True, iWithGUI, iUser, "", iSystemID, iAppServer, iSysNo, iClient, iLanguage, iSNCName, iSNCQuality, iKeepStatInfo, iTicket & iTicket2, iDebugLevel, iRouter)
    End Function

    ''' <summary>
    ''' Shared worker for the parameter-based logons. With iUseLogonCtrl the destination comes from
    ''' LogonControlExImpl, with a second try without SNC when the first returns Nothing; without it
    ''' RfcDestinationManager is used with PASSWD. On success the shared connection state is
    ''' replaced and the new BExSAPConnection returned; otherwise Nothing is returned and the shared
    ''' connection is left as it was.
    ''' </summary>
    Private Shared Function LogOnWithParametersInternal(ByVal iWHND As IntPtr, _
                                                        ByVal iUseLogonCtrl As Boolean, _
                                                        ByVal iWithGUI As Boolean, _
                                                        ByVal iUser As String, _
                                                        ByVal iPassword As String, _
                                                        ByVal iSystemID As String, _
                                                        ByVal iAppServer As String, _
                                                        ByVal iSysNo As Long, _
                                                        ByVal iClient As String, _
                                                        ByVal iLanguage As String, _
                                                        ByVal iSNCName As String, _
                                                        ByVal iSNCQuality As String, _
                                                        ByVal iKeepStatInfo As Boolean, _
                                                        ByVal iTicket As String, _
                                                        ByVal iDebugLevel As BExSAPConnection.BExDebugLevel, _
                                                        ByVal iRouter As String) As BExSAPConnection

        Dim lLogonCtrl As New LogonControlExImpl
        Dim lSAPConnection As BExSAPConnection

        ' Flags are saved before the logon is attempted, so they are persisted even if it fails.
        BExUserSettings.LogOnWithGUIAttached = iWithGUI
        BExUserSettings.KeepStatInfo = iKeepStatInfo
        BExUserSettings.Save()

        ' A fresh set for every call, so keys from an earlier logon, such as SAPROUTER or
        ' MYSAPSSO2, cannot leak into this one.
        psNCoRfcConfigParameters = New RfcConfigParameters

        ' SetNCoRfcConfigParameters overwrites an existing key, so later calls in this method
        ' replace earlier values instead of adding duplicates.
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "NAME", "BEx")
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "POOL_SIZE", "1")
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "MAX_POOL_SIZE", "1")
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "IDLE_TIMEOUT", "28800")
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SYSID", iSystemID)
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "USER", iUser)
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "LANG", iLanguage)
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "ASHOST", iAppServer)
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SYSNR", CStr(iSysNo))
        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "CLIENT", iClient)

        ' A ticket is only added when non-empty; an empty string leaves MYSAPSSO2 out entirely.
        If Not iTicket = "" Then
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "MYSAPSSO2", iTicket)
        End If

        ' SNC is switched on only when a partner name is given; iSNCQuality is then stored as
        ' given, even if empty.
        If Not iSNCName = "" Then
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_PARTNERNAME", iSNCName)
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_QOP", iSNCQuality)
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_MODE", "1")

            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_SSO", "1")

            ' error message in NCo.log file
            ' Assumption - error is caused below (if also smth else is wrong in parameters).
            'E 20-05-10 15:45:14 38CACEE52A660026E10000008C1581E2 SncSsoSyncEvents            164      "SSO event for 'CN=HANA, O=SAP-AG, C=DE' does not exist" Message: Mutex(Global\NCO3-SSO-CN=HANA, O=SAP-AG, C=DE) wasn't found
            ' E 20-05-10 15:45:14 38CACEE52A660026E10000008C1581E2 SapSnc3                 309      Initialization failed, error code = "General failure" Message: RfcInit - SncInit failed (error code: 21)
            ' to avoid it - I put below line
        End If

        ' With both a ticket and an SNC name, SNC_SSO set to "1" above is overwritten with "0",
        ' while SNC_MODE stays "1".
        If iTicket <> "" And iSNCName <> "" Then
            'I want to avoid mixture of X509 and SNC in case both provided
            'THIS IS NOT GOOD ASSUMPTION (even if both provided - SNC may need to be used
            'OTHER idea is to build two RfcConfigParameters: one including SNC, and second not in case of errors
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_SSO", "0")
        End If
        ' "/H" and the empty string both mean no router; any other value is stored unchanged as
        ' SAPROUTER.
        If Not iRouter = "/H" And Not iRouter = "" Then
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SAPROUTER", iRouter)
        End If
        Dim lRfcdest As RfcDestination
        ' USE_SAPGUI is "1" or "0" from iWithGUI, always set here without looking for an earlier
        ' value.
        Dim lUseSAPGUI As String = CStr(IIf(iWithGUI, "1", "0"))

        SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "USE_SAPGUI", lUseSAPGUI)
        'Set Tracing only if linked by parameter
        If Not NCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace Then
            ' Reading NCo3TraceLevel first triggers the registry evaluation, so the field read on
            ' this line is already filled; the value is the enum name in upper case, e.g. Level2
            ' becomes "LEVEL2".
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "TRACE", psNCo3TraceLevel.ToString().ToUpper)
            RfcTrace.TraceDirectory = BExUserSettings.BExCommunicationTempPath
        End If
        ' The handle is widened to Long for the logon control; the boolean third argument is True
        ' on the first attempt and False on the retry below.
        If iUseLogonCtrl Then
            lRfcdest = lLogonCtrl.Logon(CLng(iWHND), psNCoRfcConfigParameters, True)
        Else
            ' PASSWD is only set on this path; the logon control path never receives the password
            ' argument.
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "PASSWD", iPassword)
            lRfcdest = RfcDestinationManager.GetDestination(psNCoRfcConfigParameters)
        End If

        ' The retry applies only to the logon control path: the SNC partner and quality are
        ' emptied and SNC_MODE set to "0" on the same shared parameter set before asking again.
        If lRfcdest Is Nothing And iUseLogonCtrl Then
            'No success as we still use the parameters used for failing logon, we need to create a new parameter list
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_PARTNERNAME", "")
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_QOP", "")
            SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "SNC_MODE", "0")

            lRfcdest = lLogonCtrl.Logon(CLng(iWHND), psNCoRfcConfigParameters, False)
        End If

        ' Success sequence shared with the other logons: msConnected, a new session provider
        ' registered and its context begun, then the connection stored with NCo3 as communication
        ' method.
        If Not lRfcdest Is Nothing Then
            msConnected = True
            psRfcSessionProvider = New BExRfcSessionProvider
            psRfcSessionProvider.SetSession(psRfcSessionProvider.CreateSession)
            RfcSessionManager.RegisterSessionProvider(psRfcSessionProvider)
            ' BeginContext must follow RegisterSessionProvider so the stateful context belongs to
            ' the provider that BExSAPConnection receives next.
            RfcSessionManager.BeginContext(lRfcdest)

            lSAPConnection = New BExSAPConnection(lRfcdest, psRfcSessionProvider)
            ' psConnection must be set before the following steps: the event arguments and
            ' CheckFrontend(SAPConnection) both read it, and proxies rebind to it on their next
            ' access.
            psConnection = lSAPConnection
            psCommunicationMethod = BExCommunicationMethod.NCo3

            ' The statistics flag and debug level are passed on to the connection; the first
            ' optional argument is left at its default.
            psConnection.ObtainSystemInformationandCheckVersion(, iKeepStatInfo, iDebugLevel)
            psKeepStatisticInfo = iKeepStatInfo
            RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(psConnection))
            ' CheckFrontend is given the shared SAPConnection property, which at this point is the
            ' connection just created.
            Dim lCheckFrontend As New BExCheckFrontend
            lCheckFrontend.CheckFrontend(SAPConnection)

            Return lSAPConnection
        End If


        ' Reached when no destination could be obtained; shared connection state and msConnected
        ' are not changed on this path.
        Return Nothing
    End Function


    ''' <summary>Logon using Nco3 library as above, but with double checking in registry being necessary with older version of sideinfo/SAPGUI</summary>
    ''' <param name="iWHND">handle of the parent window</param>
    ''' <param name="iWithGUI">the connection against system during logging on shows redefinition of function groups</param>
    ''' <param name="iKeepStatInfo">this must be true, otherwise you cant ask the system for RC or communication timings</param>
    ''' <param name="eBackEndError">True - if during logon occured an exception on BE</param>
    ''' <param name="iDebugLevel">possibly switch off/on the webI debug information</param>
    ''' <returns>BExSAPConnection to work with</returns>
    ''' <remarks>Use this logon with the most attention. The only time you need to use this logon is if you want to use 
    ''' LOGONCONTROL_EX dependent ticket - for now only bex client uses such way of logon which is based on find.vbs javascript detection
    ''' without logon.
    ''' Different structure for parameters are needed for different logons. </remarks>
    Public Shared Function LogOn(ByVal iWHND As IntPtr, _
                          ByVal iWithGUI As Boolean, _
                          Optional ByVal iKeepStatInfo As Boolean = False, _
                          Optional ByRef eBackEndError As Boolean = False, _
                          Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As BExSAPConnection
        ' eBackEndError is reset on entry, so a value left by an earlier call never leaks through.
        eBackEndError = False

        BExUserSettings.LogOnWithGUIAttached = iWithGUI
        BExUserSettings.KeepStatInfo = iKeepStatInfo
        BExUserSettings.Save()

        Try
            Dim logonCtrl As New LogonControlExImpl
            Dim client As RfcDestination
            Dim lSAPConnection As BExSAPConnection

            ' Parameter set with its own NAME and a pool of up to 10; no system, user or client is
            ' added here, those are left to the logon control.
            psNCoRfcConfigParameters = New RfcConfigParameters

            psNCoRfcConfigParameters.Add("NAME", "BExCommunicationNCo3")
            psNCoRfcConfigParameters.Add("MAX_POOL_SIZE", "10")
            psNCoRfcConfigParameters.Add("POOL_SIZE", "1")
            psNCoRfcConfigParameters.Add("IDLE_TIMEOUT", "0")

            ' The set was created just above with only four keys, so USE_SAPGUI is not present yet
            ' and is taken from iWithGUI.
            Dim lUseSAPGUI As String = ""
            If Not psNCoRfcConfigParameters Is Nothing Then
                If psNCoRfcConfigParameters.ContainsKey("USE_SAPGUI") Then
                    lUseSAPGUI = psNCoRfcConfigParameters("USE_SAPGUI")
                End If
            End If
            If lUseSAPGUI = "" Then
                lUseSAPGUI = CStr(IIf(iWithGUI, "1", "0"))

                SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "USE_SAPGUI", lUseSAPGUI)
            End If
            'Set Tracing only if linked by parameter
            If Not NCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace Then
                SetNCoRfcConfigParameters(psNCoRfcConfigParameters, "TRACE", psNCo3TraceLevel.ToString().ToUpper)
                RfcTrace.TraceDirectory = BExUserSettings.BExCommunicationTempPath
            End If

            'NCo3 - I have added possibility to return null by logon control
            'Also I have enforced specific logon pop up series
            'Use LogOnWithParameters with iWithGUI = false (False - as Logon is not shown)
            'This is needed in client case, but you can use the function in webI or designer (maybe also in explorer)
            'If you want to use LogOn with parameters only for GUI=FALSE, please add attention for True or False cases in Designer
            'BI Explorer - I do not think there is such need (probably interesting for client, but to do this you may need completely new end point and methods for explorer to use based on this logon)

            Try
                ' Exceptions from the logon control are swallowed here; client then stays Nothing
                ' and the check below returns Nothing.
                client = logonCtrl.Logon(CLng(iWHND), psNCoRfcConfigParameters, False)
            Catch ex As System.Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try

            ' A cancelled or failed logon returns Nothing without touching psConnection or
            ' msConnected.
            If client Is Nothing Then
                If Debugger.IsAttached Then Debugger.Break()
                Return Nothing
            End If

            ' Same success sequence as LogOnWithParametersInternal: session provider, context,
            ' shared connection, system information, event, frontend check.
            msConnected = True
            psRfcSessionProvider = New BExRfcSessionProvider
            psRfcSessionProvider.SetSession(psRfcSessionProvider.CreateSession)
            RfcSessionManager.RegisterSessionProvider(psRfcSessionProvider)
            RfcSessionManager.BeginContext(client)

            lSAPConnection = New BExSAPConnection(client, psRfcSessionProvider)
            psConnection = lSAPConnection
            psCommunicationMethod = BExCommunicationMethod.NCo3

            psConnection.ObtainSystemInformationandCheckVersion(, iKeepStatInfo, iDebugLevel)
            psKeepStatisticInfo = iKeepStatInfo

            RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(psConnection))

            Dim lCheckFrontend As New BExCheckFrontend
            lCheckFrontend.CheckFrontend(SAPConnection)

            If lSAPConnection Is Nothing Then eBackEndError = True

            Return lSAPConnection
        Catch ex As System.Exception
            ' Any exception in the steps after the logon control returns Nothing to the caller;
            ' with a debugger attached it stops first.
            If Debugger.IsAttached Then Debugger.Break()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs on with a parameter set built by the caller, without logon control or dialog. The
    ''' caller's object itself is modified: USE_SAPGUI is added when missing and TRACE when tracing
    ''' is on. Returns Nothing for a Nothing or empty set, when no destination is obtained, or when
    ''' any later step throws.
    ''' </summary>
    Public Shared Function LogOn(ByVal iNCoRfcConfigParameters As RfcConfigParameters, _
                          Optional ByVal iWithGUI As Boolean = True, _
                          Optional ByVal iKeepStatInfo As Boolean = False, _
                          Optional ByRef eBackEndError As Boolean = False, _
                          Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As BExSAPConnection

        Dim client As RfcDestination
        Dim lSAPConnection As BExSAPConnection

        Dim lUseSAPGUI As String = ""
        eBackEndError = False

        If iNCoRfcConfigParameters Is Nothing Then Return Nothing
        If iNCoRfcConfigParameters.Count = 0 Then Return Nothing

        ' A USE_SAPGUI already in the set overrides iWithGUI: "1" makes it True and any other
        ' non-empty value False, e.g. "0" with iWithGUI True saves LogOnWithGUIAttached as False;
        ' when missing it is written from iWithGUI.
        If iNCoRfcConfigParameters.ContainsKey("USE_SAPGUI") Then
            lUseSAPGUI = iNCoRfcConfigParameters("USE_SAPGUI")
        End If
        'NCO3 Logon with Parameters
        If Not lUseSAPGUI = "" Then
            iWithGUI = (lUseSAPGUI = "1")
        Else
            lUseSAPGUI = CStr(IIf(iWithGUI, "1", "0"))
            SetNCoRfcConfigParameters(iNCoRfcConfigParameters, "USE_SAPGUI", lUseSAPGUI)
        End If

        'Set Tracing only if linked by parameter
        If Not NCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace Then
            SetNCoRfcConfigParameters(iNCoRfcConfigParameters, "TRACE", psNCo3TraceLevel.ToString().ToUpper)
            RfcTrace.TraceDirectory = BExUserSettings.BExCommunicationTempPath
        End If

        ' Settings are saved after USE_SAPGUI has been evaluated, so the saved GUI flag matches
        ' what is sent to the connector.
        BExUserSettings.LogOnWithGUIAttached = iWithGUI
        BExUserSettings.KeepStatInfo = iKeepStatInfo
        BExUserSettings.Save()

        Try
            Try
                ' Errors from the connector are swallowed; client stays Nothing and leads to the
                ' message box below.
                client = RfcDestinationManager.GetDestination(iNCoRfcConfigParameters)
            Catch ex As System.Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try
            If client Is Nothing Then
                MsgBox("Connection failed - NCO3 test")
                Return Nothing
            End If

            msConnected = True
            psRfcSessionProvider = New BExRfcSessionProvider
            psRfcSessionProvider.SetSession(psRfcSessionProvider.CreateSession)
            RfcSessionManager.RegisterSessionProvider(psRfcSessionProvider)
            RfcSessionManager.BeginContext(client)

            lSAPConnection = New BExSAPConnection(client, psRfcSessionProvider)
            psConnection = lSAPConnection
            psCommunicationMethod = BExCommunicationMethod.NCo3

            psConnection.ObtainSystemInformationandCheckVersion(, iKeepStatInfo, iDebugLevel)
            psKeepStatisticInfo = iKeepStatInfo

            RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(psConnection))

            Dim lCheckFrontend As New BExCheckFrontend
            lCheckFrontend.CheckFrontend(SAPConnection)

            If lSAPConnection Is Nothing Then eBackEndError = True

            Return lSAPConnection

        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs on with the GUI and statistics flags stored by the last save, as loaded by
    ''' BExUserSettings at first access.
    ''' </summary>
    Public Shared Function LogOn(ByVal iWHND As IntPtr, _
                          Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As BExSAPConnection
        Return LogOn(iWHND, BExUserSettings.LogOnWithGUIAttached, BExUserSettings.KeepStatInfo, , iDebugLevel)
    End Function

    ''' <summary>
    ''' Logs on through the logon control with window handle 0 and its own local parameter set, so
    ''' psNCoRfcConfigParameters is not replaced. A ticket replaces SYSID and USER; SNC, router, GUI
    ''' and trace are handled as in LogOnWithParametersInternal, but there is no retry. Returns True
    ''' when a connection was created.
    ''' </summary>
    Public Shared Function LogOn4CrystalReports(ByVal iWithGUI As Boolean, _
                          ByVal iUser As String, _
                          ByVal iSystemID As String, _
                          ByVal iAppServer As String, _
                          ByVal iSysNo As Long, _
                          ByVal iClient As String, _
                          ByVal iLanguage As String, _
                          ByVal iSNCName As String, _
                          ByVal iSNCQuality As String, _
                          ByVal iCodepage As String, _
                          ByVal iTicket As String, _
                          ByVal iRouter As String, _
                          Optional ByVal iKeepStatInfo As Boolean = False, _
                          Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As Boolean

        Dim logonCtrl As New LogonControlExImpl

        Dim lclient As RfcDestination
        Dim lSAPConnection As BExSAPConnection

        ' Local set named "BEx4CR" with a pool of exactly one connection; CODEPAGE is only sent on
        ' this path.
        Dim lRfcConfigParameters As New RfcConfigParameters

        Dim lUseSAPGUI As String

        SetNCoRfcConfigParameters(lRfcConfigParameters, "NAME", "BEx4CR")
        SetNCoRfcConfigParameters(lRfcConfigParameters, "POOL_SIZE", "1")
        SetNCoRfcConfigParameters(lRfcConfigParameters, "MAX_POOL_SIZE", "1")
        SetNCoRfcConfigParameters(lRfcConfigParameters, "IDLE_TIMEOUT", "28800")

        SetNCoRfcConfigParameters(lRfcConfigParameters, "CLIENT", iClient)
        SetNCoRfcConfigParameters(lRfcConfigParameters, "LANG", iLanguage)
        SetNCoRfcConfigParameters(lRfcConfigParameters, "CODEPAGE", iCodepage)
        SetNCoRfcConfigParameters(lRfcConfigParameters, "ASHOST", iAppServer)
        SetNCoRfcConfigParameters(lRfcConfigParameters, "SYSNR", CStr(iSysNo))
        ' With a non-empty ticket, SYSID and USER are not set at all; without one, both are set
        ' even when empty.
        If Not iTicket = "" Then
            SetNCoRfcConfigParameters(lRfcConfigParameters, "MYSAPSSO2", iTicket)
        Else
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SYSID", iSystemID)

            SetNCoRfcConfigParameters(lRfcConfigParameters, "USER", iUser)
        End If
        If Not iSNCName = "" Then
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SNC_PARTNERNAME", iSNCName)
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SNC_QOP", iSNCQuality)
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SNC_MODE", "1")
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SNC_SSO", "1")
        End If
        ' A ticket together with an SNC name overwrites SNC_SSO with "0", as in
        ' LogOnWithParametersInternal.
        If iTicket <> "" And iSNCName <> "" Then
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SNC_SSO", "0")
        End If
        If Not iRouter = "/H" And Not iRouter = "" Then
            SetNCoRfcConfigParameters(lRfcConfigParameters, "SAPROUTER", iRouter)
        End If
        lUseSAPGUI = CStr(IIf(iWithGUI, "1", "0"))

        SetNCoRfcConfigParameters(lRfcConfigParameters, "USE_SAPGUI", lUseSAPGUI)
        'Set Tracing only if linked by parameter
        If Not NCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace Then
            SetNCoRfcConfigParameters(lRfcConfigParameters, "TRACE", psNCo3TraceLevel.ToString().ToUpper)
            RfcTrace.TraceDirectory = BExUserSettings.BExCommunicationTempPath
        End If
        ' The third logon control argument is False only when neither ticket nor SNC name is
        ' given, and True when either is present.
        If iTicket = "" AndAlso iSNCName = "" Then
            lclient = logonCtrl.Logon(0, lRfcConfigParameters, False)
        Else
            lclient = logonCtrl.Logon(0, lRfcConfigParameters, True)
        End If
        If Not lclient Is Nothing Then
            msConnected = True
            psRfcSessionProvider = New BExRfcSessionProvider
            psRfcSessionProvider.SetSession(psRfcSessionProvider.CreateSession)
            RfcSessionManager.RegisterSessionProvider(psRfcSessionProvider)
            RfcSessionManager.BeginContext(lclient)

            lSAPConnection = New BExSAPConnection(lclient, psRfcSessionProvider)
            psConnection = lSAPConnection
            psCommunicationMethod = BExCommunicationMethod.NCo3

            psConnection.ObtainSystemInformationandCheckVersion(, iKeepStatInfo, iDebugLevel)
            psKeepStatisticInfo = iKeepStatInfo

            RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs(psConnection))

            Dim lCheckFrontend As New BExCheckFrontend
            lCheckFrontend.CheckFrontend(SAPConnection)

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds or overwrites a key, so callers can set the same key twice and the last value wins,
    ''' e.g. SNC_SSO "1" followed by "0" ends as "0". The set must not be Nothing.
    ''' </summary>
    Private Shared Sub SetNCoRfcConfigParameters(ByVal iNCoRfcConfigParameters As RfcConfigParameters, _
                                 ByVal iParameter As String, _
                                 ByVal iValue As String)
        If iNCoRfcConfigParameters.ContainsKey(iParameter) Then
            iNCoRfcConfigParameters(iParameter) = iValue
        Else
            iNCoRfcConfigParameters.Add(iParameter, iValue)
        End If
    End Sub

    ''' <summary>
    ''' Switching to a different method drops the ten proxies below so the next getter builds the
    ''' implementation for the new method; setting the same method again keeps all caches. psSUNI,
    ''' psRSBOLAP_BICS and psRSBOLAP_BICS_CONSUMER are not cleared here and are only rebuilt or
    ''' rebound when Nothing or bound to another connection.
    ''' </summary>
    Public Shared Sub SetCommunicationMethod(ByVal iMethod As BExCommunicationMethod)
        If iMethod <> psCommunicationMethod Then
            psRZX0 = Nothing
            psRZX2 = Nothing
            psRSWAD = Nothing
            psRRXWS = Nothing
            psRSAH = Nothing
            psRSR_XLS_RFC = Nothing

            psRSOBJS_RFC_INTERFACE = Nothing

            psRS_BEX_REPORT_RFC = Nothing
            psRS_MIME_BROWSER_RFC = Nothing
            psRSFECrfc = Nothing
        End If
        psCommunicationMethod = iMethod
    End Sub

    ''' <summary>
    ''' Starts PrepareLoader on a background thread, named "PrepareRFC" and at the given priority
    ''' (lowest by default), and returns without waiting; because it is a background thread it does
    ''' not keep the process alive. Failures while creating or starting the thread are shown in a
    ''' message box instead of being thrown.
    ''' </summary>
    Public Shared Sub Prepare(ByVal iFGroups() As EnumFuncGroup, Optional ByVal iThreadPriority As ThreadPriority = ThreadPriority.Lowest)
        Dim prepLoader As New PrepareLoader
        prepLoader.fFunctionGroups = iFGroups
        Dim lThread As Threading.Thread
        Try
            lThread = New Threading.Thread(AddressOf prepLoader.PrepareExec)
        Catch e As Exception
            MsgBox("threadcreation: " & e.Message)
        End Try
        ' Relies on the thread created in the Try above.
        lThread.Name = "PrepareRFC"
        Try
            lThread.IsBackground = True
            lThread.Priority = iThreadPriority
            lThread.Start()
        Catch e As Exception
            MsgBox("treadsetpriority: " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Preparation set for WAD; RS_ADOB and RRY1 are in the list but have no Case in PrepareLoader,
    ''' so only the other five groups do work.
    ''' </summary>
    Public Overloads Shared Sub PrepareWAD()
        Prepare(New EnumFuncGroup() {EnumFuncGroup.RZX0, EnumFuncGroup.RSWAD, EnumFuncGroup.RS_ADOB, EnumFuncGroup.RRXWS, EnumFuncGroup.RRY1, EnumFuncGroup.RSAH, EnumFuncGroup.RZX2}, ThreadPriority.Lowest)
    End Sub

    ''' <summary>
    ''' Like PrepareWAD without RSWAD and RS_ADOB; of the five groups listed, RRY1 has no Case in
    ''' PrepareLoader.
    ''' </summary>
    Public Overloads Shared Sub PrepareTW()
        Prepare(New EnumFuncGroup() {EnumFuncGroup.RZX0, EnumFuncGroup.RRXWS, EnumFuncGroup.RRY1, EnumFuncGroup.RSAH, EnumFuncGroup.RZX2}, ThreadPriority.Lowest)
    End Sub

    ''' <summary>
    ''' Instance method that binds each listed group's proxy to psConnection; reading each property
    ''' already creates or rebinds the proxy before the assignment. Groups without a Case, such as
    ''' RRY1, RS_ADOB and the report, MIME and RSFEC groups, are ignored.
    ''' </summary>
    Public Overloads Sub SetConnection(ByVal iFGroups() As EnumFuncGroup)
        Dim lFunctionGroup As EnumFuncGroup
        For Each lFunctionGroup In iFGroups
            Select Case lFunctionGroup
                Case EnumFuncGroup.RRXWS
                    RRXWS.SAPConnection = psConnection
                Case EnumFuncGroup.RSAH
                    RSAH.SAPConnection = psConnection
                Case EnumFuncGroup.RZX0
                    RZX0.SAPConnection = psConnection
                Case EnumFuncGroup.RZX2
                    RZX2.SAPConnection = psConnection
                Case EnumFuncGroup.RSWAD
                    RSWAD.SAPConnection = psConnection
                Case EnumFuncGroup.RSOBJS_RFC_INTERFACE
                    RSOBJS_RFC_INTERFACE.SAPConnection = psConnection
                Case EnumFuncGroup.RSR_XLS_RFC
                    RSR_XLS_RFC.SAPConnection = psConnection
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Pattern shared by the proxy getters below: if the cached object is Nothing or bound to
    ''' another connection, psCommunicationMethod decides whether to build or rebind it or to throw
    ''' ExceptionMethodNotSupported; an already matching object is returned without looking at the
    ''' method. Here only RFC and NCo3 are supported.
    ''' </summary>
    Public Shared ReadOnly Property RSR_XLS_RFC() As IRSR_XLS_RFC
        Get
            ' After a new logon psConnection is a different object, so this test is True and the
            ' existing instance is rebound rather than replaced.
            If psRSR_XLS_RFC Is Nothing OrElse psRSR_XLS_RFC.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RRY1")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RRY1")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSR_XLS_RFC Is Nothing Then
                            psRSR_XLS_RFC = New RSR_XLS_RFCrfc
                        End If
                        psRSR_XLS_RFC.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RRY1")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RRY1")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RRY1")
                End Select
            End If
            Return psRSR_XLS_RFC
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as RSR_XLS_RFC; only RFC and NCo3 build RSBOLAP_BICS_CONSUMERrfc, all other
    ''' methods throw.
    ''' </summary>
    Public Shared ReadOnly Property RSBOLAP_BICS_CONSUMER() As IRSBOLAP_BICS_CONSUMER
        Get
            If psRSBOLAP_BICS_CONSUMER Is Nothing OrElse psRSBOLAP_BICS_CONSUMER.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSBOLAP_BICS_CONSUMER Is Nothing Then
                            psRSBOLAP_BICS_CONSUMER = New RSBOLAP_BICS_CONSUMERrfc
                        End If
                        psRSBOLAP_BICS_CONSUMER.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RSBOLAP_BICS_CONSUMER")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSBOLAP_BICS_CONSUMER")
                End Select
            End If
            Return psRSBOLAP_BICS_CONSUMER
        End Get
    End Property

    ''' <summary>
    ''' Same pattern; only RFC and NCo3 build RSBOLAP_BICSrfc, and the exceptions thrown for other
    ''' methods carry the group name "RSBOLAP_BICS_CONSUMER".
    ''' </summary>
    Public Shared ReadOnly Property RSBOLAP_BICS() As IRSBOLAP_BICS
        Get
            If psRSBOLAP_BICS Is Nothing OrElse psRSBOLAP_BICS.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSBOLAP_BICS Is Nothing Then
                            psRSBOLAP_BICS = New RSBOLAP_BICSrfc
                        End If
                        psRSBOLAP_BICS.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RSBOLAP_BICS_CONSUMER")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RSBOLAP_BICS_CONSUMER")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSBOLAP_BICS_CONSUMER")
                End Select
            End If
            Return psRSBOLAP_BICS
        End Get
    End Property

    ''' <summary>
    ''' Same pattern; only RFC and NCo3 are supported, creating RS_BEX_REPORT_RFCrfc once and
    ''' rebinding it afterwards.
    ''' </summary>
    Public Shared ReadOnly Property RS_BEX_REPORT_RFC() As IRS_BEX_REPORT_RFC
        Get
            If psRS_BEX_REPORT_RFC Is Nothing OrElse psRS_BEX_REPORT_RFC.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RS_BEX_REPORT")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RS_BEX_REPORT_RFC")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3

                        If psRS_BEX_REPORT_RFC Is Nothing Then
                            psRS_BEX_REPORT_RFC = New RS_BEX_REPORT_RFCrfc
                        End If
                        psRS_BEX_REPORT_RFC.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RS_BEX_REPORT_RFC")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RS_BEX_REPORT_RFC")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RS_BEX_REPORT_RFC")
                End Select
            End If
            Return psRS_BEX_REPORT_RFC
        End Get
    End Property

    ''' <summary>
    ''' Same pattern; only RFC and NCo3 are supported, creating RS_MIME_BROWSER_RFCrfc once and
    ''' rebinding it afterwards.
    ''' </summary>
    Public Shared ReadOnly Property RS_MIME_BROWSER() As IRS_MIME_BROWSER_RFC
        Get
            If psRS_MIME_BROWSER_RFC Is Nothing OrElse psRS_MIME_BROWSER_RFC.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RS_MIME_BROWSER")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RS_MIME_BROWSER_RFC")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRS_MIME_BROWSER_RFC Is Nothing Then
                            psRS_MIME_BROWSER_RFC = New RS_MIME_BROWSER_RFCrfc
                        End If
                        psRS_MIME_BROWSER_RFC.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RS_MIME_BROWSER_RFC")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RS_MIME_BROWSER_RFC")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RS_MIME_BROWSER_RFC")
                End Select
            End If
            Return psRS_MIME_BROWSER_RFC
        End Get
    End Property


    ''' <summary>
    ''' Unlike most groups, RZX0 has implementations for File, GUI and Standalone as well as RFC and
    ''' NCo3; only SOAP and unknown methods throw.
    ''' </summary>
    Public Shared ReadOnly Property RZX0() As IRZX0
        Get
            If psRZX0 Is Nothing OrElse psRZX0.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    ' The file implementation is created but not bound to psConnection, so it
                    ' keeps whatever connection it sets for itself.
                    Case BExCommunicationMethod.File
                        If psRZX0 Is Nothing Then
                            psRZX0 = New RZX0file
                        End If

                    Case BExCommunicationMethod.GUI
                        If psRZX0 Is Nothing Then
                            psRZX0 = New RZX0gui
                        End If
                        psRZX0.SAPConnection = psConnection

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRZX0 Is Nothing Then
                            psRZX0 = New RZX0rfc
                        End If
                        psRZX0.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RZX0")

                    ' Standalone builds its own implementation but is still bound to the current
                    ' connection.
                    Case BExCommunicationMethod.Standalone
                        If psRZX0 Is Nothing Then
                            psRZX0 = New RZX0standalone
                        End If
                        psRZX0.SAPConnection = psConnection

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RZX0")
                End Select
            End If
            Return psRZX0
        End Get
    End Property

    ''' <summary>
    ''' Accepts only RFC and NCo3; every other method, including File and GUI, throws with
    ''' "&lt;other&gt;" as method name.
    ''' </summary>
    Public Shared ReadOnly Property RSOBJS_RFC_INTERFACE() As IRSOBJS_RFC_INTERFACE
        Get
            If psRSOBJS_RFC_INTERFACE Is Nothing OrElse psRSOBJS_RFC_INTERFACE.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSOBJS_RFC_INTERFACE Is Nothing Then
                            psRSOBJS_RFC_INTERFACE = New RSOBJS_RFC_INTERFACErfc
                        End If
                        psRSOBJS_RFC_INTERFACE.SAPConnection = psConnection

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSOBJS_RFC_INTERFACE")
                End Select
            End If
            Return psRSOBJS_RFC_INTERFACE
        End Get
    End Property

    ''' <summary>
    ''' RFC, NCo3 and Standalone are supported, each with its own implementation; File, GUI and SOAP
    ''' throw.
    ''' </summary>
    Public Shared ReadOnly Property RRXWS() As IRRXWS
        Get
            If psRRXWS Is Nothing OrElse psRRXWS.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RRXWS")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RRXWS")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRRXWS Is Nothing Then
                            psRRXWS = New RRXWSrfc
                        End If
                        psRRXWS.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RRXWS")

                    Case BExCommunicationMethod.Standalone
                        If psRRXWS Is Nothing Then
                            psRRXWS = New RRXWSstandalone
                        End If
                        psRRXWS.SAPConnection = psConnection

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RRXWS")
                End Select
            End If
            Return psRRXWS
        End Get
    End Property

    ''' <summary>
    ''' RFC, NCo3 and Standalone are supported, each with its own implementation; File, GUI and SOAP
    ''' throw.
    ''' </summary>
    Public Shared ReadOnly Property RZX2() As IRZX2
        Get
            If psRZX2 Is Nothing OrElse psRZX2.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RZX2")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RZX2")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRZX2 Is Nothing Then
                            psRZX2 = New RZX2rfc
                        End If
                        psRZX2.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RZX2")

                    Case BExCommunicationMethod.Standalone
                        If psRZX2 Is Nothing Then
                            psRZX2 = New RZX2standalone
                        End If
                        psRZX2.SAPConnection = psConnection
                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RZX2")
                End Select
            End If
            Return psRZX2
        End Get
    End Property

    ''' <summary>
    ''' RFC and NCo3 build RSWADrfc; File, GUI and SOAP throw.
    ''' </summary>
    Public Shared ReadOnly Property RSWAD() As IRSWAD
        Get
            If psRSWAD Is Nothing OrElse psRSWAD.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RSWAD")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RSWAD")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSWAD Is Nothing Then
                            psRSWAD = New RSWADrfc
                        End If
                        psRSWAD.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RSWAD")

                    ' Standalone neither builds nor throws, so the getter returns the cached
                    ' value, which is Nothing when none was built before.
                    Case BExCommunicationMethod.Standalone

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSWAD")
                End Select
            End If
            Return psRSWAD
        End Get
    End Property

    ''' <summary>
    ''' Only RFC and NCo3 build RSAHrfc; Standalone has no Case and throws through Case Else.
    ''' </summary>
    Public Shared ReadOnly Property RSAH() As IRSAH
        Get
            If psRSAH Is Nothing OrElse psRSAH.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RZX2")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RZX2")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3

                        If psRSAH Is Nothing Then
                            psRSAH = New RSAHrfc
                        End If
                        psRSAH.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RSAH")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSAH")
                End Select
            End If
            Return psRSAH
        End Get
    End Property

    ''' <summary>
    ''' Same pattern; only RFC and NCo3 are supported, creating RSFECrfc once and rebinding it
    ''' afterwards.
    ''' </summary>
    Public Shared ReadOnly Property RSFEC() As IRSFEC
        Get
            If psRSFECrfc Is Nothing OrElse psRSFECrfc.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod
                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "RSFECrfc")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "RSFECrfc")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        If psRSFECrfc Is Nothing Then
                            psRSFECrfc = New RSFECrfc
                        End If
                        psRSFECrfc.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "RSFECrfc")

                    Case BExCommunicationMethod.Standalone
                        Throw New ExceptionMethodNotSupported("GUI", "RSFECrfc")

                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "RSFECrfc")
                End Select
            End If
            Return psRSFECrfc
        End Get
    End Property

    ''' <summary>
    ''' Friend proxy; for RFC and NCo3 a new SUNIrfc is created each time the cached one is missing
    ''' or bound elsewhere, instead of rebinding the old instance.
    ''' </summary>
    Friend Shared ReadOnly Property SUNI() As ISUNI
        Get
            If psSUNI Is Nothing OrElse psSUNI.SAPConnection IsNot psConnection Then
                Select Case psCommunicationMethod

                    Case BExCommunicationMethod.File
                        Throw New ExceptionMethodNotSupported("File", "SUNI")

                    Case BExCommunicationMethod.GUI
                        Throw New ExceptionMethodNotSupported("GUI", "SUNI")

                    Case BExCommunicationMethod.RFC, BExCommunicationMethod.NCo3
                        psSUNI = New SUNIrfc
                        psSUNI.SAPConnection = psConnection

                    Case BExCommunicationMethod.SOAP
                        Throw New ExceptionMethodNotSupported("Soap", "SUNI")

                    ' Standalone is an empty Case, so it neither builds nor throws and the cached
                    ' value, possibly Nothing, is returned.
                    Case BExCommunicationMethod.Standalone
                    Case Else
                        Throw New ExceptionMethodNotSupported("<other>", "SUNI")
                End Select
            End If
            Return psSUNI

        End Get
    End Property

    ''' <summary>
    ''' Values are fixed explicitly; 7 is not assigned, so existing numbers keep their meaning when
    ''' members are added.
    ''' </summary>
    Public Enum EnumFuncGroup
        RSAH = 1
        RZX0 = 2
        RZX2 = 3
        RSWAD = 4
        RRXWS = 5
        RRY1 = 6
        RS_ADOB = 8
        RSOBJS_RFC_INTERFACE = 9
        RSR_XLS_RFC = 10
        RS_BEX_REPORT_RFC = 11
        RS_MIME_BROWSER_RFC = 12
        RSFECrfc = 13
    End Enum

#Region "Functions to encode/decode passwords"
    ''' <summary>
    ''' Reads the string in steps of three: the three characters after position n are taken as
    ''' decimal digits, and 48 plus n\3 is subtracted from that number to get one character.
    ''' Example: for "x145", n=0 gives 1*100+4*10+5 = 145, Chr(145-48-0) = "a", then n=3 ends the
    ''' loop.
    ''' </summary>
    Private Shared Function PasswordDecode(ByVal iString As String) As String
        Dim n, lTemp As Integer
        n = 0
        Do While n < iString.Length - 1
            lTemp = (Asc(iString.Chars(n + 1)) - 48) * 100 + (Asc(iString.Chars(n + 2)) - 48) * 10 + (Asc(iString.Chars(n + 3)) - 48)
            PasswordDecode += Chr(lTemp - 48 - n \ 3)
            n += 3
        Loop
    End Function

    ' Problem:
    ' registry stores "path" to browser in form:
    ' "Lokale Festplatte (C:)\Programme\Internet Explorer\IEXPLORE.EXE" -
    ' instead of
    ' IEXPLORE.exe
    Private Shared Function GetDefaultBrowser() As String
        ' Returns the executable taken from the default value of HKCR\HTTP\shell\open\command,
        ' lower-cased and without quotes, or the empty string when that value is empty. A missing
        ' key is not caught here; the exception reaches the caller after the key is closed.
        Dim lBrowser As String = String.Empty
        Dim lIExplorer As Microsoft.Win32.RegistryKey = Nothing
        Try
            lIExplorer = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
            ' Quotes are removed first so the executable path and its arguments form one plain
            ' string.
            lBrowser = lIExplorer.GetValue(Nothing).ToString.ToLower.Replace("""", "")
            ' Anything after the last ".exe" is cut off, e.g. "c:\apps\b.exe -new %1" becomes
            ' "c:\apps\b.exe".
            If Not lBrowser.EndsWith("exe") Then
                lBrowser = lBrowser.Substring(0, lBrowser.LastIndexOf(".exe") + 4)
            End If
        Finally
            If Not lIExplorer Is Nothing Then
                lIExplorer.Close()
            End If
        End Try
        Return lBrowser
    End Function
#End Region

    ''' <summary>
    ''' Lazily read from the registry on the first access; while the evaluation keeps failing, every
    ''' access retries it and stops an attached debugger. A value assigned through the setter before
    ''' the first successful read is replaced by the registry result on that read.
    ''' </summary>
    Public Shared Property NCo3TraceLevel() As BExSAPConnection.BExNCo3TraceLevel
        Get
            If Not psNCo3TraceEvaluated Then
                If NCo3TraceEvaluation() = False Then
                    If Debugger.IsAttached Then Debugger.Break()
                End If
            End If
            Return psNCo3TraceLevel
        End Get
        Set(ByVal value As BExSAPConnection.BExNCo3TraceLevel)
            psNCo3TraceLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Maps HKCU\Software\SAP\BEx value NCo3TraceLevel "1" to "4" to Level1 to Level4; any other
    ''' text, including a missing value, gives NoTrace. If the key itself is missing, the exception
    ''' is traced, NoTrace is used and the result stays not evaluated, so the next read tries again.
    ''' </summary>
    Private Shared Function NCo3TraceEvaluation() As Boolean
        Dim lIExplorer As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx")
        Dim lRegEvaluated As Boolean = False
        Dim lRegLevel As String

        Try
            ' Leading and trailing blanks are ignored, so " 2 " selects Level2.
            lRegLevel = lIExplorer.GetValue("NCo3TraceLevel", "").ToString.Trim
            Select Case lRegLevel
                Case "1"
                    psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.Level1
                Case "2"
                    psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.Level2
                Case "3"
                    psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.Level3
                Case "4"
                    psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.Level4
                Case Else
                    psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace
            End Select
            lRegEvaluated = True
        Catch ex As Exception
            Trace.WriteLine(ex)
            psNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace
        Finally
            If Not lIExplorer Is Nothing Then
                lIExplorer.Close()
            End If
        End Try
        ' Only a successful read sets the flag that stops further evaluations.
        psNCo3TraceEvaluated = lRegEvaluated
        Return lRegEvaluated
    End Function

    ''' <summary>
    ''' Defaults to NoTrace, so no TRACE parameter is added before the registry has been read
    ''' successfully.
    ''' </summary>
    Private Shared psNCo3TraceLevel As BExSAPConnection.BExNCo3TraceLevel = BExSAPConnection.BExNCo3TraceLevel.NoTrace
    Private Shared psNCo3TraceEvaluated As Boolean

    ''' <summary>
    ''' A subrc equal to RfcErrorCall (20000) shows "RFC call failed! Error code: 20000" and sets
    ''' eIsError; any other value, including 0, shows the last backend message instead. eIsError is
    ''' only written, never reset, on the first path.
    ''' </summary>
    Public Shared Sub HandleSubRc(ByVal iSubrc As Integer, ByVal iMsgTitle As String, ByRef eIsError As Boolean)
        Dim lText As String = "RFC call failed! Error code: " & CStr(iSubrc)
        If iSubrc = CommunicationFactory.CRfcError.RfcErrorCall Then
            MsgBox(lText, MsgBoxStyle.Critical, iMsgTitle)
            eIsError = True
        Else
            DisplayR3Messages(iMsgTitle, eIsError)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the backend message table through the RZX0 proxy and shows its last row, choosing
    ''' the icon and eIsError from its type. Without a usable row, the type is forced to "E" with a
    ''' generic text, so the caller always gets an error in that case.
    ''' </summary>
    Private Shared Sub DisplayR3Messages(ByVal iMsgTitle As String, ByRef eIsError As Boolean)


        Dim lText As String
        Dim lId As String
        Dim lNo As String
        Dim lType As String
        Dim lSubrc As Integer
        Dim lMessages As RZX0.RRX_MESGTable
        Dim lMessagesRow As RZX0.RRX_MESG
        ' Goes through the RZX0 property, so the proxy is created or rebound to the current
        ' connection first; "1" is passed as given.
        RZX0.rszxMessagesGet("1", lMessages, lSubrc)
        If lSubrc = 0 And Not lMessages Is Nothing Then
            If lMessages.Count > 0 Then
                ' Only the last row is shown, e.g. for three returned messages index 2.
                lMessagesRow = lMessages.Item(lMessages.Count - 1)
                lId = lMessagesRow.ARBGB
                lNo = lMessagesRow.TXTNR
                lType = lMessagesRow.MSGTY
                lText &= lMessagesRow.TEXT
            End If
        End If
        ' Covers a non-zero subrc, a Nothing table, an empty table and a row with an empty type.
        If Len(lType) = 0 Then
            lType = "E"
            lText = "Operation failed! No detailed error information from backend available"
        End If
        ' "A" and "E" set eIsError True; "W", "S" and "I" set it False.
        Select Case lType
            Case "A"
                MsgBox(lText, MsgBoxStyle.Critical, iMsgTitle)
                eIsError = True
            Case "E"
                MsgBox(lText, MsgBoxStyle.Exclamation, iMsgTitle)
                eIsError = True
            Case "W", "S", "I"
                eIsError = False
                MsgBox(lText, MsgBoxStyle.Information, iMsgTitle)
            ' An unknown type shows a generic message and leaves eIsError unchanged.
            Case Else
                MsgBox("Invalid error message type!", MsgBoxStyle.Critical)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the registry on every access and caches the result only in psDefaultBrowser; an empty
    ''' result falls back to the fixed executable name below.
    ''' </summary>
    Public Shared ReadOnly Property DefaultBrowser() As String
        Get
            psDefaultBrowser = GetDefaultBrowser()
            If psDefaultBrowser = String.Empty Then
                Return "IExplorer.exe"
            Else
                Return psDefaultBrowser
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reflects the flag given at the last successful logon, not the saved user setting.
    ''' </summary>
    Public Shared ReadOnly Property KeepStatisticInfo() As Boolean
        Get
            Return psKeepStatisticInfo
        End Get

    End Property

    Public Enum BExCommunicationMethod
        RFC
        File
        GUI
        SOAP
        Standalone
        NCo3
    End Enum

    ''' <summary>
    ''' True after a successful logon until LogOff, SimulateSystem or setting SAPConnection to
    ''' Nothing.
    ''' </summary>
    Public Shared ReadOnly Property Connected() As Boolean
        Get
            Return msConnected
        End Get
    End Property

    ''' <summary>
    ''' Setting a connection here does not set Connected to True and raises no event; setting
    ''' Nothing sets Connected to False.
    ''' </summary>
    Public Shared Property SAPConnection() As BExSAPConnection
        Get
            Return psConnection
        End Get
        Set(ByVal iConnection As BExSAPConnection)
            psConnection = iConnection
            If iConnection Is Nothing Then msConnected = False
        End Set
    End Property

    ''' <summary>
    ''' The setter goes through SetCommunicationMethod, so changing the method clears the cached
    ''' proxies; logons set the field directly to NCo3 without clearing them.
    ''' </summary>
    Public Shared Property CommunicationMethod() As CommunicationFactory.BExCommunicationMethod
        Get
            Return psCommunicationMethod
        End Get
        Set(ByVal value As CommunicationFactory.BExCommunicationMethod)
            SetCommunicationMethod(value)
        End Set
    End Property

    ''' <summary>
    ''' Same message type letters that DisplayR3Messages compares as literals.
    ''' </summary>
    Const RBcMsgError As String = "E"
    Const RBcMsgWarning As String = "W"
    Const RBcMsgAbort As String = "A"
    Const RBcMsgInfo As String = "I"
    Const RBcMsgSuccess As String = "S"

#Region " Version Check  "

    ''' <summary>
    ''' Checks the calling assembly, or iAssembly when given, against the backend's required builds
    ''' and talks to the user: "001" shows a warning and returns False, "002" asks OK/Cancel with
    ''' Cancel preselected and returns False on Cancel. Returns True when the version is fine, when
    ''' there is no connection, or when the user confirms.
    ''' </summary>
    Public Shared Function CheckComponentVersion(ByVal iComponent As Application, _
                                                 Optional ByVal iAssembly As Assembly = Nothing) As Boolean
        Dim lAssembly As Assembly

        ' GetCallingAssembly is evaluated here, so it names the assembly that called this
        ' overload.
        If iAssembly Is Nothing Then
            lAssembly = Assembly.GetCallingAssembly
        Else
            lAssembly = iAssembly
        End If

        Dim lMessageClass As String
        Dim lMessageNumber As String
        Dim lAssemblyVersion As String
        Dim lAvailableVersion As String
        Dim lDocuExists As Boolean
        Dim lComponentName As String
        Dim lMessageHeader As String
        Dim lMessageDetail As String
        Dim lError As Boolean
        Dim lIsError As Boolean, lIsWarning As Boolean

        ' lError receives the private check's result, which is True when the version is fine; only
        ' False leads to the messages below.
        lError = CheckComponentVersion(lAssembly, iComponent.ToString, _
                                        lMessageClass, lMessageNumber, _
                                        lMessageHeader, lMessageDetail, _
                                        lDocuExists, lComponentName, lAssemblyVersion, _
                                        lAvailableVersion)
        If lError = False Then
            lIsError = lMessageNumber = "001"
            lIsWarning = lMessageNumber = "002"
            If lIsError Then
                MsgBox( _
                    lMessageHeader & vbCrLf & lMessageDetail, _
                    MsgBoxStyle.Exclamation, lComponentName)
            ElseIf lIsWarning Then
                ' OK continues (returns True); Cancel or closing the box returns False.
                lIsError = MsgBox( _
                    lMessageHeader & vbCrLf & lMessageDetail, _
                    MsgBoxStyle.OkCancel Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2, _
                    lComponentName) = MsgBoxResult.Cancel
            End If
        End If
        Return Not lIsError
    End Function


    ''' <summary>
    ''' Same check without any dialog; returns True when the version is fine and otherwise fills the
    ''' ByRef outputs for the caller to present. When the check passes or no connection exists, the
    ''' outputs other than eMessageText keep their incoming values.
    ''' </summary>
    Public Shared Function CheckComponentVersion(ByVal iComponent As Application, _
                                                 ByRef eMessageClass As String, _
                                                 ByRef eMessageNumber As String, _
                                                 ByRef eMessageText As String, _
                                                 ByRef eDocuExists As Boolean, _
                                                 ByRef eComponentName As String, _
                                                 ByRef eAssemblyVersion As String, _
                                                 ByRef eAvailableVersion As String, _
                                                 Optional ByVal iAssembly As Assembly = Nothing) As Boolean
        Dim lAssembly As Assembly
        If iAssembly Is Nothing Then
            lAssembly = Assembly.GetCallingAssembly
        Else
            lAssembly = iAssembly
        End If


        Dim lMessageHeader As String
        Dim lMessage As String
        Dim lError As Boolean

        lError = CheckComponentVersion(lAssembly, iComponent.ToString, _
                                        eMessageClass, eMessageNumber, lMessageHeader, lMessage, _
                                        eDocuExists, eComponentName, eAssemblyVersion, _
                                        eAvailableVersion)
        ' Header and detail are joined with one space; when the check passes both are Nothing and
        ' the result is the single space " ".
        eMessageText = lMessageHeader + " " + lMessage
        Return lError
    End Function


    ''' <summary>
    ''' Compares the private (fourth) part of the assembly's file version with the backend
    ''' properties "VER_MIN_" and "VER_ACT_" plus the component name. Example: build 250, minimum
    ''' 240, actual 260 gives message "002" with needed build "260" and returns False; a minimum of
    ''' 260 would give "001" instead.
    ''' </summary>
    Private Shared Function CheckComponentVersion(ByVal iAssembly As Assembly, _
                                            ByVal iComponentName As String, _
                                            ByRef eMessageClass As String, _
                                            ByRef eMessageNumber As String, _
                                            ByRef eMessageHeader As String, _
                                            ByRef eMessageDetail As String, _
                                            ByRef eDocuExists As Boolean, _
                                            ByRef eComponentName As String, _
                                            ByRef eAssemblyVersion As String, _
                                            ByRef eAvailableVersion As String) As Boolean
        Dim versionMin As Integer
        Dim versionAct As Integer

        ' Needs a file location; the version is read from the file on disk, so the file version's
        ' last number decides.
        Dim assemblyVersion As Integer = _
            FileVersionInfo.GetVersionInfo(iAssembly.Location).FilePrivatePart()

        ' Without a connection the check passes and no outputs are filled.
        If SAPConnection Is Nothing Then
            Return True
        End If
        ' Val turns missing or non-numeric properties into 0, which can never exceed the build, so
        ' an absent property never fails the check.
        versionMin = CInt(Val(SAPConnection.CustomPropertyGet("VER_MIN_" & iComponentName)))
        versionAct = CInt(Val(SAPConnection.CustomPropertyGet("VER_ACT_" & iComponentName)))

        ' A minimum above the build is blocking; an actual version above the build is only a
        ' recommendation, and the minimum wins when both apply.
        Dim minVersion As Boolean = (versionMin > assemblyVersion)
        Dim actVersion As Boolean = (versionAct > assemblyVersion)
        Dim VersionIsNotOK As Boolean = (minVersion OrElse actVersion)

        ' Header text comes from BExTextPool with the given default text and the placeholders
        ' filled with name, current build and needed build.
        If VersionIsNotOK Then
            eMessageClass = "RS_FRONTEND_INIT"
            eComponentName = iAssembly.GetName.Name
            eAssemblyVersion = assemblyVersion.ToString
            If minVersion Then
                eAvailableVersion = versionMin.ToString
            Else
                eAvailableVersion = versionAct.ToString
            End If

            eMessageHeader = BExTextPool.BWMessage( _
                eMessageClass, "000", "Component &1: Current build &2, needed build &3", _
                eDocuExists, eComponentName, eAssemblyVersion, eAvailableVersion)
        End If

        ' The detail text and message number are set only when the version is not OK; otherwise
        ' they keep their incoming values.
        If minVersion Then
            eMessageNumber = "001"
            eMessageDetail = BExTextPool.BWMessage( _
                 eMessageClass, eMessageNumber, _
                 "Working is not possible, you have to update the frontend first", _
                 eDocuExists)
        ElseIf actVersion Then
            eMessageNumber = "002"
            eMessageDetail = BExTextPool.BWMessage( _
                 eMessageClass, eMessageNumber, _
                 "You may continue your work, but you should update your frontend as soon as possible!", _
                 eDocuExists)
        End If
        Return Not VersionIsNotOK
    End Function

#End Region

    ''' <summary>
    ''' Replaces the shared connection with one built from a destination and supplied system
    ''' information instead of a logon; Connected becomes False and no MainConnectionChanged event
    ''' is raised, but proxies bind to it on their next access.
    ''' </summary>
    Public Shared Function SimulateSystem(ByVal iNCo3RfcDestination As RfcDestination, _
                                    ByVal iSimulatedSystemInfo As BExSAPConnection.MEMBERS) As BExSAPConnection
        psConnection = New BExSAPConnection(iNCo3RfcDestination, iSimulatedSystemInfo)
        msConnected = False
        Return psConnection
    End Function

    ' internal function
    Friend Shared Sub RaiseRFCStarted(ByVal iName As String, ByVal iTag As Object)
        ' Wrappers that let code in this assembly raise the shared RFC events, which can only be
        ' raised from inside this class.
        RaiseEvent RFCStarted(iName, iTag)
    End Sub

    ' internal function
    Friend Shared Sub RaiseRFCEnded(ByVal iName As String, ByVal iTag As Object)
        RaiseEvent RFCEnded(iName, iTag)
    End Sub

#Region "Init connection"

    ''' <summary>
    ''' Starts the initialization on a new foreground thread named "InitConnection" and returns at
    ''' once; a foreground thread keeps the process running until it ends.
    ''' </summary>
    Public Shared Sub DoInit()
        Dim lThread As New Threading.Thread(AddressOf DoInitThreaded)
        lThread.Name = "InitConnection"
        lThread.Start()
    End Sub
    ''' <summary>
    ''' Runs on the thread started by DoInit: queries the text pool cache file availability, then
    ''' calls the shared Init of SUNIrfc and of RSR_XLS_RFCrfc in that order.
    ''' </summary>
    Private Shared Sub DoInitThreaded()
        Try
            Dim lOk As Boolean = BExTextPool.IsCacheFileAvailable
            Call SUNIrfc.Init()
            Call RSR_XLS_RFCrfc.Init()
        Catch ex As Exception
            Trace.WriteLine("CommunicationFactory.DoInitThreaded: " & ex.Message)
            ' The exception is traced and rethrown on this worker thread, so the caller of DoInit,
            ' which has already returned, never sees it.
            Throw ex
        End Try
    End Sub
#End Region
End Class
