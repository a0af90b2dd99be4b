' Defines the add-in's menu commands as shared CMD instances, each wrapping an add-in-qualified
' command string, and keeps a shared map so a command string can be turned back into its CMD
' object. Each shared field's construction registers itself in that map, so the map is filled
' during the class's shared initialization. Two nested subclasses reuse the OpenWorkbook and
' OpenPlanningWorkbench strings while carrying extra arguments. A small AxHost subclass converts
' images to OLE pictures, with a fallback when the runtime cannot do so.
Option Explicit On
Option Strict On

Partial Friend NotInheritable Class BExMenu

  Partial Friend Class CMD

    ''' <summary>
    ''' The qualified command string returned by ToString; several instances can hold the same value
    ''' when a subclass reuses a shared command's string.
    ''' </summary>
    Private pCMD As String
    'pMapCommands key: String_Qualified_CMD
    'pMapCommands value: CMD
    Private Shared pMapCommands As System.Collections.IDictionary = New System.Collections.Hashtable()

    ''' <summary>
    ''' Each of these lines both creates the command and registers it in pMapCommands through the
    ''' private constructor.
    ''' </summary>
    Friend Shared Open As CMD = New CMD("BExAnalyzer.xla!MenuOpen")
    Friend Shared OpenQuery As CMD = New CMD("BExAnalyzer.xla!MenuOpenQuery")
    Friend Shared OpenWorkbook As CMD = New CMD("BExAnalyzer.xla!MenuOpenWorkbook")
    Friend Shared OpenWorkbookDirectInput As CMD = New CMD("BExAnalyzer.xla!MenuOpenWorkbookDirectInput")
    Friend Shared ShowObjectBrowser As CMD = New CMD("BExAnalyzer.xla!MenuShowObjectBrowser")
    Friend Shared ShowRequestState As CMD = New CMD("BExAnalyzer.xla!MenuShowRequestState")
    Friend Shared OpenFromHistory As CMD = New CMD("BExAnalyzer.xla!MenuOpenFromHistory")

    Friend Shared Save As CMD = New CMD("BExAnalyzer.xla!MenuSave")
    Friend Shared SaveNewWorkbook As CMD = New CMD("BExAnalyzer.xla!MenuSaveNewWorkbook")
    Friend Shared SaveExistingWorkbook As CMD = New CMD("BExAnalyzer.xla!MenuSaveExistingWorkbook")
    Friend Shared SaveView As CMD = New CMD("BExAnalyzer.xla!MenuSaveView")
    Friend Shared AssignWorkbookToRole As CMD = New CMD("BExAnalyzer.xla!MenuAssignWorkbookToRole")
    Friend Shared PersonalizeWorkbook As CMD = New CMD("BExAnalyzer.xla!MenuPersonalizeWorkbook")
    Friend Shared RemovePersonalizedWorkbook As CMD = New CMD("BExAnalyzer.xla!MenuRemovePersonalizedWorkbook")


    Friend Shared RefreshSub As CMD = New CMD("BExAnalyzer.xla!MenuRefreshSub")
    Friend Shared Refresh As CMD = New CMD("BExAnalyzer.xla!MenuRefresh")
    Friend Shared ToggleRefresh As CMD = New CMD("BExAnalyzer.xla!MenuToggleRefresh")
    Friend Shared FullRefresh As CMD = New CMD("BExAnalyzer.xla!MenuFullRefresh")
    Friend Shared SingleQueryRefresh As CMD = New CMD("BExAnalyzer.xla!MenuSingleQueryRefresh")
    Friend Shared RefreshVariables As CMD = New CMD("BExAnalyzer.xla!MenuRefreshVariables")

    Friend Shared Tools As CMD = New CMD("BExAnalyzer.xla!MenuTools")
    Friend Shared ToolsUpdate As CMD = New CMD("BExAnalyzer.xla!MenuToolsUpdate")
    Friend Shared CreateNewQuery As CMD = New CMD("BExAnalyzer.xla!MenuCreateNewQuery")
    Friend Shared ChangeQuery As CMD = New CMD("BExAnalyzer.xla!MenuChangeQuery")
    Friend Shared OpenBroadcaster As CMD = New CMD("BExAnalyzer.xla!MenuOpenBroadcaster")
    Friend Shared OpenPlanningWorkbench As CMD = New CMD("BExAnalyzer.xla!MenuOpenPlanningWorkbench")
    Friend Shared OpenReportDesigner As CMD = New CMD("BExAnalyzer.xla!MenuOpenReportDesigner")
    Friend Shared OpenWebAnalyzer As CMD = New CMD("BExAnalyzer.xla!MenuOpenWebAnalyzer")
    Friend Shared CopySheet As CMD = New CMD("BExAnalyzer.xla!MenuCopySheet")
    Friend Shared GlobalSettings As CMD = New CMD("BExAnalyzer.xla!MenuGlobalSettings")
    Friend Shared ToggleConnection As CMD = New CMD("BExAnalyzer.xla!MenuToggleConnection")
    Friend Shared ConnectionConnect As CMD = New CMD("BExAnalyzer.xla!MenuConnectionConnect")
    Friend Shared ConnectionDisConnect As CMD = New CMD("BExAnalyzer.xla!MenuConnectionDisconnect")


    Friend Shared About As CMD = New CMD("BExAnalyzer.xla!MenuAbout")
    Friend Shared DisplayAboutInfo As CMD = New CMD("BExAnalyzer.xla!MenuDisplayAboutInfo")
    Friend Shared Help As CMD = New CMD("BExAnalyzer.xla!MenuHelp")

    Friend Shared Controls As CMD = New CMD("BExAnalyzer.xla!MenuControls")
    Friend Shared ControlsUpdate As CMD = New CMD("BExAnalyzer.xla!MenuControlsUpdate")
    Friend Shared ToggleDesignMode As CMD = New CMD("BExAnalyzer.xla!MenuToggleDesignMode")
    Friend Shared SwitchToDesignMode As CMD = New CMD("BExAnalyzer.xla!MenuSwitchToDesignMode")
    Friend Shared SwitchToRuntimeMode As CMD = New CMD("BExAnalyzer.xla!MenuSwitchToRuntimeMode")

    Friend Shared InsertControlGrid As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlGrid")
    Friend Shared InsertControlNavigation As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlNavigation")
    Friend Shared InsertControlFilter As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlFilter")
    Friend Shared InsertControlButton As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlButton")
    Friend Shared InsertControlDropdown As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlDropdown")
    Friend Shared InsertControlCheckBox As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlCheckbox")
    Friend Shared InsertControlRadioButton As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlRadioButton")
    Friend Shared InsertControlConditions As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlConditions")
    Friend Shared InsertControlExceptions As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlExceptions")
    Friend Shared InsertControlText As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlText")
    Friend Shared InsertControlMessages As CMD = New CMD("BExAnalyzer.xla!MenuInsertControlMessages")

    Friend Shared WorkbookProperties As CMD = New CMD("BExAnalyzer.xla!MenuWorkbookProperties")
    Friend Shared ProcessPropertiesDialogOfControlItem As CMD = New CMD("BExAnalyzer.xla!MenuProcessPropertiesDialogOfControlItem")

    ''' <summary>
    ''' The field name and its string differ here, so FromString must be given
    ''' "BExAnalyzer.xla!RightClickSimulate", not a "Menu..." form.
    ''' </summary>
    Friend Shared ContextMenuForSelectedCell As CMD = New CMD("BExAnalyzer.xla!RightClickSimulate")

    Friend Shared DisplayMessages As CMD = New CMD("BExAnalyzer.xla!MenuDisplayMessages")


    ''' <summary>
    ''' Unlike the others, this string has no "BExAnalyzer.xla!" qualifier, so lookups must pass
    ''' exactly "ToggleTraceMode".
    ''' </summary>
    Friend Shared ToggleTraceMode As CMD = New CMD("ToggleTraceMode")

    ''' <summary>
    ''' Private, so instances come only from the shared fields here and the nested subclasses. The
    ''' Contains check matters because Hashtable.Add throws ArgumentException on a duplicate key;
    ''' with it, a subclass reusing an existing string constructs normally but is left out of the
    ''' map.
    ''' </summary>
    Private Sub New(ByVal iCMD As String)
      pCMD = iCMD
      If (Not (pMapCommands.Contains(iCMD))) Then
        pMapCommands.Add(iCMD, Me)
      End If
    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides: a CMD held in an Object-typed variable returns the type name
    ''' from ToString, not pCMD, so callers need a CMD-typed reference to get the command string.
    ''' </summary>
    Friend Shadows Function ToString() As String
      Return pCMD
    End Function

    ''' <summary>
    ''' Returns Nothing for a null string or one never registered. For example,
    ''' "BExAnalyzer.xla!MenuSave" yields CMD.Save, while "bexanalyzer.xla!menusave" fails the
    ''' case-sensitive Contains check and yields Nothing.
    ''' </summary>
    Friend Shared Function FromString(ByVal iCMD As String) As CMD
      If (iCMD Is Nothing) Then
        Return Nothing
      End If
      If Not (pMapCommands.Contains(iCMD)) Then
        Return Nothing
      End If
      ' Scans the keys for the one equal to iCMD and returns its mapped value, which is the same
      ' object a direct map lookup would give. The final Return Nothing is reached only if no key
      ' matches.
      Dim lEnumerator As System.Collections.IEnumerator = pMapCommands.Keys.GetEnumerator()
      lEnumerator.Reset()
      While (lEnumerator.MoveNext())
        Dim lQualifiedCMD As String = CType(lEnumerator.Current, String)
        If (lQualifiedCMD = iCMD) Then
          Return CType(pMapCommands(lQualifiedCMD), BExMenu.CMD)
        End If
      End While
      Return Nothing
    End Function

    ''' <summary>
    ''' Registers nothing new, because its string is already OpenPlanningWorkbench's key. FromString
    ''' therefore returns the shared CMD.OpenPlanningWorkbench, not this instance, so Postfix
    ''' travels only with the object passed around directly.
    ''' </summary>
    Friend NotInheritable Class CMDOpenPlanningWorkbench
      Inherits CMD
      Private pPostfix As String
      ''' <summary>
      ''' Referencing CMD.OpenPlanningWorkbench here forces CMD's shared fields to initialize before
      ''' the base constructor runs; Postfix stays Nothing when omitted.
      ''' </summary>
      Friend Sub New(Optional ByVal iPostfix As String = Nothing)
        MyBase.New(CMD.OpenPlanningWorkbench.ToString())
        Postfix = iPostfix
      End Sub
      Friend Property Postfix() As String
        Get
          Return pPostfix
        End Get
        Set(ByVal Value As String)
          pPostfix = Value
        End Set
      End Property
    End Class

    ''' <summary>
    ''' Carries workbook ID, description and refresh flag alongside the OpenWorkbook string. As with
    ''' the planning subclass, it is not in the map, so FromString on its string gives the shared
    ''' CMD.OpenWorkbook without these values.
    ''' </summary>
    Friend NotInheritable Class CMDOpenWorkbook
      Inherits CMD
      Private pWorkbookID As String
      Private pWorkbookDescription As String
      Private pWorkbookRefresh As Boolean
      Friend Sub New(Optional ByVal iWorkbookID As String = Nothing, Optional ByVal iWorkbookDescription As String = Nothing, Optional ByVal iWorkbookRefresh As Boolean = False)
        MyBase.New(CMD.OpenWorkbook.ToString())
        pWorkbookID = iWorkbookID
        pWorkbookDescription = iWorkbookDescription
        pWorkbookRefresh = iWorkbookRefresh
      End Sub
      Friend Property WorkbookID() As String
        Get
          Return pWorkbookID
        End Get
        Set(ByVal Value As String)
          pWorkbookID = Value
        End Set
      End Property
      Friend Property WorkbookDescription() As String
        Get
          Return pWorkbookDescription
        End Get
        Set(ByVal Value As String)
          pWorkbookDescription = Value
        End Set
      End Property
      Friend Property WorkbookRefresh() As Boolean
        Get
          Return pWorkbookRefresh
        End Get
        Set(ByVal Value As Boolean)
          pWorkbookRefresh = Value
        End Set
      End Property
    End Class

  End Class

  ''' <summary>
  ''' Derives from AxHost so its code can call AxHost's protected shared picture conversion; the
  ''' constructor only passes a fixed class identifier to the base.
  ''' </summary>
  Private Class BExAxHost
    Inherits System.Windows.Forms.AxHost
    Public Sub New()
      MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B33")
    End Sub
    ''' <summary>
    ''' Wraps the framework conversion of a System.Drawing.Image into an OLE picture and casts the
    ''' result to stdole.IPictureDisp, as Option Strict requires.
    ''' </summary>
    Public Shared Function IPictureDisp(ByVal Image As System.Drawing.Image) As stdole.IPictureDisp
      Try
        Return CType(System.Windows.Forms.AxHost.GetIPictureDispFromPicture(Image), stdole.IPictureDisp)
      Catch ex As NotImplementedException ' Mono has no OLE pictures: the picture object holds the image
        ' Used only when the framework conversion throws NotImplementedException; any other
        ' exception still propagates to the caller.
        Return New stdole.StdPicture(Image)
      End Try
    End Function
  End Class

  Private Class CMDDoesNotExist
    Inherits System.Exception
  End Class

  Private Enum VBA_Project_Protection
    VBA_Project_Unprotected = 0
    VBA_Project_Protected = 1
  End Enum

End Class
