' Runs a configured workbook macro after each refresh and wraps every render with setup and
' teardown of the host Excel application. BeforeRenderCommon saves the Interactive, ScreenUpdating
' and EnableEvents settings and the add-in flag into fields, then turns them off and prepares
' sheets and styles. AfterRenderCommon sizes ranges, raises the WrapText, AfterAutofit,
' ProtectSheet and CodeGeneration events, and restores those saved fields, so the two must run as
' a pair and in that order. CallExit runs the macro once per grid item and reports the total macro
' time in seconds. Disposal detaches event handlers and releases the drag-and-drop processor and
' the workbook.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.shared
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer
Imports dramevel.bi.et.common
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.gen
Imports dramevel.bi.et.localformularparser
Imports dramevel.bi.et.visualization
Imports dramevel.bi.et.thememanagement
Imports Microsoft.Win32


Partial Public Class BExExcelApplication
    Inherits BExApplication

    ''' <summary>
    ''' Raised near the end of AfterRenderCommon, only when the registry allows programmatic access
    ''' to the VBA project or when reading that setting is denied.
    ''' </summary>
    Public Event CodeGeneration As CodeGenerationEventHandler

    ''' <summary>
    ''' Raised between the two autofit passes unless the NoWrap property is set.
    ''' </summary>
    Public Event WrapText As WrapTextEventHandler
    ''' <summary>
    ''' Raised after the second autofit pass and EnsureColumnWidth, so handlers see final column
    ''' widths.
    ''' </summary>
    Public Event AfterAutofit As AfterAutofitEventHandler

    ' Addin-Handling vor und nach dem Rendern


    Protected Overrides Function CallExit() As Decimal
        ' For each grid item that has a data provider, runs the macro named in ExitMacroOnRefresh
        ' with the provider name, the item range and the item name, and returns the summed run
        ' time in seconds. Example: two calls of 15,000,000 and 5,000,000 ticks give stat
        ' 20,000,000 and a result of 2.
        Dim script As String = ""
        Dim App_WB As String = ""
        Dim item As BExItem
        Dim gitem As BExExcelItem
        Dim tmeasure As Double = 0.0
        Dim stat As Double = 0.0
        For Each item In Items
            If TypeOf (item) Is BExItemGrid Then
                gitem = CType(item, BExExcelItem)
                If Not gitem.DataProvider Is Nothing Then
                    ' Surrounding blanks are trimmed, so a setting made only of spaces counts as
                    ' no macro.
                    script = Trim(gitem.Application.Properties.ExitMacroOnRefresh)
                    Try
                        If script <> "" Then
                            ' With this user setting on, only a trace line is written; Exit Try
                            ' still lets the Protect call below run for the item.
                            If BExUserSettings.DoNotRunExitMacros Then
                                Trace.WriteLine("Not Calling Macro " + script + " in Workbook " & gitem.Application.Workbook.Name & " with DP " & gitem.DataProvider.Name & " in Range " & gitem.Range.Address & " for name " & gitem.Name)
                                Exit Try
                            End If
                            Unprotect()
                            App_WB = gitem.Application.Workbook.Name
                            ' Single quotes are doubled because the name is enclosed in quotes in
                            ' the Run reference, e.g. Q1's.xlsm becomes 'Q1''s.xlsm'!Macro.
                            App_WB = App_WB.Replace("'", "''")

                            tmeasure = Now.Ticks

                            ' The current value is saved and put back right after the macro, so
                            ' the registry switch below suppresses redraw only while the macro
                            ' runs.
                            Dim screenupdate As Boolean = BExConnect.ExcelApplication.ScreenUpdating
                            If BExConnect.ExcelApplication.version >= 15 Then
                                If BExRegistryServices.registryEntry("SAP.BusinessExplorer.Analyzer", "ANA_DISABLE_SCRUPDATE", False) = "X" Then
                                    BExConnect.ExcelApplication.ScreenUpdating = False
                                End If
                            End If

                            BExConnect.ExcelApplication.Run("'" + App_WB + "'!" + script, _
                                                                gitem.DataProvider.Name, gitem.Range, gitem.Name)
                            BExConnect.ExcelApplication.ScreenUpdating = screenupdate
                            tmeasure = Now.Ticks - tmeasure
                            stat = stat + tmeasure
                            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 converts
                            ' the elapsed time to seconds.
                            AddStatisticInfo1(api.BExApplication.BExStatisticEventID.ExcelRuntime, api.BExApplication.BExStatisticHandleType.Item, _
                                                     tmeasure / 10000000, gitem.Name, gitem.Handle, 0)
                            Trace.WriteLine("Calling Macro " + script + " in Workbook " & gitem.Application.Workbook.Name & " with DP " & gitem.DataProvider.Name & " in Range " & gitem.Range.Address & " for name " & gitem.Name & ": " & CDec(tmeasure / 10000000))
                        End If

                    Catch exc As System.Runtime.InteropServices.COMException
                        Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
                        Trace.WriteLine(exc.ErrorCode)
                        Trace.WriteLine(exc.Message)
                        Trace.WriteLine(exc.StackTrace)
                        ' Only these two error codes produce a render message; any other COM error
                        ' code is traced and skipped.
                        If exc.ErrorCode = &H800A03EC Then  'VBA-Exception for missing macro
                            gitem.Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" + script + "' is not found in the workbook", _
                                                    BExMessage.MessageType.Error, _
                                                    "BexItemGrid : CallExitSAPBEXonrefresh", "119", "RSR_EXCEL_RUNTIME", True, script, "", "", "")
                        ElseIf exc.ErrorCode = &H80020005 Then 'VBA-Expection for wrong macro parameters
                            gitem.Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" + script + "' does not have the correct signature", _
                                                    BExMessage.MessageType.Error, _
                                                    "BexItemGrid : CallExitSAPBEXonrefresh", "120", "RSR_EXCEL_RUNTIME", True, script, "", "", "")
                        End If


                    Catch exc As System.Reflection.TargetParameterCountException
                        ' A macro that takes just two parameters is retried without the item name;
                        ' if the retry also fails, the failure is reported as a signature problem.
                        Try
                            BExConnect.ExcelApplication.Run("'" + App_WB + "'!" + script, _
                                                            gitem.DataProvider.Name, gitem.Range)

                        Catch exc2 As Exception
                            gitem.Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" + script + "' does not have the correct signature", _
                                                        BExMessage.MessageType.Error, _
                                                        "BexItemGrid : CallExitSAPBEXonrefresh", "120", "RSR_EXCEL_RUNTIME", True, script, "", "", "")
                            Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
                            Trace.WriteLine(exc.Message)
                            Trace.WriteLine(exc.StackTrace)
                        End Try


                    Catch exc As NullReferenceException
                        ' Null references are traced and swallowed, so the loop goes on with the
                        ' next item.
                        Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
                        Trace.WriteLine(exc.ToString())
                        Trace.WriteLine(exc.Message)
                        Trace.WriteLine(exc.StackTrace)

                    Catch exc As Exception
                        Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
                        Trace.WriteLine(exc.Message)
                        Trace.WriteLine(exc.StackTrace)
                        ' Any other failure is wrapped and rethrown, which ends the loop before
                        ' Protect and AdoptWorkbookTitle run.
                        Throw New Exception("CriticalProgramError", exc)

                    End Try
                    ' Protection is reapplied for every grid item with a data provider, whether or
                    ' not a macro ran.
                    Protect(True, True)
                End If
            End If
        Next
        ' The title shapes are refreshed once, after all macros have run and could have changed
        ' the header cells.
        AdoptWorkbookTitle()
        Return stat / 10000000
    End Function

    ''' <summary>
    ''' For each sheet with a shape named TextQueryTitle, copies F1, or E1 when F1 is empty, into
    ''' the shape as bold 14-point text. newTitle lives outside the loop, so a sheet with both cells
    ''' empty gets the title taken from an earlier sheet, or an empty string.
    ''' </summary>
    Private Sub AdoptWorkbookTitle()
        Dim newTitle As String = ""
        Try
            For Each osheet In workbook.Worksheets
                Dim oshape As Object = Nothing
                Try
                    ' Looking up a missing shape throws; the exception is swallowed so oshape
                    ' stays Nothing and the sheet is skipped.
                    oshape = osheet.Shapes("TextQueryTitle")
                Catch exc As Exception
                End Try
                If oshape IsNot Nothing Then
                    If osheet.Range("F1").Value IsNot Nothing Then
                        newTitle = osheet.Range("F1").Value.ToString()
                    ElseIf osheet.Range("E1").Value IsNot Nothing Then
                        newTitle = osheet.Range("E1").Value.ToString()
                    End If
                    oshape.DrawingObject.Text = newTitle
                    oshape.DrawingObject.Font.Size = 14
                    oshape.DrawingObject.Font.Bold = True

                End If
            Next

        Catch COMexc As COMException
            'object does not exist
        Catch exc As Exception
        End Try
    End Sub

    Protected Sub BeforeRenderCommon()
        Try
            ' An add-in workbook is switched to a normal workbook for rendering; pWasAddin lets
            ' AfterRenderCommon switch it back.
            If workbook.isAddin Then
                pWasAddin = True
                workbook.isAddin = False
            End If

            pInteractive = BExConnect.ExcelApplication.Interactive
            Try
                ' A COM failure here is tolerated; the saved pInteractive is still restored after
                ' the render.
                BExConnect.ExcelApplication.Interactive = False
            Catch exc1 As System.Runtime.InteropServices.COMException
                'The following fix is for KB 1514646
                'The KB states that the problem is, because ExcelApiPop is called more than onece for the press of a botton/element
                'As long as this error occurs, we accept it
            End Try

            pScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
            BExConnect.ExcelApplication.ScreenUpdating = False
            pEnableEvents = BExConnect.ExcelApplication.EnableEvents
            BExConnect.EnableEvents = False
            ' The sheet state stored here is put back by RestoreSheetState in AfterRenderCommon.
            InitializeAndStoreSheetState()
            Try
                BExConnect.ExcelApplication.DisplayAlerts = False
            Catch exc1 As System.Runtime.InteropServices.COMException
                'The following fix is for KB 1514646
                'The KB states that the problem is, because ExcelApiPop is called more than onece for the press of a botton/element
                'As long as this error occurs, we accept it
            End Try

            ' Sheets are unprotected before deleted items are cleared and the repository sheet is
            ' attached, since both change workbook content.
            Unprotect()
            ClearDeletedItems()
            AttachRepositorySheet(False)
            If Not pAreStylesApplied Then
                EnsureStyle()
            End If
            ' All workbook windows are made visible, including those of a workbook that was an
            ' add-in.
            For Each window In workbook.windows
                window.visible = True
            Next
            OnThemeChanged()
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            ' The rethrown exception carries no inner exception; the details are only in the
            ' trace.
            Throw New Exception("BExExcelApplication.BExBeforeRender")
        End Try
    End Sub

    Protected Sub AfterRenderCommon()
        ' Undoes BeforeRenderCommon: clears items deleted during the render, lays out ranges,
        ' raises the layout events, applies protection, and restores the application settings
        ' saved before rendering.
        ClearDeletedItems()
        RestoreSheetState()
        ' Autofit runs before and after the WrapText handlers so sizes reflect any wrapping they
        ' apply.
        AutofitRanges()
        If Not Properties.NoWrap Then
            RaiseEvent WrapText()
        End If
        AutofitRanges()
        EnsureColumnWidth()
        RaiseEvent AfterAutofit()
        RestoreSheetState()
        ' Cleanup of unused shapes and names and of add-in link paths runs only in repair mode.
        If BExUserSettings.RepairMode Then
            DeleteObsoleteShapes()
            DeleteObsoleteNames()
            AdjustUpdateLinks()
        End If
        RaiseEvent ProtectSheet()
        Try
            BExConnect.ExcelApplication.EnableEvents = pEnableEvents
        Catch exc As System.Runtime.InteropServices.COMException
            'The following fix is for KB 1514646
            'The KB states that the problem is, because ExcelApiPop is called more than onece for the press of a botton/element
            'As long as this error occurs, we accept it
            Trace.WriteLine("BExExcelApplication.AfterRender: " + exc.Message)
        End Try
        Try
            'check if macro acess is disabled
            Using oRegistryKey_GPO As RegistryKey = Registry.CurrentUser.OpenSubKey(pRegExcelTrustVBASetting_GPO)
                Using oRegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey(pRegExcelTrustVBASetting)
                    ' The group policy key takes precedence: when it holds accessvbom, the user
                    ' key is not consulted at all.
                    If oRegistryKey_GPO IsNot Nothing AndAlso oRegistryKey_GPO.GetValue("accessvbom") IsNot Nothing Then
                        ' Equals(1) matches only a numeric value of 1, as a registry DWORD is
                        ' returned; a string "1" would not match.
                        If oRegistryKey_GPO.GetValue("accessvbom").Equals(1) Then
                            RaiseEvent CodeGeneration()
                        End If
                    ElseIf oRegistryKey IsNot Nothing AndAlso oRegistryKey.GetValue("AccessVBOM") IsNot Nothing Then
                        If oRegistryKey.GetValue("AccessVBOM").Equals(1) Then
                            RaiseEvent CodeGeneration()
                        End If
                    End If
                End Using
            End Using
        Catch ex As UnauthorizedAccessException
            ' When the registry cannot be read, code generation still runs.
            Trace.WriteLine("BExExcelApplication.RegistryGet: System.UnauthorizedAccessException" + ex.Message)
            RaiseEvent CodeGeneration()
        Catch ex As Exception
            ' Any other read failure skips code generation.
            Trace.WriteLine("BExExcelApplication.RegistryGet: " + ex.Message)
        End Try
        If Properties.ProtectWB Then
            Protect(False, True)
        End If

        SetDirty()
        Try
            BExConnect.ExcelApplication.Interactive = pInteractive
        Catch exc As System.Runtime.InteropServices.COMException
            'The following fix is for KB 1514646
            'The KB states that the problem is, because ExcelApiPop is called more than onece for the press of a botton/element
            'As long as this error occurs, we accept it
        End Try

        ' Interactive is restored before this call and ScreenUpdating only after it, so the call
        ' runs without redraw.
        UpdateOptimizeStorageFromServer()

        Try
            BExConnect.ExcelApplication.ScreenUpdating = pScreenUpdating
        Catch exc As System.Runtime.InteropServices.COMException
            'The following fix is for KB 1514646
            'The KB states that the problem is, because ExcelApiPop is called more than onece for the press of a botton/element
            'As long as this error occurs, we accept it
        End Try

        ' The add-in flag is restored last, after all other render settings are back.
        If pWasAddin Then
            pWasAddin = False
            workbook.isAddin = True
        End If
    End Sub

    ''' <summary>
    ''' Friend entry points that let other classes in the assembly trigger the protected render
    ''' steps.
    ''' </summary>
    Friend Sub LocalBeforeRender()
        BeforeRenderCommon()
    End Sub

    Friend Sub LocalAfterRender()
        AfterRenderCommon()
    End Sub

    Public Sub DeleteObsoleteShapes()
        BExShape.DeleteObsoleteShapes(workbook)
    End Sub

    ''' <summary>
    ''' Detaches the connection and drag-and-drop handlers so those events no longer reach this
    ''' instance, then clears references before announcing disposal.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        MyBase.OnDispose()
        RemoveHandler CommunicationFactory.MainConnectionChanged, AddressOf CommunicationFactory_MainConnectionChanged
        RemoveHandler pAppProps.DragAndDropChanged, AddressOf pAppProps_DragDropChanged
        pAppProps = Nothing
        If Not (pDragAndDropProcessor Is Nothing) Then
            pDragAndDropProcessor.Dispose()
            pDragAndDropProcessor = Nothing
        End If
        pWorkbook = Nothing
        RaiseEvent ApplicationDisposed(Me)
    End Sub

    Protected Overrides Sub OnThemeChanged()
        ' Theme handling is skipped during construction and when no theme name is set.
        If Not pConstructed Then
            Exit Sub
        End If
        If Properties.Theme = "" Then
            Exit Sub
        End If
        EnsureStyle()
        ' ThemesChangeOnly adds only styles the workbook lacks, Enabled rewrites all styles from
        ' the theme, and any other mode stops after EnsureStyle.
        Select Case Properties.StyleUpdateMode
            Case BExApplicationProperties.BExStyleUpdateMode.ThemesChangeOnly
                AddMissingStylesFromTheme()
            Case BExApplicationProperties.BExStyleUpdateMode.Enabled
                UpdateStylesFromTheme()
        End Select

    End Sub

    Private Sub AddMissingStylesFromTheme()
        ' Each style the workbook already defines is removed from this list, leaving only the
        ' styles to create from the theme.
        Dim missingStyles = StyleList
        Dim lworkbook = workbook
        For Each xlStyle In lworkbook.Styles
            Dim bexstyle = Me.Style(xlStyle.Name)
            If missingStyles.Contains(bexstyle) Then
                missingStyles.Remove(bexstyle)
            End If
        Next
        For Each bexstyle In missingStyles
            UpdateStyleFromTheme(bexstyle, lworkbook.Styles, lworkbook.Colors)
        Next

    End Sub

    ''' <summary>
    ''' Repoints workbook links to BExAnalyzer.xla at the copy of that add-in currently loaded in
    ''' Excel when the stored path differs; COM errors are traced and ignored.
    ''' </summary>
    Private Sub AdjustUpdateLinks()
        Try
            Dim odummy, oentry, owb As Object
            odummy = workbook.LinkSources(cxlExcelLinks)
            If Not odummy Is Nothing Then
                For Each oentry In odummy
                    ' InStr returns the match position, and any nonzero position counts as True.
                    If InStr(oentry, "BExAnalyzer.xla") Then
                        owb = BExConnect.ExcelApplication.Workbooks("BExAnalyzer.xla")
                        If owb.FullName <> oentry Then
                            ' Link type 1 is the Excel link type, matching the cxlExcelLinks
                            ' sources enumerated above.
                            workbook.ChangeLink(oentry, "BExAnalyzer.xla", 1)
                        End If
                    End If
                Next
            End If
        Catch exc As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExExcelApplication.AdjustUpdateLinks")
            BExExcelTraceListener.WriteExceptionToTrace(exc)
        End Try
    End Sub

End Class
