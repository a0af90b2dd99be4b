' Keeps the add-in's per-user settings in shared state and persists them. On first use of the
' class, the shared constructor calls LoadSettings. LoadSettings reads a serialized UserSettings
' object from a temp XML file, or otherwise from isolated storage. It then overlays individual
' values from the current user's registry key. The constructor then builds two in-memory
' structures: a toolbar layout table keyed by toolbar name, and a bounded first-in-first-out queue
' of recently opened objects. Most properties pass straight through to the loaded UserSettings
' object. Save copies the table and the queue back into that object, then writes it out, and
' updates only those registry values that already exist.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.IsolatedStorage
Imports Microsoft.Win32
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.analyzer.FormulaParser
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.Communication

Public Class BExUserSettings

#Region " Fields/Constants "

    ''' <summary>
    ''' Set to True by the MaximumHistoryEntries setter.
    ''' </summary>
    Private Shared psHistorySizeSet As Boolean
    ''' <summary>
    ''' Recently opened objects, oldest at the head, so Dequeue always drops the oldest entry.
    ''' AddObject keeps the count at MaximumHistoryEntries when it adds, and RemoveFromHistory trims
    ''' the queue after the limit is lowered.
    ''' </summary>
    Private Shared psQueryHistory As Queue
    ''' <summary>
    ''' Maps a toolbar name to its ToolbarDescription. Because the table stores boxed copies, the
    ''' toolbar setters write the modified copy back into the table.
    ''' </summary>
    Private Shared psToolBarSetting As IDictionary
    Private Shared psUserSettings As dramevel.bi.et.analyzer.api.UserSettings

    ''' <summary>
    ''' The three flags below are held only in these fields and not in psUserSettings, so Save does
    ''' not persist them and they reset on every load.
    ''' </summary>
    Private Shared psDoNotRunExitMacros As Boolean
    Private Shared psRepairMode As Boolean
    Private Shared psGlobalSingleDPRefresh As Boolean


#End Region

#Region "Methods"

    Shared Sub New()

        ' Must run first: it fills psUserSettings and applies the registry's
        ' MaximumHistoryEntries, and both are read by the lines below.
        LoadSettings()

        psToolBarSetting = New Hashtable
        Dim lToolBarDesc As ToolbarDescription
        Dim lQueryDesc As QueryDescription

        If psUserSettings.ToolBarDescription Is Nothing = False Then
            For Each lToolBarDesc In psUserSettings.ToolBarDescription
                ' Hashtable.Add throws when two stored descriptions share a ToolbarName.
                psToolBarSetting.Add(lToolBarDesc.ToolbarName, lToolBarDesc)
            Next
        End If

        ' The constructor argument is only an initial capacity and does not limit the queue size;
        ' AddObject enforces the limit.
        psQueryHistory = New Queue(MaximumHistoryEntries)
        If Not psUserSettings.QueryDescription Is Nothing Then
            For Each lQueryDesc In psUserSettings.QueryDescription
                ' The Contains test skips duplicates read from the file, because this AddObject
                ' overload does not check for duplicates itself. Each entry also gets its SystemID
                ' replaced when a connection exists.
                If Not psQueryHistory.Contains(lQueryDesc) Then AddObject(lQueryDesc)
            Next
        End If

    End Sub

    ''' <summary>    LoadSettings or create a new setting due to failure of reading existing
    '''              setting. </summary>
    Private Shared Sub LoadSettings()
        ' The path is built from BExConnect.Temp plus a fixed subfolder; Save writes to the same
        ' path.
        Dim lTempFile As String
        Dim FileStream As IsolatedStorageFileStream = Nothing
        Dim lUserSettingsFromUser As UserSettings

        lTempFile = BExConnect.Temp
        lTempFile = lTempFile & "\BW\Analyzer\UserSettings\BExAddin.xml"

        ' A machine-wide registry value decides between roaming and local isolated storage. If the
        ' key or value is missing, or the value cannot be converted, the flag stays False.
        Dim lMachineKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\SAP\BEx")
        Dim lUseRoamingStorage As Boolean = False
        If Not lMachineKey Is Nothing Then
            Try
                lUseRoamingStorage = CBool(lMachineKey.GetValue("UseRoamingStorage", lUseRoamingStorage))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
            lMachineKey.Close()
        End If

        Dim lXmlSerializer As New BExUserSettingsSerializer()
        Try
            ' Order of sources: an existing temp file always wins. Otherwise, when
            ' CheckFIPSEnabled is true, no file is read at all and only the FIPS evaluation state
            ' is handled. Otherwise the file is read from isolated storage.
            If File.Exists(lTempFile) Then
                psUserSettings = LoadUserSettingsFromTempFile(lTempFile)
            ElseIf Communication.CommunicationFactory.BExUserSettings.CheckFIPSEnabled Then
                Dim lUserRegistry As RegistryKey
                lUserRegistry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx")
                If Not lUserRegistry Is Nothing Then
                    ' The current FIPSEvaluated value is passed as the default, so a missing
                    ' registry value leaves it unchanged.
                    Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated = CBool(lUserRegistry.GetValue("FIPSEvaluated", Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated))
                    lUserRegistry.Close()
                End If
                If Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated = False Then
                    Communication.CommunicationFactory.BExUserSettings.FIPSCheck("", "Save & Read User Settings", "1714573")
                End If
            Else
                If lUseRoamingStorage Then
                    ' User, Assembly and Roaming together select a per-user store that follows a
                    ' roaming profile. Save must use the same scope to find the file again.
                    Dim userStore As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly Or IsolatedStorageScope.Roaming, CType(Nothing, Type), CType(Nothing, Type))
                    FileStream = New IsolatedStorageFileStream("BExAddin.xml", FileMode.Open, FileAccess.Read, userStore)
                Else
                    FileStream = New IsolatedStorageFileStream("BExAddin.xml", FileMode.Open, FileAccess.Read, IsolatedStorageFile.GetUserStoreForAssembly())
                End If
                ' FileMode.Open throws FileNotFoundException on a first run; the handler below
                ' ignores it and the defaults stay in place.
                lUserSettingsFromUser = CType(lXmlSerializer.Deserialize(FileStream), UserSettings)
                psUserSettings = lUserSettingsFromUser
                FileStream.Close()
            End If
        Catch ex As FileNotFoundException       ' no investigation needed.

        Catch ex As System.InvalidOperationException        'No xml-nodes available in xml file
            'continue work, default value will be taken.

        Catch ex As Exception
            ' Any other load failure is only traced, so startup continues with whatever
            ' psUserSettings holds.
            BExExcelTraceListener.WriteExceptionToTrace(ex)

        Finally
            If Not FileStream Is Nothing Then FileStream.Close()
        End Try

        Dim lRegistry As Microsoft.Win32.RegistryKey
        ' Registry values under this key override the values from the file. Each value is read in
        ' its own Try block, so one value of the wrong type is traced and skipped without blocking
        ' the rest. Each GetValue call passes the current setting as its default, so a missing
        ' value keeps the setting from the file.
        lRegistry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\Analyzer")

        If Not lRegistry Is Nothing Then
            Try
                ' Going through the property also sets psHistorySizeSet.
                MaximumHistoryEntries = CInt(lRegistry.GetValue("MaximumHistoryEntries", MaximumHistoryEntries))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                ' The registry integer is cast to the enum, and the DebugLevel setter then maps it
                ' to the stored 1–4 code.
                DebugLevel = CType(lRegistry.GetValue("DebugLevel", DebugLevel), BExSAPConnection.BExDebugLevel)
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                TraceActive = CBool(lRegistry.GetValue("TraceActive", TraceActive))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                LogOnWithGUIAttached = CBool(lRegistry.GetValue("LogOnWithGuiAttached", LogOnWithGUIAttached))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                DisplayMessagesAutomatically = CBool(lRegistry.GetValue("DisplayMessagesAutomatically", DisplayMessagesAutomatically))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                CollectStatisticInformation = CBool(lRegistry.GetValue("CollectStatisticInformation", CollectStatisticInformation))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                DisplaySystemNameInLocalHistory = CBool(lRegistry.GetValue("DisplaySystemNameInLocalHistory", DisplaySystemNameInLocalHistory))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                CancelPopupDelay = CInt(lRegistry.GetValue("CancelPopupDelay", CancelPopupDelay))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try

            Try
                UseXLSFileFormat = CBool(lRegistry.GetValue("UseXLSFileFormat", UseXLSFileFormat))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
            lRegistry.Close()
        End If
    End Sub

    ''' <summary>
    ''' Trims the history down to MaximumHistoryEntries, oldest entries first. The loop runs |Max −
    ''' Count| times, but it dequeues only while Count exceeds Max. Example: Max 5 and 8 entries
    ''' gives 3 passes and leaves 5 entries. Max 8 and 5 entries gives 3 passes that remove nothing.
    ''' </summary>
    Friend Shared Sub RemoveFromHistory()
        Dim lCount As Integer = MaximumHistoryEntries - psQueryHistory.Count

        If lCount < 0 Then
            lCount = lCount * -1
        End If

        For i As Integer = 1 To lCount
            If psQueryHistory.Count > 0 AndAlso MaximumHistoryEntries < psQueryHistory.Count Then
                psQueryHistory.Dequeue()
            End If
        Next
    End Sub


    ''' <summary>    Save current setting to storage </summary>
    Friend Shared Sub Save()

        ''INIT SAVE SERIALIZER
        Dim lXmlSerializer As New BExUserSettingsSerializer()

        Dim FileStream As IsolatedStorageFileStream = Nothing
        ' One list is reused for both arrays; it is cleared before the queue entries are added.
        Dim lLocalObjects As ArrayList
        Dim lToolbarDesc As ToolbarDescription
        Dim lQueryDescription As QueryDescription
        Dim lMachineKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\SAP\BEx")
        Dim userStore As IsolatedStorageFile
        Dim lUseRoamingStorage As Boolean = False
        Dim lTempFile As String
        Dim lCommonFile As String
        Dim lRegistry As Microsoft.Win32.RegistryKey = Nothing
        Dim lUserRegestry As Microsoft.Win32.RegistryKey
        Dim lNewFile As FileStream = Nothing

        lTempFile = BExConnect.Temp
        lTempFile = lTempFile & "\BW\Analyzer\UserSettings"

        lCommonFile = lTempFile & "\BExAddin.xml"

        lUserRegestry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx")

        If Not lMachineKey Is Nothing Then
            Try
                lUseRoamingStorage = CBool(lMachineKey.GetValue("UseRoamingStorage", lUseRoamingStorage))
            Catch ex As System.InvalidCastException
                BExExcelTraceListener.WriteExceptionToTrace(ex)
            End Try
            lMachineKey.Close()
        End If

        Try
            lLocalObjects = New ArrayList

            If psToolBarSetting Is Nothing = False Then
                For Each lToolbarDesc In psToolBarSetting.Values
                    lLocalObjects.Add(lToolbarDesc)
                Next

                ' ToArray with the element type gives a typed ToolbarDescription() that the
                ' serializer can write.
                psUserSettings.ToolBarDescription = CType(lLocalObjects.ToArray(GetType(ToolbarDescription)), ToolbarDescription())
            End If

            If psQueryHistory Is Nothing = False Then
                lLocalObjects.Clear()
                ' The queue is copied oldest first, so on reload the constructor re-adds the
                ' entries in their original order.
                For Each lQueryDescription In psQueryHistory.ToArray()
                    lLocalObjects.Add(lQueryDescription)
                Next
                psUserSettings.QueryDescription = CType(lLocalObjects.ToArray(GetType(QueryDescription)), QueryDescription())
            End If

            ' This branch mirrors LoadSettings. When CheckFIPSEnabled is true, the settings go to
            ' the plain temp file, which LoadSettings checks first.
            If Communication.CommunicationFactory.BExUserSettings.CheckFIPSEnabled Then
                If Not lUserRegestry Is Nothing Then Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated = CBool(lUserRegestry.GetValue("FIPSEvaluated", Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated))
                If Communication.CommunicationFactory.BExUserSettings.FIPSEvaluated = False Then
                    Communication.CommunicationFactory.BExUserSettings.FIPSCheck("", "Save & Read User Settings", "1714573")
                End If

                If Not Directory.Exists(lTempFile) Then
                    Directory.CreateDirectory(lTempFile)
                End If

                'save setting file to temp
                If File.Exists(lCommonFile) Then File.Delete(lCommonFile)
                ' The old file is deleted first, and File.Create then writes a fresh file from
                ' offset zero.
                lNewFile = File.Create(lCommonFile)
                lXmlSerializer.Serialize(lNewFile, psUserSettings)
                lNewFile.Close()
            Else
                If Not lUserRegestry Is Nothing Then
                    ' A FIPSEvaluated value left in the registry is reset to False through
                    ' WriteFIPSEvaluatedInReg, and only when the value already exists.
                    If Not lUserRegestry.GetValue("FIPSEvaluated") Is Nothing Then
                        Communication.CommunicationFactory.BExUserSettings.WriteFIPSEvaluatedInReg(False)
                    End If
                End If

                If lUseRoamingStorage Then
                    userStore = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly Or IsolatedStorageScope.Roaming, CType(Nothing, Type), CType(Nothing, Type))
                    ' FileMode.Create truncates any existing file in the store, so no tail of a
                    ' longer earlier file remains.
                    FileStream = New IsolatedStorageFileStream("BExAddin.xml", FileMode.Create, userStore)
                Else
                    FileStream = New IsolatedStorageFileStream("BExAddin.xml", FileMode.Create, IsolatedStorageFile.GetUserStoreForAssembly())
                End If

                ' The temp file is removed because LoadSettings prefers it. Left in place, it
                ' would shadow the isolated-storage file just written.
                If File.Exists(lCommonFile) Then File.Delete(lCommonFile)

                lXmlSerializer.Serialize(FileStream, psUserSettings)

                FileStream.Close()
            End If

        Catch ex As InvalidOperationException 'No xml-nodes available in xml file
            ' This handler catches serialization failures; they are traced and the registry part
            ' below still runs.
            Trace.WriteLine("BExUserSettings.Save: " & ex.Message)
            Trace.WriteLine("User Settings Cannot be Saved!")
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)

        Finally
            If Not FileStream Is Nothing Then FileStream.Close()
            If Not lNewFile Is Nothing Then lNewFile.Close()
            If Not lUserRegestry Is Nothing Then lUserRegestry.Close()
        End Try

        'Save user settings in registry
        Try
            ' The key is opened for writing. When the key is missing, nothing is written.
            lRegistry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\Analyzer", True)

            If Not lRegistry Is Nothing Then
                ' Each value is written only if it already exists, so Save never creates new
                ' registry values; it only keeps existing overrides in step. DebugLevel is written
                ' as the enum's integer, not as the 1–4 code held in psUserSettings.
                If Not lRegistry.GetValue("DebugLevel") Is Nothing Then
                    lRegistry.SetValue("DebugLevel", CInt(DebugLevel))
                End If

                If Not lRegistry.GetValue("MaximumHistoryEntries") Is Nothing Then
                    lRegistry.SetValue("MaximumHistoryEntries", MaximumHistoryEntries)
                End If

                If Not lRegistry.GetValue("TraceActive") Is Nothing Then
                    lRegistry.SetValue("TraceActive", TraceActive)
                End If

                If Not lRegistry.GetValue("LogOnWithGuiAttached") Is Nothing Then
                    lRegistry.SetValue("LogOnWithGuiAttached", LogOnWithGUIAttached)
                End If

                If Not lRegistry.GetValue("DisplayMessagesAutomatically") Is Nothing Then
                    lRegistry.SetValue("DisplayMessagesAutomatically", DisplayMessagesAutomatically)
                End If

                If Not lRegistry.GetValue("CollectStatisticInformation") Is Nothing Then
                    lRegistry.SetValue("CollectStatisticInformation", CollectStatisticInformation)
                End If

                If Not lRegistry.GetValue("DisplaySystemNameInLocalHistory") Is Nothing Then
                    lRegistry.SetValue("DisplaySystemNameInLocalHistory", DisplaySystemNameInLocalHistory)
                End If

                If Not lRegistry.GetValue("CancelPopupDelay") Is Nothing Then
                    lRegistry.SetValue("CancelPopupDelay", CancelPopupDelay)
                End If

                If Not lRegistry.GetValue("UseXLSFileFormat") Is Nothing Then
                    lRegistry.SetValue("UseXLSFileFormat", UseXLSFileFormat)
                End If
            End If
        Catch ex As System.Exception
            Trace.WriteLine("BExUserSettings.Save: System.Exception" & ex.Message)
        Finally
            If Not lRegistry Is Nothing Then lRegistry.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Converts an opened object into a QueryDescription and appends it to the history.
    ''' </summary>
    Friend Shared Sub AddObject(ByVal iObjectDescription As OSObjectInformation)
        Dim lQueryDescription As New QueryDescription

        ' A limit of 0 disables the history entirely.
        If MaximumHistoryEntries = 0 Then Exit Sub

        ' When the queue is full, the oldest entry is evicted first. This happens before the
        ' duplicate test at the end, so a full queue loses its oldest entry even when the new one
        ' is already present. If the count is already above the limit, nothing is evicted here.
        If psQueryHistory.Count = MaximumHistoryEntries Then psQueryHistory.Dequeue()

        Select Case iObjectDescription.ObjType
            Case BExObjectType.WorkBook
                lQueryDescription.WorkbookId = iObjectDescription.ObjTechName
                lQueryDescription.QueryType = QueryType.WorkBook

            Case BExObjectType.CompositeProvider
                If iObjectDescription.SubObjType = BExObjectType.InfoSet Then
                    ' The provider id is tagged by sub-type. For a technical name X, an InfoSet
                    ' gives "!!IX" and any other sub-type gives "!!AX". InfoCube holds the
                    ' untagged name.
                    lQueryDescription.CompId = "!!I" & iObjectDescription.ObjTechName
                Else
                    lQueryDescription.CompId = "!!A" & iObjectDescription.ObjTechName
                End If
                lQueryDescription.InfoCube = iObjectDescription.ObjTechName
                lQueryDescription.QueryType = QueryType.Provider

            Case BExObjectType.Query
                lQueryDescription.CompId = iObjectDescription.ObjTechName
                lQueryDescription.QueryType = QueryType.Query
                lQueryDescription.GenUniId = iObjectDescription.ObjKey

            Case BExObjectType.View
                lQueryDescription.QueryType = QueryType.View
                lQueryDescription.ViewName = iObjectDescription.ObjTechName

            Case BExObjectType.AnalysisDefinition
                ' An analysis definition is stored with the View type, so history entries do not tell it
                ' apart from a view.
                lQueryDescription.QueryType = QueryType.View
                lQueryDescription.ViewName = iObjectDescription.ObjTechName

            Case Else
                ' Any object type not listed above throws and adds nothing.
                Throw New Exception("Invalid Object Type: " & CInt(iObjectDescription.ObjType))
        End Select

        ' In VB an empty or Nothing text both equal "", so either case shows the technical name in
        ' brackets, for example "[X]".
        If iObjectDescription.ObjText = "" Then
            lQueryDescription.Text = "[" & iObjectDescription.ObjTechName & "]"
        Else
            lQueryDescription.Text = iObjectDescription.ObjText
        End If

        ' SystemID is filled only while connected; otherwise it keeps its default.
        If CommunicationFactory.Connected Then
            lQueryDescription.SystemID = CommunicationFactory.SAPConnection.BWSystem
        End If

        ' The duplicate test relies on QueryDescription's equality, so two entries that differ
        ' only in, say, SystemID both stay in the history.
        If Not psQueryHistory.Contains(lQueryDescription) Then psQueryHistory.Enqueue(lQueryDescription)
    End Sub

    ''' <summary>
    ''' Appends an already-built description, used when replaying the stored history. Unlike the
    ''' other overload, it does not check for duplicates, so callers that need uniqueness test
    ''' Contains first.
    ''' </summary>
    Friend Shared Sub AddObject(ByVal iObjectDescription As QueryDescription)
        If MaximumHistoryEntries = 0 Then Exit Sub

        If psQueryHistory.Count = MaximumHistoryEntries Then psQueryHistory.Dequeue()

        If iObjectDescription.QueryType = QueryType.Query Then
            ' A Query entry with an empty InfoCube takes the WorkbookId value.
            If iObjectDescription.InfoCube = "" Then
                iObjectDescription.InfoCube = iObjectDescription.WorkbookId
            End If
        End If

        If CommunicationFactory.Connected Then
            ' Overwrites the stored SystemID with the currently connected system whenever a
            ' connection exists.
            iObjectDescription.SystemID = CommunicationFactory.SAPConnection.BWSystem
        End If

        psQueryHistory.Enqueue(iObjectDescription)
    End Sub

    ''' <summary>
    ''' Reads the temp settings file with a plain XmlSerializer and also assigns psUserSettings
    ''' directly. If reading fails, the error is traced and the variable's default value is
    ''' returned, which LoadSettings then stores in psUserSettings.
    ''' </summary>
    Private Shared Function LoadUserSettingsFromTempFile(ByVal iFile As String) As dramevel.bi.et.analyzer.api.UserSettings
        Dim lUserSetting As dramevel.bi.et.analyzer.api.UserSettings
        Dim lXmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(dramevel.bi.et.analyzer.api.UserSettings))

        Dim lFile As System.IO.FileStream = Nothing
        Try
            lFile = System.IO.File.OpenRead(iFile)
            lUserSetting = CType(lXmlSerializer.Deserialize(lFile), UserSettings)
            psUserSettings = lUserSetting
            lFile.Close()
        Catch ex As Exception
            Trace.WriteLine("BExUserSettings.LoadUserSettingsFromTempFile: " & ex.Message)
        Finally
            If Not lFile Is Nothing Then lFile.Close()
        End Try

        Return lUserSetting
    End Function
#End Region

#Region " Properties "

    ''' <summary>
    ''' Held only in memory; it is not part of the saved settings.
    ''' </summary>
    Friend Shared Property GlobalSingleDPRefresh() As Boolean
        Get
            Return psGlobalSingleDPRefresh
        End Get
        Set(ByVal Value As Boolean)
            psGlobalSingleDPRefresh = Value
        End Set
    End Property
    Friend Shared Property AllowMultipleThreadProcessing() As Boolean
        Get
            Return psUserSettings.AllowMultipleThreadProcessing
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.AllowMultipleThreadProcessing = Value
        End Set
    End Property
    Friend Shared Property CancelPopupDelay() As Integer
        Get
            Return psUserSettings.CancelPopupDelay
        End Get
        Set(ByVal Value As Integer)
            psUserSettings.CancelPopupDelay = Value
        End Set
    End Property
    Public Shared Property DisplaySystemNameInLocalHistory() As Boolean
        Get
            Return psUserSettings.DisplaySystemNameInLocalHistory
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.DisplaySystemNameInLocalHistory = Value
        End Set
    End Property
    Friend Shared Property LaunchLegacyVersion() As Boolean
        Get
            Dim lLaunchBExAnalyzer As String
            lLaunchBExAnalyzer = BExConnect.RegistryGet("LAUNCH_VERSION")
            If lLaunchBExAnalyzer = "" Then
                ' get the flag from user settings
                Return psUserSettings.LaunchLegacyVersion
            ElseIf lLaunchBExAnalyzer = "LEGACY" Then
                ' use the legacy version
                Return True
            Else
                ' use the new version
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' The setter changes only the stored flag, so a LAUNCH_VERSION registry value still
            ' takes precedence when read.
            psUserSettings.LaunchLegacyVersion = Value
        End Set
    End Property
    Friend Shared Property CollectStatisticInformation() As Boolean
        Get
            Return psUserSettings.CollectStatisticInformation
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.CollectStatisticInformation = Value
        End Set
    End Property
    Public Shared Property DoNotAllowTheming() As Boolean
        Get
            ' The getter returns True whatever the stored value is; the setter only changes what
            ' Save writes.
            Return True
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.DoNotAllowTheming = Value
        End Set
    End Property

    ''' Description: In case of using API to execute queries which propagates exceptions and macros,
    '''              this property specifies whether not to run "On Exit" macros when user quits.
    Public Shared Property DoNotRunExitMacros() As Boolean
        Get
            Return psDoNotRunExitMacros
        End Get
        Set(ByVal Value As Boolean)
            psDoNotRunExitMacros = Value
        End Set
    End Property


    ''' Description: In case of a problem with "setting automatic filters" this flag can be reset to
    '''              False.
    Public Shared Property RepairMode() As Boolean
        Get
            Return psRepairMode
        End Get
        Set(ByVal Value As Boolean)
            psRepairMode = Value
        End Set
    End Property
    ''' <summary>
    ''' The toolbar's left coordinate; it reads as 0 for a toolbar with no entry.
    ''' </summary>
    Friend Shared Property Left(ByVal iToolbar As String) As Integer
        Get
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                Return lToolbarDesc.Left
            End If
            Return 0
        End Get
        Set(ByVal iValue As Integer)
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                ' The description is a copied value, so the change only takes effect through the
                ' write-back on the next line.
                lToolbarDesc.Left = iValue
                psToolBarSetting(iToolbar) = lToolbarDesc
            Else
                ' For a new entry, the fields not set here keep their type defaults.
                lToolbarDesc.ToolbarName = iToolbar
                lToolbarDesc.Left = iValue
                psToolBarSetting.Add(iToolbar, lToolbarDesc)
            End If
        End Set
    End Property

    Public Shared Property LogOnWithGUIAttached() As Boolean
        Get
            Return psUserSettings.LogOnWithGuiAttached
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.LogOnWithGuiAttached = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by AddObject and RemoveFromHistory as the history limit. Lowering it does not shrink
    ''' the queue until RemoveFromHistory runs.
    ''' </summary>
    Public Shared Property MaximumHistoryEntries() As Integer
        Get
            Return psUserSettings.MaximumHistoryEntries
        End Get
        Set(ByVal Value As Integer)
            psUserSettings.MaximumHistoryEntries = Value
            psHistorySizeSet = True
        End Set
    End Property
    ''' <summary>
    ''' The toolbar's position value; like the other toolbar properties, it reads as 0 when the
    ''' toolbar has no entry.
    ''' </summary>
    Friend Shared Property Postion(ByVal iToolbar As String) As Integer
        Get
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                Return lToolbarDesc.Position
            End If
            Return 0
        End Get
        Set(ByVal iValue As Integer)
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                lToolbarDesc.Position = iValue
                psToolBarSetting(iToolbar) = lToolbarDesc
            Else
                lToolbarDesc.Position = iValue
                lToolbarDesc.ToolbarName = iToolbar
                psToolBarSetting.Add(iToolbar, lToolbarDesc)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns a new array snapshot, oldest entry first. Changing the array does not change the
    ''' history.
    ''' </summary>
    Public Shared ReadOnly Property QueryHistory() As IList
        Get
            Return psQueryHistory.ToArray()
        End Get
    End Property
    ''' <summary>
    ''' The toolbar's row count; it reads as 0 for a toolbar with no entry.
    ''' </summary>
    Friend Shared Property Rows(ByVal iToolBar As String) As Integer
        Get
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolBar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolBar), ToolbarDescription)
                Return lToolbarDesc.Rows
            End If
            Return 0
        End Get
        Set(ByVal iValue As Integer)
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolBar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolBar), ToolbarDescription)
                lToolbarDesc.Rows = iValue
                psToolBarSetting(iToolBar) = lToolbarDesc
            Else
                lToolbarDesc.ToolbarName = iToolBar
                lToolbarDesc.Rows = iValue
                psToolBarSetting.Add(iToolBar, lToolbarDesc)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The toolbar's top coordinate; it reads as 0 for a toolbar with no entry.
    ''' </summary>
    Friend Shared Property Top(ByVal iToolbar As String) As Integer
        Get
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                Return lToolbarDesc.Top
            End If
            Return 0
        End Get
        Set(ByVal iValue As Integer)
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolbar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolbar), ToolbarDescription)
                lToolbarDesc.Top = iValue
                psToolBarSetting(iToolbar) = lToolbarDesc
            Else
                lToolbarDesc.ToolbarName = iToolbar
                lToolbarDesc.Top = iValue
                psToolBarSetting.Add(iToolbar, lToolbarDesc)
            End If
        End Set
    End Property
    Public Shared Property TraceActive() As Boolean
        Get
            Return psUserSettings.TraceActive
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.TraceActive = Value
        End Set
    End Property
    ''' <summary>
    ''' Translates between the stored code 1–4 and the enum: 1 lcr, 2 lca, 3 lwa, 4 len. A stored 0
    ''' or 7 reads as lcr, and an unlisted enum value is saved as 1.
    ''' </summary>
    Public Shared Property DebugLevel() As BExSAPConnection.BExDebugLevel
        Get
            Select Case psUserSettings.DebugLevel
                Case 4
                    Return BExSAPConnection.BExDebugLevel.len

                Case 3
                    Return BExSAPConnection.BExDebugLevel.lwa

                Case 2
                    Return BExSAPConnection.BExDebugLevel.lca

                Case 1
                    Return BExSAPConnection.BExDebugLevel.lcr

                Case Else
                    Return BExSAPConnection.BExDebugLevel.lcr
            End Select
        End Get
        Set(ByVal Value As BExSAPConnection.BExDebugLevel)
            Select Case Value
                Case BExSAPConnection.BExDebugLevel.lcr
                    psUserSettings.DebugLevel = 1

                Case BExSAPConnection.BExDebugLevel.lca
                    psUserSettings.DebugLevel = 2

                Case BExSAPConnection.BExDebugLevel.lwa
                    psUserSettings.DebugLevel = 3

                Case BExSAPConnection.BExDebugLevel.len
                    psUserSettings.DebugLevel = 4

                Case Else
                    psUserSettings.DebugLevel = 1
            End Select
        End Set
    End Property

    ''' <summary>
    ''' A toolbar without an entry is visible by default. The only exception is "BEx Design Toolbox"
    ''' when BExConnect.ExcelVersion is below 12.
    ''' </summary>
    Friend Shared Property Visibility(ByVal iToolBar As String) As Boolean
        Get
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolBar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolBar), ToolbarDescription)
                Return lToolbarDesc.Visibility
            Else
                If iToolBar = "BEx Design Toolbox" And BExConnect.ExcelVersion < 12 Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
        Set(ByVal iValue As Boolean)
            Dim lToolbarDesc As ToolbarDescription
            If psToolBarSetting.Contains(iToolBar) Then
                lToolbarDesc = CType(psToolBarSetting(iToolBar), ToolbarDescription)
                lToolbarDesc.Visibility = iValue
                psToolBarSetting(iToolBar) = lToolbarDesc
            Else
                ' Creating the entry here means later reads use the stored flag instead of the
                ' default rule above.
                lToolbarDesc.ToolbarName = iToolBar
                lToolbarDesc.Visibility = iValue
                psToolBarSetting.Add(iToolBar, lToolbarDesc)
            End If
        End Set
    End Property

    Public Shared Property DisplayMessagesAutomatically() As Boolean
        Get
            Return psUserSettings.DisplayMessagesAutomatically
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.DisplayMessagesAutomatically = Value
        End Set
    End Property

    Friend Shared Property UseXLSFileFormat() As Boolean
        Get
            Return psUserSettings.UseXLSFileFormat
        End Get
        Set(ByVal Value As Boolean)
            psUserSettings.UseXLSFileFormat = Value
        End Set
    End Property

#End Region

End Class
