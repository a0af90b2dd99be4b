''' <summary>
''' Excel stand-in: a workbook (one object per open workbook, so the add-in may compare them
''' with Is). A macro workbook also carries the assembly that holds its code.
''' </summary>
Public Class Workbook
    Private ReadOnly pApplication As Application
    Private pName As String
    Private pPath As String = ""
    Private pIsAddin As Boolean
    ''' <summary>Set while BeforeClose runs: a Close from inside it leaves the closing to the outer one.</summary>
    Private pClosing As Boolean
    Private pColors(55) As Integer
    Friend ReadOnly SheetList As New List(Of Worksheet)
    Friend ActiveWorksheet As Worksheet
    Friend Code As Assembly
    Friend ReadOnly Window As Window

    Friend Sub New(ByVal iApplication As Application, ByVal iName As String, ByVal iWithSheet As Boolean)
        pApplication = iApplication
        pName = iName
        Window = New Window(Me)
        Styles = New Styles(Me)
        Names = New Names(Me)
        CustomXMLParts = New CustomXMLParts(Me, Nothing)
        BuiltinProperties = New DocumentProperties(True, {"Title", "Subject", "Author", "Keywords", "Comments", "Category", "Manager", "Company"})
        CustomDocumentProperties = New DocumentProperties(False, {})
        VBProject = New VBProject(Me)
        pColors(1) = &HFFFFFF
        If iWithSheet Then ActiveWorksheet = Worksheets.Add()
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return pApplication
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return pName
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return pPath
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return If(pPath = "", pName, IO.Path.Combine(pPath, pName))
        End Get
    End Property

    ''' <summary>The folder of a file as the caller wrote it when it is a Windows path (Excel reports the add-in's own folder
    ''' names unchanged, which the add-in compares its folders with), else the full folder.</summary>
    Friend Shared Function Folder(ByVal iFilename As String, ByVal iFullPath As String) As String
        Dim lEnd As Integer = iFilename.LastIndexOf("\"c)
        Return If(lEnd > 0, iFilename.Substring(0, lEnd), IO.Path.GetDirectoryName(iFullPath))
    End Function

    Friend Sub Rename(ByVal iName As String, ByVal iPath As String)
        pName = iName
        pPath = iPath
        Window.Caption = iName
    End Sub

    Public Property Saved As Boolean
    Public Property FileFormat As Integer = 51
    Public Property ProtectStructure As Boolean
    Public Property CheckCompatibility As Boolean = True

    ''' <summary>A macro workbook: not listed among the workbooks and without a window.</summary>
    Public Property IsAddin As Boolean
        Get
            Return pIsAddin
        End Get
        Set(ByVal value As Boolean)
            pIsAddin = value
        End Set
    End Property

    Public ReadOnly Property Styles As Styles
    Public ReadOnly Property Names As Names
    Public ReadOnly Property CustomXMLParts As CustomXMLParts
    Public ReadOnly Property CustomDocumentProperties As DocumentProperties
    Public ReadOnly Property VBProject As VBProject
    Friend ReadOnly BuiltinProperties As DocumentProperties

    ''' <summary>The built-in document properties, or one of them; assigning to one sets its value.</summary>
    Public Property BuiltinDocumentProperties(Optional ByVal Index As Object = Nothing) As Object
        Get
            If Index Is Nothing Then Return BuiltinProperties
            Return BuiltinProperties(Index)
        End Get
        Set(ByVal value As Object)
            BuiltinProperties(Index).Value = value
            Saved = False
        End Set
    End Property

    Public Property Title As String
        Get
            Return CStr(BuiltinProperties("Title").Value)
        End Get
        Set(ByVal value As String)
            BuiltinProperties("Title").Value = value
        End Set
    End Property

    ''' <summary>The palette colour of a ColorIndex in iWorkbook, iDefault for an automatic one or without a workbook.</summary>
    Friend Shared Function PaletteColor(ByVal iWorkbook As Workbook, ByVal iColorIndex As Integer, ByVal iDefault As Integer) As Integer
        Return If(iWorkbook IsNot Nothing AndAlso iColorIndex >= 1 AndAlso iColorIndex <= 56, iWorkbook.pColors(iColorIndex - 1), iDefault)
    End Function

    ''' <summary>The 56 palette colours (1-based), or one of them.</summary>
    Public Property Colors(Optional ByVal Index As Object = Nothing) As Object
        Get
            If Index IsNot Nothing Then Return pColors(CInt(Index) - 1)
            Dim lColors As Array = Array.CreateInstance(GetType(Object), {56}, {1})
            For i As Integer = 1 To 56 : lColors.SetValue(pColors(i - 1), i) : Next
            Return lColors
        End Get
        Set(ByVal value As Object)
            If Index IsNot Nothing Then
                pColors(CInt(Index) - 1) = CInt(value)
            Else
                Dim lColors As Array = CType(value, Array)
                For i As Integer = 0 To 55 : pColors(i) = CInt(lColors.GetValue(lColors.GetLowerBound(0) + i)) : Next
            End If
        End Set
    End Property

    Public ReadOnly Property Sheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Object
        Get
            Return ActiveWorksheet
        End Get
    End Property

    ''' <summary>Chart sheets: the stand-in makes none.</summary>
    Public ReadOnly Property Charts As Charts
        Get
            Return New Charts()
        End Get
    End Property

    Public ReadOnly Property Windows As Windows
        Get
            Return New Windows(If(pIsAddin, {}, {Window}))
        End Get
    End Property

    Public Sub Activate()
        pApplication.Activate(Me)
    End Sub

#Region "Links"
    ''' <summary>The other workbooks that formulas refer to ('path\Book.xla'!Name), or Nothing when there are none.</summary>
    Public Function LinkSources(Optional ByVal Type As Object = Nothing) As Object
        Dim lLinks As New List(Of String)
        For Each lSheet In SheetList
            For Each lCell In lSheet.CellStore.Values
                If lCell.Formula Is Nothing Then Continue For
                For Each m As Match In Regex.Matches(lCell.Formula, "'([^']+\.xl\w*)'!")
                    If Not lLinks.Contains(m.Groups(1).Value) Then lLinks.Add(m.Groups(1).Value)
                Next
            Next
        Next
        If lLinks.Count = 0 Then Return Nothing
        Return lLinks.ToArray()
    End Function

    Public Sub ChangeLink(ByVal Name As String, ByVal NewName As String, Optional ByVal Type As Object = Nothing)
        ReplaceLink(Name, Function(f) f.Replace("'" & Name & "'!", "'" & NewName & "'!"))
    End Sub

    ''' <summary>Formulas that refer to the workbook are turned into their values.</summary>
    Public Sub BreakLink(ByVal Name As String, ByVal Type As Object)
        ReplaceLink(Name, Function(f) Nothing)
    End Sub

    Private Sub ReplaceLink(ByVal iName As String, ByVal iChange As Func(Of String, String))
        Dim lFound As Boolean = False
        For Each lSheet In SheetList
            For Each lCell In lSheet.CellStore.Values
                If lCell.Formula IsNot Nothing AndAlso lCell.Formula.Contains("'" & iName & "'!") Then
                    lCell.Formula = iChange(lCell.Formula)
                    lFound = True
                End If
            Next
        Next
        If Not lFound Then Throw ExcelError.Com("No link to " & iName)
        Saved = False
    End Sub
#End Region

#Region "Save and close"
    Public Sub Save()
        If pPath = "" Then
            Application.Dialogs(5).Show()
            Return
        End If
        If pApplication.OnWorkbookBeforeSave(Me, False) Then Return
        WorkbookFile.Save(Me, FullName)
        Saved = True
    End Sub

    Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
        If pApplication.OnWorkbookBeforeSave(Me, False) Then Return
        SaveFile(Filename, FileFormat)
    End Sub

    ''' <summary>Writes the workbook to the file; the user's Save As (its dialog) raises BeforeSave itself, with SaveAsUI.</summary>
    Friend Sub SaveFile(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
        Dim lPath As String = IO.Path.GetFullPath(Filename.Replace("\"c, "/"c)) ' a Windows path (as the add-in builds them) works too
        If FileFormat IsNot Nothing Then
            Me.FileFormat = CInt(FileFormat)
        Else
            Select Case IO.Path.GetExtension(lPath).ToLowerInvariant()
                Case ".xls" : Me.FileFormat = 56
                Case ".xlsm" : Me.FileFormat = 52
                Case ".xla" : Me.FileFormat = 18
                Case Else : Me.FileFormat = 51
            End Select
        End If
        Rename(IO.Path.GetFileName(lPath), Folder(Filename, lPath))
        WorkbookFile.Save(Me, lPath)
        Saved = True
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        CloseBook(SaveChanges)
    End Sub

    ''' <summary>Closes the workbook unless a BeforeClose handler cancels; False when it stays open.</summary>
    Friend Function CloseBook(Optional ByVal iSaveChanges As Object = Nothing) As Boolean
        If Not pApplication.Workbooks.Items.Contains(Me) OrElse pClosing Then Return True
        pClosing = True
        Try
            If pIsAddin Then
                If RunEventProcedure("Workbook_BeforeClose", "Auto_Close") Then Return False
            ElseIf pApplication.OnWorkbookBeforeClose(Me) Then
                Return False
            End If
        Catch ex As TargetInvocationException
            Program.Log(pName & ": its Workbook_BeforeClose failed: " & Program.Describe(ex.InnerException))
        Finally
            pClosing = False
        End Try
        If iSaveChanges IsNot Nothing AndAlso CBool(iSaveChanges) Then Save()
        If Not Saved AndAlso Not pIsAddin Then Program.Log("closed " & pName & " without saving")
        pApplication.Workbooks.Items.Remove(Me)
        If pApplication.ActiveWorkbook Is Nothing Then pApplication.Activate(pApplication.Workbooks.Listed().LastOrDefault())
        Return True
    End Function
#End Region

#Region "Macro code"
    ''' <summary>The standard modules of the macro workbook's code.</summary>
    Friend ReadOnly Property Modules As IEnumerable(Of Type)
        Get
            If Code Is Nothing Then Return {}
            Return Code.GetTypes().Where(Function(t) t.IsPublic AndAlso t.IsDefined(GetType(CompilerServices.StandardModuleAttribute), False))
        End Get
    End Property

    ''' <summary>Runs the workbook event procedure (in module ThisWorkbook) and the Auto_ macro; True when Cancel was set.</summary>
    Friend Function RunEventProcedure(ByVal iWorkbookEvent As String, ByVal iAutoMacro As String) As Boolean
        Dim lCancel As Boolean = False
        For Each lModule In Modules
            Dim lEvent = lModule.GetMethod(iWorkbookEvent, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If lModule.Name = "ThisWorkbook" AndAlso lEvent IsNot Nothing Then
                Dim lArgs() As Object = If(lEvent.GetParameters().Length = 0, New Object() {}, New Object() {lCancel})
                lEvent.Invoke(Nothing, lArgs)
                If lArgs.Length > 0 Then lCancel = CBool(lArgs(0))
            End If
            Dim lAuto = lModule.GetMethod(iAutoMacro, BindingFlags.Public Or BindingFlags.Static)
            If lAuto IsNot Nothing AndAlso Not lCancel Then lAuto.Invoke(Nothing, Nothing)
        Next
        Return lCancel
    End Function
#End Region

End Class
