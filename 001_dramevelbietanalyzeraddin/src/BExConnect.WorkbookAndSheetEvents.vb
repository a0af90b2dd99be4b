Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

Imports BExOpenSaveServices

Partial Public NotInheritable Class BExConnect

    ''' <summary>
    ''' Decides whether an Excel close goes ahead. Setting cCancel to True keeps the workbook open.
    ''' Workbooks with no report entry close at once. Report workbooks must first pass the
    ''' plan-value confirmation, and are then asked about saving if they have unsaved changes.
    ''' </summary>
    Private Sub ProcessWorkbookBeforeClose(ByVal iWorkbook As Object, ByRef cCancel As Boolean)
        Dim lWorkbookType As String = ""
        Try
            ' The first name read has its own guard, so a failing COM call leaves an empty name
            ' instead of ending the method. The later unguarded reads fall into the COMException
            ' handler below.
            lWorkbookType = CType(iWorkbook.Name, String)
        Catch ex As Exception
            lWorkbookType = ""
        End Try


        Try

            Dim lBExWorkbook As BExExcelApplication = BExWorkbook(CType(iWorkbook.Name, String), False)

            If lBExWorkbook Is Nothing Then
                BExExcelApplication.CloseWorkbook(iWorkbook, cCancel)
                ExcelInterface.CloseWorkbookObjects(CType(iWorkbook.Name, String))
            Else

                'Auch im BeforeSave prüfen: ev. Popup mit Rückfrage ausgeben, und fragen, ob
                '                           der Datenbestand verändert wurde
                If Not lBExWorkbook.ConfirmPopupToSavePlanValues() Then
                    cCancel = True
                    Exit Sub
                End If

                ' While precalculating, the workbook counts as saved, so it closes without a
                ' question and without being saved.
                If IsPrecalculating Then
                    iWorkbook.Saved = True
                End If

                If iWorkbook.Saved = True Then
                    BExExcelApplication.CloseWorkbook(iWorkbook, cCancel)
                    ExcelInterface.CloseWorkbookObjects(CType(iWorkbook.Name, String))
                Else
                    Dim lDialogResult As DialogResult
                    Dim lWorkbookName As String = CType(iWorkbook.Name, String)
                    Dim lTextCaption As String = BExAddInTexts.SaveWorkbookBeforeClose
                    Dim lTextQuestion As String = BExAddInTexts.SaveTheWorkbookChanges(lWorkbookName)
                    ' For the cBExAnalyzer workbook no question is shown. lDialogResult keeps its
                    ' default value, which is none of Yes, No or Cancel, so no branch below runs
                    ' and cCancel keeps the value it came in with.
                    If lWorkbookType <> cBExAnalyzer Then
                        ' Text and CSV workbooks skip the question. cCancel is set to False, so
                        ' Excel closes them without the CloseWorkbook cleanup in this method.
                        If IsFileFormatTextOrCSV(lBExWorkbook.Workbook) Then
                            cCancel = False
                            Exit Sub
                        End If

                        lDialogResult = System.Windows.Forms.MessageBox.Show(lTextQuestion, lTextCaption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                    End If
                    If lDialogResult = DialogResult.Yes Then
                        If iWorkbook.Path Is Nothing Or iWorkbook.Path = "" Then
                            If iWorkbook.application.dialogs(5).show = False Then
                                cCancel = True
                                Exit Sub
                            End If
                        Else
                            ' Workbooks under the BExFileUtilities.Workbooks folder, or loaded
                            ' from the server, are not saved in place. The user has to choose a
                            ' location in the dialog, and closing that dialog with False cancels
                            ' the close.
                            If (CStr(iWorkbook.Path).StartsWith(BExFileUtilities.Workbooks)) Or _
                                    (lBExWorkbook.LoadedFromServer) Then
                                If iWorkbook.application.dialogs(5).show = False Then
                                    cCancel = True
                                    Exit Sub
                                End If
                            Else
                                ' Marking the workbook saved after Save stops Excel from asking a
                                ' second time on close.
                                iWorkbook.Save()
                                iWorkbook.Saved = True

                                BExExcelApplication.CloseWorkbook(iWorkbook, cCancel)
                                ExcelInterface.CloseWorkbookObjects(CType(iWorkbook.Name, String))
                            End If
                        End If

                    ElseIf lDialogResult = DialogResult.No Then

                        ' Answering No discards the changes. Marking the workbook saved stops
                        ' Excel from showing its own save question.
                        iWorkbook.Saved = True
                        BExExcelApplication.CloseWorkbook(iWorkbook, cCancel)
                        ExcelInterface.CloseWorkbookObjects(CType(iWorkbook.Name, String))

                    ElseIf lDialogResult = DialogResult.Cancel Then
                        cCancel = True

                    End If
                End If
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' A COM failure anywhere in the close handling falls back to the dialog at index 5. If
            ' that dialog returns False, the close is cancelled.
            If iWorkbook.application.dialogs(5).show = False Then
                cCancel = True
            End If
        Catch ex As Exception
            ' Any other failure is wrapped as CriticalProgramError, and the original exception is
            ' kept as the inner exception.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Sub ProcessWorkbookBeforeSave(ByVal iWorkbook As Object, ByRef cCancel As Boolean, _
                                            ByVal iSaveAsUI As Boolean)

        ' Aufruf des Events _Workbook.BeforeSave für alle offenen Workbooks
        RaiseEventWorkbookBeforeSave(iWorkbook, cCancel, iSaveAsUI)

    End Sub

    ''' <summary>
    ''' Closing the cBExAnalyzer workbook closes every open workbook. Excel quits only if none are
    ''' left afterwards, since a workbook stays open when its own close is cancelled.
    ''' </summary>
    Private Sub ProcessWorkbookClosed(ByVal iWorkbookName As String)

        Try

            If iWorkbookName = cBExAnalyzer Then
                If ExcelApplication.Workbooks.Count > 0 Then
                    For Each KeyValue As Object In ExcelApplication.Workbooks
                        KeyValue.Close()
                    Next
                    If Not (ExcelApplication.Workbooks.Count > 0) Then
                        ExcelApplication.Quit()
                    End If
                Else
                    ExcelApplication.Quit()
                End If
                Exit Sub
            End If

            Dim lCallWorkbookClosed As Boolean = True
            ' A report entry that still has the closed name means BeforeClose was cancelled, so
            ' the Closed event is not passed on.
            If BExExcelApplication.GetDictionaryCount > 0 Then

                For Each lBExWorkbook As Object In BExExcelApplication.Applications
                    ' Ist lBExWorkbook.name = iWorkbookName -> ist Workbook noch vorhanden -> Ereignis BeforeClose wurde abgebrochen: Not lCallWorkbookClosed
                    If lBExWorkbook.Name = iWorkbookName Then
                        lCallWorkbookClosed = False
                    End If
                Next

            End If

            If lCallWorkbookClosed Then
                ' Alle offenen Workbooks informieren, dass WorkbookClose-Event aufgetreten ist
                Connect.RaiseEventWorkbookClosed(iWorkbookName)
            End If

        Catch ex As System.Runtime.InteropServices.COMException

            ' Es wurde schon geschlossen
            BExExcelTraceListener.WriteExceptionToTrace(ex)

        End Try

    End Sub

    Private Sub ProcessWorkbookNew(ByVal iWorkbook As Object)

        ' Aufruf des Events _Workbook.NewSheet für alle offenen Workbooks
        Connect.RaiseEventWorkbookNew(iWorkbook)

    End Sub

    Private Sub ProcessF4ValueHelp(ByVal iParameter As Object)

        Dim lParamF4ValueHelp As ParamF4ValueHelp = CType(iParameter, ParamF4ValueHelp)
        ' iParameter must be a ParamF4ValueHelp. The value help is raised on the report workbook
        ' named in the parameter.
        Dim lBExWorkbook As BExExcelApplication = BExExcelApplication.BExApplication(lParamF4ValueHelp.WorkbookName, True)
        lBExWorkbook.RaiseF4ValueHelp(lParamF4ValueHelp.SheetName, lParamF4ValueHelp.RangeAddress)

    End Sub

    ''' <summary>
    ''' If the workbook name cannot be read, the method traces the error and returns without raising
    ''' the Open event.
    ''' </summary>
    Private Shared Sub ProcessWorkbookOpen(ByVal iWorkbook As Object)
        Dim lWorkbookName As String
        Try
            lWorkbookName = CType(iWorkbook.name, String)
        Catch ex As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExConnect.ProcessOpenWorkbook: " & ex.Message)
            Trace.Flush()
            Exit Sub

        End Try

        Try
            'Berücksichtigung eines internen Formats, eines Workbooks, ohne Datenbindung
            If lWorkbookName <> cBExAnalyzer And lWorkbookName <> cBEx3xAnalyzer Then
                Dim lBExWorkbook As BExExcelApplication = BExWorkbook(lWorkbookName, True)

                If Not lBExWorkbook Is Nothing Then
                    If lBExWorkbook.Valid Then
                        lBExWorkbook.SetDirty()
                    End If
                    ' When connected, the window caption shows the report description; otherwise
                    ' it shows the Excel file name.
                    Dim lAddinConnected As Boolean = CommunicationFactory.Connected
                    If lAddinConnected Then
                        BExExcelApplication.SetWindowCaptionUnicode(lBExWorkbook, lBExWorkbook.Description, False)
                    Else
                        BExExcelApplication.SetWindowCaptionUnicode(lBExWorkbook, CType(lBExWorkbook.Workbook.Name, String), False)
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure here ends the method, so the Open event is not raised for this workbook.
            Throw New Exception("CriticalProgramError", ex)
        End Try

        ' Aufruf des Events _Workbook.Open für alle offenen Workbooks
        Connect.RaiseEventWorkbookOpen(iWorkbook)

    End Sub

    ''' <summary>
    ''' While pSetDirtyHintForCopy is set, the report workbook is marked dirty first; the event is
    ''' always passed on to SheetActivate listeners.
    ''' </summary>
    Private Sub ProcessSheetActivate(ByVal iSheet As Object)
        'sicherstellen, dass alle sheets öffnenden nach dem copy auf dirty gesetzt sind
        If pSetDirtyHintForCopy Then
            Dim lBExWorkbook As BExExcelApplication = BExExcelApplication.BExApplication(CType(iSheet.Parent.Name, String), False)
            If Not lBExWorkbook Is Nothing Then
                lBExWorkbook.SetDirty()
                ' The flag is always True here, so this clears it. Only the first activated sheet of a
                ' report workbook uses up the hint; sheets of other workbooks leave it set.
                pSetDirtyHintForCopy = Not pSetDirtyHintForCopy
            End If
        End If
        ' Aufruf des Events _Workbook.SheetActivate für alle offenen Workbooks
        Connect.RaiseEventSheetActivate(iSheet)
    End Sub


    ''' <summary>
    ''' Die Methode BExConnect.ProcessSheetBeforeDoubleClick wird aufgerufen, wenn ein Doppelklick auf einer Zelle durchgeführt wird.
    ''' </summary>
    ''' <param name="iParameter">ParamDoubleClick enthält folgende Daten: Parameter Sheet als Microsoft.Office.Interop.Excel.Worksheet, Parameter Range als Microsoft.Office.Interop.Excel.Range, 
    ''' Parameter Cancel als Boolean</param>
    Private Sub ProcessSheetBeforeDoubleClick(ByVal iParameter As Object)

        ' iParameter must be a ParamDoubleClick; any other type makes CType throw
        ' InvalidCastException.
        Dim lParam As ParamDoubleClick = CType(iParameter, ParamDoubleClick)
        'Aufruf des Events DoubleClick für alle offenen Workbooks (Berücksichtigung Abbruch)
        If Not BExWorkbook(Nothing, False) Is Nothing Then
            Dim lBExWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)
            ' Range.parent.parent is the workbook and Range.parent is the sheet in the Excel
            ' object model. The report workbook is told before the Connect listeners, and both get
            ' lParam.Cancel.
            lBExWorkbook.RaiseDoubleClick(CType(lParam.Range.parent.parent.name, String), CType(lParam.Range.parent.name, String), CType(lParam.Range.Address, String), lParam.Cancel)
        End If

        ' Aufruf des Events Range.BeforeDoubleClick für alle offenen Workbooks
        Connect.RaiseEventSheetBeforeDoubleClick(lParam.Sheet, lParam.Range, lParam.Cancel)

    End Sub


    ''' <summary>
    ''' Die Methode BExConnect.ProcessSheetBeforeRightClick wird aufgerufen, wenn ein Rechtsklick auf einer Zelle durchgeführt wird.
    ''' </summary>
    ''' <param name="iParameter"> ParamDoubleClick enthält folgende Daten: Parameter Sheet als Microsoft.Office.Interop.Excel.Worksheet, Parameter Range als Microsoft.Office.Interop.Excel.Range, 
    ''' Parameter Cancel als Boolean  </param>
    Private Sub ProcessSheetBeforeRightClick(ByVal iParameter As Object)

        ' Right clicks also arrive as ParamDoubleClick. Unlike double clicks, the workbook name is
        ' taken from ActiveWorkbookName rather than from the range.
        Dim lParam As ParamDoubleClick = CType(iParameter, ParamDoubleClick)

        'Aufruf des Events BeforeRightClick für alle offenen Workbooks (Berücksichtigung des Abbruchs)
        Dim lBExWorkbook As BExExcelApplication = BExWorkbook(Nothing, False)
        lBExWorkbook.RaiseBeforeRightClick(ActiveWorkbookName, CType(lParam.Sheet.Name, String), lParam.Range, lParam.Cancel)

        ' Aufruf des Events Range.BeforeRightClick für alle offenen Workbooks
        Connect.RaiseEventSheetBeforeRightClick(lParam.Sheet, lParam.Range, lParam.Cancel)

    End Sub

    ''' <summary>
    ''' The report workbook gets names and the address as strings, while Connect listeners get the
    ''' COM objects themselves.
    ''' </summary>
    Private Sub ProcessSheetChange(ByVal iSheet As Object, ByVal iRange As Object)

        ' Aufruf des Events SheetChange für alle offenen Workbooks (Berücksichtigung des Bereichs)
        If Not BExWorkbook(Nothing, False) Is Nothing Then BExWorkbook(Nothing, False).RaiseSheetChange(ActiveWorkbookName, CType(iSheet.Name, String), CType(iRange.Address, String))

        ' Aufruf des Events SheetChange für alle erzeugten Connect-Objekte
        Connect.RaiseEventSheetChange(iSheet, iRange)

    End Sub

    Private Sub ProcessSheetSelectionChange(ByVal iSheet As Object, ByVal iRange As Object)

        ' Aufruf des Events SheetSelectionChange für alle offenen Workbooks (Berücksichtigung des Bereichs)
        If Not BExWorkbook(Nothing, False) Is Nothing Then BExWorkbook(Nothing, False).RaiseSelectionChange(ActiveWorkbookName, CType(iSheet.Name, String), CType(iRange.Address, String))

        ' Aufruf des Events SheetSelectionChange für alle erzeugten Connect-Objekte
        Connect.RaiseEventSheetSelectionChange(iSheet, iRange)

    End Sub

    ''' <summary>
    ''' Methode zur Eintragung von Werten, die für die COM-Integration dieser Klasse notwendig sind
    ''' im Windows(R) Registry, die Sub-Keys unterhalb HKEY_CLASSES_ROOT.
    ''' </summary>
    Private Shared Sub RegistrySet(ByVal iSubKeyName As String, ByVal iSubKeyValue As String)
        'this method adds the given value (null or String) to the registry
        'at the given registry subkey (String) of the shared root key
        'HKEY_CLASSES_ROOT

        'HKEY_CLASSES_ROOT is mapped to software\Classes, and by default, this key
        'is readonly; so, if needed and possible, change the access rights
        'SAPSprungschanze-Implementierung; this should not be called via a DCOM connection

        Dim lKeyName As String
        ' Keys go under HKEY_CLASSES_ROOT\SAP.BusinessExplorer.Analyzer\<iSubKeyName>, and the
        ' value is written as the key's default value.
        lKeyName = "SAP.BusinessExplorer.Analyzer\" & iSubKeyName

        Try
            Dim lSubKey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.ClassesRoot. _
                OpenSubKey(lKeyName, True)

            ' A missing key is created and then opened writable.
            If lSubKey Is Nothing Then

                Dim lCreatedKey As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.ClassesRoot. _
                    CreateSubKey(lKeyName)
                If lCreatedKey IsNot Nothing Then lCreatedKey.Close()
                lSubKey = _
                    Microsoft.Win32.Registry.ClassesRoot. _
                    OpenSubKey(lKeyName, True)

            End If

            ' Security and access errors are only traced, so the value stays unwritten and the
            ' caller gets no error.
            Try
                lSubKey.SetValue("", iSubKeyValue)
            Finally
                If lSubKey IsNot Nothing Then lSubKey.Close()
            End Try

        Catch SecurityException1 As System.Security.SecurityException
            'object is in local computer security policy
            'do nothing
            Trace.WriteLine("BExConnect.RegistrySet: " & _
                "System.Security.SecurityException" & _
                SecurityException1.Message)
        Catch Unauthorized1 As System.UnauthorizedAccessException
            'current user might not be administrator
            'do nothing
            Trace.WriteLine("BExConnect.RegistrySet: " & _
                "System.UnauthorizedAccessException" & _
                Unauthorized1.Message)
        Catch Exception As Exception
            Throw New Exception("CriticalProgramError", Exception)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after full setup of a new instance. An instance that was already loaded
    ''' only gets its pExcel replaced and returns False, with no culture, menu or status bar setup.
    ''' </summary>
    Private Function SetExcel(ByVal iExcel As Object) As Boolean
        'ist aufzurufen für Anpassung der Menü-Befehle Einfügen und Bearbeiten (Hinzufügen von Konstanten/neue Zellen)


        Trace.WriteLine("BExConnect.SetExcel: Attach Excel Instance")
        Try
            If pConnectRequestedAlthoughAlreadyInstantiated Then 'bereits geladen gewesene Instanz des AddIns anpassen
                pConnect.pExcel = iExcel
                Return False 'not a new/initial instance
            Else 'neue Instanz des AddIns aufrufen
                Dim hAss As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
                Dim infoAddIn As FileVersionInfo = FileVersionInfo.GetVersionInfo(hAss.Location) 'Infos über Programmdateiversion ermitteln

                'Set the CultureInfo used for Addin and Api
                BExApiSession.OriginalCultureInfo = Thread.CurrentThread.CurrentCulture
                ' The original culture must be stored before the thread is switched to en-US, or
                ' OriginalCultureInfo would hold en-US too.
                BExApiSession.SpecialCultureInfo = New CultureInfo("en-US")
                BExApiSession.UiFactory = New BExUiFactory()
                Thread.CurrentThread.CurrentCulture = BExApiSession.SpecialCultureInfo

                'SharedImageList vom BExGeneratedAll-Assembly laden (Vorsorge, um Reflection vor der ersten Benutzung aufzurufen)
                Dim dummySharedImageList As Object
                ' Both lists are read only to load their assembly before first use. The values are
                ' thrown away.
                dummySharedImageList = BExSharedImageList.LargeImageList
                dummySharedImageList = BExSharedImageList.SmallImageList

                'iExcel ist nun eine Instanz eines Excel-Objekts, das nur im Kontext des derzeit aktiven AddIns gültig
                'bereitzustellen.

                pExcel = iExcel

                AddHandler (AppDomain.CurrentDomain).UnhandledException, AddressOf AppDomain_UnhandledException
                AddHandler System.Windows.Forms.Application.ThreadException, AddressOf Application_ThreadException
                ' Den Ereignishandler für Backendcutconnections erzeugen:
                AddHandler BExApplication.BackendConnectionCut, AddressOf BExApplication_BackendConnectionCut

                'Überprüfen, ob das Manifest in der Anwendungsumgebung des Benutzers vorhanden ist, ggf. anlegen (Multi-User-Installation)
                If Not pExcelAlreadySet Then
                    ' The flag limits CopyManifest to one run while it stays set.
                    pExcelAlreadySet = True

                    Trace.WriteLine("BExConnect.SetExcel: Copy Manifest")
                    CopyManifest()
                End If


                'aktuellen AddIn-Installations-Status setzen
                pAddinStartInstalled = AddinInstalled
                pAddinCurrentInstalled = pAddinStartInstalled

                Dim lRegSoft As Microsoft.Win32.RegistryKey
                lRegSoft = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\SAP\BEx\Analyzer")

                If Not lRegSoft Is Nothing Then 'Analyzer-Key gefunden
                    Dim StartAnalyzerValue As String = Nothing

                    ' A missing or empty StartBExAnalyzerWhenExcelStarts value leaves
                    ' IsAddinCurrently unchanged.
                    Dim lWhenExcelStartsIsNotSet As Boolean = String.IsNullOrEmpty(CType(lRegSoft.GetValue("StartBExAnalyzerWhenExcelStarts"), String))


                    If Not lWhenExcelStartsIsNotSet Then
                        Try 'lese StartBExAnalyzerWhenExcelStarts
                            ' The value goes through CBool; for example "True" gives True and "0"
                            ' gives False. A value that cannot be converted shows its
                            ' InvalidCastException in a message box, and setup continues.
                            StartAnalyzerValue = CStr(CBool(lRegSoft.GetValue("StartBExAnalyzerWhenExcelStarts", StartAnalyzerValue)))

                            If CBool(StartAnalyzerValue) Then 'Addin installieren
                                IsAddinCurrently = True
                            ElseIf Not CBool(StartAnalyzerValue) Then 'Addin deinstallieren
                                IsAddinCurrently = False
                            Else
                                'ohne Reaktion
                            End If

                        Catch cast As System.InvalidCastException
                            MsgBox("BExConnect.SetExcel (StartBExAnalyzerWhenExcelStarts): " & cast.Message)
                        End Try
                    End If 'If Not lWhenExcelStartsIsNotSet
                    lRegSoft.Close()
                End If
                Trace.WriteLine("-----------------------------------------------------------------")
                Trace.WriteLine("BExAnalyzer Settings:")
                Trace.WriteLine("  ListSeparator: " & ListSeparator)
                Trace.WriteLine("  ExcelVersion: " & ExcelApplication.version.ToString)
                Trace.WriteLine("  AddinVersion: " & infoAddIn.FileVersion)
                Trace.WriteLine("-----------------------------------------------------------------")

                Trace.WriteLine("BExConnect.SetExcel: Initialize BExMenu")
                ' Menu and status bar are built after the culture switch, so they run under en-US.
                BExMenu.CreateBExMenu()

                Trace.WriteLine("BExConnect.SetExcel: Initialize StatusBar")
                'StatusText initialisieren
                BExStatusBar.Initialize()
                BExStatusBar.SetStatusBar()

                Trace.WriteLine("BExConnect.SetExcel: Method End")
                Return True
            End If
        Catch exception As Exception
            ' The error is shown to the user and then rethrown wrapped as CriticalProgramError.
            MsgBox("Fehler: " & exception.Message & vbCr & exception.StackTrace)
            Throw New Exception("CriticalProgramError", exception)
        End Try

    End Function

#Region "Methoden zum Auslösen von Ereignissen"

#Region "_Workbook"

    Private Sub RaiseEventWorkbookActivate(ByVal iWorkbook As Object)

        ' Treffer, wenn BExAnalyzer geöffnet ist und in Excel eine Tabelle angelegt wird.
        RaiseEvent WorkbookActivate(iWorkbook)

    End Sub

    Private Sub RaiseEventWorkbookBeforeClose(ByVal iWorkbook As Object, ByRef cCancel As Boolean)

        ' Treffer, wenn BExAnalyzer geöffnet ist und die Tabelle geschlossen werden soll.
        RaiseEvent WorkbookBeforeClose(iWorkbook, cCancel)

    End Sub

    ''' <summary>
    ''' Only report workbooks whose Workbook is the same COM object as iWorkbook get BeforeSave,
    ''' compared by reference with Is. cCancel is handed to each matching workbook in turn.
    ''' </summary>
    Private Sub RaiseEventWorkbookBeforeSave(ByVal iWorkbook As Object, ByRef cCancel As Boolean, _
                                             ByVal iSaveAsUI As Boolean)

        'Programmänderung erforderlich, damit das Event _Workbook.BeforeSave nur an die geöffneten BExWorkbooks

        For Each lBExWorkbook As BExExcelApplication In BExExcelApplication.Applications
            If lBExWorkbook.Workbook Is iWorkbook Then
                lBExWorkbook.BExConnect_WorkbookBeforeSave(cCancel, iSaveAsUI)
            End If
        Next

    End Sub

    Private Sub RaiseEventWorkbookClosed(ByVal iWorkbookName As String)

        ' Treffer, wenn BExAnalyzer geöffnet ist und die Tabelle geschlossen wurde.
        RaiseEvent WorkbookClosed(iWorkbookName)

    End Sub

    Private Sub RaiseEventWorkbookNew(ByVal iWorkbook As Object)

        ' Wird ausgelöst, wenn ein neues Workbook erzeugt wird.
        ' Objekt muss vor dem Abarbeiten des folgenden Befehls im Hintergrund bereitstehen.
        RaiseEvent WorkbookNew(iWorkbook)

    End Sub

    Private Sub RaiseEventWorkbookOpen(ByVal iWorkbook As Object)

        ' Treffer, wenn BExAnalyzer geöffnet ist und in Excel eine Tabelle angelegt wird.
        RaiseEvent WorkbookOpen(iWorkbook)

    End Sub

#End Region


#End Region

End Class
