Imports SAP.Middleware.Connector

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The jobs of the communication layer, through CommunicationFactory on the connector and backend stand-ins.</summary>
Public Class CommunicationFactoryTests
    Implements IDisposable

    ''' <summary>
    ''' Runs once, before the class's first test. The cached text pool is removed so that the text
    ''' pool test gets the backend's texts.
    ''' </summary>
    Shared Sub New()
        ' The text pool of an earlier run must not answer for this one.
        IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath, "BW", "COMMON", "UserSettings", "BExTextPool.xml"))
    End Sub

    ''' <summary>
    ''' Unique to each test instance; the constructor points the backend store at it, and Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly mStore As String = IO.Path.Combine(IO.Path.GetTempPath, "bwserver-test-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("BWSERVER_STORE", mStore)
        ' CommunicationFactory holds shared state, so each test starts logged off whatever the
        ' previous test left.
        CommunicationFactory.LogOff()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommunicationFactory.LogOff()
        If IO.Directory.Exists(mStore) Then IO.Directory.Delete(mStore, True)
    End Sub

    ''' <summary>
    ''' As the tests use iSysNo, 0 is the regular system, 1 a system of an older release, and 2 a
    ''' system that is refused.
    ''' </summary>
    Private Shared Function LogOnDemo(Optional ByVal iSysNo As Long = 0, Optional ByVal iLanguage As String = "EN", Optional ByVal iWithGUI As Boolean = False, Optional ByVal iKeepStatInfo As Boolean = False, Optional ByVal iDebugLevel As BExSAPConnection.BExDebugLevel = BExSAPConnection.BExDebugLevel.useDefault) As Boolean
        Return CommunicationFactory.LogOnFromVBA(iWithGUI, "DEMO", "welcome", "BWD", "localhost", iSysNo, "001", iLanguage, "", "", iKeepStatInfo, "", "", iDebugLevel)
    End Function

    <Fact>
    Public Sub LogOnInteractively_TheUserPicksTheSystemAndTypesThePassword()
        ' Answers the logon dialog and records the name of each dialog shown; the user typed as
        ' "demo" comes back as DEMO.
        Using lDialogs As New DialogAnswerer(DialogAnswerer.LogonAs("demo", "welcome"))
            Dim lConnection As BExSAPConnection = CommunicationFactory.LogOn()
            Assert.NotNull(lConnection)
            Assert.True(CommunicationFactory.Connected)
            Assert.Equal("DEMO", lConnection.BWUser)
            Assert.Contains(lDialogs.Shown, Function(s) s.StartsWith("LogonCredentialDlg"))
        End Using
    End Sub

    <Fact>
    Public Sub LogOnWithParameters_TriesSilentlyFirstThenAsksForThePassword()
        Using lDialogs As New DialogAnswerer(DialogAnswerer.LogonAs("DEMO", "welcome"))
            ' No password is given, so the silent attempt fails first.
            Dim lConnection As BExSAPConnection = CommunicationFactory.LogOnWithParameters(IntPtr.Zero, False, "DEMO", "BWD", "localhost", 0, "001", "EN", "", "")
            Assert.NotNull(lConnection)
            Assert.Same(lConnection, CommunicationFactory.SAPConnection)
            Dim lError As Integer = lDialogs.Shown.FindIndex(Function(s) s.StartsWith("ErrorMessageDialog"))
            Dim lLogon As Integer = lDialogs.Shown.FindIndex(Function(s) s.StartsWith("LogonCredentialDlg"))
            ' FindIndex gives -1 when nothing is found. The range 0 to lLogon - 1 therefore
            ' demands an error dialog that came before the credential dialog.
            Assert.InRange(lError, 0, lLogon - 1)
        End Using
    End Sub

    <Fact>
    Public Sub LogOnFromVBA_WithThePassword_AndAWrongPasswordFails()
        Assert.True(LogOnDemo())
        Assert.Equal("BWD", CommunicationFactory.SAPConnection.BWSystem)
        CommunicationFactory.LogOff()
        ' A wrong password surfaces as BExRfcRuntimeException wrapping the connector's
        ' RfcLogonException, and no connection is left.
        Dim lFailure As BExRfcRuntimeException = Assert.Throws(Of BExRfcRuntimeException)(
            Function() CommunicationFactory.LogOnFromVBA(False, "DEMO", "wrong", "BWD", "localhost", 0, "001", "EN", "", ""))
        Assert.IsType(Of RfcLogonException)(lFailure.InnerException)
        Assert.False(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub SecondLogOn_ReplacesTheFirstAndRaisesMainConnectionChanged()
        Dim lEvents As New List(Of BExSAPConnection)
        Dim lHandler As CommunicationFactory.MainConnectionChangedEventHandler = Sub(e) lEvents.Add(e.Connection)
        ' Added after the constructor's logoff, so only the events of the two logons below reach
        ' lEvents.
        AddHandler CommunicationFactory.MainConnectionChanged, lHandler
        Try
            LogOnDemo()
            Dim lFirst As BExSAPConnection = CommunicationFactory.SAPConnection
            LogOnDemo(iLanguage:="DE")
            Assert.NotSame(lFirst, CommunicationFactory.SAPConnection)
            Assert.Equal("DE", CommunicationFactory.SAPConnection.BWLanguage)
            ' Exactly two events, each carrying the connection just made; dropping the first
            ' connection raises no event of its own.
            Assert.Equal({lFirst, CommunicationFactory.SAPConnection}, lEvents)
        Finally
            RemoveHandler CommunicationFactory.MainConnectionChanged, lHandler
        End Try
    End Sub

    <Fact>
    Public Sub ASystemWithoutTheBWComponent_IsRefused()
        ' System 2 is refused with ForeignSystem, and no connection is kept.
        Assert.Throws(Of BExSAPConnection.ForeignSystem)(Function() LogOnDemo(iSysNo:=2))
        Assert.False(CommunicationFactory.Connected)
        Assert.Null(CommunicationFactory.SAPConnection)
    End Sub

    <Fact>
    Public Sub LogOff_DropsTheConnectionAndTellsTheListeners()
        LogOnDemo()
        Dim lEvents As New List(Of BExCommunicationEventArgs)
        Dim lHandler As CommunicationFactory.MainConnectionChangedEventHandler = Sub(e) lEvents.Add(e)
        AddHandler CommunicationFactory.MainConnectionChanged, lHandler
        Try
            CommunicationFactory.LogOff()
        Finally
            RemoveHandler CommunicationFactory.MainConnectionChanged, lHandler
        End Try
        Assert.False(CommunicationFactory.Connected)
        Assert.Null(CommunicationFactory.SAPConnection)
        ' Logoff raises exactly one event, and its Connection is Nothing.
        Assert.Null(lEvents.Single.Connection)
    End Sub

    <Fact>
    Public Sub SystemInformation_IsReadIntoTheConnection()
        LogOnDemo(iWithGUI:=True)
        Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
        ' Release 750 and support package 16 match the leading three and the trailing two digits
        ' of version 75016.
        Assert.Equal({"BWD", "DEMO", "001", "EN", "localhost", "75016", "750"},
                     {lConnection.BWSystem, lConnection.BWUser, lConnection.BWClient, lConnection.BWLanguage, lConnection.BWHost, lConnection.ServerVersion, lConnection.ServerRelease})
        ' Logged on with iWithGUI True, the connection reports the GUI as attached.
        Assert.True(lConnection.IsGUIAttached)
        Assert.True(lConnection.IsNW70ServerOrHigher)
        Assert.True(lConnection.IsTlogoSupported("XLWB"))
        Assert.Equal(BExSAPConnection.B4HanaModeValues.Standard, lConnection.B4HanaMode)
        Assert.Equal("MM/dd/yyyy", lConnection.DateMask)
        Assert.Equal("http://localhost:50000", lConnection.HttpPrefix)
        Assert.Equal(16, lConnection.ServerSupportPackage)
    End Sub

    <Fact>
    Public Sub OlderRelease_SystemInformationComesFromTheControlTexts()
        ' System 1 reports version 35010, IsNW70ServerOrHigher False, folders shown and history
        ' not shown.
        LogOnDemo(iSysNo:=1)
        Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
        Assert.Equal({"DEMO", "EN", "001", "35010"}, {lConnection.BWUser, lConnection.BWLanguage, lConnection.BWClient, lConnection.ServerVersion})
        Assert.True(lConnection.ShowFolders)
        Assert.False(lConnection.ShowHistory)
        Assert.False(lConnection.IsNW70ServerOrHigher)
    End Sub

    <Fact>
    Public Sub DebugLevel_IsSetAtLogOnAndReadAndSetLater()
        LogOnDemo(iDebugLevel:=BExSAPConnection.BExDebugLevel.customerDebug)
        Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
        ' The level passed at logon becomes the current setting, while the user's own setting
        ' stays endUser.
        Assert.Equal(BExSAPConnection.BExDebugLevel.endUser, lConnection.UserDebugSetting)
        Assert.Equal(BExSAPConnection.BExDebugLevel.customerDebug, lConnection.CurrentDebugSetting)
        lConnection.SetDebugLevel(BExSAPConnection.BExDebugLevel.sapDebug)
        Assert.Equal(BExSAPConnection.BExDebugLevel.sapDebug, lConnection.CurrentDebugSetting)
        ' Reading the settings back from the backend keeps sapDebug as current, so SetDebugLevel
        ' reached the backend.
        lConnection.GetDebugLevelSettings()
        Assert.Equal(BExSAPConnection.BExDebugLevel.sapDebug, lConnection.CurrentDebugSetting)
        Assert.Equal(BExSAPConnection.BExDebugLevel.endUser, lConnection.UserDebugSetting)
    End Sub

    ''' <summary>Reads the user settings in a fresh application domain, as the next start of the program does.</summary>
    Public Class SettingsReader
        Inherits MarshalByRefObject
        ''' <summary>
        ''' Runs inside the other domain; as a MarshalByRefObject it is called through a proxy, and
        ''' only the Boolean array crosses back.
        ''' </summary>
        Public Function Read() As Boolean()
            Return {CommunicationFactory.BExUserSettings.LogOnWithGUIAttached, CommunicationFactory.BExUserSettings.KeepStatInfo}
        End Function
    End Class

    Private Shared Function ReadSettingsAsAtTheNextStart() As Boolean()
        ' A new domain with the same setup loads its own copy of CommunicationFactory's shared
        ' state, so the values come from what was saved and not from memory. The domain is
        ' unloaded even if Read throws.
        Dim lDomain As AppDomain = AppDomain.CreateDomain("next start", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Return CType(lDomain.CreateInstanceAndUnwrap(GetType(SettingsReader).Assembly.FullName, GetType(SettingsReader).FullName), SettingsReader).Read()
        Finally
            AppDomain.Unload(lDomain)
        End Try
    End Function

    <Fact>
    Public Sub UserSettings_AreSavedAtLogOnAndReadAtTheNextStart()
        LogOnDemo(iWithGUI:=True, iKeepStatInfo:=True)
        ' Each logon saves its settings: the second, without the GUI, changes LogOnWithGUIAttached
        ' and leaves KeepStatInfo True.
        Assert.Equal({True, True}, ReadSettingsAsAtTheNextStart())
        LogOnDemo(iWithGUI:=False, iKeepStatInfo:=True)
        Assert.Equal({False, True}, ReadSettingsAsAtTheNextStart())
    End Sub

    <Fact>
    Public Sub HandleSubRc_ShowsTheBackendsLastMessage()
        LogOnDemo()
        ' 7 is cast to the enum although it names no member; the backend refuses it and keeps a
        ' message.
        CommunicationFactory.SAPConnection.SetDebugLevel(CType(7, BExSAPConnection.BExDebugLevel))
        ' Every dialog shown is closed at once, and its text is recorded.
        Using lDialogs As New DialogAnswerer(Sub(f) f.Close())
            Dim lIsError As Boolean
            ' Return code 4 counts as an error and shows the backend's last message; the second
            ' call finds no message left and says so.
            CommunicationFactory.HandleSubRc(4, "Debug level", lIsError)
            Assert.True(lIsError)
            Assert.Contains("Debug level 7 is not valid", lDialogs.Shown.Single)
            CommunicationFactory.HandleSubRc(4, "Debug level", lIsError)
            Assert.Contains("No detailed error information", lDialogs.Shown(1))
        End Using
    End Sub

    <Fact>
    Public Sub EveryCall_RaisesRFCStartedAndEnded_AndCountsItsBytes()
        LogOnDemo()
        Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
        Dim lBytes As Integer = lConnection.BytesTransferred
        Dim lCalls As New List(Of String)
        ' Each handler records the function name, marked > at start and < at end.
        Dim lStarted As CommunicationFactory.RFCStartedEventHandler = Sub(n, t) lCalls.Add("> " & n)
        Dim lEnded As CommunicationFactory.RFCEndedEventHandler = Sub(n, t) lCalls.Add("< " & n)
        AddHandler CommunicationFactory.RFCStarted, lStarted
        AddHandler CommunicationFactory.RFCEnded, lEnded
        Try
            lConnection.GetDebugLevelSettings()
        Finally
            RemoveHandler CommunicationFactory.RFCStarted, lStarted
            RemoveHandler CommunicationFactory.RFCEnded, lEnded
        End Try
        ' A single backend call is announced before and after it runs, and the byte counter grows
        ' past the baseline taken above.
        Assert.Equal({"> RSR_NET_INTERFACE", "< RSR_NET_INTERFACE"}, lCalls)
        Assert.True(lConnection.BytesTransferred > lBytes)
    End Sub

    <Fact>
    Public Sub BackendFailures_BecomeTheAddInsExceptions()
        LogOnDemo()
        Dim lParameter As New BExParameter
        lParameter.Add("APPLICATION", "SERVICES")
        lParameter.Add("CMD", "NO_SUCH_COMMAND")
        ' An unknown command sent to the services interface fails as BExRfcException.
        Assert.Throws(Of BExRfcException)(Sub() CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, Nothing, Nothing, Nothing, Nothing))

        ' A destination to a host that cannot be reached, wrapped by SimulateSystem with only a
        ' server version set.
        Dim lRemote As New RfcConfigParameters From {{"ASHOST", "bw.example.invalid"}, {"SYSNR", "00"}, {"CLIENT", "001"}, {"USER", "DEMO"}, {"PASSWD", "welcome"}}
        Dim lConnection As BExSAPConnection = CommunicationFactory.SimulateSystem(RfcDestinationManager.GetDestination(lRemote), New BExSAPConnection.MEMBERS With {.SERVER_VERSION = "75016"})
        Dim lInvalidated As New List(Of BExSAPConnection)
        Dim lHandler As BExSAPConnection.InvalidateConnectionEventHandler = Sub(e) lInvalidated.Add(e.Connection)
        AddHandler BExSAPConnection.InvalidateConnection, lHandler
        Try
            ' The failed call becomes BExRfcRuntimeException and raises InvalidateConnection
            ' exactly once, for that connection.
            Assert.Throws(Of BExRfcRuntimeException)(Sub() lConnection.SetDebugLevel(BExSAPConnection.BExDebugLevel.sapDebug))
        Finally
            RemoveHandler BExSAPConnection.InvalidateConnection, lHandler
        End Try
        Assert.Equal({lConnection}, lInvalidated)
    End Sub

    <Fact>
    Public Sub TextPool_GivesTheBackendsTextsInTheLogonLanguage_ElseTheDefault()
        LogOnDemo()
        ' Text 780 is returned with "Cube" filled in; a number not in the pool falls back to the
        ' default passed in.
        Assert.Equal("Add Cube to Drill Down", BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "780", "default", "Cube"))
        Assert.Equal("Not in the pool", BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "999", "Not in the pool"))
        Dim lDocuExists As Boolean
        ' Message 000 fills ANA, 0 and 7 into its placeholders and has no long text; message 001
        ' has one, and its start is checked.
        Assert.Equal("Component ANA: current build 0, build 7 needed", BExTextPool.BWMessage("RS_FRONTEND_INIT", "000", "default", lDocuExists, "ANA", "0", "7"))
        Assert.False(lDocuExists)
        BExTextPool.BWMessage("RS_FRONTEND_INIT", "001", "default", lDocuExists)
        Assert.True(lDocuExists)
        Assert.StartsWith("The backend needs a newer build of component ANA.", BExTextPool.BWMessageLongText("RS_FRONTEND_INIT", "001", "short", {"ANA"}))
        ' After logging on in German, the same text number gives the German text, so the pool
        ' follows the logon language.
        LogOnDemo(iLanguage:="DE")
        Assert.Equal("Cube zur Aufrisssicht hinzufügen", BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "780", "default", "Cube"))
    End Sub

    <Fact>
    Public Sub WebAddresses_AreBuiltFromTheSystemInformation()
        LogOnDemo()
        ' The addresses are built on the connection's HTTP prefix; after logoff there is no
        ' prefix, and CommunicationError is thrown.
        Assert.Equal("http://localhost:50000/docu?TOPIC=Query&LANGUAGE=EN", BExURLServices.GetDocuUrl(BExURLServices.BExTopic.Query))
        Assert.Equal("http://localhost:50000/bi/runtime?cmd=LDOC", BExURLServices.ConstructURL3x(UrlService.cDefault, "cmd=LDOC", 0, "", Nothing, Nothing))
        Assert.Equal("http://localhost:50000/webdynpro/PLANNING_WORKBENCH", BExURLServices.PlanningWorkbenchUrl)
        CommunicationFactory.LogOff()
        Assert.Throws(Of BExURLServices.CommunicationError)(Function() BExURLServices.GetDocuUrl(BExURLServices.BExTopic.Query))
    End Sub

    ''' <summary>A front-end statistic event, as the engine collects them.</summary>
    Public Class StatisticEvent
        ''' <summary>
        ''' All fields are strings, named like the columns of the event input table they are added
        ''' to.
        ''' </summary>
        Public Property EVENTID As String
        Public Property HANDLETP As String
        Public Property EVTIME As String
        Public Property BYTES As String
    End Class

    <Fact>
    Public Sub StatisticStepClose_KeepsTheStepsEvents_OnlyWhenTheSessionKeepsStatistics()
        ' StatisticStepClose writes this file in the store directory of this test.
        Dim lFacts As String = IO.Path.Combine(mStore, "0BWTC_STAT.facts.txt")
        Dim lEvents As New RSBOLAP_BICS_CONSUMER.RSSTA_S_EVENTINPUTTable
        LogOnDemo(iKeepStatInfo:=True)
        lEvents.Add(New StatisticEvent With {.EVENTID = "3100", .HANDLETP = "XLS", .EVTIME = "0.25", .BYTES = "120"})
        ' Closing the step empties the event table and writes a second line for DEMO that ends
        ' with the event's four fields and a 1.
        CommunicationFactory.RSR_XLS_RFC.StatisticStepClose(lEvents, Nothing)
        Assert.Equal(0, lEvents.Count)
        Assert.StartsWith("DEMO" & vbTab, IO.File.ReadAllLines(lFacts)(1))
        Assert.EndsWith(String.Join(vbTab, "3100", "XLS", "0.25", "120", "1"), IO.File.ReadAllLines(lFacts)(1))
        ' Logged on again without keeping statistics, the next step close adds nothing, and the
        ' file keeps its two lines.
        LogOnDemo()
        lEvents.Add(New StatisticEvent With {.EVENTID = "3200"})
        CommunicationFactory.RSR_XLS_RFC.StatisticStepClose(lEvents, Nothing)
        Assert.Equal(2, IO.File.ReadAllLines(lFacts).Length)
    End Sub

End Class
