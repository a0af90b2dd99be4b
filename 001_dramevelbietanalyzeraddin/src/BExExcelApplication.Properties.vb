' Resolves which workbook-level objects are active or reachable from Excel's current state, and
' exposes workbook, locale and repository-sheet details for one workbook wrapper. A shared
' dictionary, psDic, keyed by Excel workbook objects, maps each open workbook to at most one
' BExExcelApplication; the shared BExApplication property looks up or constructs these.
' ActiveItem, both Item properties and ActiveDataProvider find the item under a cell by raising
' IsInRange and letting handlers fill the item argument. In edit mode, screen updating is switched
' off around each such event and then restored. COM failures from Excel are caught and turned into
' Nothing, zero, an empty string or a fallback value.
Imports dramevel.bi.et.analyzer.api

Imports System.ComponentModel
Imports System.Web
Imports System.Runtime.InteropServices

Imports System.Drawing.Printing

Partial Public Class BExExcelApplication
    Inherits dramevel.bi.et.analyzer.api.BExApplication

#Region "Declarations"
    ''' <summary>
    ''' Raised with a range and an item variable, so handlers can report which BExExcelItem covers
    ''' that range; no result is seen if no handler assigns the item.
    ''' </summary>
    Public Event IsInRange As IsInRangeEventHandler

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Resolves the data provider for the current context in three stages: the only provider if
    ''' there is just one, else the provider of the active item, else a provider whose name appears
    ''' in the active cell's formula.
    ''' </summary>
    Public ReadOnly Property ActiveDataProvider() As dramevel.bi.et.analyzer.api.BExDataProvider
        Get
            Dim lCount As Integer
            Dim lCell As Object = Nothing
            Dim lFoundDataProvider As BExDataProvider = Nothing
            Dim lFormula As String

            ' The loop only serves to fetch the single element of the collection and returns on
            ' its first pass.
            If DataProviders.Count = 1 Then
                For Each lDataProvider As BExDataProvider In DataProviders
                    Return lDataProvider
                Next
            End If

            If Not ActiveItem Is Nothing AndAlso Not ActiveItem.DataProvider Is Nothing Then
                Return ActiveItem.DataProvider
            ElseIf BExConnect.ActiveWorkbookName <> Workbook.Name Then
                Return Nothing
            Else
                Try
                    lCell = BExConnect.ExcelApplication.ActiveCell
                Catch excObj As COMException
                    Return Nothing
                End Try

                If lCell Is Nothing Then
                    Return Nothing
                Else
                    lFormula = ""
                    Try
                        lFormula = CStr(lCell.Formula)
                    Catch excObj As COMException
                        Return Nothing
                    End Try

                    ' Matching is by substring, so a formula naming providers "DP_1" and "DP_12"
                    ' counts both when it contains "DP_12", giving lCount 2 and a result of
                    ' Nothing.
                    For Each lDataProvider As BExDataProvider In DataProviders
                        If Not lFormula.IndexOf(lDataProvider.Name) = -1 Then
                            lFoundDataProvider = lDataProvider
                            lCount += 1
                        End If
                    Next

                    ' Only an unambiguous single match is returned; zero or several matches yield
                    ' Nothing.
                    If lCount = 1 Then
                        Return lFoundDataProvider
                    Else
                        Return Nothing
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Finds the item covering Excel's active cell, or Nothing before construction finishes, when
    ''' another workbook is active, or when reading the cell fails.
    ''' </summary>
    Public ReadOnly Property ActiveItem() As BExExcelItem
        Get
            Dim lCell As Object = Nothing
            Dim lItem As BExExcelItem = Nothing

            If Not pConstructed Then
                Return Nothing
            ElseIf BExConnect.ActiveWorkbookName <> Workbook.Name Then
                Return Nothing
            Else
                Dim lScreenUpdating As Boolean
                Try
                    lCell = BExConnect.ExcelApplication.ActiveCell
                Catch excObj As COMException
                    Return Nothing
                Catch excObj As dramevel.bi.et.analyzer.api.BExApplication.DeleteMe
                    Trace.WriteLine("BExExcelApplication.ActiveItem: " & excObj.Message & vbCr & excObj.StackTrace)
                    Return Nothing
                End Try

                If lCell Is Nothing Then
                    Return Nothing
                Else
                    ' The current setting is saved first so it can be restored exactly after the
                    ' event, not forced back on.
                    lScreenUpdating = CBool(BExConnect.ExcelApplication.ScreenUpdating)
                    If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                        BExConnect.ExcelApplication.ScreenUpdating = False
                    End If
                    RaiseEvent IsInRange(lCell, lItem)
                    If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                        BExConnect.ExcelApplication.ScreenUpdating = lScreenUpdating
                    End If
                    Return lItem
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Enumerates every registered wrapper held in psDic.
    ''' </summary>
    Public Shared ReadOnly Property Applications() As IEnumerable
        Get
            Return psDic.Values
        End Get
    End Property

    Public Shared ReadOnly Property GetDictionaryCount() As Integer
        Get
            Return psDic.Count
        End Get
    End Property

    ''' <summary>
    ''' Looks up the wrapper for workbook iName; an unknown workbook name raises a COM error and
    ''' gives Nothing.
    ''' </summary>
    Public Shared ReadOnly Property BExApplication(ByVal iName As String, Optional ByVal iConstruct As Boolean = True) As BExExcelApplication
        Get

            Dim lKey As Object = Nothing

            Try
                lKey = BExConnect.ExcelApplication.Workbooks(iName)
            Catch excObj As COMException
                Return Nothing
            End Try

            ' The Excel workbook object itself is the key, so the same workbook is fetched again
            ' to index psDic.
            If psDic.Contains(lKey) Then
                Return CType(psDic(BExConnect.ExcelApplication.Workbooks(iName)), BExExcelApplication)
            ElseIf Not BExConnect.ExcelApplication Is Nothing Then
                ' Creation is refused when the caller passes iConstruct False or when pNoCreate is
                ' set, and a new wrapper is also built only if CheckName accepts the name.
                If Not iConstruct Or pNoCreate Then
                    Return Nothing
                End If
                If CheckName(iName) Then
                    Return New BExExcelApplication(iName)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property Connect() As Object
        Get
            Return BExConnect.Connect
        End Get
    End Property
#End Region

#Region "Properties"
    Public ReadOnly Property CurrentlySwitchingToRuntimeMode() As Boolean
        Get
            Return pCurrentlySwitchingToRuntimeMode
        End Get
    End Property

    ''' <summary>
    ''' Builds a date mask in upper-case tokens from Excel's international settings: three flags
    ''' choose four-digit years and leading zeros for month and day, one entry gives the separator,
    ''' and a date-order value picks the token order.
    ''' </summary>
    Public Overrides ReadOnly Property DateMask() As String
        Get

            Dim lDateMask As String = ""
            Dim lYearMask As String = CStr(IIf(BExConnect.ExcelApplication.International(43), "YYYY", "YY"))
            Dim lMonthMask As String = CStr(IIf(BExConnect.ExcelApplication.International(41), "MM", "M"))
            Dim lDayMask As String = CStr(IIf(BExConnect.ExcelApplication.International(42), "DD", "D"))
            Dim lDateSeparator As String = CStr(BExConnect.ExcelApplication.International(17))

            ' The order value is shifted by one so 0 means month-day-year, 1 day-month-year and 2
            ' year-month-day; for example order 1, separator "." and all flags set give
            ' "DD.MM.YYYY". Any other value leaves the mask empty.
            Select Case BExConnect.ExcelApplication.International(32) + 1
                Case 1
                    lDateMask = lMonthMask & lDateSeparator & lDayMask & lDateSeparator & lYearMask
                Case 2
                    lDateMask = lDayMask & lDateSeparator & lMonthMask & lDateSeparator & lYearMask
                Case 3
                    lDateMask = lYearMask & lDateSeparator & lMonthMask & lDateSeparator & lDayMask
            End Select

            Return lDateMask

        End Get
    End Property

    ''' <summary>
    ''' The brackets around hh in this mask let hours run past 24 instead of wrapping.
    ''' </summary>
    Public Overrides ReadOnly Property TimeMask() As String
        Get
            Return "[hh]:mm:ss"
        End Get
    End Property

    ''' <summary>
    ''' Shared default-workbook information, filled from the connection the first time it is read
    ''' while connected and no technical name is set yet; later reads return the cached values.
    ''' </summary>
    Public Shared ReadOnly Property DefaultWorkbook() As dramevel.bi.et.BExOpenSaveServices.OSObjectInformation
        Get

            If psDefaultWorkbook.ObjTechName = "" And dramevel.bi.et.Communication.CommunicationFactory.Connected Then
                psDefaultWorkbook.ObjTechName = dramevel.bi.et.Communication.CommunicationFactory.SAPConnection.DefaultWorkbook
                psDefaultWorkbook.ObjText = dramevel.bi.et.Communication.CommunicationFactory.SAPConnection.DefaultWorkbookTitle
            End If

            Return psDefaultWorkbook

        End Get
    End Property

    Public Overrides ReadOnly Property ExecutingAssembly() As Reflection.Assembly
        Get
            Return Reflection.Assembly.GetExecutingAssembly
        End Get
    End Property

    Public Property InSideReSaveWorkbookMethod() As Boolean
        Get
            Return pInSideReSaveWorkbookMethod
        End Get
        Set(ByVal Value As Boolean)
            pInSideReSaveWorkbookMethod = Value
        End Set
    End Property

    Public Property FileFormat() As Integer
        Get
            Return pFileFormat
        End Get
        Set(ByVal Value As Integer)
            pFileFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the workbook's VBA project has a component named "BExInterfaceModule": a COM
    ''' error means the project cannot be accessed, an index error means the module is absent.
    ''' </summary>
    Public ReadOnly Property HasMacrosAttached() As BExHasMacrosAttached
        Get
            Try
                ' The item is fetched only to provoke an exception; the variable itself is not
                ' used.
                Dim lVBComponent As Object = Workbook.VBProject.VBComponents.Item("BExInterfaceModule")
            Catch excObj As COMException
                Return BExHasMacrosAttached.NoAccessToProject
            Catch excObj As IndexOutOfRangeException
                Return BExHasMacrosAttached.False
            End Try

            Return BExHasMacrosAttached.True
        End Get
    End Property

    ''' <summary>
    ''' Falls back to 1 when the host object lacks Hwnd or Excel raises a COM error, so callers
    ''' always get a number.
    ''' </summary>
    Public Overrides ReadOnly Property Hwnd() As Integer
        Get
            Try
                Return Workbook.Application.Hwnd
            Catch excObj As MissingMemberException
                Return 1
            Catch excObj As COMException
                Return 1
            End Try
        End Get
    End Property

    Friend Property LoadedFromServer() As Boolean
        Get
            Return pLoadedFromServer
        End Get
        Set(ByVal Value As Boolean)
            pLoadedFromServer = Value
        End Set
    End Property

    ''' <summary>
    ''' Column count of the repository sheet, attaching the sheet first if needed; 0 means no
    ''' repository sheet could be found or attached.
    ''' </summary>
    Public ReadOnly Property MaxCol() As Integer
        Get
            '---- get bex repository sheet
            Dim lRepositorysheet As Object = RepositorySheet
            If lRepositorysheet Is Nothing Then
                If AttachRepositorySheet(False) Then
                    lRepositorysheet = RepositorySheet
                Else
                    Return 0
                End If
            End If

            Return lRepositorysheet.Columns.Count
        End Get
    End Property

    ''' <summary>
    ''' Row count of the repository sheet, with the same attach-then-read order and 0 fallback as
    ''' MaxCol.
    ''' </summary>
    Public ReadOnly Property MaxRow() As Integer
        Get
            '---- get bex repository sheet
            Dim lRepositorysheet As Object = RepositorySheet
            If lRepositorysheet Is Nothing Then
                If AttachRepositorySheet(False) Then
                    lRepositorysheet = RepositorySheet
                Else
                    Return 0
                End If
            End If

            Return lRepositorysheet.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Scans all worksheets for one named exactly "SAPBEXqueries" and returns the first hit or
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property OldSAPBEXqueriesSheet() As Object
        Get
            Dim lSheet As Object = Nothing

            For Each lSheet In Workbook.Worksheets
                If lSheet.name = "SAPBEXqueries" Then
                    Return lSheet
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Precalculation() As Boolean
        Get
            Return BExConnect.IsPrecalculating
        End Get
    End Property

    ''' <summary>
    ''' Fetches the sheet named by cRepositorySheet, returning Nothing instead of raising when Excel
    ''' reports it missing.
    ''' </summary>
    Public ReadOnly Property RepositorySheet() As Object
        Get
            Dim lRepSheet As Object = Nothing

            Try
                lRepSheet = Workbook.Worksheets(cRepositorySheet)
            Catch excObj As COMException
                Return Nothing
            End Try

            Return lRepSheet
        End Get
    End Property

#Region "UsedSheets"
    ''' <summary>
    ''' Builds a table from worksheet name to worksheet object for every sheet that holds at least
    ''' one item, excluding the repository sheet.
    ''' </summary>
    Private ReadOnly Property UsedWorksheets() As Hashtable
        Get

            Dim lWorksheets As New Hashtable(CInt(Workbook.Worksheets.Count))
            Dim lItems As New Hashtable
            Dim lItem As BExExcelItem

            For Each lItem In Items
                Try
                    ' Items with an empty worksheet name are skipped, and a name already present
                    ' is not added twice, so each sheet appears once.
                    If lItem.WorksheetName <> "" And Not lWorksheets.Contains(lItem.WorksheetName) Then
                        lWorksheets.Add(lItem.WorksheetName, lItem.Worksheet)
                    End If
                Catch excObj As dramevel.bi.et.analyzer.api.BExItem.DeleteMe
                    ' Items whose worksheet access throws DeleteMe are gathered for removal
                    ' instead of being deleted inside the loop, so Items is not changed while it
                    ' is enumerated.
                    lItems.Add(lItem.Name, lItem)
                End Try
            Next

            Dim iItem As BExExcelItem
            For Each iItem In lItems.Values
                Items.Delete(iItem.Name)
            Next

            ' Removing the repository sheet last means it is dropped even when items are placed on
            ' it.
            If Not RepositorySheet Is Nothing Then
                If lWorksheets.Contains(RepositorySheet.Name) Then
                    lWorksheets.Remove(RepositorySheet.Name)
                End If
            End If
            Return lWorksheets
        End Get
    End Property
#End Region

    ''' <summary>
    ''' True only when construction has completed and the wrapper is still marked valid.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            Return pConstructed And pValid
        End Get
    End Property

    Public ReadOnly Property Workbook() As Object
        Get
            Return pWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string instead of raising when the underlying workbook no longer answers
    ''' COM calls.
    ''' </summary>
    Public ReadOnly Property WorkbookName() As String
        Get
            Try
                Return CStr(pWorkbook.Name)
            Catch excObj As COMException
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property Is3xWorkbook() As String
        Get
            Return CStr(p3xWorkbook)
        End Get
    End Property

    Public Property IsDefaultWorkbook() As Boolean
        Get
            Return pDefaultWorkbook
        End Get
        Set(ByVal Value As Boolean)
            pDefaultWorkbook = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' True when any item covers iRange, as reported by IsInRange handlers.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iRange As Object) As Boolean
        Get
            Dim lItem As BExExcelItem = Nothing
            Dim lScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating

            If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                BExConnect.ExcelApplication.ScreenUpdating = False
            End If
            RaiseEvent IsInRange(iRange, lItem)
            If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                BExConnect.ExcelApplication.ScreenUpdating = lScreenUpdating
            End If

            If (lItem Is Nothing) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when iRange lies in an item other than iItem: a range inside iItem itself or
    ''' inside no item gives False, and a Nothing range returns False before any event is raised.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal iRange As Object, ByVal iItem As BExItem) As Boolean
        Get
            If iRange Is Nothing Then
                Return False
            End If
            Dim lInItem As BExExcelItem = Nothing
            Dim lScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating

            If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                BExConnect.ExcelApplication.ScreenUpdating = False
            End If
            RaiseEvent IsInRange(iRange, lInItem)
            If Me.Properties.ApplicationMode = dramevel.bi.et.analyzer.api.BExApplicationProperties.BExApplicationMode.EditMode Then
                BExConnect.ExcelApplication.ScreenUpdating = lScreenUpdating
            End If

            If lInItem Is Nothing Then
                Return False
            ElseIf lInItem.Name = iItem.Name Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ' drag and drop processor of this application
    Friend ReadOnly Property DragAndDropProcessor() As BExDragAndDropProcessor
        Get
            Return pDragAndDropProcessor
        End Get
    End Property

    ''' <summary>
    ''' Same construction as DateMask but with lower-case year and day tokens, for example
    ''' "dd.MM.yyyy" under a day-month-year order; month stays "MM" because lower-case "mm" means
    ''' minutes in .NET format strings.
    ''' </summary>
    Friend ReadOnly Property LocalDateMask() As String
        Get
            Dim lDateMask As String = ""
            Dim lYearMask As String = CStr(IIf(BExConnect.ExcelApplication.International(43), "yyyy", "yy"))
            Dim lMonthMask As String = CStr(IIf(BExConnect.ExcelApplication.International(41), "MM", "M"))
            Dim lDayMask As String = CStr(IIf(BExConnect.ExcelApplication.International(42), "dd", "d"))
            Dim lDateSeparator As String = CStr(BExConnect.ExcelApplication.International(17))

            Select Case BExConnect.ExcelApplication.International(32) + 1
                Case 1
                    lDateMask = lMonthMask & lDateSeparator & lDayMask & lDateSeparator & lYearMask
                Case 2
                    lDateMask = lDayMask & lDateSeparator & lMonthMask & lDateSeparator & lYearMask
                Case 3
                    lDateMask = lYearMask & lDateSeparator & lMonthMask & lDateSeparator & lDayMask
            End Select

            Return lDateMask

        End Get
    End Property

    Friend Property PasswordValidated() As Boolean
        Get
            Return pPasswordValidated
        End Get
        Set(ByVal Value As Boolean)
            pPasswordValidated = Value
        End Set
    End Property

    ''' <summary>
    ''' Queues a width request for later application; the record keeps the worksheet name and range
    ''' address as text and nothing is applied to Excel here.
    ''' </summary>
    Friend Sub SetColumnWidth(ByVal lWorksheetName As String, ByVal iRangeAddress As Object, ByVal iColumnWidth As Integer)

        Dim lRangeColumnWidth As BExExcelApplication.RangeColumnWidth

        lRangeColumnWidth.RangeAddress = CStr(iRangeAddress)
        lRangeColumnWidth.ColumnWidth = iColumnWidth
        lRangeColumnWidth.WorksheetName = lWorksheetName

        ' handle drag and drop in different worksheets
        pColumnWidth.Add(lRangeColumnWidth)

    End Sub

#End Region

End Class
