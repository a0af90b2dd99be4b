''' <summary>
''' The macros behind the add-in's menu and toolbar entries (their OnAction, "BExAnalyzer.xla!Menu..."):
''' each hands its command on to the add-in.
''' </summary>
Public Module BExMenuCommands

    ''' <summary>
    ''' Being Private, Process is not one of the module's public macros; every Public sub below
    ''' calls it with its own name.
    ''' </summary>
    Private Sub Process(ByVal iMacro As String)
        ' The macro name gets the add-in workbook's name and "!" put in front, which is the same
        ' qualified form the OnAction strings use; for example, Process("MenuSave") hands on
        ' "BExAnalyzer.xla!MenuSave". The name is not checked here, so an unknown or empty name is
        ' passed on as it stands.
        BEx.ExcelInterface.ProcessBExMenuCommand("BExAnalyzer.xla!" & iMacro)
    End Sub

    ''' <summary>
    ''' Each sub passes its own name as a string literal. Renaming a sub without changing its
    ''' literal, or the other way round, makes the entry hand on a name that no longer matches its
    ''' OnAction.
    ''' </summary>
    Public Sub MenuOpen()
        Process("MenuOpen")
    End Sub
    Public Sub MenuOpenQuery()
        Process("MenuOpenQuery")
    End Sub
    Public Sub MenuOpenWorkbook()
        Process("MenuOpenWorkbook")
    End Sub
    Public Sub MenuOpenWorkbookDirectInput()
        Process("MenuOpenWorkbookDirectInput")
    End Sub
    Public Sub MenuShowObjectBrowser()
        Process("MenuShowObjectBrowser")
    End Sub
    Public Sub MenuShowRequestState()
        Process("MenuShowRequestState")
    End Sub
    Public Sub MenuOpenFromHistory()
        Process("MenuOpenFromHistory")
    End Sub
    ''' <summary>
    ''' MenuSave, MenuSaveNewWorkbook, MenuSaveExistingWorkbook and MenuSaveView hand on four
    ''' distinct names; the add-in's ProcessBExMenuCommand, not this module, decides what each one
    ''' does.
    ''' </summary>
    Public Sub MenuSave()
        Process("MenuSave")
    End Sub
    Public Sub MenuSaveNewWorkbook()
        Process("MenuSaveNewWorkbook")
    End Sub
    Public Sub MenuSaveExistingWorkbook()
        Process("MenuSaveExistingWorkbook")
    End Sub
    Public Sub MenuSaveView()
        Process("MenuSaveView")
    End Sub
    Public Sub MenuAssignWorkbookToRole()
        Process("MenuAssignWorkbookToRole")
    End Sub
    Public Sub MenuPersonalizeWorkbook()
        Process("MenuPersonalizeWorkbook")
    End Sub
    Public Sub MenuRemovePersonalizedWorkbook()
        Process("MenuRemovePersonalizedWorkbook")
    End Sub
    ''' <summary>
    ''' MenuRefreshSub and MenuRefresh share a prefix but are separate names; the full string is
    ''' passed, so the add-in can tell them apart.
    ''' </summary>
    Public Sub MenuRefreshSub()
        Process("MenuRefreshSub")
    End Sub
    Public Sub MenuRefresh()
        Process("MenuRefresh")
    End Sub
    Public Sub MenuToggleRefresh()
        Process("MenuToggleRefresh")
    End Sub
    Public Sub MenuFullRefresh()
        Process("MenuFullRefresh")
    End Sub
    Public Sub MenuSingleQueryRefresh()
        Process("MenuSingleQueryRefresh")
    End Sub
    Public Sub MenuRefreshVariables()
        Process("MenuRefreshVariables")
    End Sub
    Public Sub MenuTools()
        Process("MenuTools")
    End Sub
    Public Sub MenuToolsUpdate()
        Process("MenuToolsUpdate")
    End Sub
    Public Sub MenuCreateNewQuery()
        Process("MenuCreateNewQuery")
    End Sub
    Public Sub MenuChangeQuery()
        Process("MenuChangeQuery")
    End Sub
    Public Sub MenuOpenBroadcaster()
        Process("MenuOpenBroadcaster")
    End Sub
    Public Sub MenuOpenPlanningWorkbench()
        Process("MenuOpenPlanningWorkbench")
    End Sub
    Public Sub MenuOpenReportDesigner()
        Process("MenuOpenReportDesigner")
    End Sub
    Public Sub MenuOpenWebAnalyzer()
        Process("MenuOpenWebAnalyzer")
    End Sub
    Public Sub MenuCopySheet()
        Process("MenuCopySheet")
    End Sub
    Public Sub MenuGlobalSettings()
        Process("MenuGlobalSettings")
    End Sub
    ''' <summary>
    ''' The toggle entry and the explicit connect and disconnect entries each pass a different name;
    ''' this module keeps no connection state of its own.
    ''' </summary>
    Public Sub MenuToggleConnection()
        Process("MenuToggleConnection")
    End Sub
    Public Sub MenuConnectionConnect()
        Process("MenuConnectionConnect")
    End Sub
    Public Sub MenuConnectionDisconnect()
        Process("MenuConnectionDisconnect")
    End Sub
    Public Sub MenuAbout()
        Process("MenuAbout")
    End Sub
    Public Sub MenuDisplayAboutInfo()
        Process("MenuDisplayAboutInfo")
    End Sub
    Public Sub MenuHelp()
        Process("MenuHelp")
    End Sub
    Public Sub MenuControls()
        Process("MenuControls")
    End Sub
    Public Sub MenuControlsUpdate()
        Process("MenuControlsUpdate")
    End Sub
    ''' <summary>
    ''' In the same way, the design-mode toggle and the two switch entries reach the add-in as three
    ''' separate command names.
    ''' </summary>
    Public Sub MenuToggleDesignMode()
        Process("MenuToggleDesignMode")
    End Sub
    Public Sub MenuSwitchToDesignMode()
        Process("MenuSwitchToDesignMode")
    End Sub
    Public Sub MenuSwitchToRuntimeMode()
        Process("MenuSwitchToRuntimeMode")
    End Sub
    ''' <summary>
    ''' The insert-control entries differ only in the name they pass. A new control type needs a new
    ''' sub whose literal matches both its own name and its menu entry's OnAction.
    ''' </summary>
    Public Sub MenuInsertControlGrid()
        Process("MenuInsertControlGrid")
    End Sub
    Public Sub MenuInsertControlNavigation()
        Process("MenuInsertControlNavigation")
    End Sub
    Public Sub MenuInsertControlFilter()
        Process("MenuInsertControlFilter")
    End Sub
    Public Sub MenuInsertControlButton()
        Process("MenuInsertControlButton")
    End Sub
    Public Sub MenuInsertControlDropdown()
        Process("MenuInsertControlDropdown")
    End Sub
    Public Sub MenuInsertControlCheckbox()
        Process("MenuInsertControlCheckbox")
    End Sub
    Public Sub MenuInsertControlRadioButton()
        Process("MenuInsertControlRadioButton")
    End Sub
    Public Sub MenuInsertControlConditions()
        Process("MenuInsertControlConditions")
    End Sub
    Public Sub MenuInsertControlExceptions()
        Process("MenuInsertControlExceptions")
    End Sub
    Public Sub MenuInsertControlText()
        Process("MenuInsertControlText")
    End Sub
    Public Sub MenuInsertControlMessages()
        Process("MenuInsertControlMessages")
    End Sub
    Public Sub MenuWorkbookProperties()
        Process("MenuWorkbookProperties")
    End Sub
    Public Sub MenuProcessPropertiesDialogOfControlItem()
        Process("MenuProcessPropertiesDialogOfControlItem")
    End Sub
    ''' <summary>
    ''' Unlike the others, this name has no "Menu" prefix, but it is handed on in the same way, as
    ''' "BExAnalyzer.xla!RightClickSimulate".
    ''' </summary>
    Public Sub RightClickSimulate()
        Process("RightClickSimulate")
    End Sub
    ''' <summary>
    ''' The last entry follows the same pattern: nothing runs here after Process returns.
    ''' </summary>
    Public Sub MenuDisplayMessages()
        Process("MenuDisplayMessages")
    End Sub
End Module
