' Builds the Tools popup under the add-in's Excel menu, saves toolbar layout to user settings,
' switches menu and toolbar items on or off, and refreshes both. The methods share the menu fields
' pMenu, pMenuSubMenuTools and pMenuSubMenuControls, the ToolbarControls and ToolbarNavigation
' toolbars, and the language flags. SetEnabled fans out first to the toolbar setters and then to
' the menu setters. Update checks for a language change before it calls UpdateToolbar and
' UpdateMenu. Excel events and screen updating are turned off during that work and restored
' afterwards.
Imports System.EnterpriseServices

Imports dramevel.bi.et.analyzer.api.BExUtil.BExConnector
Imports dramevel.bi.et.analyzer.addin.BExExcelOperator
Imports dramevel.bi.et.XLAddinShared
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Authentication
Imports dramevel.bi.et.Communication.SAPBWExceptions

Imports stdole
Imports dramevel.bi.et.xlapim.operations
Imports dramevel.bi.et.excel.communication
Imports dramevel.bi.et.xlcloud.Interfaces
Imports dramevel.bi.et.analyzer.reporting
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.helper
Imports dramevel.bi.et.analyzer.api.BExUtil
Imports IMG = dramevel.bi.et.common.BExSharedImageList.BExImage

Partial Friend NotInheritable Class BExMenu

    #Region "Member"

    #End Region

    #Region "public/friend methods"

    ''' <summary>
    ''' On the first call this creates the Tools popup. On later calls it empties the existing popup
    ''' and refills it. If emptying throws, for example because the stored control can no longer be
    ''' used, a new popup is added instead of reusing the old one.
    ''' </summary>
    Private Shared Sub CreateMenuSubMenuTools()
        If pMenuSubMenuTools Is Nothing Then
            pMenuSubMenuTools = pMenu.Controls.Add(Type:=BExConnect.BExMsoControlType.msoControlPopup, Temporary:=False)
            ' Putting "&" in front of the caption makes its first letter the menu accelerator. Tag
            ' keeps the caption without the "&".
            pMenuSubMenuTools.Caption = BExAddInTexts.Tools.Insert(0, "&")
            pMenuSubMenuTools.OnAction = CMD.ToolsUpdate.ToString
            pMenuSubMenuTools.Tag = BExAddInTexts.Tools
        Else
            Try
                ' Office control collections start at index 1. Deleting item 1 again and again
                ' until Count is zero removes every control without skipping any as the indexes
                ' shift.
                While pMenuSubMenuTools.Controls.Count > 0
                    pMenuSubMenuTools.Controls(1).Delete()
                End While
            Catch ex As Exception
                pMenuSubMenuTools = pMenu.Controls.Add(Type:=BExConnect.BExMsoControlType.msoControlPopup, Temporary:=False)
                pMenuSubMenuTools.Caption = BExAddInTexts.Tools.Insert(0, "&")
                pMenuSubMenuTools.OnAction = CMD.ToolsUpdate.ToString
                pMenuSubMenuTools.Tag = BExAddInTexts.Tools
            End Try
        End If

        ' Each button passes the command name as its action id, so the menu's command handling can
        ' match clicks by CMD name.
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.CreateNewQuery.ToString, BExAddInTexts.CreateNewQuery, CMD.CreateNewQuery.ToString, False, 1, True)
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.ChangeQuery.ToString, BExAddInTexts.CreateNewQueryBasedOn(""), CMD.ChangeQuery.ToString, False, 1, True)

        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.OpenBroadcaster.ToString, BExAddInTexts.Broadcaster, CMD.OpenBroadcaster.ToString, False, 1, True)

        'Show "Planning Workbench"
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.OpenPlanningWorkbench.ToString, BExAddInTexts.PlanningWorkbench, CMD.OpenPlanningWorkbench.ToString, False, 1, True)
        'Show "Report Designer"
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.OpenReportDesigner.ToString, BExAddInTexts.ReportDesigner, CMD.OpenReportDesigner.ToString, False, 1, True)
        'Show "Web Analyzer"
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, CMD.OpenWebAnalyzer.ToString, BExAddInTexts.WebAnalyzer, CMD.OpenWebAnalyzer.ToString, False, 1, True)

        ' This call uses the AddCommandBarButton overload that also takes an image, with the
        ' argument order changed.
        AddCommandBarButton(pMenuSubMenuTools.CommandBar, BExMenu.CMD.CopySheet.ToString, BExAddInTexts.CopySheet, IMG.CopySheet, BExMenu.CMD.CopySheet.ToString, True, 1)

        ' The two browser buttons are added only when the registry value DEBUG_FEATURE is exactly
        ' "X".
        If BExConnect.RegistryGet("DEBUG_FEATURE") = "X" Then
            AddCommandBarButton(pMenuSubMenuTools.CommandBar, BExMenu.CMD.ShowRequestState.ToString, "BEx Request Browser", BExMenu.CMD.ShowRequestState.ToString, True, 1, True)
            AddCommandBarButton(pMenuSubMenuTools.CommandBar, BExMenu.CMD.ShowObjectBrowser.ToString, "BEx Object Browser", BExMenu.CMD.ShowObjectBrowser.ToString, False, 1, True)
        End If
    End Sub

    ''' <summary>
    ''' The result starts at the control count. When separators are included, one is added for each
    ''' control whose BeginGroup is True. For example, 5 controls with 2 starting a group give 7.
    ''' </summary>
    Private Shared Function GetCommandBarItems(iCommandBar As Object, Optional ByVal iIncludingSeparators As Boolean = True) As Integer
        GetCommandBarItems = iCommandBar.Controls.Count
        If iIncludingSeparators Then
            For i As Integer = 1 To iCommandBar.Controls.Count
                If iCommandBar.Controls(i).BeginGroup Then
                    GetCommandBarItems = GetCommandBarItems + 1
                End If
            Next
        End If
    End Function

    Private Shared Sub Save()
        SaveRegistrySettings()
    End Sub

    Private Shared Sub SaveRegistrySettings()
        SaveRegistrySettingsOfToolbar(ToolbarNavigation)
        SaveRegistrySettingsOfToolbar(ToolbarControls)
    End Sub

    ''' <summary>
    ''' Stores position, left, top, row index and visibility, keyed by the toolbar's Name. The
    ''' setting names are used as they stand, including Postion.
    ''' </summary>
    Private Shared Sub SaveRegistrySettingsOfToolbar(ByVal iToolbar As Object)
        BExUserSettings.Postion(iToolbar.Name) = iToolbar.Position
        BExUserSettings.Left(iToolbar.Name) = iToolbar.Left
        BExUserSettings.Top(iToolbar.Name) = iToolbar.Top
        BExUserSettings.Rows(iToolbar.Name) = iToolbar.RowIndex
        BExUserSettings.Visibility(iToolbar.Name) = iToolbar.Visible
    End Sub

    ''' <summary>
    ''' Toolbars are handled first, then the menu. Calling it with no argument enables everything.
    ''' </summary>
    Private Shared Sub SetEnabled(Optional ByVal iEnabled As Boolean = True)
        SetToolbarEnabled(iEnabled)
        SetMenuEnabled(iEnabled)
    End Sub

    Private Shared Sub SetToolbarEnabled(Optional ByVal iEnabled As Boolean = True)
        SetToolbarControlsEnabled(iEnabled)
        SetToolbarNavigationEnabled(iEnabled)
    End Sub


    Private Shared Sub SetToolbarControlsEnabled(Optional ByVal iEnabled As Boolean = True)
        Dim tTool As Object = ToolbarControls
        ' A missing toolbar is skipped without error. The menu setters below have no such check,
        ' so the menu and both submenus must already exist before SetMenuEnabled runs.
        If tTool Is Nothing Then Exit Sub
        'no toolbar, no excel, he doesn't need a toolbar
        For i As Integer = 1 To tTool.Controls.Count
            tTool.Controls(i).Enabled = iEnabled
        Next
    End Sub

    Private Shared Sub SetToolbarNavigationEnabled(Optional ByVal iEnabled As Boolean = True)
        Dim tTool As Object = ToolbarNavigation
        If tTool Is Nothing Then Exit Sub
        'no toolbar, no excel, he doesn't need a toolbar
        For i As Integer = 1 To tTool.Controls.Count
            tTool.Controls(i).Enabled = iEnabled
        Next
    End Sub

    Private Shared Sub SetMenuEnabled(Optional ByVal iEnabled As Boolean = True)
        ' Top-level items are switched first, then the items inside the Controls and Tools
        ' submenus.
        For i As Integer = 1 To pMenu.Controls.Count
            pMenu.Controls(i).Enabled = iEnabled
        Next
        SetMenuSubMenuControlsEnabled(iEnabled)
        SetMenuSubMenuToolsEnabled(iEnabled)
    End Sub

    Private Shared Sub SetMenuSubMenuControlsEnabled(Optional ByVal iEnabled As Boolean = True)
        For i As Integer = 1 To pMenuSubMenuControls.Controls.Count
            pMenuSubMenuControls.Controls(i).Enabled = iEnabled
        Next
    End Sub

    Private Shared Sub SetMenuSubMenuToolsEnabled(Optional ByVal iEnabled As Boolean = True)
        For i As Integer = 1 To pMenuSubMenuTools.Controls.Count
            pMenuSubMenuTools.Controls(i).Enabled = iEnabled
        Next
    End Sub

#End Region

#Region "private methods"

    ''' <summary>
    ''' Refreshes the toolbar and menu for the current state. Any failure is written to the trace
    ''' and rethrown wrapped as "CriticalProgramError".
    ''' </summary>
    Private Shared Sub Update()
        BExTrace.StartTrace("BExMenu.Update", False)

        Try
            If Not BExConnect.ExcelApplication Is Nothing Then
                ' The current settings are saved so that the Finally block puts back the caller's
                ' values instead of forcing them to True.
                Dim tEnableEvents As Boolean = BExConnect.ExcelApplication.EnableEvents
                Dim tScreenUpdating As Boolean = BExConnect.ExcelApplication.ScreenUpdating
                Try
                    BExConnect.ExcelApplication.EnableEvents = False
                    BExConnect.ExcelApplication.ScreenUpdating = False
                    ' The language is compared only while connected. pLanguageChanged is only ever
                    ' set to True in this method and never cleared here.
                    If CommunicationFactory.Connected Then ' Flag to check for language change.
                        Dim tLanguage As String = pLanguage
                        pLanguage = CommunicationFactory.SAPConnection.BWLanguage
                        If tLanguage <> pLanguage Then pLanguageChanged = True
                    End If
                    ' DesignMode is read once, so the toolbar and the menu are updated with the
                    ' same edit state.
                    Dim tEditEnabled As Boolean = DesignMode

                    UpdateToolbar(tEditEnabled)
                    UpdateMenu(tEditEnabled)

                    ' The pending-update flag is cleared only when both updates finish without
                    ' throwing.
                    pUpdateBExMenu = False

                Finally
                    BExConnect.ExcelApplication.EnableEvents = tEnableEvents
                    BExConnect.ExcelApplication.ScreenUpdating = tScreenUpdating
                End Try
            End If
        Catch ex As Exception
            BExExcelTraceListener.WriteExceptionToTrace(ex)
            ' The original exception is kept as the inner exception, so callers can still inspect
            ' the cause.
            Throw New Exception("CriticalProgramError", ex)
        End Try
        BExTrace.EndTrace("BExMenu.Update")
    End Sub

#End Region

End Class
