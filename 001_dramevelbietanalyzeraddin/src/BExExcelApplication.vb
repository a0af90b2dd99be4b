Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.calculation
Imports dramevel.bi.et.analyzer.api.data
Imports dramevel.bi.et.analyzer.api.userdata
Imports dramevel.bi.et.analyzer.api.variables
Imports dramevel.bi.et.analyzer.api.extensions
Imports dramevel.bi.et.analyzer.api.globalization
Imports dramevel.bi.et.analyzer.api.transfer
Imports dramevel.bi.et.analyzer.api.layout
Imports dramevel.bi.et.generated.wrapper
Imports dramevel.bi.et.analyzer.addin.calculation
Imports dramevel.bi.et.analyzer.addin.pagedialog
Imports dramevel.bi.et.analyzer.addin.dialogs
Imports dramevel.bi.et.analyzer.api.importexport
Imports dramevel.bi.et.analyzer.addin.vardialog

'----------------------------------------- BExExcelApplication

<CLSCompliant(False)> _
Partial Public Class BExExcelApplication
    Inherits BExApplication

#Region "constants"
    ''' <summary>
    ''' These GUID strings are in the form used for COM registration. Once clients have bound to
    ''' them, changing any of them breaks those clients.
    ''' </summary>
    Public Const ClassId As String = "0AF18F89-F1CF-4F19-8C06-17B656196B01"
    Public Const InterfaceId As String = "ACB0AD27-B6C9-4ADE-A2EC-8C12A59EA421"
    Public Const EventsId As String = "DCBE2639-10B2-44CA-9277-4E27AC2BC7A0"
    ' The engine's library (BExConnect.Location) carries the engine assembly's name.
    Private Const cBexApiTlbName As String = "dramevelbietanalyzerapi"
    ''' <summary>
    ''' The cxl constants mirror values of Excel's object model enumerations. They are passed as
    ''' plain integers to calls made through Object, which Option Strict Off allows.
    ''' </summary>
    Private Const cxlCellTypeFormulas As Integer = -4123
    Private Const cxlPart As Integer = 2
    Private Const cxlExtraSpecial As Integer = 23
    ''' <summary>
    ''' This has the same value as cxlCellTypeFormulas but belongs to a different Excel enumeration.
    ''' Keep the two separate, so each call site names the meaning it needs.
    ''' </summary>
    Private Const cxlFormula As Integer = -4123
    Private Const cxlManual As Integer = -4135
    ''' <summary>
    ''' Used together with cxlByColumns and cxlByRows, these are the search direction and search
    ''' order values Excel's Find takes. cxlPrevious and cxlByColumns share the value 2 but mean
    ''' different things.
    ''' </summary>
    Private Const cxlPrevious As Integer = 2
    Private Const cxlByColumns As Integer = 2
    Private Const cxlByRows As Integer = 1
    Private Const cxlExcelLinks As Integer = 1
    ''' <summary>
    ''' Excel reports a visible sheet as -1, not 1. Tests for visibility must compare against this
    ''' value rather than True.
    ''' </summary>
    Private Const cxlSheetVisible As Integer = -1
    Private Const cOldAnalyzerName As String = "sapbex.xla"
    ''' <summary>
    ''' Extension constants are compared by substring, so ".xls" also occurs inside the three
    ''' longer ones.
    ''' </summary>
    Private Const cXLS As String = ".xls"
    Private Const cXLSM As String = ".xlsm"
    Private Const cXLSX As String = ".xlsx"
    Private Const cXLSB As String = ".xlsb"
    Private Const cXLA As String = ".XLA"
    Public Const cRepositorySheet As String = "BExRepositorySheet"
    Private Const cRepositoryScript As String = "BExApplication"
    Private Const cDefaultWorkbook As String = "DefaultWorkbook"
    Private Const cDefaultWorkbook_2007 As String = "DefaultWorkbook_2007"
    ''' <summary>
    ''' This is the row limit of the pre-2007 .xls grid. Sheets in the newer formats can hold far
    ''' more rows, so a check against this value only applies to the older format.
    ''' </summary>
    Private Const cExcel2003MaxRows As Integer = 65536
    Private Const cMsoShapeRectangle As Integer = 1
    Private Const cUseTextFrameOnlyRegistryKey As String = "USE_TEXT_FRAME_ONLY"
    Private Const cTextFrameMaxLength As Integer = 32700
    ''' <summary>
    ''' "PK" followed by characters 3 and 4 is the ZIP local file header signature. The .xlsx, .xlsm
    ''' and .xlsb formats are ZIP packages, so content that starts with these four characters is one
    ''' of them rather than a binary .xls.
    ''' </summary>
    Private Const cPKMagicHeader As String = "PK" & ChrW(3) & ChrW(4)
    ''' <summary>
    ''' Excel 2007 reports its version as 12. Comparisons against this value separate the newer file
    ''' formats and grid sizes from the older ones.
    ''' </summary>
    Friend Const cExcel2007Version As Integer = 12
    Private Const cStylePrefix As String = "SAPBEX"
#End Region

#Region "fields"
    ''' <summary>
    ''' Because this field is declared WithEvents, assigning a new object moves the Handles clauses
    ''' to that object, and setting it to Nothing unhooks them.
    ''' </summary>
    Private WithEvents pAppProps As BExApplicationProperties
    Private pColumnWidth As ArrayList
    Private pConstructed As Boolean
    Private pCurrentlySwitchingToRuntimeMode As Boolean
    ''' <summary>
    ''' The same WithEvents rule applies here. Replacing the processor silently detaches handlers
    ''' from the old one.
    ''' </summary>
    Private WithEvents pDragAndDropProcessor As BExDragAndDropProcessor
    Private pEnableEvents As Boolean
    Private pInsideServerSave As Boolean
    Private pInstance As Integer
    Private pInteractive As Boolean
    Private pIsHookedInDesignedMode As Boolean
    Private pClosedNonSaved As Boolean
    Private pLoadedFromServer As Boolean
    ''' <summary>
    ''' Shared fields such as this one hold a single value for all instances in the process. A
    ''' change made by one workbook's application object is seen by every other one.
    ''' </summary>
    Private Shared pNoCreate As Boolean
    Private pParentName As String
    Private pPassword As String
    Private pPasswordValidated As Boolean
    Private pSpecialSaveAs As Boolean
    Private pScreenUpdating As Boolean
    Private pSelectedItem As BExExcelItem
    Private pWasAddin As Boolean
    Private pWindowList As IDictionary
    Private pWorkbook As Object
    Private pWorkbookID As String
    Private Shared psInstanceCounter As Integer
    Private pFileFormat As Integer
    Private pStoreActiveSheetName As String
    Private pSheetZoomLevels As IDictionary
    Private pRTLDisplay As IDictionary
    Private pDefaultWorkbook As Boolean
    Private Shared pProcessQueryvar As DataTable
#End Region

#Region "events"

    ''' <summary>
    ''' This is a Shared event, so handlers attach to the class, not to one instance. The event
    ''' keeps every subscriber reachable until that subscriber removes its handler.
    ''' </summary>
    Public Shared Event ApplicationDisposed As ApplicationDisposedEventHandler

#Region "documentation"
    ''' <summary>
    '''   Occurs when the user clicks an existing button in a Bex web item.
    ''' </summary>
    ''' <remarks>
    '''   Subscribe this event to receive the selected button.
    '''   <para>
    '''     This event is only triggered, if the web item is bound to a cell0 sheet
    '''     The button classId must match for example the classId for a BExInfoFieldWebitem to get triggered
    '''     The button must be linked to the web item, for example by double clicking on the button icon
    '''   </para>
    '''   <para>Examples:</para>
    '''   <para>Visual Basic:</para>
    '''   <para>
    '''     Dim  Application As New BExApplication
    '''   </para>
    '''   <para>
    '''     Sub New
    '''   </para>
    '''   <para>
    '''     AddHandler Application.ButtonClick, AddressOf OnButtonClick
    '''   </para>
    '''   <para>
    '''     End Sub
    '''   </para>
    '''   <para>
    '''     Private Sub OnButtonClick(WebItem as BExLabelWebItem, Button as BExButton)
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''     End Sub.
    '''   </para>
    '''   <para>C#:</para>
    '''   <para>
    '''     static BExApplication Application;
    '''   </para>
    '''   <para>
    '''     public static void Init(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>
    '''     Application = new BExApplication();
    '''   </para>
    '''   <para>
    '''     Application.ButtonClick+= new BExApplication.ButtonClickEventHandler (OnButtonClick);
    '''   </para>
    '''   <para>
    '''   }
    '''   </para>
    '''   <para>
    '''     private void OnButtonClick(BExLabelWebItem WebItem, BExButton Button) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''   }
    '''   </para>
    ''' </remarks>
#End Region

#Region "documentation"
    ''' <summary>
    '''   Occurs when the application constructor was successful.
    ''' </summary>
    ''' <remarks>
    '''   Subscribe this event to receive the application instance for new workbooks.
    '''   <para>Examples:</para>
    '''   <para>Visual Basic:</para>
    '''   <para>
    '''     Sub New
    '''   </para>
    '''   <para>
    '''     AddHandler BExExcelApplication.NewApplicationConstructed, AddressOf OnNewApplicationConstructed
    '''   </para>
    '''   <para>
    '''     End Sub
    '''   </para>
    '''   <para>
    '''     Private Sub OnNewApplicationConstructed(ByVal Application as BExExcelApplication)
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''     End Sub.
    '''   </para>
    '''   <para>C#:</para>
    '''   <para>
    '''     public void Init(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>
    '''     BExExcelApplication.NewApplicationConstructed+= new BExExcelApplication.NewApplicationConstructedEventHandler
    '''     (OnNewApplicationConstructed);
    '''   </para>
    '''   <para>
    '''   }
    '''   </para>
    '''   <para>
    '''     private void OnNewApplicationConstructed(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''   }
    '''   </para>
    ''' </remarks>
#End Region
    ''' <summary>
    ''' This is Shared so that a subscriber can learn about instances it did not create itself. The
    ''' instance is passed to the handler as its argument.
    ''' </summary>
    Public Shared Event NewApplicationConstructed As NewApplicationConstructedEventHandler

#Region "documentation"
    ''' <summary>
    '''   Occurs when a sheet is protected.
    ''' </summary>
    ''' <remarks>
    '''   Subscribe this event to receive the workbook and worksheet of the current application instance.
    '''   <para>Examples:</para>
    '''   <para>Visual Basic:</para>
    '''   <para>
    '''     Dim  Application As New BExExcelApplication
    '''   </para>
    '''   <para>
    '''     Sub New
    '''   </para>
    '''   <para>
    '''     AddHandler Application.ProtectSheet, AddressOf OnProtectSheet
    '''   </para>
    '''   <para>
    '''     End Sub
    '''   </para>
    '''   <para>
    '''     Private Sub OnProtectSheet(ByVal Workbook as System.Object, ByVal Worksheet as System.Object,
    '''     
    '''   </para>
    '''   <para>
    '''                               Cancel as Boolean)
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''     End Sub.
    '''   </para>
    '''   <para>C#:</para>
    '''   <para>
    '''     static BExExcelApplication Application;
    '''   </para>
    '''   <para>
    '''     public static void Init(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>
    '''     Application = new BExApplication();
    '''   </para>
    '''   <para>
    '''     Application.ProtectSheet+= new BExApplication.ProtectSheetEventHandler (OnProtectSheet);
    '''   </para>
    '''   <para>
    '''   }
    '''   </para>
    '''   <para>
    '''     private void OnProtectSheet(System.Object Workbook, System.Object Worksheet, out bool
    '''     
    '''   </para>
    '''   <para>
    '''                                 Cancel) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''   }
    '''   </para>
    ''' </remarks>
#End Region
    Public Event ProtectSheet As ProtectSheetEventHandler

#Region "documentation"
    ''' <summary>
    '''   Occurs when the user clicks with the right mouse button on a sheet.
    ''' </summary>
    ''' <remarks>
    '''   This event allows you to override the standard context menu.
    '''   Subscribe this event to receive the workbook and the worksheets of the current application 
    '''   instance.
    '''   <para>Examples:</para>
    '''   <para>Visual Basic:</para>
    '''   <para>
    '''     Dim  Application As New BExExcelApplication
    '''   </para>
    '''   <para>
    '''     Sub New
    '''   </para>
    '''   <para>
    '''     AddHandler Application.SheetBeforeRightClick, AddressOf OnSheetBeforeRightClick
    '''   </para>
    '''   <para>
    '''     End Sub
    '''   </para>
    '''   <para>
    '''     Private Sub OnSheetBeforeRightClick(ByVal Workbook As Object, ByVal Worksheet As Object,
    ''' 
    '''   </para>
    '''   <para>
    '''                               ByVal Range As Object, ByRef Cancel As Boolean)
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''     End Sub.
    '''   </para>
    '''   <para>C#:</para>
    '''   <para>
    '''     static BExExcelApplication Application;
    '''   </para>
    '''   <para>
    '''     public static void Init(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>
    '''     Application = new BExApplication();
    '''   </para>
    '''   <para>
    '''     Application.SheetBeforeRightClick+= new BExApplication.SheetBeforeRightClickEventHandler(
    ''' 
    '''   </para>
    '''   <para>
    '''                   OnSheetBeforeRightClick);
    '''   </para>
    '''   <para>
    '''   }
    '''   </para>
    '''   <para>
    '''     private void OnSheetBeforeRightClick(System.Object Workbook, System.Object Worksheet, 
    ''' 
    '''   </para>
    '''   <para>
    '''                               System.Object Range, out bool Cancel) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''   }
    '''   </para>
    ''' </remarks>
#End Region

#Region "documentation"
    ''' <summary>
    '''   Occurs when a new sheet is added.
    ''' </summary>
    ''' <remarks>
    '''   Subscribe this event to receive the existing sheets in a workbook.
    '''   <para>Examples:</para>
    '''   <para>Visual Basic:</para>
    '''   <para>
    '''     Dim  Application As New BExExcelApplication
    '''   </para>
    '''   <para>
    '''     Sub New
    '''   </para>
    '''   <para>
    '''     AddHandler Application.SheetChanged, AddressOf OnSheetChanged
    '''   </para>
    '''   <para>
    '''     End Sub
    '''   </para>
    '''   <para>
    '''     Private Sub OnSheetChanged(ByVal Sheet As System.Object)
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''     End Sub.
    '''   </para>
    '''   <para>C#:</para>
    '''   <para>
    '''     static BExExcelApplication Application;
    '''   </para>
    '''   <para>
    '''     public static void Init(BExExcelApplication Application) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>
    '''     Application = new BExApplication();
    '''   </para>
    '''   <para>
    '''     Application.SheetChanged+= new BExApplication.SheetChangedEventHandler(
    '''     OnSheetChanged);
    '''   </para>
    '''   <para>
    '''   }
    '''   </para>
    '''   <para>
    '''     private void OnSheetChanged(System.Object Sheet) 
    '''   </para>
    '''   <para>
    '''   {
    '''   </para>
    '''   <para>.</para>
    '''   <para>
    '''   }
    '''   </para>
    ''' </remarks>
#End Region

    Friend Event PostProcesSave As PostProcesSaveEventHandler

#End Region
End Class
