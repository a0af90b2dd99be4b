' Nested types of BExConnect that link Excel workbook events and a logon façade to the
' communication layer. ExcelCommunication takes workbook save, caption, new and open events, finds
' the BExExcelApplication wrapper through BExWorkbook, and either acts on the workbook or passes
' the work on to Connect or BExUserInteraction. BExNCo3Logon holds logon parameters in private
' fields until LogOn hands them to CommunicationFactory. While CommunicationFactory.Connected is
' true, most of its getters read the current destination instead of the fields. The remaining
' types are small carriers for event arguments, a window-handle adapter, a marker exception and a
' color enumeration.
Imports System.Configuration.Install
Imports System.EnterpriseServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports dramevel.bi.et.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.controls
Imports dramevel.bi.et.localformularparser
Imports dramevel.bi.et.parameterselector
Imports dramevel.bi.et.thememanagement
Imports dramevel.bi.et.varscreen
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.InteropServices.Marshal

Partial Public NotInheritable Class BExConnect

    Partial Public Class ExcelCommunication

        ''' <summary>
        ''' Groups a workbook's name, its late-bound COM workbook object and the add-in's wrapper
        ''' for it, so the three can be passed or stored together; Dim fields in a Structure are
        ''' public.
        ''' </summary>
        Protected Structure WorkbookNameObjectPair
            Dim Name As String
            Dim Workbook As Object
            Dim Application As BExExcelApplication


        End Structure

#Region "Public api"

        ''' <summary>
        ''' With no name given, the optional argument stays Nothing and BExWorkbook receives
        ''' Nothing; the False flag is passed through unchanged.
        ''' </summary>
        Public Sub ReSaveWorkbook(Optional ByVal iWorkbookName As String = Nothing)
            Dim aBExApplication As BExExcelApplication = Nothing
            Try
                aBExApplication = BExWorkbook(iWorkbookName, False)
                ' The early return comes before the flag is set, so the Finally block has nothing
                ' to reset in that case.
                If aBExApplication Is Nothing Then Return
                ' The flag stays raised for the whole method, and the Finally block lowers it
                ' again on every exit that got this far, including exceptions.
                aBExApplication.InSideReSaveWorkbookMethod = True

                ' Work is done only when the format last recorded on the wrapper differs from the
                ' workbook's current FileFormat. Once a save records the new format, a repeated
                ' call finds both equal and does nothing.
                If aBExApplication.FileFormat <> aBExApplication.Workbook.fileFormat Then
                    ' Clearing Saved makes Excel treat the workbook as changed, so the Save below
                    ' writes it to disk even if nothing was edited.
                    aBExApplication.Workbook.saved = False

                    Try
                        ' Only the four listed formats are saved and recorded. Example: the
                        ' wrapper holds another format and the workbook is now xlOpenXMLWorkbook,
                        ' so the workbook is saved and FileFormat becomes xlOpenXMLWorkbook. For
                        ' any other format nothing is saved and the mismatch remains for the next
                        ' call.
                        If aBExApplication.Workbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlExcel12 _
                           Or aBExApplication.Workbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlOpenXMLWorkbook _
                           Or aBExApplication.Workbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlOpenXMLWorkbookMacroEnabled _
                           Or aBExApplication.Workbook.FileFormat = BExExcelApplication.ExcelFileFormat.xlExcelXLS _
                           Then
                            aBExApplication.Workbook.Save()
                            ' Recording the format here is what makes the comparison above false
                            ' on the next call.
                            aBExApplication.FileFormat = aBExApplication.Workbook.Fileformat
                        End If
                        ' Or evaluates both sides, so the Worksheets lookup runs even when not
                        ' connected. Any error it raises lands in the empty inner Catch and skips
                        ' the caption update.
                        If Not CommunicationFactory.Connected _
                           Or aBExApplication.Workbook.Worksheets("BExRepositorySheet") Is Nothing Then

                            ' The caption goes on the first window of Excel's active workbook, set
                            ' to the name of the workbook being re-saved.
                            BExConnect.ExcelApplication.ActiveWorkbook.windows(1).caption = aBExApplication.Workbook.Name
                        End If
                    Catch ex As Exception
                    End Try

                End If
            Catch ex As Exception
                ' Only errors outside the inner Try reach here, such as those from the workbook
                ' lookup or the format comparison. Caption and save errors are swallowed above.
                Application_UnhandledException(ex)
            Finally
                If aBExApplication IsNot Nothing Then aBExApplication.InSideReSaveWorkbookMethod = False
            End Try
        End Sub

        Public Sub AdaptCaption(Optional ByVal iWorkbookName As String = Nothing)
            Try
                ' There is no Nothing check here, unlike ChangeCaption. A failed lookup raises on
                ' the next line and ends silently in the empty Catch.
                Dim aBExApplication As BExExcelApplication = BExWorkbook(iWorkbookName, False)
                If aBExApplication.Workbook.saved = True Then
                    ' A saved workbook gets its plain name back as the caption of the active
                    ' workbook's first window.
                    BExConnect.ExcelApplication.ActiveWorkbook.windows(1).caption = aBExApplication.Workbook.Name
                Else
                    'dependent from which function the call of AdaptCaption was invoked --> it should not be assumed that changes were saved
                    'for macro based save calls there is no way to distinguish wheher the save was called for save or SaveAs
                    pSaveClicked = False
                End If
            Catch ex As Exception
                'do nothing if this fails
            End Try
        End Sub

        Public Sub ChangeCaption(ByVal iWorkbookName As String)
            Dim aBExApplication As BExExcelApplication = BExWorkbook(iWorkbookName, False)
            If aBExApplication Is Nothing Then Return
            ' The caption text comes from the wrapper's Description, not the workbook name, and is
            ' applied through the wrapper's Unicode caption helper.
            BExExcelApplication.SetWindowCaptionUnicode(aBExApplication, aBExApplication.Description, False)
        End Sub

        Public Sub WorkbookNew(ByVal iWorkbook As Object)
            Try
                ' All new-workbook handling happens in Connect.ProcessWorkbookNew. This wrapper
                ' only routes its exceptions to the add-in's central handler.
                BExConnect.Connect.ProcessWorkbookNew(iWorkbook)
            Catch ex As Exception
                Application_UnhandledException(ex)
            End Try
        End Sub

        Public Sub WorkbookOpen(ByVal iWorkbook As Object)
            Try
                ' OrElse short-circuits, so ActiveProtectedViewWindow is read only when
                ' ExcelVersion is 14 or higher. Activation is skipped whenever a protected view
                ' window is active.
                If BExConnect.ExcelVersion < 14 OrElse BExConnect.ExcelApplication.ActiveProtectedViewWindow Is Nothing Then
                    If iWorkbook IsNot Nothing Then
                        ' BICS_PROT_VIEW workaround
                        ' activate in order to avoid random behaviour
                        ' when opening the same workbook twice
                        iWorkbook.Activate()
                    End If
                End If
                ' The open processing is not called directly. ProcessWorkbookOpen is wrapped in a
                ' delegate and handed to BExUserInteraction together with the workbook and the
                ' OpenWorkbook step type, so it runs under that interaction handling.
                BExUserInteraction.ProcessUserInteraction(New BExUserInteraction.SubUserInteractionInfo(AddressOf ProcessWorkbookOpen), iWorkbook, BExUserInteraction.BExStepType.OpenWorkbook)
            Catch ex As Exception
                Application_UnhandledException(ex)
            End Try
        End Sub
#End Region

    End Class

#Region "Nested type: BExNCo3Logon"

    ''' <summary>
    ''' Logon parameter holder with two kinds of property. Some only store and return a private
    ''' field. Others, while CommunicationFactory.Connected is true, return values from the
    ''' destination given by GetNCoDestination, and the cached field otherwise. Every setter writes
    ''' only the field, so a value set while connected is not visible through such a getter until
    ''' the connection is closed.
    ''' </summary>
    Public Class BExNCo3Logon

        Private lABAPDebug As Boolean
        Private lApplicationServer As String
        Private lAutoLogon As Integer
        Private lClient As String
        Private lCodePage As String
        Private lConnectionHandle As Integer
        Private lDestination As String
        Private lGatewayHost As String
        Private lGatewayService As String
        Private lGroupName As String
        Private lGroupSelection As String
        Private lGRTData As String
        Private lHostName As String
        Private lLanguage As String
        Private lLowSpeedConnection As Boolean
        Private lMessageServer As String
        Private lPassword As String
        Private lRfcWithDialog As Integer
        Private lSAPRelease As String
        Private lSAPRouter As String
        Private lSNC As Boolean
        Private lSNCName As String
        Private lSNCQuality As String
        Private lSNCWithNoSSO As Boolean
        Private lSystem As String
        Private lSystemID As String
        Private lSystemNumber As Integer
        Private lTicket As String
        ''' <summary>
        ''' Starts at -1, which LogOn passes on if TraceLevel was never set. ClearLogonParameters
        ''' resets it to 0, not -1, so later logons on the same instance pass 0 unless it is set
        ''' again.
        ''' </summary>
        Private lTraceLevel As Integer = -1
        Private lUseDefaultSystem As Boolean
        Private lUser As String
        Private lUseSAPLogonIni As Boolean
        Private lUseSAPRFCIni As Boolean

        Public Property AutoLogon() As Integer
            Get
                Return lAutoLogon
            End Get
            Set(ByVal Value As Integer)
                lAutoLogon = Value
            End Set
        End Property

        Public Property ConnectionHandle() As Integer
            Get
                Return lConnectionHandle
            End Get
            Set(ByVal Value As Integer)
                lConnectionHandle = Value
            End Set
        End Property

        Public Property Destination() As String
            Get
                Return lDestination
            End Get
            Set(ByVal Value As String)
                lDestination = Value
            End Set
        End Property

        Public Property GatewayHost() As String
            Get
                Return lGatewayHost
            End Get
            Set(ByVal Value As String)
                lGatewayHost = Value
            End Set
        End Property

        Public Property GatewayService() As String
            Get
                Return lGatewayService
            End Get
            Set(ByVal Value As String)
                lGatewayService = Value
            End Set
        End Property

        ''' <summary>
        ''' When connected, a missing LogonGroup yields Nothing rather than the empty string the
        ''' other connected getters return.
        ''' </summary>
        Public Property GroupName() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().LogonGroup IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().LogonGroup
                    Else
                        Return Nothing
                    End If
                Else
                    Return lGroupName
                End If
            End Get
            Set(ByVal Value As String)
                lGroupName = Value
            End Set
        End Property

        Public Property GroupSelection() As String
            Get
                Return lGroupSelection
            End Get
            Set(ByVal Value As String)
                lGroupSelection = Value
            End Set
        End Property

        Public Property GRTData() As String
            Get
                Return lGRTData
            End Get
            Set(ByVal Value As String)
                lGRTData = Value
            End Set
        End Property

        Public Property LowSpeedConnection() As Boolean
            Get
                Return lLowSpeedConnection
            End Get
            Set(ByVal Value As Boolean)
                lLowSpeedConnection = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return lPassword
            End Get
            Set(ByVal Value As String)
                lPassword = Value
            End Set
        End Property

        Public Property SystemID() As String
            Get
                Return lSystemID
            End Get
            Set(ByVal Value As String)
                lSystemID = Value
            End Set
        End Property

        Public Property Ticket() As String
            Get
                Return lTicket
            End Get
            Set(ByVal Value As String)
                lTicket = Value
            End Set
        End Property

        Public Property UseDefaultSystem() As Boolean
            Get
                Return lUseDefaultSystem
            End Get
            Set(ByVal Value As Boolean)
                lUseDefaultSystem = Value
            End Set
        End Property

        Public Property UseSAPLogonIni() As Boolean
            Get
                Return lUseSAPLogonIni
            End Get
            Set(ByVal Value As Boolean)
                lUseSAPLogonIni = Value
            End Set
        End Property

        Public Property UseSAPRFCIni() As Boolean
            Get
                Return lUseSAPRFCIni
            End Get
            Set(ByVal Value As Boolean)
                lUseSAPRFCIni = Value
            End Set
        End Property

        Public Property RfcWithDialog() As Integer
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().UseSAPGui IsNot Nothing Then
                        ' Val turns the destination's string into a number, e.g. "1" becomes 1;
                        ' non-numeric text gives 0.
                        Return Val(CommunicationFactory.SAPConnection.GetNCoDestination().UseSAPGui)
                    Else
                        Return 0
                    End If
                Else
                    Return lRfcWithDialog
                End If
            End Get
            Set(ByVal Value As Integer)
                lRfcWithDialog = Value
            End Set
        End Property


        Public Property Client() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().Client IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().Client
                    Else
                        Return ""
                    End If
                Else
                    Return lClient
                End If
            End Get
            Set(ByVal Value As String)
                lClient = Value
            End Set
        End Property

        Public Property User() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().User IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().User
                    Else
                        Return ""
                    End If
                Else
                    Return lUser
                End If
            End Get
            Set(ByVal Value As String)
                lUser = Value
            End Set
        End Property

        Public Property Language() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().Language IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().Language
                    Else
                        Return ""
                    End If
                Else
                    Return lLanguage
                End If
            End Get
            Set(ByVal Value As String)
                lLanguage = Value
            End Set
        End Property

        Public Property SystemNumber() As Integer
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.SystemNumber IsNot Nothing Then
                        ' Val drops leading zeros from the string system number, e.g. "00" gives 0
                        ' and "01" gives 1, so the text form cannot be rebuilt from this value.
                        Return Val(CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.SystemNumber)
                    Else
                        Return 0
                    End If
                Else
                    Return lSystemNumber
                End If
            End Get
            Set(ByVal Value As Integer)
                lSystemNumber = Value
            End Set
        End Property

        Public Property System() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SystemID IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().SystemID
                    Else
                        Return ""
                    End If
                Else
                    Return lSystem
                End If
            End Get
            Set(ByVal Value As String)
                lSystem = Value
            End Set
        End Property

        Public Property ApplicationServer() As String
            Get
                If CommunicationFactory.Connected Then
                    ' A blank or whitespace-only AppServerHost counts as missing. Example:
                    ' AppServerHost "  " falls through to PartnerHost from the system attributes,
                    ' and if that is also Nothing the result is "".
                    If CommunicationFactory.SAPConnection.GetNCoDestination().AppServerHost IsNot Nothing AndAlso CommunicationFactory.SAPConnection.GetNCoDestination().AppServerHost.Trim <> "" Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().AppServerHost
                    Else
                        If CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.PartnerHost IsNot Nothing Then
                            Return CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.PartnerHost
                        Else
                            Return ""
                        End If
                    End If
                Else
                    Return lApplicationServer
                End If
            End Get
            Set(ByVal Value As String)
                lApplicationServer = Value
            End Set
        End Property

        Public Property SAPRouter() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SAPRouter IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().SAPRouter
                    Else
                        Return ""
                    End If
                Else
                    Return lSAPRouter
                End If
            End Get
            Set(ByVal Value As String)
                lSAPRouter = Value
            End Set
        End Property

        Public Property SAPRelease() As String
            Get
                If CommunicationFactory.Connected Then
                    ' Both SystemAttributes and PartnerRelease are checked here. AndAlso keeps
                    ' PartnerRelease from being read when SystemAttributes is Nothing.
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes IsNot Nothing AndAlso CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.PartnerRelease IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().SystemAttributes.PartnerRelease
                    Else
                        Return ""
                    End If
                Else
                    Return lSAPRelease
                End If
            End Get
            Set(ByVal Value As String)
                lSAPRelease = Value
            End Set
        End Property

        Public Property HostName() As String
            Get
                If CommunicationFactory.Connected Then
                    ' Unlike ApplicationServer, this returns AppServerHost as it stands, even when
                    ' blank, with no fallback to the partner host.
                    If CommunicationFactory.SAPConnection.GetNCoDestination().AppServerHost IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().AppServerHost
                    Else
                        Return ""
                    End If
                Else
                    Return lHostName
                End If
            End Get
            Set(ByVal Value As String)
                lHostName = Value
            End Set
        End Property

        Public Property TraceLevel() As Integer
            Get
                If CommunicationFactory.Connected Then
                    ' The destination's TraceLevel is returned directly, with no Nothing check.
                    Return CommunicationFactory.SAPConnection.GetNCoDestination().TraceLevel
                Else
                    Return lTraceLevel
                End If
            End Get
            Set(ByVal Value As Integer)
                lTraceLevel = Value
            End Set
        End Property

        Public Property SNC() As Boolean
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SncMode IsNot Nothing Then
                        ' Any SncMode that Val reads as non-zero means True. "1" gives True, while
                        ' "0" or non-numeric text gives False.
                        Return Not Val(CommunicationFactory.SAPConnection.GetNCoDestination().SncMode) = 0
                    Else
                        Return False
                    End If
                Else
                    Return lSNC
                End If
            End Get
            Set(ByVal Value As Boolean)
                lSNC = Value
            End Set
        End Property

        Public Property SNCName() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SncPartnerName IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().SncPartnerName
                    Else
                        Return ""
                    End If
                Else
                    Return lSNCName
                End If
            End Get
            Set(ByVal Value As String)
                lSNCName = Value
            End Set
        End Property

        Public Property SNCQuality() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SncQOP IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().SncQOP
                    Else
                        Return ""
                    End If
                Else
                    Return lSNCQuality
                End If
            End Get
            Set(ByVal Value As String)
                lSNCQuality = Value
            End Set
        End Property

        Public Property SNCWithNoSSO() As Boolean
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().SncSSO IsNot Nothing Then
                        ' The double negation makes this True exactly when Val of SncSSO is 0.
                        ' Example: "0" gives True and "1" gives False.
                        Return Not (Not Val(CommunicationFactory.SAPConnection.GetNCoDestination().SncSSO) = 0)
                    Else
                        Return False
                    End If
                Else
                    Return lSNCWithNoSSO
                End If
            End Get
            Set(ByVal Value As Boolean)
                lSNCWithNoSSO = Value
            End Set
        End Property

        Public Property CodePage() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().Codepage IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().Codepage
                    Else
                        Return ""
                    End If
                Else
                    Return lCodePage
                End If
            End Get
            Set(ByVal Value As String)
                lCodePage = Value
            End Set
        End Property

        Public Property ABAPDebug() As Boolean
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().AbapDebug IsNot Nothing Then
                        ' Same rule as SNC: a non-zero numeric AbapDebug string means True.
                        Return Not Val(CommunicationFactory.SAPConnection.GetNCoDestination().AbapDebug) = 0
                    Else
                        Return False
                    End If
                Else
                    Return lABAPDebug
                End If
            End Get
            Set(ByVal Value As Boolean)
                lABAPDebug = Value
            End Set
        End Property

        Public Property MessageServer() As String
            Get
                If CommunicationFactory.Connected Then
                    If CommunicationFactory.SAPConnection.GetNCoDestination().MessageServerHost IsNot Nothing Then
                        Return CommunicationFactory.SAPConnection.GetNCoDestination().MessageServerHost
                    Else
                        Return ""
                    End If
                Else
                    Return lMessageServer
                End If
            End Get
            Set(ByVal Value As String)
                lMessageServer = Value
            End Set
        End Property

        Public ReadOnly Property IsConnected() As Integer
            Get
                ' Reports the connection state as the integer 1 or 0 instead of a Boolean.
                Return IIf(CommunicationFactory.Connected, 1, 0)
            End Get
        End Property

        Public ReadOnly Property BExCommunicationVersion() As String
            Get
                ' Passed through from CommunicationFactory; this class keeps no version of its
                ' own.
                Return CommunicationFactory.BExCommunicationVersion

            End Get
        End Property

        'LogOn establishes a connection to SAP. If this fails then check the needed .DLL and .ini files are available
        Public Sub LogOn(ByVal iWHND As Integer, ByVal iWithoutGUI As Boolean)
            ' Calling LogOn while already connected does nothing, and the stored parameters are
            ' left as they are.
            If Not CommunicationFactory.Connected Then
                ' With SNC switched off, the stored SNC name is blanked so it is not sent with the
                ' logon.
                If lSNC = False Then lSNCName = ""
                ' The GUI flag is the inverse of iWithoutGUI. User is read through its property,
                ' which returns lUser here because the connection is not yet open. The remaining
                ' values come straight from the fields, so only what was set before this call is
                ' used.
                CommunicationFactory.LogOnFromVBA(Not iWithoutGUI, User, lPassword, lSystem, lApplicationServer, lSystemNumber, lClient, lLanguage, lSNCName, lSNCQuality, False, "", "", lTraceLevel, lSAPRouter)
                ' After a successful logon every cached parameter, the password included, is
                ' wiped. The connected getters read the live destination from then on. A failed
                ' logon keeps the values for another attempt.
                If CommunicationFactory.Connected Then ClearLogonParameters()
            End If
        End Sub

        Public Sub LogOff()
            ' The cache is cleared after logging off whatever the previous state was. Getters then
            ' return empty values until the parameters are set again.
            CommunicationFactory.LogOff()
            ClearLogonParameters()
        End Sub

        ''' <summary>
        ''' Resets every field. For value types, Nothing means False or 0, so after this call
        ''' TraceLevel is 0 and each Boolean option is False.
        ''' </summary>
        Private Sub ClearLogonParameters()
            lABAPDebug = Nothing
            lApplicationServer = ""
            lAutoLogon = Nothing
            lClient = ""
            lCodePage = ""
            lConnectionHandle = Nothing
            lDestination = ""
            lGatewayHost = ""
            lGatewayService = ""
            lGroupName = ""
            lGRTData = ""
            lHostName = ""
            lLowSpeedConnection = Nothing
            lLanguage = ""
            lMessageServer = ""
            lPassword = ""
            lRfcWithDialog = Nothing
            lSAPRelease = ""
            lSAPRouter = ""
            lSNC = Nothing
            lSNCName = ""
            lSNCQuality = ""
            lSNCWithNoSSO = Nothing
            lSystem = ""
            lSystemID = ""
            lSystemNumber = Nothing
            lTicket = ""
            lTraceLevel = Nothing
            lUseDefaultSystem = Nothing
            lUser = ""
            lUseSAPLogonIni = Nothing
            lUseSAPRFCIni = Nothing
        End Sub

    End Class

#End Region

#Region "Nested type: ParamDoubleClick"

    ''' <summary>
    ''' Carries a double-clicked range and a cancel flag. Cancel stays writable after construction
    ''' so a handler can change whether the default action is cancelled.
    ''' </summary>
    Friend Class ParamDoubleClick
        Private pCancel As Boolean

        ''' <summary>
        ''' Creates a new instance of the double click param object.
        ''' </summary>
        ''' <param name="iRange">the range double clicked by the user</param>
        ''' <param name="iCancel">A boolean value indicating whether the default action should be cancelled</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal iRange As Object, ByVal iCancel As Boolean)
            pRange = iRange
            pCancel = iCancel
        End Sub

        Public ReadOnly Property Sheet() As Object
            Get
                ' The sheet is not stored. It is read late-bound from the range's Parent each time
                ' the property is called.
                Return pRange.Parent
            End Get
        End Property

        Public ReadOnly Property Range() As Object
            Get
                Return pRange
            End Get
        End Property

        Public Property Cancel() As Boolean
            Get
                Return pCancel
            End Get
            Set(ByVal Value As Boolean)
                pCancel = Value
            End Set
        End Property

        ''' <summary>
        ''' Set only in the constructor; Range and Sheet are both derived from it.
        ''' </summary>
        Private pRange As Object
    End Class

#End Region

#Region "Nested type: ParamF4ValueHelp"

    ''' <summary>
    ''' Names a cell through workbook, sheet and address strings instead of live COM objects. All
    ''' three are fixed at construction and exposed read-only.
    ''' </summary>
    Friend Class ParamF4ValueHelp
        Private pRangeAddress As String
        Private pSheetName As String
        Private pWorkbookName As String

        Public Sub New(ByVal iWorkbookname As String, ByVal iSheetName As String, ByVal iRangeAddress As String)
            pWorkbookName = iWorkbookname
            pSheetName = iSheetName
            pRangeAddress = iRangeAddress
        End Sub

        Public ReadOnly Property WorkbookName() As String
            Get
                Return pWorkbookName
            End Get
        End Property

        Public ReadOnly Property SheetName() As String
            Get
                Return pSheetName
            End Get
        End Property

        Public ReadOnly Property RangeAddress() As String
            Get
                Return pRangeAddress
            End Get
        End Property
    End Class

#End Region


#Region "Nested type: AlreadyInstantiated"

    ''' <summary>
    ''' Declares no members of its own; only its type sets it apart from other exceptions.
    ''' </summary>
    Friend Class AlreadyInstantiated
        Inherits System.Exception

    End Class

#End Region

#Region "Helper Classes"

    ''' <summary>
    ''' Adapts a raw integer window handle to IWin32Window, so the window can be passed where
    ''' Windows Forms asks for an owner, for example to ShowDialog.
    ''' </summary>
    Private Class WindowWrapper
        Implements IWin32Window
        Private pHwnd As IntPtr

        Public Sub New(ByVal iHandle As Integer)
            ' The Integer is widened into an IntPtr; no window is checked or opened.
            pHwnd = New IntPtr(iHandle)
        End Sub

        Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
            Get
                Return pHwnd
            End Get
        End Property

        ''' <summary>
        ''' Setting the field to Nothing resets it to IntPtr.Zero. The class does not implement
        ''' IDisposable, so this runs only when it is called by name.
        ''' </summary>
        Public Sub Dispose()
            pHwnd = Nothing
        End Sub

    End Class

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Numbering starts at 1, so an unset BExColorScheme variable, whose default is 0, matches none
    ''' of the named schemes.
    ''' </summary>
    Public Enum BExColorScheme
        Blue = 1
        Silver = 2
        Black = 3
    End Enum

#End Region

End Class
