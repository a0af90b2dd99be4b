''' <summary>
''' The workbook settings of an application. Each setting is a named value (its ID in the stored
''' design, "X" for a set flag), so the design keeps every setting it was read with.
''' </summary>
Public Class BExApplicationProperties

    ''' <summary>Undefined until the design is known; the other names are spellings of analysis and design mode.</summary>
    Public Enum BExApplicationMode
        Undefined = 0
        Analysis = 1
        AnalysisMode = Analysis
        ANALYSIS_MODE = Analysis
        bxcApplicationModeAnalysis = Analysis
        Runtime = Analysis
        Analyzer = Analysis
        Application = Analysis
        Plain = Analysis
        eInAddin = Analysis
        Background = Analysis
        Design = 2
        DesignMode = Design
        ModeDesign = Design
        DESIGN_MODE = Design
        bxcApplicationModeDesign = Design
        BExDesign = Design
        BEx_design_mode = Design
        EditMode = Design
        eWorkbook = Design
        XL = Design
    End Enum

    ''' <summary>Whose variants the workbook uses: chosen automatically, the workbook's or a data provider's.</summary>
    Public Enum BExParentMode
        AUTOMATIC = 0
        WORKBOOKID = 1
        DATAPROVIDER = 2
    End Enum

    ''' <summary>How the theme's styles reach the workbook: not at all, only missing styles, or all of them.</summary>
    Public Enum BExStyleUpdateMode
        ThemeInactive = 0
        ThemeNewStylesOnly = 1
        ThemesChangeOnly = ThemeNewStylesOnly
        ThemeTemporaryStyles = 2
        Enabled = ThemeTemporaryStyles
    End Enum

    Private ReadOnly pApplication As BExApplication
    ''' <summary>
    ''' Keys ignore case, so "theme" and "THEME" name the same setting, and a stored design that
    ''' spells an ID differently still lands on the same entry.
    ''' </summary>
    Private ReadOnly pValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The mode lives in this field and not in pValues, so Serialize never carries it. A fresh
    ''' object reports Undefined until ApplicationMode is set.
    ''' </summary>
    Private pApplicationMode As BExApplicationMode = BExApplicationMode.Undefined

    Public Event DragAndDropChanged()

    Friend Sub New(ByVal iApplication As BExApplication)
        pApplication = iApplication
    End Sub

    ''' <summary>A setting by its ID ("" when not set).</summary>
    Friend Property Value(ByVal iId As String) As String
        Get
            ' A missing ID and an ID stored as "" both read back as "". Only Flag tells them
            ' apart, via ContainsKey.
            Dim lValue As String = Nothing
            If pValues.TryGetValue(iId, lValue) Then Return lValue
            Return ""
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "". The key still becomes present, which turns off the default
            ' that Flag would otherwise use.
            pValues(iId) = If(value, "")
        End Set
    End Property

    Private Property Flag(ByVal iId As String, Optional ByVal iDefault As Boolean = False) As Boolean
        Get
            ' The default applies only while the ID is absent. Any stored text other than "X"
            ' reads False. For example, ALLOW_DRAG_DROP unset reads True; after it is set False it
            ' holds "" and reads False.
            If Not pValues.ContainsKey(iId) Then Return iDefault
            Return Value(iId) = "X"
        End Get
        Set(ByVal value As Boolean)
            ' A cleared flag keeps its key with "", so it stays False instead of falling back to
            ' its default.
            Me.Value(iId) = If(value, "X", "")
        End Set
    End Property

    Friend Function Serialize() As BExDeSer_Properties()
        ' All entries present in pValues go out, including IDs that no property here reads, so
        ' settings read from a design survive a round trip.
        Return BExDeSer_Properties.FromDictionary(pValues)
    End Function

    Friend Sub Deserialize(ByVal iProperties As BExDeSer_Properties())
        ' The incoming properties are written into the existing dictionary through ToDictionary.
        ' ApplicationMode is not touched.
        BExDeSer_Properties.ToDictionary(iProperties, pValues)
    End Sub

    Public Property ApplicationMode() As BExApplicationMode
        Get
            Return pApplicationMode
        End Get
        Set(ByVal value As BExApplicationMode)
            pApplicationMode = value
        End Set
    End Property

    Public Property AllowDragAndDrop() As Boolean
        Get
            Return Flag("ALLOW_DRAG_DROP", True)
        End Get
        Set(ByVal value As Boolean)
            ' The old value is read before the write, because afterwards the getter would always
            ' match. The read goes through the getter, so an unset ID counts as True. Setting True
            ' on a fresh object stores "X" but raises no event.
            Dim lChanged As Boolean = value <> AllowDragAndDrop
            Flag("ALLOW_DRAG_DROP") = value
            If lChanged Then RaiseEvent DragAndDropChanged()
        End Set
    End Property

    ''' <summary>
    ''' This is a free-text setting with no validation; the getter returns "" when nothing was
    ''' stored.
    ''' </summary>
    Public Property ExitMacroOnRefresh() As String
        Get
            Return Value("REFRESH_EXIT_MACRO")
        End Get
        Set(ByVal value As String)
            Me.Value("REFRESH_EXIT_MACRO") = value
        End Set
    End Property

    Public Property ExitMacroOnRefreshDeactivated() As String
        Get
            Return Value("REFRESH_EXIT_MACRO_DEACTIVATED")
        End Get
        Set(ByVal value As String)
            Me.Value("REFRESH_EXIT_MACRO_DEACTIVATED") = value
        End Set
    End Property

    Public Property MeltVariables() As Boolean
        Get
            Return Flag("MELT_VARIABLES")
        End Get
        Set(ByVal value As Boolean)
            Flag("MELT_VARIABLES") = value
        End Set
    End Property

    Public Property NotExistsValue() As String
        Get
            Return Value("NOT_EXISTS_VALUE")
        End Get
        Set(ByVal value As String)
            Me.Value("NOT_EXISTS_VALUE") = value
        End Set
    End Property

    Public Property NotUniqueValue() As String
        Get
            Return Value("NOT_UNIQUE_VALUE")
        End Get
        Set(ByVal value As String)
            Me.Value("NOT_UNIQUE_VALUE") = value
        End Set
    End Property

    ''' <summary>The items' cells are not wrapped after rendering.</summary>
    Public ReadOnly Property NoWrap() As Boolean
        Get
            ' Nothing here writes NO_WRAP. It comes only from Deserialize or from a direct write
            ' through Value.
            Return Flag("NO_WRAP")
        End Get
    End Property

    Public Property OptimizeForLargeWorkbook() As Boolean
        Get
            Return Flag("OPTIMIZE_LARGE_WORKBOOK")
        End Get
        Set(ByVal value As Boolean)
            Flag("OPTIMIZE_LARGE_WORKBOOK") = value
        End Set
    End Property

    Public Property ParentMode() As BExParentMode
        Get
            ' Val reads a leading number and gives 0 for "" or non-numeric text, so an unset mode
            ' is AUTOMATIC and "2" is DATAPROVIDER. The cast is not checked against the enum's
            ' members.
            Return CType(CInt(Val(Value("PARENT_MODE"))), BExParentMode)
        End Get
        Set(ByVal value As BExParentMode)
            ' The mode is stored as decimal digits so that the Val-based getter reads it back
            ' unchanged.
            Me.Value("PARENT_MODE") = CInt(value).ToString
        End Set
    End Property

    Public Property ParentValue() As String
        Get
            Return Value("PARENT_VALUE")
        End Get
        Set(ByVal value As String)
            Me.Value("PARENT_VALUE") = value
        End Set
    End Property

    Public Property Password() As String
        Get
            ' This is kept as an ordinary setting, so Serialize emits it like every other entry.
            Return Value("WORKBOOK_PASSWORD")
        End Get
        Set(ByVal value As String)
            Me.Value("WORKBOOK_PASSWORD") = value
        End Set
    End Property

    Public Property ProcessVariableOnRefresh() As Boolean
        Get
            Return Flag("PROCESS_VARIABLE")
        End Get
        Set(ByVal value As Boolean)
            Flag("PROCESS_VARIABLE") = value
        End Set
    End Property

    Public Property ProtectWB() As Boolean
        Get
            Return Flag("PROTECT_WORKBOOK")
        End Get
        Set(ByVal value As Boolean)
            Flag("PROTECT_WORKBOOK") = value
        End Set
    End Property

    Public Property RefreshWBOnOpen() As Boolean
        Get
            Return Flag("REFRESH_WB_ON_OPEN")
        End Get
        Set(ByVal value As Boolean)
            Flag("REFRESH_WB_ON_OPEN") = value
        End Set
    End Property

    Public Property StyleUpdateMode() As BExStyleUpdateMode
        Get
            ' An unset or non-numeric value parses to 0 and reads as ThemeInactive. Because the
            ' aliases share numbers, ThemesChangeOnly writes "1" and Enabled writes "2".
            Return CType(CInt(Val(Value("STYLE_UPDATE_MODE"))), BExStyleUpdateMode)
        End Get
        Set(ByVal value As BExStyleUpdateMode)
            Me.Value("STYLE_UPDATE_MODE") = CInt(value).ToString
        End Set
    End Property

    Public Property SupportSingleDataProviderRefresh() As Boolean
        Get
            Return Flag("SINGLE_DP_REFRESH")
        End Get
        Set(ByVal value As Boolean)
            Flag("SINGLE_DP_REFRESH") = value
        End Set
    End Property

    ''' <summary>The name of the workbook's theme; a new theme is handed to the application.</summary>
    Public Property Theme() As String
        Get
            Return Value("THEME")
        End Get
        Set(ByVal value As String)
            ' Re-setting the current name returns before storing or notifying. Since VB string
            ' equality treats Nothing as "", assigning Nothing while no theme is set also does
            ' nothing.
            If value = Theme Then Return
            Me.Value("THEME") = value
            ' Notification comes after the store, so handlers that read Theme see the new name.
            pApplication.RaiseThemeChanged()
        End Set
    End Property

    Public Property TransferMode() As BExApplication.BExTransferMode
        Get
            ' This parses the same way as ParentMode, so an unset value yields the transfer mode
            ' whose number is 0.
            Return CType(CInt(Val(Value("TRANSFER_MODE"))), BExApplication.BExTransferMode)
        End Get
        Set(ByVal value As BExApplication.BExTransferMode)
            Me.Value("TRANSFER_MODE") = CInt(value).ToString
        End Set
    End Property

    Public Property UseOptimizeStorage() As Boolean
        Get
            Return Flag("USE_OPTIMIZE_STORAGE")
        End Get
        Set(ByVal value As Boolean)
            Flag("USE_OPTIMIZE_STORAGE") = value
        End Set
    End Property

    Public Property WorkbookId() As String
        Get
            Return Value("WORKBOOK_ID")
        End Get
        Set(ByVal value As String)
            ' The ID is stored as given, with no check for empty or duplicate values.
            Me.Value("WORKBOOK_ID") = value
        End Set
    End Property

End Class
