''' <summary>
''' Excel stand-in: the program. It starts Excel with its macro workbook (as Excel loads an
''' installed add-in) and then performs the user's actions, one line each, read from standard
''' input; "help" lists them. Tests use the same entry points in-process: Start, Perform,
''' Choice.
''' </summary>
Public Module Program
    Private ReadOnly pOutput As New Text.StringBuilder()
    Private pRunning As Integer
    Private pUiThread As Thread

    ''' <summary>The Excel started by Start.</summary>
    Public ReadOnly Property Current As Application

    Public Function Main(ByVal iArgs() As String) As Integer
        Console.WriteLine(Start(If(iArgs.Length > 0, iArgs(0), Nothing)).Caption & " started")
        Console.Write(TakeOutput())
        Do While pUiThread.IsAlive
            Dim lLine As String = Console.ReadLine()
            If lLine Is Nothing Then Exit Do
            If lLine.Trim() = "" Then Continue Do
            Console.Write(Perform(lLine))
            Console.Out.Flush()
        Loop
        ' The end of input: the user leaves Excel, also when a dialog waits.
        If pUiThread.IsAlive Then
            EndExcel()
            Log("Excel has quit")
            Console.Write(TakeOutput())
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Starts Excel on a thread of its own (its main window and message loop), loads the macro
    ''' workbook (the BExAnalyzer.xla.dll given, else the one that 001_dramevelbietanalyzeraddin/xla
    ''' builds, found from the stand-in's own folder) and opens a new workbook, as Excel does.
    ''' </summary>
    Public Function Start(Optional ByVal iMacroWorkbook As String = Nothing) As Application
        If pUiThread IsNot Nothing Then EndExcel()
        ' An Excel that does not end is left behind as a user leaves a hung one, and a new one starts.
        If pUiThread IsNot Nothing AndAlso pUiThread.IsAlive Then Log("an earlier Excel does not end: it is left behind")
        ' Windows hands every process its TEMP folder; the add-in keeps its files under it.
        If Environment.GetEnvironmentVariable("TEMP") Is Nothing Then Environment.SetEnvironmentVariable("TEMP", IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar))
        If pUiThread Is Nothing Then
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() EndExcel()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() EndExcel()
        End If
        Dim lReady As New ManualResetEvent(False)
        Dim lError As Exception = Nothing
        Dim lWaiting As Form = Nothing
        ' A modal dialog shown while the add-in starts waits for the user: the start returns then.
        Dim lIdle As EventHandler = Sub()
                                        If UserActions.ModalForm() Is Nothing Then Return
                                        lWaiting = UserActions.ModalForm()
                                        lReady.Set()
                                    End Sub
        pUiThread = New Thread(Sub()
                                   Try
                                       _Current = New Application()
                                       _Current.Window.Show()
                                       AddHandler System.Windows.Forms.Application.Idle, lIdle
                                       _Current.OpenAddIn(If(iMacroWorkbook, DefaultMacroWorkbook()))
                                       Try
                                           _Current.Workbooks.Add()
                                       Catch ex As Exception
                                           Log("error: " & Describe(ex))
                                       End Try
                                   Catch ex As Exception
                                       lError = If(TryCast(ex, TargetInvocationException)?.InnerException, ex)
                                       If lReady.WaitOne(0) Then Log("Excel could not start: " & Describe(lError))
                                   End Try
                                   RemoveHandler System.Windows.Forms.Application.Idle, lIdle
                                   lReady.Set()
                                   If lError Is Nothing Then System.Windows.Forms.Application.Run(_Current.Window)
                               End Sub)
        pUiThread.SetApartmentState(ApartmentState.STA)
        pUiThread.IsBackground = True
        pUiThread.Start()
        lReady.WaitOne()
        If lWaiting IsNot Nothing Then Log("dialog '" & lWaiting.Text & "' waits (form, fill, press)")
        If lError IsNot Nothing AndAlso lWaiting Is Nothing Then Throw New InvalidOperationException("Excel could not start: " & lError.Message, lError)
        Return Current
    End Function

    ''' <summary>
    ''' Ends Excel as a user who gives up: the dialogs that wait are closed as their close box
    ''' does, the workbooks count as saved, and Excel quits; at last every window is closed. Start
    ''' does it to an Excel that an earlier run left, and so does the end of the process (or of the
    ''' application domain that a test host unloads): Mono does not end a process whose window
    ''' thread waits in a dialog.
    ''' </summary>
    Private Sub EndExcel()
        For i As Integer = 1 To 20
            If Not pUiThread.IsAlive Then Return
            Dim lLast As Boolean = i > 10
            ' A dialog can still wait after Excel's window has closed (quit from within it).
            Dim lTarget As Control = If(Current.Window.IsHandleCreated, Current.Window, UserActions.ModalForm())
            If lTarget Is Nothing OrElse Not lTarget.IsHandleCreated Then Return
            lTarget.BeginInvoke(New Action(Sub()
                                                      Dim lForm As Form = UserActions.ModalForm()
                                                      If lLast Then
                                                          For Each lForm In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray() : lForm.Close() : Next
                                                      ElseIf lForm IsNot Nothing Then
                                                          lForm.Close()
                                                      Else
                                                          For Each lBook In Current.Workbooks.Items : lBook.Saved = True : Next
                                                          Current.Quit()
                                                      End If
                                                  End Sub))
            pUiThread.Join(200)
        Next
    End Sub

    ''' <summary>The macro workbook built in the same configuration (bin/Debug/net48) in a folder above the stand-in's own.</summary>
    Private Function DefaultMacroWorkbook() As String
        Dim lBin As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim lRelative As String = IO.Path.Combine("001_dramevelbietanalyzeraddin", "xla", "bin", lBin.Parent.Name, lBin.Name, "BExAnalyzer.xla.dll")
        Dim lFolder As IO.DirectoryInfo = lBin
        Do Until lFolder Is Nothing OrElse IO.File.Exists(IO.Path.Combine(lFolder.FullName, lRelative))
            lFolder = lFolder.Parent
        Loop
        If lFolder Is Nothing Then Throw New IO.FileNotFoundException("No macro workbook " & lRelative & " above " & lBin.FullName)
        Return IO.Path.Combine(lFolder.FullName, lRelative)
    End Function

    ''' <summary>
    ''' Performs one user action (see "help") on Excel's thread and returns what happened. It
    ''' returns when the action is done, or when it waits for the user in a modal dialog: the
    ''' next actions (fill, press) then work in that dialog.
    ''' </summary>
    Public Function Perform(ByVal iAction As String) As String
        Dim lWindow As MainWindow = Current.Window
        If Not pUiThread.IsAlive OrElse Not lWindow.IsHandleCreated Then Return "Excel is not running" & vbLf
        Interlocked.Increment(pRunning)
        lWindow.BeginInvoke(New Action(Sub()
                                           Try
                                               UserActions.Perform(Current, iAction.Trim())
                                           Catch ex As Exception
                                               Log("error: " & Describe(ex))
                                           Finally
                                               Interlocked.Decrement(pRunning)
                                           End Try
                                       End Sub))
        Do
            Thread.Sleep(20)
            If Not pUiThread.IsAlive Then Exit Do
            Try
                If CBool(lWindow.Invoke(New Func(Of Boolean)(Function() (pRunning = 0 AndAlso Current.Pending = 0) OrElse (UserActions.ModalForm() IsNot Nothing AndAlso Not UserActions.DialogClosing())))) Then Exit Do
            Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                Exit Do
            End Try
        Loop
        If Current.HasQuit Then pUiThread.Join(10000)
        Dim lForm As Form = Nothing
        If pUiThread.IsAlive AndAlso lWindow.IsHandleCreated Then lForm = CType(lWindow.Invoke(New Func(Of Form)(AddressOf UserActions.ModalForm)), Form)
        If lForm IsNot Nothing Then Log("dialog '" & lForm.Text & "' waits (form, fill, press)")
        If Not pUiThread.IsAlive Then Log("Excel has quit")
        Return TakeOutput()
    End Function

    Friend Function Describe(ByVal iException As Exception) As String
        Dim lText As String = iException.GetType().Name & ": " & iException.Message
        If iException.InnerException IsNot Nothing Then lText &= " <- " & Describe(iException.InnerException)
        Return lText
    End Function

    ''' <summary>Notes what happened, for the action's answer.</summary>
    Friend Sub Log(ByVal iLine As String)
        SyncLock pOutput
            pOutput.AppendLine(iLine)
        End SyncLock
    End Sub

    Private Function TakeOutput() As String
        SyncLock pOutput
            Dim lText As String = pOutput.ToString()
            pOutput.Clear()
            Return lText
        End SyncLock
    End Function

    ''' <summary>
    ''' The user's choice for the next popup or context menu, by caption; the menu that takes it
    ''' clears it. It is kept in the environment variable EXCEL_MENU_CHOICE, so that other
    ''' stand-ins in the process (a native context menu) read the same choice.
    ''' </summary>
    Public Property Choice As String
        Get
            Return Environment.GetEnvironmentVariable("EXCEL_MENU_CHOICE")
        End Get
        Set(ByVal value As String)
            Environment.SetEnvironmentVariable("EXCEL_MENU_CHOICE", value)
        End Set
    End Property

    Friend Function TakeChoice() As String
        Dim lChoice As String = Choice
        Choice = Nothing
        Return lChoice
    End Function
End Module
