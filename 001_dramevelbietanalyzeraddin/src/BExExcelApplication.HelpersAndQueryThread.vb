' Helpers for the Excel side of the analyzer application, plus the routine that opens a query or
' view in a fresh workbook. EnsureStyle brings the add-in workbook's prefixed styles into the
' current workbook. Other helpers convert Excel colour integers, read a file through a temporary
' copy, map border weights and file formats to Excel values, clean file names, and subclass the
' design-mode windows. OpenQueryThreaded opens the server's default workbook and gives every data
' provider the query or view. It refreshes, and renders only if the variable container was
' submitted; otherwise it closes the workbook without a save prompt. State is shared through
' BExConnect.ExcelApplication and through the instance fields pWindowList and
' pIsHookedInDesignedMode.
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.Communication
Imports BExAnalyzer = dramevel.bi.et.analyzer.api
Imports BExCommon = dramevel.bi.et.common

Partial Public Class BExExcelApplication
    Inherits BExAnalyzer.BExApplication

    Private Sub EnsureStyle()
        Dim excelWorkbook As Object = Me.Workbook

        ' Keys are the names of prefixed styles already in the workbook; the values are unused,
        ' because only Contains is read later.
        Dim excelStyles As New Hashtable()
        Dim ensureBExStyles As Boolean = True

        ' Finding even one prefixed style is taken to mean the styles were applied before. That
        ' choice sends the method to the add-missing-names branch instead of a full merge.
        For Each excelStyle As Object In excelWorkbook.styles
            If excelStyle.Name.startswith(cStylePrefix) Then
                ensureBExStyles = False
                excelStyles.Add(excelStyle.name, Nothing)
            End If
        Next
        'ensure bex styles

        If ensureBExStyles Then

            ' The add-in's colour palette is copied before the merge, so merged styles that use
            ' palette colours show the same colours as in the add-in.
            excelWorkbook.colors = BExConnect.ExcelApplication.Workbooks("BExAnalyzer.xla").Colors

            Dim displayAlerts As Boolean = BExConnect.ExcelApplication.DisplayAlerts
            ' Alerts are turned off so that Styles.Merge does not stop on Excel's confirmation
            ' prompt. The previous setting is restored afterwards, whether or not the merge raised
            ' a COMException.
            BExConnect.ExcelApplication.DisplayAlerts = False

            ' The flag is set before the merge is tried, so it stays True even when the merge
            ' fails and only the trace line is written.
            Me.pAreStylesApplied = True

            Try

                Me.Workbook.styles.merge(BExConnect.ExcelApplication.Workbooks("BExAnalyzer.xla"))
            Catch ex As COMException
                'system with different language (displays 0x800A03EC)
                Trace.WriteLine("BExExcelApplication.EnsureStyles: -1" & ex.Message)
            End Try
            BExConnect.ExcelApplication.DisplayAlerts = displayAlerts

        Else

            ' Each prefixed style from the add-in that is missing here is added under the same
            ' name. Styles.Add only creates the named style, so its formatting is not taken from
            ' the add-in.
            For Each style As Object In BExConnect.ExcelApplication.workbooks("BExAnalyzer.xla").styles
                If style.name.startswith(cStylePrefix) AndAlso Not excelStyles.Contains(style.Name) Then
                    excelWorkbook.styles.add(style.name)
                End If
            Next
            'ensure standard hlevel lines
            For Each excelStyle As Object In BExConnect.ExcelApplication.workbooks("BExAnalyzer.xla").styles
                If excelStyle.name.startswith(cStylePrefix) AndAlso Not excelStyles.Contains(excelStyle.Name) Then
                    Select Case excelStyle.name
                        Case "SAPBEXHLevel0"

                        Case "SAPBEXHLevel1"
                            Continue For
                        Case "SAPBEXHLevel2"
                            Continue For

                    End Select
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Excel color values hold red in the low byte, green in the next and blue in the third.
    ''' Example: 16711680 gives R=0, G=0, B=255.
    ''' </summary>
    Private Shared Function FromRGB(ByVal iInt As Integer) As System.Drawing.Color
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        ' VB's RGB builds red + green*256 + blue*65536, so each mask keeps one byte and the
        ' divisions shift it down. For example, 33023 = 255 + 128*256 gives R=255, G=128, B=0.
        R = iInt And RGB(255, 0, 0)
        G = (iInt And RGB(0, 255, 0)) \ 256
        B = (iInt And RGB(0, 0, 255)) \ 65536
        Return Color.FromArgb(R, G, B)
    End Function

    ''' <summary>
    ''' Returns the contents of iSourceFileName. It first copies the file into BExConnect.Temp under
    ''' a unique "BEx"+GUID name, reads the copy, and then deletes it. A failing copy throws to the
    ''' caller.
    ''' </summary>
    Private Function GetBytesFromFile(ByVal iSourceFileName As String) As Byte()
        Dim bReturn() As Byte = Nothing
        Dim fs As FileStream
        Dim cFileName As String
        Dim cDestFileName As String
        cFileName = "BEx" & BExCommon.BExGUID.GetGuid25
        cDestFileName = BExConnect.Temp & "\" & cFileName
        System.IO.File.Copy(iSourceFileName, cDestFileName)
        fs = System.IO.File.OpenRead(cDestFileName)
        ' The array's upper bound is Length-1, so it holds exactly Length bytes. A zero-length
        ' file gives an empty array.
        ReDim bReturn(CInt(fs.Length - 1))
        fs.Read(bReturn, 0, CInt(fs.Length))
        fs.Close()
        If System.IO.File.Exists(cDestFileName) Then
            System.IO.File.Delete(cDestFileName)
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Maps the semantic border weight to the integer Excel uses for that weight. Any weight not
    ''' listed returns 0.
    ''' </summary>
    Private Shared Function GetExcelBorderWeight(ByVal iBorderWeight As BExCommon.BExSemanticStyle.BExBorderWeight) As Integer
        Select Case iBorderWeight
            Case BExCommon.BExSemanticStyle.BExBorderWeight.borderMedium
                Return -4138

            Case BExCommon.BExSemanticStyle.BExBorderWeight.borderThin
                Return 2

            Case BExCommon.BExSemanticStyle.BExBorderWeight.borderThick
                Return 4

            Case BExCommon.BExSemanticStyle.BExBorderWeight.borderHairline
                Return 1

            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Only the three listed FileFormat values get their own extension constant; every other
    ''' format, including old binary ones, falls to cXLS.
    ''' </summary>
    Private Function GetExcelExtension() As String
        If Me.Workbook.FileFormat = ExcelFileFormat.xlOpenXMLWorkbookMacroEnabled Then
            Return cXLSM
        ElseIf Me.Workbook.FileFormat = ExcelFileFormat.xlExcel12 Then
            Return cXLSB
        ElseIf Me.Workbook.FileFormat = ExcelFileFormat.xlOpenXMLWorkbook Then
            Return cXLSX
        Else
            Return cXLS
        End If
    End Function

    ''' <summary>
    ''' Returns the file version of the assembly that defines BExConnect, read from its file on
    ''' disk. It returns Nothing only if no assembly is found.
    ''' </summary>
    Private Function GetFrontendVersionInfo() As String
        Dim cVersion As String = Nothing
        Dim lAssembly As Assembly = Assembly.GetAssembly(GetType(BExConnect))

        If lAssembly IsNot Nothing Then
            cVersion = FileVersionInfo.GetVersionInfo(lAssembly.Location()).FileVersion
        End If
        Return cVersion
    End Function

    ''' <summary>
    ''' Replaces the window procedure of each handle in SubWindowHandleList with
    ''' WindowProcedureDesignMode. The original procedure is kept for each handle so it can be put
    ''' back later. A second call on the same instance throws once the flag is set.
    ''' </summary>
    Private Sub HookWMQForDesignMode()
        Me.pWindowList = New Hashtable

        'errorfix ####
        ' the trace implementation required following workaround for Framework 1.1
        ' do not change without testing for this scenario
        ' see also eventhandling
        '----------------------

        If pIsHookedInDesignedMode Then
            Throw New Exception("BExExcelApplication.HookWMQForDesignMode: Already Hooked!")
        End If

        'It is enough to do this once for the first instance of the procedure in each XL process
        'hier aufgesplittet behebt angeblichen Fehler
        Dim lWindowTuple As WindowProcedureTuple
        ' A handle already in pWindowList is skipped, so a duplicate in SubWindowHandleList is not
        ' subclassed twice.
        For Each lWHandle As Integer In SubWindowHandleList
            If Not Me.pWindowList.Contains(lWHandle) Then
                'hier aufgesplittet zum Debugging

                lWindowTuple.Handle = lWHandle
                ' The delegate is stored in the tuple kept in pWindowList. That reference keeps it
                ' from being garbage-collected while Windows still calls it through the native
                ' pointer.
                lWindowTuple.CurrentProcedure = New BExWinAPI.SubClassProcDelegate(AddressOf WindowProcedureDesignMode)
                ' Index -4 is the Win32 window-procedure slot; SetWindowLongW returns the
                ' procedure it replaced.
                lWindowTuple.OriginalProcedure = BExWinAPI.SetWindowLongW(lWHandle, -4, lWindowTuple.CurrentProcedure)
                Trace.WriteLine("BExExcelApplication.HookWMQForDesignMode: " & lWindowTuple.Handle.ToString("X") & "Application: " & Me.WorkbookName & " in Thread: " & System.Threading.Thread.CurrentThread.Name)
                Me.pWindowList.Add(lWHandle, lWindowTuple)
            End If
        Next
        pIsHookedInDesignedMode = True
    End Sub

    ''' <summary>
    ''' Changes the caller's string in place (ByRef). Each character in the list, including Chr(63)
    ''' '?' and Chr(34) '"', becomes "@"; for example "a/b:c?" becomes "a@b@c@".
    ''' </summary>
    Private Shared Sub MakeValidFileName(ByRef cFileName As String)
        cFileName = cFileName.Replace("/", "@")
        cFileName = cFileName.Replace("\", "@")
        cFileName = cFileName.Replace(":", "@")
        cFileName = cFileName.Replace(Chr(63), "@")
        cFileName = cFileName.Replace(Chr(34), "@")
        cFileName = cFileName.Replace("<", "@")
        cFileName = cFileName.Replace(">", "@")
        cFileName = cFileName.Replace("|", "@")
        cFileName = cFileName.Replace("*", "@")
        cFileName = cFileName.Replace("[", "@")
        cFileName = cFileName.Replace("]", "@")
        cFileName = cFileName.Replace("!", "@")
    End Sub

    ''' <summary>
    ''' The first extension constant found anywhere in the name decides how many characters are cut
    ''' from the end, even if the match is not at the end. A name containing none of them is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function RemoveExtensionFromFileName(ByVal cFileName As String) As String
        Dim nPos As Integer
        If cFileName.IndexOf(cXLSB) > -1 Then
            nPos = cXLSB.Length
        ElseIf cFileName.IndexOf(cXLSM) > -1 Then
            nPos = cXLSM.Length
        ElseIf cFileName.IndexOf(cXLSX) > -1 Then
            nPos = cXLSX.Length
        ElseIf cFileName.IndexOf(cXLS) > -1 Then
            nPos = cXLS.Length
        Else
            Return cFileName
        End If
        Return cFileName.Substring(0, cFileName.Length - nPos)
    End Function

    ''' <summary>
    ''' Does nothing unless the parameter carries a QUERY or a VIEWNM. Connection loss is shown in
    ''' the server error box; any other failure is rethrown wrapped as "CriticalProgramError".
    ''' </summary>
    Private Shared Sub OpenQueryThreaded(ByVal iParameter As BExAnalyzer.BExParameter)

        Dim DataProvider As BExAnalyzer.BExDataProvider = Nothing
        Dim lOrigScreenUpdating As Boolean
        Dim lWorkbook As Object
        Dim lApp As BExExcelApplication
        Dim lDefaultWorkbook As String
        Dim RRI_VARIABLE_NAME As String = ""
        Dim lWorkbookName As String
        Dim lOrigWorkbookName As String
        Dim lMessageWindow As Form
        Dim lQueryName As String = ""
        Dim lViewName As String = ""
        Dim lQueryDescription As String = ""
        Dim lInitTime As Long

        lInitTime = DateTime.Now.Ticks

#If DEBUG Then
        Trace.WriteLine("BExExcelApplication.OpenQueryThreaded: " & lInitTime & " ::" & DateTime.Now.Ticks)
#End If

        Try

            If Not iParameter.Item("QUERY", 0) = "" Or Not iParameter.Item("VIEWNM", 0) = "" Then

                lDefaultWorkbook = CommunicationFactory.SAPConnection.DefaultWorkbook

                ' A leading "!" marks a provider query; it becomes "PROV_" in the workbook name,
                ' so "!ABC" gives "PROV_ABC". If there is no query, the view name is used instead.
                lWorkbookName = iParameter.Item("QUERY", 0).Replace("!", "PROV_")
                If lWorkbookName = "" Then
                    lWorkbookName = iParameter.Item("VIEWNM", 0)
                    If lWorkbookName = "" Then
                        Throw New Exception("BExExcelApplication.OpenQueryThreaded: " & "01")
                    End If
                End If

                ' Kept so the window caption can fall back to it when neither a view nor a query
                ' description is available.
                lOrigWorkbookName = lWorkbookName

                lOrigScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
                ' Screen updating is off only while the default workbook opens. It is restored on
                ' the early return and again after the application flags are set.
                BExConnect.ExcelApplication.ScreenUpdating = False
                lApp = BExExcelApplication.OpenWorkbook(lDefaultWorkbook, "", True, lWorkbookName, False)


                If lApp Is Nothing Then
                    Trace.WriteLine("BExExcelApplication.OpenQueryThreaded: Application is nothing though it should not!")
                    BExConnect.ExcelApplication.ScreenUpdating = lOrigScreenUpdating
                    Return
                End If
                ' The opened workbook is marked as the default workbook not loaded from the
                ' server, and its workbook id is cleared, because only its layout is reused for
                ' the new query.
                lApp.pDefaultWorkbook = True
                lApp.pLoadedFromServer = False
                lApp.Properties.WorkbookId = ""

                If BExAnalyzer.BExUtil.isActiveANA_SET_REFRESH_OPEN Then
                    ' AUG 2006 - set open refresh as a property of the application
                    lApp.Properties.RefreshWBOnOpen = True
                End If


                BExConnect.ExcelApplication.ScreenUpdating = lOrigScreenUpdating

                lQueryName = iParameter.Item("QUERY", 0)
                ' EVAL FOR USED VARIABLESCREEN
                RRI_VARIABLE_NAME = iParameter.Item("RRI_VARIABLE_NAME", 0)

                If lQueryName = "" Then
                    lViewName = iParameter.Item("VIEWNM", 0)
                    lQueryDescription = iParameter.Item("DISPLAY_QUERY_DESCRIPTION", 0)
                End If

                If Not lApp Is Nothing Then
                    ' Every data provider gets the same query or view. After the loop,
                    ' DataProvider holds the last provider, which later sets the caption; with no
                    ' providers it stays Nothing.
                    For Each DataProvider In lApp.DataProviders

                        If Not lQueryName = "" Then
                            'NOV 2011 - eval global unique ID
                            DataProvider.AssignQuery(lQueryName, iParameter.Item("INFOCUBE", 0), iParameter.Item("RRI_VARIABLE_VALUE", 0), iParameter.Item("GENUNIID", 0))

                        Else
                            DataProvider.AssignView(lViewName)
                            DataProvider.ViewText = lQueryDescription
                        End If
                    Next
                    If CommunicationFactory.Connected Then

                        ' A non-empty RRI_VARIABLE_NAME selects the refresh call that shows the
                        ' variable screen, as the comment below says; otherwise the other Refresh
                        ' call is made.
                        If Not RRI_VARIABLE_NAME = "" Then
                            ' setting a variable screen, presents the user a variable
                            lApp.Refresh(False, True, False, Nothing, False, False)
                        Else
                            lApp.Refresh(True, False, False, Nothing, False, False)


                        End If
                        ' The workbook is rendered only when the variable container reports
                        ' Submitted. Otherwise it is closed at once.
                        If lApp.VariableContainer.Submitted Then

                            If Not lApp.Synchronize Then
                                lApp.Synchronize = True
                            End If
                            lApp.Render(Nothing, BExAnalyzer.BExApplication.BExRenderMode.Full, Nothing)
                            If CommunicationFactory.Connected Then
                                lWorkbook = lApp.Workbook
                                ' If any message reaches Error level, the messages are shown and
                                ' the workbook is closed instead of being shown.
                                If lApp.Messages.WorstMessageType >= BExCommon.BExMessageProvider.BExMessageType.Error Then
                                    lMessageWindow = New BExMessagePopup(lApp.Messages)
                                    lMessageWindow.ShowDialog()
                                    lMessageWindow.Dispose()
                                    ' Setting Saved to True before closing stops Excel from asking
                                    ' to save the unsaved workbook.
                                    lWorkbook.Saved = True
                                    BExConnect.CloseWorkbook(lWorkbook.name, True)
                                    lApp.Dispose()
                                    ReleaseWorkbok(lWorkbook)
                                Else
                                    Dim lSheet As Object
                                    ' All workbook windows are made visible. A COMException from a
                                    ' window that cannot be shown is ignored so the rest are still
                                    ' handled.
                                    For Each lSheet In lWorkbook.windows
                                        Try
                                            lSheet.Visible = True
                                        Catch ex As COMException
                                            ' ignore opening hidden sheets
                                        End Try
                                    Next
                                    ' The caption takes the first non-empty value of view text,
                                    ' view name, then query description. If none is set, it uses
                                    ' the original workbook name and leaves Description unchanged.
                                    If Not DataProvider Is Nothing Then
                                        If Not DataProvider.View = "" Then
                                            If Not DataProvider.ViewText = "" Then
                                                lApp.Workbook.windows(1).caption = DataProvider.ViewText
                                                lApp.Description = DataProvider.ViewText
                                            Else
                                                lApp.Workbook.windows(1).caption = DataProvider.View
                                                lApp.Description = DataProvider.View
                                            End If
                                        Else
                                            If Not DataProvider.Request.Properties.QueryDescription = "" Then
                                                lApp.Workbook.windows(1).caption = DataProvider.Request.Properties.QueryDescription
                                                lApp.Description = DataProvider.Request.Properties.QueryDescription
                                            Else
                                                lApp.Workbook.windows(1).caption = lOrigWorkbookName
                                            End If
                                        End If
                                    End If
                                    lApp.pLoadedFromServer = False
                                    ' Drag and drop is unhooked and hooked again only when the
                                    ' workbook allows it, after rendering has rebuilt the sheets.
                                    If lApp.Properties.AllowDragAndDrop Then
                                        lApp.DragAndDropProcessor.Unhook()
                                        lApp.DragAndDropProcessor.Hook()
                                    End If
                                End If
                            End If

                        Else
                            lWorkbook = lApp.Workbook
                            lWorkbook.Saved = True
                            BExConnect.CloseWorkbook(lWorkbook.name, True)
                            lApp.Dispose()
                            ReleaseWorkbok(lWorkbook)
                        End If
                    Else
                        ' Reached when the connection was lost during refresh: the collected
                        ' messages are shown, then the workbook is closed the same way as on
                        ' error.
                        lMessageWindow = New BExMessagePopup(lApp.Messages)
                        lMessageWindow.ShowDialog()
                        lMessageWindow.Dispose()
                        lWorkbook = lApp.Workbook
                        lWorkbook.Saved = True
                        BExConnect.CloseWorkbook(lWorkbook.name, True)
                        lApp.Dispose()
                        ReleaseWorkbok(lWorkbook)

                    End If
                End If
            End If
        Catch ex As BExAnalyzer.BExApplication.BExConnectionLostException
            BExTools.ShowServerErrorBox(ex)
        Catch ex As Exception
            ' Any other exception is wrapped so the caller gets one fixed message, with the real
            ' cause kept as the inner exception.
            Throw New Exception("CriticalProgramError", ex)
        End Try

#If DEBUG Then
        Trace.WriteLine("BExExcelApplication.OpenQueryThreaded: <<" & lInitTime & " ::" & DateTime.Now.Ticks)
#End If

    End Sub

End Class
