' Sets the enabled state, visibility, pressed state and captions of one add-in command bar button,
' based on its Tag, the active workbook, the server connection and design mode. The method first
' checks whether the active workbook is a 3.x workbook. It then branches on the Tag into button
' groups: open, save, refresh, variables, tools, settings, messages, connection, help, design
' mode, control insertion and context menu. Labels are reloaded from BExAddInTexts only while the
' shared pLanguageChanged flag is set, except where a caption mirrors live state. Workbook and
' connection state are read from BExConnect and CommunicationFactory, and
' pToolbarNavigationSubMenuOpenCallerItemsFix is the only class field the method writes.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExMessage
Imports dramevel.bi.et.BExOpenSaveServices
Imports dramevel.bi.et.Communication

Partial Friend NotInheritable Class BExMenu

    ''' <summary>
    ''' Runs once per button and receives the current design-mode flag. iCommandBarButton is typed
    ''' Object, so Tag, Enabled, Visible, State and the text properties are resolved at run time.
    ''' Tag is compared against the cToolbarButton constants and the CMD names. A button whose Tag
    ''' matches no branch is left untouched.
    ''' </summary>
    Private Shared Sub UpdateCommandBarButton(ByVal iCommandBarButton As Object, ByVal iDesignMode As Boolean)

        Dim BExWorkbook As BExExcelApplication
        ' disableMenu becomes True only when the active workbook is flagged Is3xWorkbook. It is
        ' applied at the end of the save group, the design-mode toggle, the control-insertion
        ' group and the context-menu button, where it overrides every earlier result. The open,
        ' refresh, variables, tools, settings, messages, connection and help buttons never read
        ' it.
        Dim disableMenu As Boolean = False

        ' The whole update runs inside one Try. If an exception is raised part-way, the button
        ' properties written before that point keep their new values and the later ones keep their
        ' old values.
        Try
            ' The workbook is fetched once, before any Tag is looked at. A Nothing result leaves
            ' disableMenu False, so with no workbook the 3.x rule never forces a button off.
            BExWorkbook = BExConnect.BExWorkbook()

            If Not BExWorkbook Is Nothing Then
                ' Is3xWorkbook is read only through a non-Nothing workbook object. The flag it
                ' sets stays fixed for the rest of this call.
                If BExWorkbook.Is3xWorkbook Then
                    disableMenu = True
                End If
            End If

            ' Open group. Or does not short-circuit, so all four Tag comparisons are evaluated
            ' before the branch is chosen. The same holds for every multi-Tag condition below.
            If iCommandBarButton.Tag = cToolbarButtonOpen _
                            Or iCommandBarButton.Tag = CMD.OpenQuery.ToString() _
                            Or iCommandBarButton.Tag = CMD.OpenWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.OpenWorkbookDirectInput.ToString() Then

                ' Open commands depend only on design mode: disabled while it is on, enabled
                ' otherwise. No workbook or connection check applies to them.
                If iDesignMode = True Then
                    iCommandBarButton.Enabled = False
                Else
                    iCommandBarButton.Enabled = True
                End If

                If iCommandBarButton.Tag = cToolbarButtonOpen Then
                    ' Labels are reloaded only while pLanguageChanged is set. DescriptionText is
                    ' written first and then copied into TooltipText and Caption, so all three
                    ' match after a reload. Most branches below use this same three-line pattern.
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.Open()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = CMD.OpenQuery.ToString() Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.OpenQuery()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = CMD.OpenWorkbook.ToString() Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.OpenWorkbook()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = CMD.OpenWorkbookDirectInput.ToString() Then
                    ' The direct-input entry is shown when either local registry flag is set, or
                    ' when the server reports ANA_OPEN_WORKBOOK_DIRECT_INPUT with value "X". All
                    ' three checks run, because Or does not short-circuit.
                    If BExUtil.CheckRegistryFlag("DEBUG_FEATURE") _
                       Or BExUtil.CheckRegistryFlag("ANA_OPEN_WORKBOOK_DIRECT_INPUT") _
                       Or BExUtil.CheckServerFlag("ANA_OPEN_WORKBOOK_DIRECT_INPUT", "X") Then
                        iCommandBarButton.Visible = True
                    Else
                        iCommandBarButton.Visible = False
                        ' Hiding the entry also lowers the shared
                        ' pToolbarNavigationSubMenuOpenCallerItemsFix count by one, in each pass
                        ' that reaches this branch. The showing branch leaves the count as it is.
                        pToolbarNavigationSubMenuOpenCallerItemsFix = pToolbarNavigationSubMenuOpenCallerItemsFix - 1
                    End If

                End If

            ElseIf iCommandBarButton.Tag = cToolbarButtonSave _
                            Or iCommandBarButton.Tag = CMD.SaveNewWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.SaveExistingWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.SaveView.ToString() _
                            Or iCommandBarButton.Tag = CMD.AssignWorkbookToRole.ToString() _
                            Or iCommandBarButton.Tag = CMD.PersonalizeWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.RemovePersonalizedWorkbook.ToString() Then

                ' Save group. The workbook object is fetched only when Excel reports an active
                ' workbook name, and otherwise stays Nothing. The common gate below treats Nothing
                ' as "no workbook", which keeps later member reads on it from running.
                Dim BExWorkbookLocal As BExExcelApplication = Nothing
                If Not BExConnect.ActiveWorkbookName = "" Then
                    BExWorkbookLocal = BExConnect.BExWorkbook()
                End If

                ' WorkbookExists sets the starting enablement for every save command. The per-Tag
                ' checks below start from this value.
                If BExConnect.WorkbookExists Then
                    iCommandBarButton.Enabled = True
                Else
                    iCommandBarButton.Enabled = False
                End If
                If iCommandBarButton.Tag = cToolbarButtonSave Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.Save()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                    ' Save needs a connection that is not in deactivated mode. With no connection
                    ' object at all, the WorkbookExists result stands. Example: WorkbookExists
                    ' True with mode B4H5 leaves Save enabled, while Save As below is disabled in
                    ' that same mode.
                    If iCommandBarButton.Enabled Then
                        If Not CommunicationFactory.SAPConnection Is Nothing Then
                            If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                iCommandBarButton.Enabled = False
                            Else
                                iCommandBarButton.Enabled = True
                            End If
                        End If
                    End If

                ElseIf iCommandBarButton.Tag = CMD.SaveNewWorkbook.ToString() Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.SaveWorkbookAs()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                    ' Save As is stricter than Save: both deactivated mode and B4H5 mode disable
                    ' it.
                    If iCommandBarButton.Enabled Then
                        If Not CommunicationFactory.SAPConnection Is Nothing Then
                            If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Or CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeB4H5 Then
                                iCommandBarButton.Enabled = False
                            Else
                                iCommandBarButton.Enabled = True
                            End If
                        End If
                    End If

                ElseIf iCommandBarButton.Tag = CMD.SaveExistingWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.SaveView.ToString() _
                            Or iCommandBarButton.Tag = CMD.AssignWorkbookToRole.ToString() _
                            Or iCommandBarButton.Tag = CMD.PersonalizeWorkbook.ToString() _
                            Or iCommandBarButton.Tag = CMD.RemovePersonalizedWorkbook.ToString() Then

                    ' Common gate for the five workbook-bound commands. A missing connection or
                    ' workbook object disables them, and changeability is checked only if they are
                    ' still enabled. Nothing between here and the per-Tag checks sets Enabled to
                    ' True. So wherever the code below reads BExWorkbookLocal or SAPConnection
                    ' inside an Enabled check, both are non-Nothing.
                    If iCommandBarButton.Enabled Then
                        If CommunicationFactory.SAPConnection Is Nothing Or BExWorkbookLocal Is Nothing Then
                            iCommandBarButton.Enabled = False
                        End If

                        If iCommandBarButton.Enabled Then
                            If BExConnect.IsChangeable = False Then
                                iCommandBarButton.Enabled = False
                                ' A system that is not changeable disables the command and adds a
                                ' warning to the active workbook's message list. This happens on
                                ' every update of each of these five buttons while the system
                                ' stays in that state.
                                BExConnect.BExWorkbook().Messages.AddRenderMessage(BExAddInTexts.SystemIsNotSetToChangeable(), MessageType.Warning, "BExMenu", "127", "RSR_EXCEL_RUNTIME", True)
                            End If
                        End If
                    End If

                    If iCommandBarButton.Tag = CMD.SaveExistingWorkbook.ToString() Then
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.SaveWorkbook()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' This block runs only while the button is still enabled. When a connection
                        ' exists in any mode other than deactivated, it keeps Enabled at True. That
                        ' leaves the result of the WorkbookExists, workbook-object and changeability
                        ' checks above in place, and the 3.x rule at the end of the save group can
                        ' still disable the button.
                        If iCommandBarButton.Enabled AndAlso Not CommunicationFactory.SAPConnection Is Nothing Then
                            If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                iCommandBarButton.Enabled = False
                            Else
                                iCommandBarButton.Enabled = True
                            End If
                        End If
                    ElseIf iCommandBarButton.Tag = CMD.SaveView.ToString() Then
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.SaveView()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        If iCommandBarButton.Enabled Then
                            ' Save View also requires a server state on the workbook and an active
                            ' data provider.
                            If Not BExWorkbookLocal.ServerStateExists Or BExWorkbookLocal.ActiveDataProvider Is Nothing Then
                                iCommandBarButton.Enabled = False
                            End If
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                ' Like Save As, Save View is disabled in deactivated mode and in
                                ' B4H5 mode.
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Or CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeB4H5 Then
                                    iCommandBarButton.Enabled = False
                                Else
                                    iCommandBarButton.Enabled = True
                                End If
                            End If
                        End If
                    ElseIf iCommandBarButton.Tag = CMD.AssignWorkbookToRole.ToString() Then
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.AssignWorkbookToRole()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' Assign-to-role is made visible unconditionally. Unlike the
                        ' personalization commands, it has no registry switch.
                        iCommandBarButton.Visible = True

                        If Not iCommandBarButton.Visible Then
                            iCommandBarButton.Enabled = False
                        End If

                        ' Role assignment first needs a workbook that was loaded from the server.
                        ' It then asks the server through the virtual-server open/save services
                        ' provider. The connection's B4HANA mode is passed to the provider before
                        ' UserHasAssignedPFCGRoles runs, and a False answer disables the command.
                        If iCommandBarButton.Enabled Then
                            If Not BExWorkbookLocal.LoadedFromServer Then
                                iCommandBarButton.Enabled = False
                            End If
                            If iCommandBarButton.Enabled Then
                                Dim lOpenSaveServices As dramevel.bi.et.BExOpenSaveServices.IOSServicesProvider = _
                                dramevel.bi.et.BExOpenSaveServices.OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.OSDataProvTypeVirtualServer)
                                lOpenSaveServices.B4HANA = CommunicationFactory.SAPConnection.B4HanaMode
                                If lOpenSaveServices.UserHasAssignedPFCGRoles() = False Then
                                    iCommandBarButton.Enabled = False
                                End If
                            End If
                        End If

                    ElseIf iCommandBarButton.Tag = CMD.PersonalizeWorkbook.ToString() Then
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.PersonalizeWorkbook()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' Both personalization commands are shown only when the registry value
                        ' BONUS_FEATURE is exactly "X"; any other value hides them. A hidden
                        ' command is also disabled, so it cannot be invoked.
                        If BExConnect.RegistryGet("BONUS_FEATURE") = "X" Then
                            iCommandBarButton.Visible = True
                        Else
                            iCommandBarButton.Visible = False
                        End If

                        If Not iCommandBarButton.Visible Then
                            iCommandBarButton.Enabled = False
                        End If

                        If iCommandBarButton.Enabled Then
                            ' A visible personalization command still needs a workbook that was
                            ' loaded from the server.
                            If Not BExWorkbookLocal.LoadedFromServer Then
                                iCommandBarButton.Enabled = False
                            End If
                        End If
                    ElseIf iCommandBarButton.Tag = CMD.RemovePersonalizedWorkbook.ToString() Then
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.RemovePersonalizedWorkbook()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        If BExConnect.RegistryGet("BONUS_FEATURE") = "X" Then
                            iCommandBarButton.Visible = True
                        Else
                            iCommandBarButton.Visible = False
                        End If

                        If Not iCommandBarButton.Visible Then
                            iCommandBarButton.Enabled = False
                        End If

                        If iCommandBarButton.Enabled Then
                            ' Same server-origin rule as Personalize Workbook, so the add and
                            ' remove commands stay enabled or disabled together.
                            If Not BExWorkbookLocal.LoadedFromServer Then
                                iCommandBarButton.Enabled = False
                            End If
                        End If
                    End If
                End If

                ' The 3.x rule is applied last, so it overrides every save-specific result above.
                ' Exit Sub leaves the method at once; no statements follow the If chain in any
                ' case.
                If disableMenu Then
                    iCommandBarButton.Enabled = False
                    Exit Sub
                End If

            ElseIf iCommandBarButton.Tag = CMD.Refresh.ToString() _
                  Or iCommandBarButton.Tag = CMD.RefreshSub.ToString() _
                  Or iCommandBarButton.Tag = cToolbarButtonRefreshQuery Then

                ' This label is seen only while no workbook is open. Whenever a workbook object
                ' exists, the caption, description and tooltip are rewritten below from the toggle
                ' state on every pass, whatever pLanguageChanged says.
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.Refresh()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                'disable button, if no workbook is opened,
                Dim BExWorkbookLocal As BExExcelApplication = Nothing
                ' Enabled simply tracks whether a workbook object is available. Design mode has no
                ' effect on the refresh buttons.
                If Not BExConnect.ActiveWorkbookName = "" Then
                    BExWorkbookLocal = BExConnect.BExWorkbook()
                End If
                If BExWorkbookLocal Is Nothing Then
                    iCommandBarButton.Enabled = False
                Else
                    iCommandBarButton.Enabled = True
                End If

                'check toggle state
                If Not BExWorkbookLocal Is Nothing Then
                    ' The button works as a toggle. It shows pressed, with the pause caption, only
                    ' when the workbook synchronizes and at least one data provider has a server
                    ' state. Example: Synchronize True with no server state gives synchronized
                    ' False, so the button is up and labelled Refresh.
                    Dim synchronized As Boolean = BExWorkbookLocal.Synchronize
                    If Not BExWorkbookLocal.ServerStateExistsForADataProvider Then
                        synchronized = False
                    End If
                    If synchronized Then
                        iCommandBarButton.State = BExConnect.BExMsoButtonState.msoButtonDown
                        iCommandBarButton.Caption = BExAddInTexts.PauseAutomaticRefresh()
                    Else
                        iCommandBarButton.State = BExConnect.BExMsoButtonState.msoButtonUp
                        iCommandBarButton.Caption = BExAddInTexts.Refresh()
                    End If
                    iCommandBarButton.DescriptionText = iCommandBarButton.Caption
                    iCommandBarButton.TooltipText = iCommandBarButton.Caption
                End If

            ElseIf iCommandBarButton.Tag = CMD.RefreshVariables.ToString() _
             Or iCommandBarButton.Tag = cToolbarButtonRefreshVariables Then

                ' The variables button never changes its caption outside a language change,
                ' because it has no toggle state.
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.ChangeVariableValues
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                'disable button, if no workbook is opened or design mode is on
                Dim BExWorkbookLocal As BExExcelApplication = Nothing
                If Not BExConnect.ActiveWorkbookName = "" Then
                    BExWorkbookLocal = BExConnect.BExWorkbook()
                End If
                ' Change-variables needs a workbook object and design mode off. OrElse skips the
                ' design-mode test once the workbook is found missing.
                If BExWorkbookLocal Is Nothing OrElse iDesignMode Then
                    iCommandBarButton.Enabled = False
                Else
                    iCommandBarButton.Enabled = True
                End If

            ElseIf iCommandBarButton.Tag = cToolbarButtonTools Or iCommandBarButton.Tag = CMD.CreateNewQuery.ToString _
            Or iCommandBarButton.Tag = CMD.ChangeQuery.ToString Or iCommandBarButton.Tag = CMD.OpenBroadcaster.ToString _
            Or iCommandBarButton.Tag = CMD.OpenPlanningWorkbench.ToString Or iCommandBarButton.Tag = CMD.OpenReportDesigner.ToString _
            Or iCommandBarButton.Tag = CMD.OpenWebAnalyzer.ToString Or iCommandBarButton.Tag = CMD.CopySheet.ToString Then

                ' Select Case compares the run-time Tag against the tools constant and each CMD
                ' name, and only the matching Case runs.
                Select Case iCommandBarButton.Tag

                    Case cToolbarButtonTools
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.Tools()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If

                    Case CMD.CreateNewQuery.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.CreateNewQuery()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText

                        End If
                        ' This branch does not set Enabled before this check, so it reads whatever
                        ' the button already holds from earlier passes. A connection in
                        ' deactivated or B4H5 mode then disables it, any other mode enables it,
                        ' and with no connection object it is left as it is.
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated _
                                    Or CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeB4H5 Then
                                    iCommandBarButton.Enabled = False
                                Else
                                    iCommandBarButton.Enabled = True
                                End If
                            End If
                        End If

                    Case CMD.ChangeQuery.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.CreateNewQueryBasedOn()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' Change Query is switched through EnableMenuBarItem rather than the
                        ' Enabled property. The switch happens only when a connection object
                        ' exists, and deactivated mode turns the command off.
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                    EnableMenuBarItem(iCommandBarButton, False)
                                Else
                                    EnableMenuBarItem(iCommandBarButton, True)
                                End If
                            End If
                        End If

                        ' The workbook object is looked up again here, and only when an active
                        ' workbook name exists.
                        Dim BExWorkbookLocal As BExExcelApplication = Nothing
                        If Not BExConnect.ActiveWorkbookName = "" Then
                            BExWorkbookLocal = BExConnect.BExWorkbook()
                        End If
                        Dim changeableVarText As String = ""
                        ' Each AndAlso step guards the next, so the active item, the active cell's
                        ' data provider and its request are checked for Nothing before their
                        ' members are read. The command is offered only when the request's
                        ' temporary-query property is Disabled. In addition, either
                        ' isActiveANA_DESIGNMODE_OPT must be true, or the workbook must have a
                        ' server state and the cell's provider must be online.
                        If Not BExWorkbookLocal Is Nothing _
                            AndAlso Not BExWorkbookLocal.ActiveItem Is Nothing _
                            AndAlso Not BExWorkbookLocal.DataProviderForActiveCell() Is Nothing _
                            AndAlso Not BExWorkbookLocal.DataProviderForActiveCell.Request Is Nothing _
                            AndAlso BExWorkbookLocal.DataProviderForActiveCell.Request.Properties.TempQuery = BExProperties.BExTempQuery.Disabled _
                            AndAlso (BExUtil.isActiveANA_DESIGNMODE_OPT _
                            OrElse (BExWorkbookLocal.ServerStateExists AndAlso BExWorkbookLocal.DataProviderForActiveCell().Online)) Then

                            ' The caption defaults to the edit-query text. A query name whose
                            ' first character is "!" switches it to the create-new-based-on text.
                            ' Example: a name of "!Q1" yields CreateNewQueryBasedOn("!Q1").
                            changeableVarText = BExAddInTexts.EditQuery(BExWorkbookLocal.DataProviderForActiveCell().Query)
                            If Not BExWorkbookLocal.DataProviderForActiveCell.Query Is Nothing Then
                                If BExWorkbookLocal.DataProviderForActiveCell.Query.StartsWith("!") Then
                                    changeableVarText = BExAddInTexts.CreateNewQueryBasedOn(BExWorkbookLocal.DataProviderForActiveCell().Query)
                                End If
                            End If
                        End If
                        ' An empty text means the conditions above were not met, and the entry is
                        ' hidden. Otherwise caption, description and tooltip all take the computed
                        ' text, replacing the label set under pLanguageChanged.
                        If changeableVarText <> "" Then
                            VisibleMenuBarItem(iCommandBarButton, True)
                            iCommandBarButton.Caption = changeableVarText
                            iCommandBarButton.DescriptionText = changeableVarText
                            iCommandBarButton.TooltipText = changeableVarText
                        Else
                            VisibleMenuBarItem(iCommandBarButton, False)
                        End If
                    Case CMD.OpenBroadcaster.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.Broadcaster()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                    EnableMenuBarItem(iCommandBarButton, False)
                                Else
                                    EnableMenuBarItem(iCommandBarButton, True)
                                End If
                            End If
                        End If

                        ' Disable Broadcaster if no workbook is loaded or connected.
                        Dim BExWorkbookLocal As BExExcelApplication = Nothing
                        If Not BExConnect.ActiveWorkbookName = "" Then
                            BExWorkbookLocal = BExConnect.BExWorkbook()
                        End If
                        ' Broadcaster is disabled outright when there is no workbook object or no
                        ' live connection. With both present, it is enabled only when the workbook
                        ' was loaded from the server and the connection object is either absent or
                        ' not in deactivated mode. This result replaces the one from the mode
                        ' check just above.
                        If BExWorkbookLocal Is Nothing OrElse CommunicationFactory.Connected = False Then
                            iCommandBarButton.Enabled = False
                        Else
                            If BExWorkbookLocal.LoadedFromServer AndAlso (CommunicationFactory.SAPConnection Is Nothing OrElse CommunicationFactory.SAPConnection.B4HanaMode <> BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated) Then
                                EnableMenuBarItem(iCommandBarButton, True)
                            Else
                                EnableMenuBarItem(iCommandBarButton, False)
                            End If
                        End If

                    Case CMD.OpenPlanningWorkbench.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.PlanningWorkbench()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' Planning workbench, report designer and web analyzer follow one rule:
                        ' only a connection in deactivated mode disables them. A button that is
                        ' already disabled, or one with no connection object, keeps its current
                        ' Enabled value.
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                    iCommandBarButton.Enabled = False
                                Else
                                    iCommandBarButton.Enabled = True
                                End If
                            End If
                        End If
                    Case CMD.OpenReportDesigner.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.ReportDesigner()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                    iCommandBarButton.Enabled = False
                                Else
                                    iCommandBarButton.Enabled = True
                                End If
                            End If
                        End If
                    Case CMD.OpenWebAnalyzer.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.WebAnalyzer()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        If iCommandBarButton.Enabled Then
                            If Not CommunicationFactory.SAPConnection Is Nothing Then
                                If CommunicationFactory.SAPConnection.B4HanaMode = BExSAPConnection.B4HanaModeValues.B4HanaModeDeactivated Then
                                    iCommandBarButton.Enabled = False
                                Else
                                    iCommandBarButton.Enabled = True
                                End If
                            End If
                        End If
                    Case CMD.CopySheet.ToString
                        If pLanguageChanged Then
                            iCommandBarButton.DescriptionText = BExAddInTexts.CopySheet()
                            iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                            iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                        End If
                        ' Copy Sheet is hidden when there is no active workbook name or the
                        ' workbook is a 3.x workbook, and shown otherwise.
                        If Not BExConnect.ActiveWorkbookName = "" Then
                            'Is3xWorkbook
                            Dim lBEXWorkbook As BExExcelApplication = BExConnect.BExWorkbook
                            ' Is3xWorkbook is tested only on a non-Nothing workbook. When a
                            ' workbook name exists but no workbook object does, the command stays
                            ' visible.
                            If Not lBEXWorkbook Is Nothing AndAlso lBEXWorkbook.Is3xWorkbook Then
                                VisibleMenuBarItem(iCommandBarButton, False)
                            Else
                                VisibleMenuBarItem(iCommandBarButton, True)
                            End If
                            'End Is3xWorkbook

                        Else
                            VisibleMenuBarItem(iCommandBarButton, False)
                        End If

                        ' Before the sheet probe below, enablement follows design mode alone.
                        If iDesignMode Then
                            EnableMenuBarItem(iCommandBarButton, False)
                        Else
                            EnableMenuBarItem(iCommandBarButton, True)
                        End If


                        ' Indexing Worksheets by the active sheet's name throws when that sheet
                        ' cannot be found. It also throws when no workbook object is available,
                        ' because .Workbook is then read on Nothing. Any such exception disables
                        ' the button, and the empty With block serves only to perform that lookup.
                        Try
                            'try it if sheet to be copyied does not exist
                            With BExConnect.BExWorkbook.Workbook.Worksheets(BExConnect.BExWorkbook.Workbook.ActiveSheet.Name)
                                'not needed but needs to be tried if sheet is still there
                            End With
                        Catch ex As Exception
                            iCommandBarButton.enabled = False
                        End Try


                End Select

            ElseIf iCommandBarButton.Tag = CMD.GlobalSettings.ToString Or iCommandBarButton.Tag = cToolbarButtonGlobalSettings Then
                ' Global settings only get their label reloaded; this method never changes their
                ' enablement or visibility.
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.GlobalSettings()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

            ElseIf iCommandBarButton.Tag = CMD.DisplayMessages.ToString Then
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.DisplayMessages()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                ' Display Messages is enabled only when a workbook object exists and its message
                ' list is not empty. AndAlso keeps Messages from being read on Nothing.
                If Not BExConnect.BExWorkbook() Is Nothing AndAlso BExConnect.BExWorkbook().Messages.Count > 0 Then
                    iCommandBarButton.Enabled = True
                Else
                    iCommandBarButton.Enabled = False
                End If


            ElseIf iCommandBarButton.Tag = CMD.ConnectionDisConnect.ToString _
                    Or iCommandBarButton.Tag = cToolbarButtonConnectionConnected Then

                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.SystemInformation()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                'button State
                If CommunicationFactory.Connected Then
                    ' The system-information button is visible only while connected, and the
                    ' connect button below only while disconnected. Once both buttons are updated,
                    ' exactly one of the pair is shown.
                    iCommandBarButton.Visible = True
                Else
                    iCommandBarButton.Visible = False
                End If
            ElseIf iCommandBarButton.Tag = CMD.ConnectionConnect.ToString _
            Or iCommandBarButton.Tag = cToolbarButtonConnectionDisConnected Then
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.Connect()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If
                'button State
                If CommunicationFactory.Connected Then
                    iCommandBarButton.Visible = False
                Else
                    iCommandBarButton.Visible = True
                End If
            ElseIf iCommandBarButton.Tag = CMD.Help.ToString Or iCommandBarButton.Tag = CMD.About.ToString Or iCommandBarButton.Tag = cToolbarButtonAbout Then
                ' Help and About share the help text. DisplayAboutInfo, below, gets its own label.
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.Help()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If
            ElseIf iCommandBarButton.Tag = CMD.DisplayAboutInfo.ToString Then
                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.About()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

            ElseIf iCommandBarButton.Tag = CMD.ToggleDesignMode.ToString Or iCommandBarButton.Tag = cToolbarButtonToggleDesignMode Then

                ' The design-mode toggle shows pressed with the exit text while design mode is on,
                ' and up with the enter text otherwise. These texts are written on every pass, not
                ' only after a language change.
                If iDesignMode Then
                    iCommandBarButton.State = BExConnect.BExMsoButtonState.msoButtonDown
                    iCommandBarButton.DescriptionText = BExAddInTexts.ExitDesignMode()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                Else
                    iCommandBarButton.State = BExConnect.BExMsoButtonState.msoButtonUp
                    iCommandBarButton.DescriptionText = BExAddInTexts.DesignMode
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                ' The toggle is enabled only when a workbook exists, and the 3.x rule below can
                ' still disable it.
                If BExConnect.WorkbookExists Then
                    EnableMenuBarItem(iCommandBarButton, True)

                Else
                    EnableMenuBarItem(iCommandBarButton, False)
                End If
                ' For a 3.x workbook, design mode cannot be switched even when a workbook exists.
                If disableMenu Then
                    EnableMenuBarItem(iCommandBarButton, False)
                    Exit Sub
                End If

            ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlGrid _
                   Or iCommandBarButton.Tag = CMD.InsertControlGrid.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlNavigation _
                   Or iCommandBarButton.Tag = CMD.InsertControlNavigation.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlFilter _
                   Or iCommandBarButton.Tag = CMD.InsertControlFilter.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlCheckbox _
                   Or iCommandBarButton.Tag = CMD.InsertControlCheckBox.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlRadioButton _
                   Or iCommandBarButton.Tag = CMD.InsertControlRadioButton.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlDropdown _
                   Or iCommandBarButton.Tag = CMD.InsertControlDropdown.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlConditions _
                   Or iCommandBarButton.Tag = CMD.InsertControlConditions.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlExceptions _
                   Or iCommandBarButton.Tag = CMD.InsertControlExceptions.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlMessages _
                   Or iCommandBarButton.Tag = CMD.InsertControlMessages.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlButton _
                   Or iCommandBarButton.Tag = CMD.InsertControlButton.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonInsertControlText _
                   Or iCommandBarButton.Tag = CMD.InsertControlText.ToString _
                   Or iCommandBarButton.Tag = cToolbarButtonWorkbookProperties _
                   Or iCommandBarButton.Tag = CMD.WorkbookProperties.ToString _
                    Then

                ' All control-insertion commands and workbook settings are enabled only when a
                ' workbook exists. The per-Tag blocks below only reload labels, and paired toolbar
                ' constants and CMD names share one block each.
                If BExConnect.WorkbookExists Then
                    EnableMenuBarItem(iCommandBarButton, True)
                Else
                    EnableMenuBarItem(iCommandBarButton, False)
                End If

                If iCommandBarButton.Tag = cToolbarButtonInsertControlGrid _
                Or iCommandBarButton.Tag = CMD.InsertControlGrid.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertAnAnalysisGrid()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlNavigation _
                Or iCommandBarButton.Tag = CMD.InsertControlNavigation.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertNavigationPane()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlFilter _
                Or iCommandBarButton.Tag = CMD.InsertControlFilter.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertListOfFilters()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlCheckbox _
                Or iCommandBarButton.Tag = CMD.InsertControlCheckBox.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertCheckboxGroup()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlRadioButton _
                Or iCommandBarButton.Tag = CMD.InsertControlRadioButton.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertRadioButtonGroup()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlDropdown _
                Or iCommandBarButton.Tag = CMD.InsertControlDropdown.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertDropDownBox()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlConditions _
                Or iCommandBarButton.Tag = CMD.InsertControlConditions.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertListOfConditions()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlExceptions _
                Or iCommandBarButton.Tag = CMD.InsertControlExceptions.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertListofExceptions()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlMessages _
                Or iCommandBarButton.Tag = CMD.InsertControlMessages.ToString Then

                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertMessages()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlButton _
                Or iCommandBarButton.Tag = CMD.InsertControlButton.ToString Then

                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertButton()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If
                ElseIf iCommandBarButton.Tag = cToolbarButtonInsertControlText _
                Or iCommandBarButton.Tag = CMD.InsertControlText.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.InsertText()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If

                ElseIf iCommandBarButton.Tag = cToolbarButtonWorkbookProperties _
                Or iCommandBarButton.Tag = CMD.WorkbookProperties.ToString Then
                    If pLanguageChanged Then
                        iCommandBarButton.DescriptionText = BExAddInTexts.WorkbookSettings()
                        iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                        iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                    End If

                End If

                ' As in the save group, the 3.x rule runs after the per-Tag blocks, so it
                ' overrides the WorkbookExists result for every insertion command.
                If disableMenu Then
                    EnableMenuBarItem(iCommandBarButton, False)
                    Exit Sub
                End If

            ElseIf iCommandBarButton.Tag = CMD.ContextMenuForSelectedCell.ToString Then

                If pLanguageChanged Then
                    iCommandBarButton.DescriptionText = BExAddInTexts.ContextMenuforSelectedCell()
                    iCommandBarButton.TooltipText = iCommandBarButton.DescriptionText
                    iCommandBarButton.Caption = iCommandBarButton.DescriptionText
                End If

                ' The context-menu command needs a workbook object, which is fetched only when an
                ' active workbook name exists. The 3.x rule below still overrides it.
                Dim BExWorkbookLocal As BExExcelApplication = Nothing
                If Not BExConnect.ActiveWorkbookName = "" Then
                    BExWorkbookLocal = BExConnect.BExWorkbook()
                End If
                If BExWorkbookLocal Is Nothing Then
                    iCommandBarButton.Enabled = False
                Else
                    iCommandBarButton.Enabled = True
                End If
                If disableMenu Then
                    iCommandBarButton.Enabled = False
                    Exit Sub
                End If

            End If

        Catch ex As AccessViolationException
            ' Only AccessViolationException is caught here; any other exception from the
            ' late-bound calls above goes to the caller. On this path, the button's Tag and the
            ' stack trace are written to the trace output.
            Trace.Write("UpdateCommandBarButton Exception occured" + iCommandBarButton.Tag)
            Trace.WriteLine("BExMenu.UpdateCommandBarButton : ------------ " & ex.StackTrace())
            ' GC.Collect followed by WaitForPendingFinalizers makes pending finalizers run before
            ' the method returns.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Try

    End Sub

End Class
