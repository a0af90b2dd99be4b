' Holds the COM-registered connector between Excel and the add-in, and gives the rest of the
' program shared access to the Excel application through the single Connect instance. Almost every
' shared property reaches Excel through ExcelApplication, which reads pExcel from Connect and
' yields Nothing when Connect is unset. BExWorkbook turns a workbook name, or the active workbook
' when no name is given, into a registered BExExcelApplication. The protection, password and
' occupied-cell checks are all built on that lookup. WorkbookExists gates the lookup and needs
' both an open Excel workbook and a non-empty BExExcelApplication dictionary.
#Region "Imports"
Imports System.Reflection
Imports System.Threading
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Resources
#End Region

<ComClass(BExConnect.ClassId, BExConnect.InterfaceId, BExConnect.EventsId), _
 CLSCompliant(False)> _
Partial Public NotInheritable Class BExConnect

#Region "Declarations"

#Region "Constants"
    ''' <summary>
    ''' These three GUIDs feed the ComClass attribute and identify the class, its interface and its
    ''' event interface to COM, so changing any of them changes the identity that COM clients
    ''' register and bind to.
    ''' </summary>
    Public Const ClassId As String = "7B262C9C-1B8C-4BC6-82A8-8AFAED94DDDC"
    Public Const InterfaceId As String = "14E4FA32-C7F1-47E7-9198-05C155BB4BD5"
    Public Const EventsId As String = "5133D904-C554-41AA-9820-BAD7D014FC4B"
    Friend Const cBExAnalyzer As String = "BExAnalyzer.xla"
    Friend Const cBEx3xAnalyzer As String = "sapbex.xla"
    Friend Const cLaunchVersion As String = "LAUNCH_VERSION"
    Friend Const cLaunchVersionLegacy As String = "LEGACY"
    Private Const cApolloPath As String = "ApolloPath"
    ''' <summary>
    ''' Index passed to Excel's International property to read the list separator on Excel versions
    ''' below 11.
    ''' </summary>
    Private Const cxlListSeparator As Integer = 5
    Private Const cRegKeyBase As String = "SAP.BusinessExplorer.Analyzer"
    Private Const cLockSaveExcel As String = "LockSaveExcel"
#End Region

#Region "Fields"
    Private Shared pAddinStartInstalled As Boolean
    Private Shared pAddinCurrentInstalled As Boolean
    Private Shared pConnect As BExConnect
    Private Shared pConnectRequestedAlthoughAlreadyInstantiated As Boolean
    Private Shared pCurrentlyCalculating As Boolean
    Private pDataprovider As String
    Private pDataproviderCompare As String

    Private Shared pDisplayTechnicalNames As Boolean
    ''' <summary>
    ''' Instance field, but shared code reads it only from the Connect instance, so pExcel is
    ''' meaningful only on that object.
    ''' </summary>
    Private pExcel As Object
    Private Shared pExcelAlreadySet As Boolean
    Private pDefaultBrowser As String
    Private Shared pHandlerDisposed As Boolean
    Private Shared pIsprecalculating As Boolean
    Private Shared pViaRRMX As Boolean
    Private Shared pSetDirtyHintForCopy As Boolean

    Private pWorkbookName As String
    Private Shared pWorkbookTrusted As Boolean
    Dim pVarTable As DataTable
    Dim bRRMXQueryVar As Boolean

#End Region

#End Region

    Public Property VarTable() As DataTable
        Get

            Return pVarTable
        End Get

        Set(ByVal Value As DataTable)
            pVarTable = Value
        End Set
    End Property

    Public Property ProcessRRMXQuerVar() As Boolean
        Get
            Return bRRMXQueryVar
        End Get
        Set(ByVal value As Boolean)
            bRRMXQueryVar = value
        End Set
    End Property

#Region "Properties (Friend Shared)"
    Friend Shared ReadOnly Property ExcelApplication() As Object
        Get
            ' Callers get Nothing before Connect is set and must check for it before making
            ' late-bound calls on the result.
            If Not Connect Is Nothing Then
                Return Connect.pExcel
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

#Region "Properties (Public)"
    Public ReadOnly Property ExcelInterface() As ExcelCommunication
        Get
            Return pExcelInterface
        End Get
    End Property

    Public ReadOnly Property DefaultBrowser() As String
        Get
            ' Asks GetDefaultBrowser again on every read; the field keeps only the last answer,
            ' and an empty answer falls back to IExplorer.exe.
            Me.pDefaultBrowser = Me.GetDefaultBrowser()
            If Me.pDefaultBrowser = String.Empty Then
                Return "IExplorer.exe"
            Else
                Return Me.pDefaultBrowser
            End If
        End Get
    End Property

    Public Shared ReadOnly Property IsPrecalculating() As Boolean
        Get
            Return pIsprecalculating
        End Get
    End Property

    Public Shared Property IsViaRRMX() As Boolean
        Get
            Return pViaRRMX
        End Get
        Set(ByVal value As Boolean)
            pViaRRMX = value
        End Set
    End Property

    'Potentially dangerous use; fetches an Excel workbook even though it might have
    'already been closed, and doesn't attach a new BExWorkbook object to it.
    'However, this is required for the WorkbookCalculate and WorkbookBeforeSave events.
    Friend Shared ReadOnly Property BExWorkbook(Optional ByVal iWorkbookName As String = Nothing, Optional ByVal iConstruct As Boolean = False) As BExExcelApplication
        Get
            Dim lWorkbookName As String = iWorkbookName
            ' With iConstruct True the lookup proceeds even when WorkbookExists is False, for
            ' example when the dictionary is still empty, so a first workbook can be constructed.
            If WorkbookExists Or iConstruct Then
                ' Nothing or an empty name means the active workbook; if Excel has no active
                ' workbook the result is Nothing.
                If iWorkbookName Is Nothing OrElse iWorkbookName = "" Then
                    If ExcelApplication.ActiveWorkbook Is Nothing Then Return Nothing
                    lWorkbookName = ExcelApplication.ActiveWorkbook.Name
                End If
                Return BExExcelApplication.BExApplication(lWorkbookName, iConstruct)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Shared ReadOnly Property BExWorkbookCellIsOccupied() As Boolean
        Get
            'True when the contents of the selected cell play a role in calculations of more than one data source
            Dim lWorkbook As BExExcelApplication = BExWorkbook
            ' With no registered workbook the cell is reported as occupied, so callers take the
            ' restrictive branch.
            If lWorkbook Is Nothing Then
                Return True
            Else
                If lWorkbook(ExcelApplication.Selection) Then
                    'Actual import/input into an infrastructure cell, OR occupied cells
                    Return True
                Else
                    Dim sSelection As String = Nothing
                    ' Reading Address serves as a probe: COM or missing-member failures count as
                    ' occupied, while a NullReferenceException is only traced and falls through to
                    ' False.
                    Try
                        sSelection = ExcelApplication.Selection.Address
                    Catch x As COMException
                        'Possible trigger: select multiple cells in an empty sheet and press del
                        Return True
                    Catch x As MissingMemberException
                        Return True
                    Catch x As NullReferenceException
                        'Occurs periodically on deletion of a workbook
                        Trace.WriteLine("BExConnect.BExWorkbookCellIsOccupied: NullReferenceException" & x.Message)
                    End Try
                    Return False
                End If
            End If
        End Get
    End Property

    Friend Shared ReadOnly Property BExWorkbookIsProtected(ByVal iWorkbookName As String) As Boolean
        Get
            Dim xBExWorkbook As BExExcelApplication = BExWorkbook(iWorkbookName)
            ' An unregistered or unknown workbook name counts as protected.
            If xBExWorkbook Is Nothing Then Return True
            Return xBExWorkbook.Properties.ProtectWB
        End Get
    End Property

    Friend Shared ReadOnly Property BExWorkbookIsProtected() As Boolean
        Get
            'No workbook selected
            If Not WorkbookExists Then Return True
            If ExcelApplication.ActiveWorkbook Is Nothing Then Return True
            Return BExWorkbookIsProtected(ExcelApplication.ActiveWorkbook.Name)
        End Get
    End Property

    Friend Shared ReadOnly Property BExWorkbookProtectPasswordIsValidated() As Boolean
        Get
            'After correct workbook password is entered
            Dim xBExWorkbook As BExExcelApplication = BExWorkbook()
            ' Without a registered workbook the password is reported as not validated rather than
            ' raising an error.
            If xBExWorkbook Is Nothing Then Return False
            Return xBExWorkbook.CheckAndProcessPasswordValidation()
        End Get
    End Property

    Friend Shared ReadOnly Property WorkbookExists() As Boolean
        Get
            Dim lExcel As Object = ExcelApplication
            ' OrElse stops at the first failing test, so Workbooks is never read on a missing
            ' Excel object and Count is never read on a missing collection.
            If lExcel Is Nothing OrElse lExcel.Workbooks Is Nothing OrElse lExcel.Workbooks.Count <= 0 Then Return False
            ' Excel may hold open workbooks while none is registered with BExExcelApplication;
            ' that case also returns False.
            If BExExcelApplication.GetDictionaryCount <= 0 Then Return False
            Return True
        End Get
    End Property

    Friend Shared ReadOnly Property ActiveWorkbookName() As String
        Get
            Try
                ' Any COMException from Excel yields an empty name instead of propagating.
                If Not ExcelApplication Is Nothing AndAlso Not ExcelApplication.ActiveWorkbook Is Nothing Then
                    Return ExcelApplication.ActiveWorkbook.Name
                Else
                    Return ""
                End If
            Catch x As COMException
                'Query currently running
                Return ""
            End Try
        End Get
    End Property

    Friend Shared Property DisplayTechnicalNames() As Boolean
        Get
            Return pDisplayTechnicalNames
        End Get
        Set(ByVal Value As Boolean)
            pDisplayTechnicalNames = Value
        End Set
    End Property

    Friend Shared ReadOnly Property ListSeparator() As String
        Get
            ' Val reads the leading number of the version string, so "11.0" gives 11 and uses the
            ' current thread's culture, while "10.0" gives 10 and asks Excel's International
            ' setting.
            If Val(ExcelApplication.Version) >= 11 Then
                Return Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
            Else
                Return ExcelApplication.International(cxlListSeparator)
            End If
        End Get
    End Property

    Friend Shared ReadOnly Property Temp() As String
        Get
            Static sTempPath As String
            ' The Static variable is overwritten on every call, so nothing is cached. When
            ' pWorkbookTrusted is set the BW environment variable is used instead of TEMP, and an
            ' unset variable yields Nothing.
            sTempPath = IIf(pWorkbookTrusted, System.Environment.GetEnvironmentVariable("BW"), System.Environment.GetEnvironmentVariable("TEMP"))
            Return sTempPath
        End Get
    End Property

    Friend Shared ReadOnly Property Version() As String
        Get
            Dim ExecutingAssembly As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Return ExecutingAssembly.FileMajorPart & "." & ExecutingAssembly.FileMinorPart & "." & ExecutingAssembly.FilePrivatePart
        End Get
    End Property
#End Region

#Region "Events"
    Friend Event WorkbookActivate As WorkbookActivateEventHandler
    Friend Event WorkbookOpen As WorkbookOpenEventHandler
    Friend Event WorkbookBeforeClose As WorkbookBeforeCloseEventHandler
    ''' <summary>
    ''' Only this event is Shared, so its handlers attach at class level and fire independently of
    ''' which instance raises it.
    ''' </summary>
    Friend Shared Event WorkbookBeforeSave As WorkbookBeforeSaveEventHandler
    Friend Event WorkbookClosed As WorkbookClosedEventHandler
    Friend Event WorkbookNew As WorkbookNewEventHandler
#End Region

End Class
