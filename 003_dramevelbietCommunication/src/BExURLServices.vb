Imports dramevel.bi.et.common

''' <summary>
''' Builds the backend's web addresses from the system information of the current connection: the
''' documentation of a topic, the web runtime (3.x commands, objects), the broadcaster and the
''' planning workbench. The web runtime is BI_RUNTIME_URL_PREFIX, else the web server itself
''' (HTTPS_PREFIX where the backend has one, else HTTP_PREFIX).
''' </summary>
Public Class BExURLServices

    Public Enum BExTopic
        Analyzer
        BExProperty
        BExTopicProperties
        ButtonPro
        Conditions
        DisplayProperties
        eNavigation
        FEHTO
        FILTER
        FilterDropDownBox
        General
        mapid_crvedh14
        NavigationPanePropertiesForAReportInExcel
        Properties
        Query
        setting
        Tasks
        Text_Element_Properties
        TOP_MESSAGE
        TOPIC_CHANGE_DATA_PROVIDER
        tpS_BW_CL_MESSAGE_POPUP
        windattributdefinieren
        Workbook
    End Enum

    ''' <summary>No address can be built: there is no connection, or the backend has no web server.</summary>
    Public Class CommunicationError
        Inherits Exception

        Public Sub New(ByVal iMessage As String)
            MyBase.New(iMessage)
        End Sub
    End Class

    Private Shared Function Connection() As BExSAPConnection
        If CommunicationFactory.SAPConnection Is Nothing Then Throw New CommunicationError("Not connected to a backend")
        Return CommunicationFactory.SAPConnection
    End Function

    Private Shared Function WebServer() As String
        Dim lConnection As BExSAPConnection = Connection()
        Dim lPrefix As String = If(lConnection.WithHTTPS, lConnection.HttpsPrefix, lConnection.HttpPrefix)
        If lPrefix = "" Then Throw New CommunicationError("The backend " & lConnection.BWSystem & " has no web server")
        Return lPrefix.TrimEnd("/"c)
    End Function

    Private Shared Function WebRuntime() As String
        Dim lRuntime As String = Connection().BI_RUNTIME_URL_PREFIX
        If String.IsNullOrEmpty(lRuntime) Then Return WebServer()
        If lRuntime.StartsWith("/") Then Return WebServer() & lRuntime
        Return lRuntime
    End Function

    ''' <summary>The documentation page of a topic (and sub-topic) in the logon language.</summary>
    Public Shared Function GetDocuUrl(ByVal iTopic As BExTopic, Optional ByRef cSubTopic As String = Nothing, Optional ByRef etMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing) As String
        Dim lUrl As String = WebServer() & "/docu?TOPIC=" & Uri.EscapeDataString(iTopic.ToString) & "&LANGUAGE=" & Connection().BWLanguage
        If Not String.IsNullOrEmpty(cSubTopic) Then lUrl &= "&SUBTOPIC=" & Uri.EscapeDataString(cSubTopic)
        Return lUrl
    End Function

    ''' <summary>A command address of the web runtime; on failure the error comes back in the outputs and the address is "".</summary>
    Public Shared Function ConstructURL3x(ByVal iService As UrlService, ByVal iParameters As String, ByRef eErrorCode As Integer, ByRef eErrorText As String, ByRef etMessages As RSWAD.BICS_PROV_T_MESSAGE, ByRef eException As Exception) As String
        Try
            eErrorCode = 0
            Return WebRuntime() & "?" & iParameters
        Catch ex As CommunicationError
            eErrorCode = 1
            eErrorText = ex.Message
            eException = ex
            Return ""
        End Try
    End Function

    ''' <summary>The planning workbench of the backend's web applications; "" when it has none.</summary>
    Public Shared ReadOnly Property PlanningWorkbenchUrl() As String
        Get
            If String.IsNullOrEmpty(Connection().WebDynproUrlPrefix) Then Return ""
            Return Connection().WebDynproUrlPrefix.TrimEnd("/"c) & "/PLANNING_WORKBENCH"
        End Get
    End Property

    ''' <summary>The kind by its first name: the enum gives a kind several names, of which ToString picks any.</summary>
    Private Shared Function ObjectUrl(ByVal iObjectType As BExObjects.BExObjectType, ByVal iObjectID As String) As String
        Dim lType As String = GetType(BExObjects.BExObjectType).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).First(Function(f) iObjectType.Equals(f.GetValue(Nothing))).Name
        Return "OBJECT_TYPE=" & lType.ToUpper & "&OBJECT_ID=" & Uri.EscapeDataString(If(iObjectID, ""))
    End Function

    Private Shared Sub StartBrowser(ByVal iUrl As String)
        BExTrace.WriteLine("BExURLServices: " & iUrl)
        Process.Start(CommunicationFactory.DefaultBrowser, iUrl)
    End Sub

    ''' <summary>Opens an object (a view, a workbook, ...) in the web runtime.</summary>
    Public Shared Sub LaunchObjectInBrowser(ByVal iObjectType As BExObjects.BExObjectType, ByVal iObjectID As String, ByVal iObjectText As String, ByVal iWindowMode As Integer, ByVal iTemplate As String, ByVal iParameters As Object)
        StartBrowser(WebRuntime() & "?" & ObjectUrl(iObjectType, iObjectID))
    End Sub

    ''' <summary>Opens the broadcaster of the web runtime for an object.</summary>
    Public Shared Sub LaunchBroadcasterForObjectInBrowser(ByVal iObjectType As BExObjects.BExObjectType, ByVal iObjectID As String, ByVal iObjectText As String, ByVal iWindowMode As Object, ByVal iTemplate As String, ByVal iParameters As Object, ByVal iMessages As Object)
        If Connection().SystemPropertyGet("BROADCASTER_AVAILABLE") = "" Then Throw New CommunicationError("The backend has no broadcaster")
        StartBrowser(WebRuntime() & "?CMD=BROADCASTER&" & ObjectUrl(iObjectType, iObjectID))
    End Sub

End Class
