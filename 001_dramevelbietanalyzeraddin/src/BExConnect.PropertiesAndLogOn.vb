' Shared properties of the add-in's connect class read and set Excel application state, falling
' back to defaults, retries or a window search when Excel's COM calls fail, and read registry
' flags for the color theme, workbook trust and worksheet hiding. Construction keeps the first
' instance in pConnect and initialises communication once, while the shared constructor caches the
' trust flag and sets up tracing before any member runs. LogOn connects to the backend and then
' runs a chain of gate checks, logging off again as soon as one of them fails. The Run methods
' open a query, a query view or a workbook and then enable the add-in menu.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports VB = Microsoft.VisualBasic
Imports dramevel.bi.et
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.communication.Logon

Imports dramevel.bi.et.context
Imports dramevel.bi.et.context.data
Imports dramevel.bi.et.context.dimension
Imports dramevel.bi.et.context.enums

Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExRightsProvider
Imports dramevel.bi.et.common.BEx
Imports dramevel.bi.et.analyzer.addin.BExGlobalDataProvider

Imports dramevel.bi.et.analyzer
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.dialogs
Imports dramevel.bi.et.analyzer.engine
Partial Public NotInheritable Class BExConnect

#Region "Interface Clients Members"

#Region "Constants"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Passes straight through to Excel. A COMException on write is only traced, so the setting may
    ''' stay unchanged without the caller knowing.
    ''' </summary>
    Friend Shared Property AlertBeforeOverwriting() As Boolean
        Get
            Return CBool(ExcelApplication.AlertBeforeOverwriting)
        End Get
        Set(ByVal Value As Boolean)
            Try
                ExcelApplication.AlertBeforeOverwriting = Value
            Catch e As COMException

                Trace.WriteLine("BExConnect.AlertBeforeOverwriting: " & e.Message)

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Always yields a scheme and never throws for missing data. Below version 12, an absent key,
    ''' an absent Theme value, an unknown value or a denied registry read all give Blue. Theme "1",
    ''' "2" and "3" map to Blue, Silver and Black, so a stored "3" returns Black. Any other
    ''' exception is wrapped as CriticalProgramError.
    ''' </summary>
    Friend Shared ReadOnly Property ColorScheme() As BExColorScheme
        Get
            'Strings from Office 2003: HKEY_CURRENT_USER\Software\Microsoft\Office\11.0\Common
            'Strings from Office 2010: HKEY_CURRENT_USER\Software\Microsoft\Office\14.0\Common
            Dim REG As String = "Software\Microsoft\Office\12.0\Common"
            ' ExcelVersion asks Excel for its version string on every call, so this check is not
            ' cached.
            If ExcelVersion < 12 Then
                Return BExColorScheme.Blue
            Else
                Try
                    Using ColorSchemeKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(REG, False)
                        If ColorSchemeKey Is Nothing Then
                            Return BExColorScheme.Blue
                        End If
                        If ColorSchemeKey.GetValue("Theme") Is Nothing Then
                            Return BExColorScheme.Blue
                        End If
                        Select Case ColorSchemeKey.GetValue("Theme").ToString
                            Case "1"
                                Return BExColorScheme.Blue
                            Case "2"
                                Return BExColorScheme.Silver
                            Case "3"
                                Return BExColorScheme.Black
                            Case Else
                                Return BExColorScheme.Blue
                        End Select
                    End Using
                Catch e As System.Security.SecurityException
                    Return BExColorScheme.Blue
                Catch e As UnauthorizedAccessException
                    Return BExColorScheme.Blue
                Catch e As Exception
                    Throw New Exception("CriticalProgramError", e)
                End Try
            End If

        End Get
    End Property
    ''' <summary>
    ''' Returns the first instance built by the constructor, or Nothing before any instance exists.
    ''' </summary>
    Friend Shared ReadOnly Property Connect() As BExConnect
        Get
            Return pConnect
        End Get
    End Property

    ''' <summary>
    ''' Plain wrapper over pCurrentlyCalculating with no checks or side effects.
    ''' </summary>
    Friend Shared Property CurrentlyCalculating() As Boolean
        Get
            CurrentlyCalculating = pCurrentlyCalculating
        End Get
        Set(ByVal Value As Boolean)
            pCurrentlyCalculating = Value
        End Set
    End Property

    ''' <summary>
    ''' Converts between Excel's cursor value and MousePointer by cast only, so both must use the
    ''' same numbering.
    ''' </summary>
    Friend Shared Property Cursor() As MousePointer
        Get
            Return CType(ExcelApplication.cursor, MousePointer)
        End Get
        Set(ByVal Value As MousePointer)
            ExcelApplication.cursor = Value
        End Set
    End Property
    Friend Shared Property EnableEvents() As Boolean
        Get
            Dim cnt As Integer = 0
            Dim lMaxLoops As Integer = 10
            ' Retries a failing COM read up to lMaxLoops (10) times and traces each attempt
            ' number. Only COMException is retried; any other exception escapes at once.
            While cnt < lMaxLoops
                Try
                    cnt += 1
                    Return CBool(ExcelApplication.EnableEvents)
                Catch e As COMException

                    Trace.WriteLine("BExConnect.Get_EnableEvents(" & cnt & "): " & e.Message)

                End Try
            End While
            ' Reached only after ten consecutive COMExceptions, so False can mean either that
            ' events are off or that Excel could not be read.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Dim cnt As Integer = 0
            Dim lMaxLoops As Integer = 10
            ' Uses the same ten-try loop for writes. After the last failure the setter returns
            ' without error, so the caller cannot tell that the value was not applied.
            While cnt < lMaxLoops
                Try
                    cnt += 1
                    ExcelApplication.EnableEvents = Value
                    Return
                Catch e As COMException

                    Trace.WriteLine("BExConnect.Set_EnableEvents(" & cnt & "): " & e.Message)

                End Try
            End While
        End Set
    End Property

    ''' <summary>
    ''' Takes the first two characters of Excel's version string and converts them to Long through
    ''' the shared field i. For example, "12.0" gives 12 and "16.0" gives 16.
    ''' </summary>
    Friend Shared ReadOnly Property ExcelVersion() As Long
        Get
            'In der ersten Stelle der Versionsnummer steckt die Exceversion
            i = VB.Left(CType(ExcelApplication.Version, String), 2)
            Return i
        End Get
    End Property
    Private Shared i As Long
    ''' <summary>
    ''' Resolves Excel's main window handle and wraps it as an IWin32Window. If reading Hwnd raises
    ''' a COMException or MissingMemberException, the handle is searched by window class XLMAIN and
    ''' the application caption instead. Any other exception becomes CriticalProgramError.
    ''' </summary>
    Friend Shared ReadOnly Property ExcelWindow() As IWin32Window
        Get
            Dim lHWND As Integer
            Try
                lHWND = ExcelApplication.Hwnd
            Catch e As COMException

                Trace.WriteLine("BExConnect.Get_ExcelWindow: " & e.Message)

                'Try to ask via the Windows API
                lHWND = BExWinAPI.FindWindow("XLMAIN", ExcelApplication.Caption)
            Catch e As MissingMemberException

                Trace.WriteLine("BExConnect.Get_ExcelWindow: " & e.Message)

                'Try to ask via the Windows API
                lHWND = BExWinAPI.FindWindow("XLMAIN", ExcelApplication.Caption)
            Catch e As Exception
                Throw New Exception("CriticalProgramError", e)
            End Try
            Return New WindowWrapper(lHWND)
        End Get
    End Property

    ''' <summary>
    ''' Same lookup and fallback as ExcelWindow, but it returns the raw handle and does not trace
    ''' the fallback.
    ''' </summary>
    Friend Shared ReadOnly Property HWND() As Integer
        Get
            Dim lHWND As Integer
            Try
                lHWND = ExcelApplication.Hwnd
            Catch e As COMException

                'Try to ask via the Windows API
                lHWND = BExWinAPI.FindWindow("XLMAIN", ExcelApplication.Caption)
            Catch e As MissingMemberException

                'Try to ask via the Windows API
                lHWND = BExWinAPI.FindWindow("XLMAIN", ExcelApplication.Caption)
            Catch e As Exception
                Throw New Exception("CriticalProgramError", e)
            End Try
            Return lHWND
        End Get
    End Property

    Friend Shared Property IsAddinCurrently() As Boolean
        Get
            Return pAddinCurrentInstalled
        End Get
        Set(ByVal Value As Boolean)
            pAddinCurrentInstalled = Value
        End Set
    End Property

    ''' <summary>
    ''' Treats the system as changeable when there is no connection or when the connection object
    ''' lacks the method. Callers therefore see False only from a connected system that reports
    ''' itself as unchangeable.
    ''' </summary>
    Friend Shared ReadOnly Property IsChangeable() As Boolean
        Get
            Try
                If Not CommunicationFactory.Connected Then Return True
                Return CommunicationFactory.SAPConnection.IsSystemChangeable
            Catch e As MissingMethodException
                Return True
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Derives the type library path from the API assembly's location by swapping the file name.
    ''' Only the spellings bexapi.dll and BExApi.dll are replaced; any other casing passes through
    ''' unchanged.
    ''' </summary>
    Friend Shared ReadOnly Property Location() As String
        Get
            Dim l_add As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(api.BExApplication))
            Dim s As String = l_add.Location.Replace("bexapi.dll", "BExApi.tlb")
            Return s.Replace("BExApi.dll", "BExApi.tlb")
        End Get
    End Property

    Friend Shared ReadOnly Property Shape(ByVal iName As String) As Object
        Get
            ' Looks up the shape by name on sheet BEx of the workbook named by cBExAnalyzer. A
            ' missing workbook, sheet or shape surfaces as Excel's own error.
            Return ExcelApplication.Workbooks(cBExAnalyzer).Sheets("BEx").Shapes.Item(iName)
        End Get
    End Property


    ''' <summary>
    ''' Probes access to the VBA project model by reading ActiveVBProject and discards the value
    ''' read. A COMException counts as no access; any other exception is wrapped.
    ''' </summary>
    Friend Shared ReadOnly Property VBAAccess() As Boolean
        Get
            Try
                Dim i As Object = ExcelApplication.VBE.ActiveVBProject
            Catch ex As COMException
                Return False
            Catch ex As Exception
                Throw New Exception("CriticalProgramError", ex)
            End Try
            Return True
        End Get
    End Property

    Private Shared Property AddinInstalled() As Boolean
        Get
            ' Matches any add-in whose name contains cBExAnalyzer and returns True only if one
            ' such entry is installed. An error while reading one add-in is swallowed, so the loop
            ' moves on to the next.
            For Each l_AddIn As Object In ExcelApplication.Addins
                Dim addinName As String
                Try
                    addinName = l_AddIn.name
                    If addinName.IndexOf(cBExAnalyzer) <> -1 Then
                        If l_AddIn.installed Then
                            Return True
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Changes only the first add-in whose name contains cBExAnalyzer. When none
                ' matches and Value is True, the macro MakeAddin in BExAnalyzer.xla is run
                ' instead. When none matches and Value is False, nothing happens.
                For Each l_Addin As Object In ExcelApplication.Addins
                    Dim addinName As String = l_Addin.name
                    If addinName.IndexOf(cBExAnalyzer) <> -1 Then
                        l_Addin.installed = Value
                        Return
                    End If
                Next
                If Value Then
                    'BExMain.bas installiert auch alle Ribbonobjekte
                    ExcelApplication.Run("BExAnalyzer.xla!MakeAddin", Value)
                End If
            Catch ex As Exception
                Throw New Exception("CriticalProgramError", ex)
            End Try
        End Set
    End Property

    Friend Shared ReadOnly Property WorkbookTrusted() As Boolean
        Get
            'liest die BEx Trust-Registry
            Try
                ' A missing key or a missing TRUST value raises inside the Using block and is
                ' caught, so both give False. Only the exact string "X" gives True.
                Using trustKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("SAP.BusinessExplorer.Analyzer\ANA_TRUST_XL2010")
                    Return trustKey.GetValue("TRUST").Equals("X")
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    Friend Shared ReadOnly Property HideWorkSheet() As Boolean
        Get
            'liest die BEx hide WorkSheet-Registry aus 
            Try
                ' Follows the same pattern as WorkbookTrusted for the HIDE value: anything other
                ' than an existing value "X" gives False.
                Using hideKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("SAP.BusinessExplorer.Analyzer\ANA_HIDE_WORKSHEET")
                    Return hideKey.GetValue("HIDE").Equals("X")
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

#End Region


    Public Sub New()
        Try
            ' Only the first constructed instance is published through Connect and triggers
            ' CommunicationFactory.DoInit. Later constructions leave pConnect untouched and only
            ' set pConnectRequestedAlthoughAlreadyInstantiated, so DoInit runs at most once while
            ' pConnect stays set.
            If Not pConnect Is Nothing Then
                pConnectRequestedAlthoughAlreadyInstantiated = True
            Else
                pConnect = Me
                CommunicationFactory.DoInit()
            End If
        Catch e As Exception
            ' Exceptions are traced, not rethrown, so a failed DoInit still yields an object, and
            ' pConnect already points at it.
            BExExcelTraceListener.WriteExceptionToTrace(e)
        End Try
    End Sub
    ''' <summary>
    ''' Runs once before any shared member is used, so pWorkbookTrusted holds the registry trust
    ''' flag as read at that moment. Later registry changes are not seen through that field.
    ''' </summary>
    Shared Sub New()
        Try
            pWorkbookTrusted = WorkbookTrusted
            ' Folders are ensured before the trace listeners are added and the separator line is
            ' written. Any failure goes to the trace instead of aborting type initialisation.
            BExFileUtilities.EnsureFolderStructure()
            BExExcelTraceListener.AddStringListener()
            BExExcelTraceListener.AddListener()
            BExExcelTraceListener.WriteLineSeparator()
        Catch e As Exception
            BExExcelTraceListener.WriteExceptionToTrace(e)
        End Try


    End Sub
    Private pExcelInterface As New ExcelCommunication ' Holds function and subroutine pointers
    'noch vor Beendigung des ersten instanziert wird.
    'Immerwenn der Konstruktor aufgerufen wird ist dies der Fall.

    Private Shared pBExNCo3Logon As New BExNCo3Logon
#Region "Interface Public api"

#Region "Properties"

    ''' <summary>
    ''' Connects only when no connection exists yet; when already connected, it skips everything and
    ''' reports the current state. After a successful log-on the checks run in a fixed order:
    ''' component version, server release, exclusive user list, then B4HanaMode. Each failing check
    ''' logs off before returning, so the caller sees the state after log-off. Themes are loaded
    ''' only when every check passes.
    ''' </summary>
    Public Function LogOn(ByVal iUser As String, ByVal iSystemId As String, ByVal iServer As String, ByVal iSysNo As Long, ByVal iLanguage As String, ByVal iClient As String, ByVal iSNCName As String, ByVal iSNCQuality As String, Optional ByVal iTicket As String = "", Optional ByVal iRouter As String = "", Optional ByVal iPrecalculation As Boolean = False, Optional ByVal iTicket2 As String = "") As Boolean
        Try
            If Not CommunicationFactory.Connected Then
                Dim st As Long = DateTime.Now.Ticks
                Try
                    ' Logon
                    Communication.CommunicationFactory.LogOnWithParameters(New System.IntPtr(0),
                        BExUserSettings.LogOnWithGUIAttached,
                        iUser,
                        iSystemId,
                        iServer,
                        iSysNo,
                        iClient,
                        iLanguage,
                        iSNCName,
                        iSNCQuality,
                        BExUserSettings.CollectStatisticInformation,
                        iTicket,
                        BExUserSettings.DebugLevel,
                        iRouter,
                        iTicket2)
                Catch e As NullReferenceException
                    ' A NullReferenceException from the log-on call is wrapped as
                    ' CriticalProgramError, and the outer Catch wraps it once more.
                    Throw New Exception("CriticalProgramError", e)
                End Try

                ' If log-on left no connection, all checks and the theme load are skipped.
                If CommunicationFactory.Connected Then
                    'Check if analyzer version fits
                    Dim bCheckVersion As Boolean = CommunicationFactory.CheckComponentVersion(0, Nothing)
                    ' A component version mismatch logs off without any message from this method.
                    If bCheckVersion = False Then
                        CommunicationFactory.LogOff()
                        Return CommunicationFactory.Connected
                    End If

                    'Check if blocked
                    If Not CommunicationFactory.SAPConnection.IsNW70ServerOrHigher Then
                        ' We do not need to check the service pack of an intermediate 3.x release anymore.
                        If Not iPrecalculation Then
                            ' iPrecalculation selects where each rejection message goes: a modal
                            ' box when it is False, the trace when it is True, so no dialog
                            ' appears during precalculation.
                            MsgBox(BExAddInTexts.TheBWSystemHasVersionXButTheAnalzyerRequiresVersionY(CommunicationFactory.SAPConnection.ServerVersion, "70000"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
                        Else
                            Trace.WriteLine(BExAddInTexts.TheBWSystemHasVersionXButTheAnalzyerRequiresVersionY(CommunicationFactory.SAPConnection.ServerVersion, "70000"))
                        End If
                        CommunicationFactory.LogOff()
                        Return CommunicationFactory.Connected
                    End If
                    ' ANA_EXCLUSIVE_USER restricts who may stay logged on. An empty value or "*"
                    ' allows everyone; otherwise the lowercased BW user must occur as a substring
                    ' of the lowercased, trimmed value. With "anna,ben", user BEN becomes "ben"
                    ' and is found, so it is valid; user CARL is not found and is logged off.
                    Dim cust As String = CommunicationFactory.SAPConnection.CustomPropertyGet("ANA_EXCLUSIVE_USER")
                    Dim isinvalid As Boolean = False
                    If cust <> "" Then
                        cust = cust.ToLower.Trim
                        If cust <> "*" Then
                            If cust.IndexOf(CommunicationFactory.SAPConnection.BWUser.ToLower) < 0 Then
                                isinvalid = True
                            End If
                        End If
                    End If
                    If isinvalid Then
                        If Not iPrecalculation Then
                            MsgBox(BExAddInTexts.BWServerDeactivatedThisVersionOfAnalyzer, MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
                        Else
                            Trace.WriteLine(BExAddInTexts.BWServerDeactivatedThisVersionOfAnalyzer)
                        End If

                        CommunicationFactory.LogOff()
                        Return CommunicationFactory.Connected
                    End If

                    ' CHECK IF WE ARE ON B4HANA AND IF BEx BROWSER GETS ACTIVATED
                    If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.Available Then
                        Trace.WriteLine("BExConnect.Logon: BW System is in B4HANA Struct Mode! Maintenance and Creation of Workbook and Theme Objects not Allowed!")
                        If Not iPrecalculation Then
                            ' CREATE MESSAGE PROTOCOLL
                            Dim l_messages As New Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE
                            Dim message_001 As New Communication.RSR_XLS_RFC.BICS_PROV_MESSAGE
                            message_001.Msgid = "RSB4HANA"
                            message_001.Msgty = "I"
                            message_001.Msgno = "034"
                            message_001.Text = BExAddInTexts.B4HanaModeXLWB
                            l_messages.Add(message_001)
                            Dim message_002 As New Communication.RSR_XLS_RFC.BICS_PROV_MESSAGE
                            message_002.Msgid = "RSB4HANA"
                            message_002.Msgty = "I"
                            message_002.Msgno = "035"
                            message_002.Text = BExAddInTexts.B4HanaModeTHEM
                            l_messages.Add(message_002)
                            Dim bWMessages As New api.BExMessages(l_messages)

                            Dim x As New BExMessagePopup(bWMessages)
                            x.ShowDialog()
                        Else
                            Trace.WriteLine("RSB4HANA  I  034  " & BExAddInTexts.B4HanaModeXLWB)
                            Trace.WriteLine("RSB4HANA  I  035  " & BExAddInTexts.B4HanaModeTHEM)
                        End If
                        CommunicationFactory.LogOff()
                        Return CommunicationFactory.Connected
                    ElseIf CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.Prepare Then
                        Trace.WriteLine("BExConnect.Logon: BW System is in B4HANA Prepare Mode! Creation of Workbook and Theme Objects not Allowed!")
                        If Not iPrecalculation Then

                            ' CREATE MESSAGE PROTOCOLL
                            Dim l_messages As New Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE
                            Dim message_001 As New Communication.RSR_XLS_RFC.BICS_PROV_MESSAGE
                            message_001.Msgid = "RSB4HANA"
                            message_001.Msgty = "I"
                            message_001.Msgno = "032"
                            message_001.Text = BExAddInTexts.B4HanaModeObjectCannotBeSaved("XLWB")
                            l_messages.Add(message_001)
                            Dim bWMessages As New api.BExMessages(l_messages)

                            Dim x As New BExMessagePopup(bWMessages)
                            x.ShowDialog()
                        Else
                            Trace.WriteLine("RSB4HANA  I  032  " & BExAddInTexts.B4HanaModeObjectCannotBeSaved("XLWB"))
                        End If
                    End If
                    BExThemes.LoadFromBackend()

                End If
            End If
        Catch oci As Communication.BExSAPConnection.ForeignSystem
            ' The first three handlers report the problem and fall through to returning the
            ' connection state; every other exception is wrapped as CriticalProgramError.
            MsgBox(BExAddInTexts.TheSystemIsNotABWSystem, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Catch e As TypeInitializationException
            BExExcelTraceListener.WriteExceptionToTrace(e)
            Trace.WriteLine("BExConnect: Logon - " & e.Message)
        Catch f As api.BExApplication.BExConnectionLostException
            BExTools.ShowServerErrorBox(f)
        Catch a As Exception
            Throw New Exception("CriticalProgramError", a)
        End Try
        Return CommunicationFactory.Connected
    End Function 'LogOn

    ''' <summary>
    ''' Delegates directly, whether or not a connection exists.
    ''' </summary>
    Public Sub LogOff()
        CommunicationFactory.LogOff()
    End Sub

    ''' <summary>
    ''' Opens a query by technical name, passing empty strings for the two extra arguments. The menu
    ''' is enabled only if OpenQuery returns without throwing.
    ''' </summary>
    Public Sub RunQuery(ByVal iQuery As String)
        Dim oOSObjectInformation As BExOpenSaveServices.OSObjectInformation
        oOSObjectInformation = New BExOpenSaveServices.OSObjectInformation
        oOSObjectInformation.ObjTechName = iQuery
        oOSObjectInformation.ObjType = BExObjects.BExObjectType.Query
        BExExcelApplication.OpenQuery(oOSObjectInformation, "", "")
        BExMenu.SetBExMenuEnabled(True)
    End Sub

    ''' <summary>
    ''' Identical to RunQuery except for the object type View, which marks the name as a
    ''' query view.
    ''' </summary>
    Public Sub RunQueryView(ByVal iQueryView As String)
        Dim oOSObjectInformation As BExOpenSaveServices.OSObjectInformation
        oOSObjectInformation = New BExOpenSaveServices.OSObjectInformation
        oOSObjectInformation.ObjTechName = iQueryView
        oOSObjectInformation.ObjType = BExObjects.BExObjectType.View
        BExExcelApplication.OpenQuery(oOSObjectInformation, "", "")
        BExMenu.SetBExMenuEnabled(True)
    End Sub

    ''' <summary>
    ''' IsViaRRMX must be set before ProcessCMD runs the open command. It is not reset here, so it
    ''' stays True after the call.
    ''' </summary>
    Public Sub RunWorkbook(ByVal iWorkbookID As String, Optional ByVal iDoNotRefresh As Boolean = False)
        ' Setze isViaRRMX damit wir den virtual electron add-in Aufruf initiieren
        IsViaRRMX = True
        Dim cmd As New BExMenu.CMD.CMDOpenWorkbook(iWorkbookID, "", iDoNotRefresh)
        BExMenu.ProcessCMD(cmd)
        BExMenu.SetBExMenuEnabled(True)
    End Sub

#End Region

#End Region

#End Region

End Class
