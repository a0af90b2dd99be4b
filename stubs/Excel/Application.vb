''' <summary>
''' Excel stand-in: the application object, with the members the add-in and its macro workbook
''' call, the macro workbooks (add-ins) it has loaded, and the application events it raises to
''' them.
''' </summary>
Public Class Application

    Public Event WorkbookOpen(ByVal Wb As Workbook)
    Public Event WorkbookActivate(ByVal Wb As Workbook)
    Public Event NewWorkbook(ByVal Wb As Workbook)
    Public Event WorkbookBeforeClose(ByVal Wb As Workbook, ByRef Cancel As Boolean)
    Public Event WorkbookBeforeSave(ByVal Wb As Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Event SheetActivate(ByVal Sh As Object)
    Public Event SheetChange(ByVal Sh As Object, ByVal Target As Range)
    Public Event SheetSelectionChange(ByVal Sh As Object, ByVal Target As Range)
    Public Event SheetBeforeDoubleClick(ByVal Sh As Object, ByVal Target As Range, ByRef Cancel As Boolean)
    Public Event SheetBeforeRightClick(ByVal Sh As Object, ByVal Target As Range, ByRef Cancel As Boolean)

    Private ReadOnly pInternational As New Dictionary(Of Integer, Object)
    Private ReadOnly pDecimalSeparator As String
    Private pActiveWorkbook As Workbook
    Private pCaller As Object
    Private pStatusBar As Object = False
    Private pUndo As Action

    Friend ReadOnly Window As MainWindow
    ''' <summary>The window that holds the workbooks' windows (class XLDESK) in the window system.</summary>
    Friend ReadOnly DeskHwnd As Integer
    ''' <summary>The last Find's What, LookIn, LookAt and MatchCase, for FindNext.</summary>
    Friend FindSettings() As Object = {"", -4123, 2, False}
    ''' <summary>Scheduled OnTime procedures and other work that has not run yet.</summary>
    Friend Pending As Integer

    Public Sub New()
        Dim lCulture As CultureInfo = CultureInfo.CurrentCulture
        Dim lPattern As String = lCulture.DateTimeFormat.ShortDatePattern
        pInternational(5) = lCulture.TextInfo.ListSeparator
        pInternational(17) = lCulture.DateTimeFormat.DateSeparator
        pInternational(32) = If(lPattern.IndexOf("y"c) < lPattern.IndexOf("M"c), 2, If(lPattern.IndexOf("d"c) < lPattern.IndexOf("M"c), 1, 0))
        pInternational(41) = lPattern.Contains("MM")
        pInternational(42) = lPattern.Contains("dd")
        pInternational(43) = lPattern.Contains("yyyy")
        pDecimalSeparator = lCulture.NumberFormat.NumberDecimalSeparator
        Workbooks = New Workbooks(Me)
        CommandBars = New CommandBars(Me)
        AddIns = New AddIns()
        Dialogs = New Dialogs(Me)
        Window = New MainWindow(Me)
        DeskHwnd = User32.StandInWindow(0, User32.StandInWindow(Hwnd, 0, "XLMAIN", Caption), "XLDESK", "")
        User32.StandInMenuListener(User32.MenuListener)
        ' Its macro projects are open to programs (the trust setting "access to the VBA project object model"), kept where Excel keeps it.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\" & Version & "\Excel\Security", "AccessVBOM", 1)
    End Sub

#Region "Settings"
    Public Property ScreenUpdating As Boolean = True
    Public Property EnableEvents As Boolean = True
    Public Property DisplayAlerts As Boolean = True
    Public Property Interactive As Boolean = True
    Public Property AlertBeforeOverwriting As Boolean = True
    Public Property Visible As Boolean = True
    Public Property Cursor As Integer = -4143
    Public Property Calculation As Integer = -4105

    ''' <summary>
    ''' Version is fixed at 16.0 in this stub, whereas Excel reports the version of the copy that is
    ''' running.
    ''' </summary>
    Public ReadOnly Property Version As String = "16.0"
    ''' <summary>
    ''' Build is always 0 here, whereas Excel returns the build number of the running copy.
    ''' </summary>
    Public ReadOnly Property Build As Integer = 0

    ''' <summary>
    ''' Only the indexes filled in the constructor have values, taken from the current culture, and
    ''' any other index gives Nothing in this stub, whereas Excel returns a setting for each index
    ''' it defines.
    ''' </summary>
    Public ReadOnly Property International(ByVal Index As Integer) As Object
        Get
            Return If(pInternational.ContainsKey(Index), pInternational(Index), Nothing)
        End Get
    End Property

    Public ReadOnly Property DecimalSeparator As String
        Get
            Return pDecimalSeparator
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public Property StatusBar As Object
        Get
            Return pStatusBar
        End Get
        Set(ByVal value As Object)
            pStatusBar = value
            Window.ShowStatus(If(TypeOf value Is Boolean, "", CStr(value)))
        End Set
    End Property
#End Region

#Region "Main window"
    Public Property Caption As String
        Get
            Return Window.Text
        End Get
        Set(ByVal value As String)
            Window.Text = value
            User32.SetWindowTextA(Hwnd, value)
        End Set
    End Property

    Public ReadOnly Property Hwnd As Integer
        Get
            Return Window.Handle.ToInt32()
        End Get
    End Property

    Public ReadOnly Property Left As Double
        Get
            Return Window.Left * 0.75
        End Get
    End Property

    Public ReadOnly Property Width As Double
        Get
            Return Window.Width * 0.75
        End Get
    End Property

    ''' <summary>
    ''' WindowState is read-only in this stub, whereas Excel's Application.WindowState can also be
    ''' set to maximize, minimize or restore the window.
    ''' </summary>
    Public ReadOnly Property WindowState As Integer
        Get
            Select Case Window.WindowState
                Case System.Windows.Forms.FormWindowState.Maximized : Return -4137
                Case System.Windows.Forms.FormWindowState.Minimized : Return -4140
            End Select
            Return -4143
        End Get
    End Property
#End Region

#Region "Collections"
    Public ReadOnly Property Workbooks As Workbooks
    Public ReadOnly Property CommandBars As CommandBars
    Public ReadOnly Property AddIns As AddIns
    Public ReadOnly Property Dialogs As Dialogs

    ''' <summary>The windows of the open workbooks (add-ins have none).</summary>
    Public ReadOnly Property Windows As Windows
        Get
            Return New Windows(Workbooks.Listed().Select(Function(w) w.Window))
        End Get
    End Property

    ''' <summary>The toolbars among the command bars.</summary>
    Public ReadOnly Property Toolbars As IEnumerable
        Get
            Return CommandBars.Items.Where(Function(b) b.Position <> 5 AndAlso b.Position <> 6).ToArray()
        End Get
    End Property

    Public ReadOnly Property Names As Names
        Get
            Return ActiveWorkbook?.Names
        End Get
    End Property

    Public ReadOnly Property VBE As VBE
        Get
            Return New VBE(Me)
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing in this stub, whereas Excel returns the active Protected View window when one
    ''' is open.
    ''' </summary>
    Public ReadOnly Property ActiveProtectedViewWindow As Object
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region "Active objects"
    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            If pActiveWorkbook IsNot Nothing AndAlso Not Workbooks.Items.Contains(pActiveWorkbook) Then pActiveWorkbook = Nothing
            Return pActiveWorkbook
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Object
        Get
            Return ActiveWorkbook?.ActiveSheet
        End Get
    End Property

    Public ReadOnly Property ActiveCell As Range
        Get
            Dim lSheet As Worksheet = ActiveSheet
            If lSheet Is Nothing Then Return Nothing
            Return lSheet.ActiveCellRange
        End Get
    End Property

    ''' <summary>The selected cells of the active sheet, or the drawing object of a selected shape.</summary>
    Public ReadOnly Property Selection As Object
        Get
            Dim lSheet As Worksheet = ActiveSheet
            If lSheet Is Nothing Then Return Nothing
            If lSheet.SelectedShape IsNot Nothing Then Return lSheet.SelectedShape.DrawingObject
            Return lSheet.SelectionRange
        End Get
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return CType(ActiveSheet, Worksheet)?.Cells
        End Get
    End Property

    ''' <summary>A range by A1 text (on the active sheet unless the text names a sheet, as in '[Book]Sheet'!A1), or the block spanned by two ranges.</summary>
    Public Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Object
        Get
            If TypeOf Cell1 Is Range Then Return CType(Cell1, Range).Worksheet.Range(Cell1, Cell2)
            Dim lSheet As Worksheet = Nothing
            Dim lAddress As String = ResolveSheet(CStr(Cell1), lSheet)
            If lSheet Is Nothing Then lSheet = ActiveSheet
            If lSheet Is Nothing Then Throw ExcelError.Com("No active sheet")
            Return lSheet.Range(lAddress, Cell2)
        End Get
        Set(ByVal value As Object)
            CType(Range(Cell1, Cell2), Range).Value = value
        End Set
    End Property

    ''' <summary>Splits Book/Sheet off an address such as '[Book1]Sheet 1'!A1 or Sheet1!A1.</summary>
    Friend Function ResolveSheet(ByVal iAddress As String, ByRef eSheet As Worksheet, Optional ByVal iBook As Workbook = Nothing) As String
        Dim lBang As Integer = iAddress.LastIndexOf("!"c)
        If lBang < 0 Then Return iAddress
        Dim lRef As String = iAddress.Substring(0, lBang)
        If lRef.StartsWith("'") AndAlso lRef.EndsWith("'") Then lRef = lRef.Substring(1, lRef.Length - 2).Replace("''", "'")
        Dim lBook As Workbook = If(iBook, ActiveWorkbook)
        If lRef.StartsWith("[") AndAlso lRef.Contains("]") Then
            lBook = Workbooks(lRef.Substring(1, lRef.IndexOf("]"c) - 1))
            lRef = lRef.Substring(lRef.IndexOf("]"c) + 1)
        End If
        If lBook Is Nothing Then Throw ExcelError.Com("No workbook for " & iAddress)
        eSheet = lBook.Worksheets(lRef)
        Return iAddress.Substring(lBang + 1)
    End Function

    ''' <summary>
    ''' Takes exactly two ranges here, whereas Excel's Union accepts from two to thirty ranges.
    ''' </summary>
    Public Function Union(ByVal Arg1 As Range, ByVal Arg2 As Range) As Range
        If Arg1.Worksheet IsNot Arg2.Worksheet Then Throw ExcelError.Com("Union of ranges on different sheets")
        Dim lAreas As New List(Of Area)(Arg1.AreaList)
        For Each a In Arg2.AreaList
            If Not lAreas.Contains(a) Then lAreas.Add(a)
        Next
        Return New Range(Arg1.Worksheet, lAreas)
    End Function

    ''' <summary>
    ''' Takes exactly two ranges here, whereas Excel's Intersect accepts from two to thirty; like
    ''' Excel, it gives Nothing when they do not overlap.
    ''' </summary>
    Public Function Intersect(ByVal Arg1 As Range, ByVal Arg2 As Range) As Range
        If Arg1.Worksheet IsNot Arg2.Worksheet Then Throw ExcelError.Com("Intersect of ranges on different sheets")
        Dim lAreas As New List(Of Area)
        For Each a In Arg1.AreaList
            For Each b In Arg2.AreaList
                Dim c = a.Intersect(b)
                If c.HasValue AndAlso Not lAreas.Contains(c.Value) Then lAreas.Add(c.Value)
            Next
        Next
        If lAreas.Count = 0 Then Return Nothing
        Return New Range(Arg1.Worksheet, lAreas)
    End Function

    Friend Sub Activate(ByVal iWorkbook As Workbook)
        If pActiveWorkbook Is iWorkbook Then Return
        pActiveWorkbook = iWorkbook
        If iWorkbook IsNot Nothing Then OnWorkbookActivate(iWorkbook)
    End Sub
#End Region

#Region "Macros"
    ''' <summary>What started the running macro: a shape's name, {index, bar name} for a command bar control.</summary>
    Public ReadOnly Property Caller(Optional ByVal Index As Object = Nothing) As Object
        Get
            If Index IsNot Nothing AndAlso TypeOf pCaller Is Object() Then Return CType(pCaller, Object())(CInt(Index) - 1)
            Return pCaller
        End Get
    End Property

    Public Function Run(ByVal Macro As Object) As Object
        Return RunMacro(CStr(Macro), New Object() {})
    End Function

    Public Function Run(ByVal Macro As Object, ByRef Arg1 As Object) As Object
        Dim a() As Object = {Arg1}
        Run = RunMacro(CStr(Macro), a)
        Arg1 = a(0)
    End Function

    Public Function Run(ByVal Macro As Object, ByRef Arg1 As Object, ByRef Arg2 As Object) As Object
        Dim a() As Object = {Arg1, Arg2}
        Run = RunMacro(CStr(Macro), a)
        Arg1 = a(0) : Arg2 = a(1)
    End Function

    Public Function Run(ByVal Macro As Object, ByRef Arg1 As Object, ByRef Arg2 As Object, ByRef Arg3 As Object) As Object
        Dim a() As Object = {Arg1, Arg2, Arg3}
        Run = RunMacro(CStr(Macro), a)
        Arg1 = a(0) : Arg2 = a(1) : Arg3 = a(2)
    End Function

    ''' <summary>
    ''' Run takes at most four arguments in this stub, whereas Excel's Application.Run accepts up to
    ''' thirty.
    ''' </summary>
    Public Function Run(ByVal Macro As Object, ByRef Arg1 As Object, ByRef Arg2 As Object, ByRef Arg3 As Object, ByRef Arg4 As Object) As Object
        Dim a() As Object = {Arg1, Arg2, Arg3, Arg4}
        Run = RunMacro(CStr(Macro), a)
        Arg1 = a(0) : Arg2 = a(1) : Arg3 = a(2) : Arg4 = a(3)
    End Function

    ''' <summary>Schedules a macro to run once the current work is done.</summary>
    Public Sub OnTime(ByVal EarliestTime As Object, ByVal Procedure As String, Optional ByVal LatestTime As Object = Nothing, Optional ByVal Schedule As Boolean = True)
        ' EarliestTime and LatestTime are ignored here, so the macro runs as soon as the window's
        ' queued work allows. With Schedule False, Excel clears a procedure set earlier for that
        ' time and name, whereas this stub only returns and leaves anything already queued to run.
        If Not Schedule Then Return
        Pending += 1
        Window.BeginInvoke(New Action(Sub()
                                          Try
                                              RunMacro(Procedure, New Object() {})
                                          Finally
                                              Pending -= 1
                                          End Try
                                      End Sub))
    End Sub

    ''' <summary>
    ''' Runs a public Sub or Function of a macro workbook: "Book!Name", "'Book'!Name" or a bare
    ''' name looked up in every macro workbook. A missing macro raises Excel's error 1004, one
    ''' that does not take the arguments DISP_E_TYPEMISMATCH.
    ''' </summary>
    Friend Function RunMacro(ByVal iMacro As String, ByVal cArgs() As Object, Optional ByVal iCaller As Object = Nothing) As Object
        Dim lBang As Integer = iMacro.LastIndexOf("!"c)
        Dim lName As String = iMacro.Substring(lBang + 1)
        Dim lBooks As IEnumerable(Of Workbook) = Workbooks.Items
        If lBang >= 0 Then
            Dim lBookName As String = iMacro.Substring(0, lBang).Trim("'"c).Replace("''", "'")
            lBooks = Workbooks.Items.Where(Function(w) String.Equals(w.Name, lBookName, StringComparison.OrdinalIgnoreCase))
        End If
        For Each lBook In lBooks.Where(Function(w) w.Code IsNot Nothing)
            For Each lModule In lBook.Modules
                Dim lMethods = lModule.GetMethods(BindingFlags.Public Or BindingFlags.Static).Where(Function(m) String.Equals(m.Name, lName, StringComparison.OrdinalIgnoreCase)).ToArray()
                If lMethods.Length = 0 Then Continue For
                If Not lMethods.Any(Function(m) Takes(m, cArgs.Length)) Then
                    Throw ExcelError.Com("The macro '" & iMacro & "' does not take " & cArgs.Length & " arguments", ExcelError.TypeMismatch)
                End If
                Dim lOldCaller As Object = pCaller
                pCaller = iCaller
                Try
                    Dim lCopyBack(cArgs.Length - 1) As Boolean
                    For i As Integer = 0 To cArgs.Length - 1 : lCopyBack(i) = True : Next
                    Return CompilerServices.NewLateBinding.LateCall(Nothing, lModule, lMethods(0).Name, cArgs, Nothing, Nothing, lCopyBack, False)
                Finally
                    pCaller = lOldCaller
                End Try
            Next
        Next
        ' A workbook's own macro ("Module.Name" or "Name"): its calls into the macro workbooks run (CodeModule.Run).
        Dim lDot As Integer = lName.IndexOf("."c)
        For Each lBook In lBooks
            For Each lModule In lBook.VBProject.Modules
                If (lDot < 0 OrElse String.Equals(lModule.Name, lName.Substring(0, lDot), StringComparison.OrdinalIgnoreCase)) AndAlso lModule.CodeModule.Run(lName.Substring(lDot + 1), lBook) Then Return Nothing
            Next
        Next
        Throw ExcelError.Com("Cannot run the macro '" & iMacro & "'. The macro may not be available in this workbook.")
    End Function

    Private Shared Function Takes(ByVal iMethod As MethodInfo, ByVal iCount As Integer) As Boolean
        Dim lParameters() As ParameterInfo = iMethod.GetParameters()
        Dim lParamArray As Boolean = lParameters.Length > 0 AndAlso lParameters.Last().IsDefined(GetType(ParamArrayAttribute), False)
        Return iCount >= lParameters.Count(Function(p) Not p.IsOptional AndAlso Not p.IsDefined(GetType(ParamArrayAttribute), False)) AndAlso (lParamArray OrElse iCount <= lParameters.Length)
    End Function

    ''' <summary>
    ''' Opens a macro workbook as Excel opens an installed add-in: its code assembly (Book.xla.dll),
    ''' its workbook content from the file Book.xla beside it when there is one, then its
    ''' Workbook_Open and Auto_Open.
    ''' </summary>
    Friend Function OpenAddIn(ByVal iAssemblyPath As String) As Workbook
        Dim lFile As String = IO.Path.GetFullPath(iAssemblyPath)
        Dim lName As String = IO.Path.GetFileNameWithoutExtension(lFile)
        Dim lContent As String = IO.Path.Combine(IO.Path.GetDirectoryName(lFile), lName)
        Dim lBook As Workbook = If(IO.File.Exists(lContent), WorkbookFile.Load(Me, lContent), New Workbook(Me, lName, True))
        lBook.Rename(lName, IO.Path.GetDirectoryName(lFile))
        lBook.IsAddin = True
        lBook.Code = Assembly.LoadFrom(lFile)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e) ResolveBeside(lFile, e.Name)
        Workbooks.Items.Add(lBook)
        AddIns.Items.Add(New AddIn(lName, lBook.FullName, True))
        For Each lModule In lBook.Modules
            Dim lApplication = lModule.GetMember("Application", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            For Each lMember In lApplication
                If TypeOf lMember Is PropertyInfo Then CType(lMember, PropertyInfo).SetValue(Nothing, Me)
                If TypeOf lMember Is FieldInfo Then CType(lMember, FieldInfo).SetValue(Nothing, Me)
            Next
        Next
        Try
            lBook.RunEventProcedure("Workbook_Open", "Auto_Open")
        Catch ex As TargetInvocationException
            Program.Log(lName & ": its Workbook_Open failed: " & Program.Describe(ex.InnerException))
        End Try
        Return lBook
    End Function

    ''' <summary>An assembly the macro workbook's code needs, from the macro workbook's folder.</summary>
    Private Shared Function ResolveBeside(ByVal iFile As String, ByVal iName As String) As Assembly
        Dim lFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(iFile), New AssemblyName(iName).Name & ".dll")
        Return If(IO.File.Exists(lFile), Assembly.LoadFrom(lFile), Nothing)
    End Function

    Public Sub Quit()
        HasQuit = False
        For Each lBook In Workbooks.Listed().ToArray()
            If Not lBook.CloseBook() Then Return
        Next
        For Each lBook In Workbooks.Items.ToArray()
            lBook.CloseBook()
        Next
        HasQuit = True
        ' A dialog that hid itself instead of closing (Mono) leaves its owner disabled, and a disabled form does not close.
        Window.BeginInvoke(New Action(Sub()
                                          Window.Enabled = True
                                          Window.Close()
                                      End Sub))
    End Sub

    Friend HasQuit As Boolean
#End Region

#Region "Dialogs"
    ''' <summary>The Save As file dialog: the chosen file name, or False when cancelled.</summary>
    Public Function GetSaveAsFilename() As Object
        Using lDialog As New System.Windows.Forms.SaveFileDialog()
            lDialog.FileName = ActiveWorkbook?.Name
            If ActiveWorkbook?.Path <> "" Then lDialog.InitialDirectory = ActiveWorkbook.Path.Replace("\"c, "/"c) ' Excel opens in the workbook's folder
            If lDialog.ShowDialog(Window) = System.Windows.Forms.DialogResult.OK Then Return lDialog.FileName
        End Using
        Return False
    End Function

    ''' <summary>Undoes the user's last typed entry.</summary>
    Public Sub Undo()
        Dim lUndo As Action = pUndo
        pUndo = Nothing
        If lUndo IsNot Nothing Then lUndo()
    End Sub

    Friend Sub SetUndo(ByVal iUndo As Action)
        pUndo = iUndo
    End Sub
#End Region

#Region "Events"
    Friend Sub OnWorkbookOpen(ByVal iBook As Workbook)
        If EnableEvents Then RaiseEvent WorkbookOpen(iBook)
    End Sub

    Friend Sub OnWorkbookActivate(ByVal iBook As Workbook)
        If EnableEvents Then RaiseEvent WorkbookActivate(iBook)
    End Sub

    Friend Sub OnNewWorkbook(ByVal iBook As Workbook)
        If EnableEvents Then RaiseEvent NewWorkbook(iBook)
    End Sub

    Friend Function OnWorkbookBeforeClose(ByVal iBook As Workbook) As Boolean
        Dim lCancel As Boolean = False
        If EnableEvents Then RaiseEvent WorkbookBeforeClose(iBook, lCancel)
        Return lCancel
    End Function

    Friend Function OnWorkbookBeforeSave(ByVal iBook As Workbook, ByVal iSaveAsUI As Boolean) As Boolean
        Dim lCancel As Boolean = False
        If EnableEvents Then RaiseEvent WorkbookBeforeSave(iBook, iSaveAsUI, lCancel)
        Return lCancel
    End Function

    Friend Sub OnSheetActivate(ByVal iSheet As Worksheet)
        If EnableEvents Then RaiseEvent SheetActivate(iSheet)
    End Sub

    Friend Sub OnSheetChange(ByVal iSheet As Worksheet, ByVal iTarget As Range)
        If EnableEvents Then RaiseEvent SheetChange(iSheet, iTarget)
    End Sub

    Friend Sub OnSheetSelectionChange(ByVal iSheet As Worksheet, ByVal iTarget As Range)
        If EnableEvents Then RaiseEvent SheetSelectionChange(iSheet, iTarget)
    End Sub

    Friend Function OnSheetBeforeDoubleClick(ByVal iSheet As Worksheet, ByVal iTarget As Range) As Boolean
        Dim lCancel As Boolean = False
        If EnableEvents Then RaiseEvent SheetBeforeDoubleClick(iSheet, iTarget, lCancel)
        Return lCancel
    End Function

    Friend Function OnSheetBeforeRightClick(ByVal iSheet As Worksheet, ByVal iTarget As Range) As Boolean
        Dim lCancel As Boolean = False
        If EnableEvents Then RaiseEvent SheetBeforeRightClick(iSheet, iTarget, lCancel)
        Return lCancel
    End Function
#End Region

End Class
