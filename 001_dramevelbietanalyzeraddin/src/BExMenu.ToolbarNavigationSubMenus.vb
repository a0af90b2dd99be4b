' Builds the popup menus behind the navigation toolbar's About, Open, Save, Refresh and Tools
' entries. Each menu is a temporary Excel command bar that is rebuilt on every request and shown
' at the mouse cursor. Each Create method first deletes any previous bar of its name, then adds a
' fresh popup, fills it through AddCommandBarButton and calls ShowPopup. The Open, Save, Refresh
' and Tools menus also pass each plain button to UpdateCommandBarButton with the caller's
' design-mode flag before showing. The Open menu appends the local query history and keeps a count
' of its fixed items in pToolbarNavigationSubMenuOpenCallerItemsFix.
Imports dramevel.bi.et.analyzer.api.common
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExSharedImageList
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.addin.BExConnect

#If Not __BDP And Not __PBE Then
Partial Friend NotInheritable Class BExMenu

#Region "Object model - creating the menus"

#Region "toolbar menu"

#Region "special submenus with dynamic content (using shared commandbars)"
    ''' <summary>
    ''' Builds the About menu. Unlike the other menus it takes no design-mode flag and has no
    ''' UpdateCommandBarButton pass, so its buttons are shown exactly as AddCommandBarButton creates
    ''' them.
    ''' </summary>
    Private Shared Sub CreateToolbarNavigationAboutSubMenu()
        ' The old bar is looked up by its constant name rather than through the stored reference.
        ' Catching ArgumentException lets the rebuild go on when that lookup fails, for example
        ' when no bar of that name exists any more.
        If Not pToolbarNavigationSubMenuAbout Is Nothing Then
            Try
                ExcelApplication.CommandBars(cToolbarNavigationSubMenuAbout).Delete()
            Catch ex As ArgumentException
            End Try
        End If
        ' msoBarPopup makes the bar a context-style popup that only appears through ShowPopup.
        ' Temporary:=True keeps Excel from persisting it between sessions, which fits a menu that
        ' is rebuilt on every call.
        pToolbarNavigationSubMenuAbout = ExcelApplication.CommandBars.Add(name:=cToolbarNavigationSubMenuAbout, Position:=BExMsoBarPosition.msoBarPopup, Temporary:=True)

        '' About General Link Entries

        AddCommandBarButton(pToolbarNavigationSubMenuAbout, CMD.Help.ToString(), BExAddInTexts.Help, CMD.Help.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuAbout, CMD.DisplayAboutInfo.ToString(), BExAddInTexts.About, CMD.DisplayAboutInfo.ToString(), False, 1, True)
        ' Screen coordinates of the cursor place the menu where the user just clicked.
        pToolbarNavigationSubMenuAbout.ShowPopup(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Builds the Open menu from three fixed entries followed by one entry per local history item.
    ''' The idesignMode flag is forwarded to UpdateCommandBarButton.
    ''' </summary>
    Private Shared Sub CreateToolbarNavigationOpenSubMenu(ByVal idesignMode As Boolean)
        Dim lControl As Object 'CommandBarControl
        Dim lControlCount As Integer
        If Not pToolbarNavigationSubMenuOpen Is Nothing Then
            Try
                ExcelApplication.CommandBars(cToolbarNavigationSubMenuOpen).Delete()
            Catch ex As ArgumentException
            End Try
        End If
        pToolbarNavigationSubMenuOpen = ExcelApplication.CommandBars.Add(name:=cToolbarNavigationSubMenuOpen, Position:=BExMsoBarPosition.msoBarPopup, Temporary:=True)
        '' Open Linkentries
        AddCommandBarButton(pToolbarNavigationSubMenuOpen, CMD.OpenQuery.ToString(), BExAddInTexts.OpenQuery, BExImage.Open_Query, CMD.OpenQuery.ToString(), False, 1)
        AddCommandBarButton(pToolbarNavigationSubMenuOpen, CMD.OpenWorkbook.ToString(), BExAddInTexts.OpenWorkbook, BExImage.Open_Workbook, CMD.OpenWorkbook.ToString(), False, 1)
        AddCommandBarButton(pToolbarNavigationSubMenuOpen, CMD.OpenWorkbookDirectInput.ToString(), "Open Workbook Direct Input", BExImage.Open_Workbook, CMD.OpenWorkbookDirectInput.ToString(), False, 4)

        pToolbarNavigationSubMenuOpenCallerItemsFix = GetCommandBarItems(pToolbarNavigationSubMenuOpen, True) ' alle Controls vor Einträgen aus Lokaler History ermitteln/loggen

        ' This pass runs before the history loop, so history entries are never passed through
        ' UpdateCommandBarButton; only the fixed buttons are.
        For lControlCount = 1 To pToolbarNavigationSubMenuOpen.Controls.Count
            lControl = pToolbarNavigationSubMenuOpen.Controls(lControlCount)
            If lControl.Type = BExConnect.BExMsoControlType.msoControlButton Then
                UpdateCommandBarButton(lControl, idesignMode)
            End If
        Next
        ' Only the first history entry is added with this argument True. According to the comment
        ' at the increment, that adds a separator between the fixed and the history part.
        Dim first As Boolean = True

        ' Entries appear in QueryHistory order. With an empty history the menu keeps only the
        ' fixed buttons, and the fixed-item count stays as captured.
        For Each lQueryDescription As QueryDescription In BExUserSettings.QueryHistory
            Dim lMenuText As String
            If BExUserSettings.DisplaySystemNameInLocalHistory Then
                If Not lQueryDescription.SystemID Is Nothing Then
                    ' For example, Text "Sales" with SystemID "P01" is shown as "Sales (P01)". A
                    ' missing SystemID falls back to the bare text.
                    lMenuText = lQueryDescription.Text & " (" & lQueryDescription.SystemID & ")"
                Else
                    lMenuText = lQueryDescription.Text  'this should never happen. Fallback to anything happy 
                End If
            Else
                lMenuText = lQueryDescription.Text
            End If
            Dim lImage As BExImage
            ' Chooses the entry's icon from its query type: queries and workbooks use the matching
            ' open icons, and templates use the save-template icon.
            Select Case lQueryDescription.QueryType
                Case QueryType.Query
                    lImage = BExImage.Open_Query
                Case QueryType.Workbook
                    lImage = BExImage.Open_Workbook
                Case QueryType.ad_hoc_query
                    ' CompId is tested for Nothing first because StartsWith on Nothing would
                    ' throw. Ad hoc entries whose id begins with "!!I" get the group icon; all
                    ' other ad hoc entries get the bookmark icon.
                    If (lQueryDescription.CompId IsNot Nothing) AndAlso lQueryDescription.CompId.StartsWith("!!I") Then  'Sonderbehandlung für Redepository-Berichte
                        lImage = BExImage.Open_group
                    Else
                        lImage = BExImage.BookMark_Menu
                    End If
                Case QueryType.WorkbookTemplate
                    lImage = BExImage.Save_Workbook_Template
            End Select
            ' Every history entry runs the same OpenFromHistory command. The entries differ in the
            ' GenUniId passed as the first argument.
            AddCommandBarButton(pToolbarNavigationSubMenuOpen, lQueryDescription.GenUniId, lMenuText, lImage, CMD.OpenFromHistory.ToString(), first, 1)
            If first Then
                ' This runs once at most, on the first history entry, so the stored count grows by
                ' exactly one when any history exists.
                pToolbarNavigationSubMenuOpenCallerItemsFix += 1    ' wir haben einen Trenner hinzugefügt, also muss die Anzahl der statischen Items im Open - Subitem angepasst werden
            End If
            first = False
        Next
        pToolbarNavigationSubMenuOpen.ShowPopup(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Builds the Save menu from a fixed list of six buttons with no conditions. The flag is
    ''' forwarded to UpdateCommandBarButton.
    ''' </summary>
    Private Shared Sub CreateToolbarNavigationSaveSubMenu(ByVal iDesignMode As Boolean)
        Dim lControl As Object 'CommandBarControl
        Dim lControlCount As Integer
        If Not pToolbarNavigationSubMenuSave Is Nothing Then
            Try
                ExcelApplication.CommandBars(cToolbarNavigationSubMenuSave).Delete()
            Catch ex As ArgumentException
            End Try
        End If
        pToolbarNavigationSubMenuSave = ExcelApplication.CommandBars.Add(name:=cToolbarNavigationSubMenuSave, Position:=BExMsoBarPosition.msoBarPopup, Temporary:=True)

        '' Save Entries

        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.SaveExistingWorkbook.ToString(), BExAddInTexts.SaveWorkbook, BExImage.Save_Workbook, CMD.SaveExistingWorkbook.ToString(), False, 1)
        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.SaveNewWorkbook.ToString(), BExAddInTexts.SaveWorkbookAs, BExImage.Save_Workbook_As, CMD.SaveNewWorkbook.ToString(), False, 1)
        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.SaveView.ToString(), BExAddInTexts.SaveView, CMD.SaveView.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.AssignWorkbookToRole.ToString(), BExAddInTexts.AssignWorkbookToRole, CMD.AssignWorkbookToRole.ToString(), True, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.PersonalizeWorkbook.ToString(), BExAddInTexts.PersonalizeWorkbook, CMD.PersonalizeWorkbook.ToString(), True, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuSave, CMD.RemovePersonalizedWorkbook.ToString(), BExAddInTexts.RemovePersonalizedWorkbook, CMD.RemovePersonalizedWorkbook.ToString(), False, 1, True)

        For lControlCount = 1 To pToolbarNavigationSubMenuSave.Controls.Count
            lControl = pToolbarNavigationSubMenuSave.Controls(lControlCount)
            If lControl.Type = BExConnect.BExMsoControlType.msoControlButton Then
                UpdateCommandBarButton(lControl, iDesignMode)
            End If
        Next

        pToolbarNavigationSubMenuSave.ShowPopup(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Builds the Refresh menu. Its entries depend on the server state of the workbook returned by
    ''' BExWorkbook and on the data provider under the active cell.
    ''' </summary>
    Private Shared Sub CreateToolbarNavigationRefreshSubMenu(ByVal iDesignMode As Boolean)
        Dim lControl As Object 'CommandBarControl
        Dim lControlCount As Integer

        Dim Workbook As BExExcelApplication
        If Not pToolbarNavigationSubMenuRefresh Is Nothing Then
            Try
                ExcelApplication.CommandBars(cToolbarNavigationSubMenuRefresh).Delete()
            Catch ex As ArgumentException
            End Try
        End If
        pToolbarNavigationSubMenuRefresh = ExcelApplication.CommandBars.Add(name:=cToolbarNavigationSubMenuRefresh, Position:=BExConnect.BExMsoBarPosition.msoBarPopup, Temporary:=True)

        '' Refresh Entries

        Workbook = BExWorkbook(Nothing, False)
        ' Without any server state, plain Refresh is the only entry from this block. With server
        ' state, plain Refresh is offered only when some data provider still lacks state, and the
        ' toggle and full-refresh entries are always added.
        If Not Workbook.ServerStateExists Then
            AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.Refresh.ToString, BExAddInTexts.Refresh, CMD.Refresh.ToString, False, 1, True)
        Else
            If Not Workbook.ServerStateExistsForAllDataProviders Then
                AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.Refresh.ToString, BExAddInTexts.Refresh, CMD.Refresh.ToString, False, 1, True)
            End If
            ' Both labels run the same ToggleRefresh command. The text offers the opposite of the
            ' current Synchronize setting: pause when it is on, activate when it is off.
            If Workbook.Synchronize Then
                AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.ToggleRefresh.ToString(), BExAddInTexts.PauseAutomaticRefresh, CMD.ToggleRefresh.ToString, False, 1, True)
            Else
                AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.ToggleRefresh.ToString(), BExAddInTexts.ActivateAutomaticRefresh, CMD.ToggleRefresh.ToString, False, 1, True)
            End If
            AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.FullRefresh.ToString(), BExAddInTexts.FullRefreshOfActiveQueries, CMD.FullRefresh.ToString, False, 1, True)

        End If
        Dim ldp As api.BExDataProvider
        ' AndAlso skips the server check when the workbook property is False. Refresh This Query
        ' is added only when both pass, the active cell belongs to a data provider, and that
        ' provider is not online.
        If Workbook.Properties.SupportSingleDataProviderRefresh AndAlso BExUtil.CheckServerSingleDPRefresh() Then
            ldp = Workbook.DataProviderForActiveCell()
            If (Not ldp Is Nothing) AndAlso Not ldp.Online Then
                AddCommandBarButton(pToolbarNavigationSubMenuRefresh, CMD.SingleQueryRefresh.ToString(), BExAddInTexts.RefreshThisQuery, CMD.SingleQueryRefresh.ToString, True, 1, True)
            End If
        End If

        ' This runs after all conditional additions, so every plain button that was added,
        ' including Refresh This Query, is updated.
        For lControlCount = 1 To pToolbarNavigationSubMenuRefresh.Controls.Count
            lControl = pToolbarNavigationSubMenuRefresh.Controls(lControlCount)
            If lControl.Type = BExConnect.BExMsoControlType.msoControlButton Then
                UpdateCommandBarButton(lControl, iDesignMode)
            End If
        Next

        pToolbarNavigationSubMenuRefresh.ShowPopup(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Builds the Tools menu: a fixed list of launchers plus two diagnostic entries controlled by
    ''' the registry.
    ''' </summary>
    Private Shared Sub CreateToolbarNavigationToolsSubMenu(ByVal iDesignMode As Boolean)
        Dim lControl As Object
        Dim lControlCount As Integer
        If Not pToolbarNavigationSubMenuTools Is Nothing Then
            Try
                ExcelApplication.CommandBars(cToolbarNavigationSubMenuTools).Delete()
            Catch ex As ArgumentException
            End Try
        End If
        pToolbarNavigationSubMenuTools = ExcelApplication.CommandBars.Add(name:=cToolbarNavigationSubMenuTools, Position:=BExConnect.BExMsoBarPosition.msoBarPopup, Temporary:=True)


        ''Tools Entries

        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.CreateNewQuery.ToString(), BExAddInTexts.CreateNewQuery, CMD.CreateNewQuery.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.ChangeQuery.ToString(), BExAddInTexts.CreateNewQueryBasedOn(""), CMD.ChangeQuery.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.OpenBroadcaster.ToString(), BExAddInTexts.Broadcaster, CMD.OpenBroadcaster.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.OpenPlanningWorkbench.ToString(), BExAddInTexts.PlanningWorkbench, CMD.OpenPlanningWorkbench.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.OpenReportDesigner.ToString(), BExAddInTexts.ReportDesigner, CMD.OpenReportDesigner.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.OpenWebAnalyzer.ToString(), BExAddInTexts.WebAnalyzer, CMD.OpenWebAnalyzer.ToString(), False, 1, True)
        AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.CopySheet.ToString(), BExAddInTexts.CopySheet, BExImage.CopySheet, CMD.CopySheet.ToString(), False, 1)

        ' The two browser entries appear only when the registry value DEBUG_FEATURE reads exactly
        ' "X". Any other value or an absent value hides them.
        If RegistryGet("DEBUG_FEATURE") = "X" Then
            AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.ShowRequestState.ToString(), "BEx Request Browser ...", CMD.ShowRequestState.ToString(), True, 1, True)
            AddCommandBarButton(pToolbarNavigationSubMenuTools, CMD.ShowObjectBrowser.ToString(), "BEx Object Browser ...", CMD.ShowObjectBrowser.ToString(), False, 1, True)
        End If
        ' Placed after the optional diagnostic entries so that they are updated with the
        ' design-mode flag like the fixed ones.
        For lControlCount = 1 To pToolbarNavigationSubMenuTools.Controls.Count
            lControl = pToolbarNavigationSubMenuTools.Controls(lControlCount)
            If lControl.Type = BExConnect.BExMsoControlType.msoControlButton Then
                UpdateCommandBarButton(lControl, iDesignMode)
            End If
        Next

        ' The menu is shown at the cursor like the other popups. It stays as
        ' pToolbarNavigationSubMenuTools until the next call deletes it by name.
        pToolbarNavigationSubMenuTools.ShowPopup(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

#End Region

#End Region

#End Region

End Class
#End If
