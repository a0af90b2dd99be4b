' Supplies the labels, captions and messages for workbook settings, connection details, query
' information, display options and navigation commands as shared read-only string properties.
' Every getter makes a fresh call to Communication.BExTextPool.BWTextReport and returns its result
' unchanged. Each call passes the text group "RSR_BEXANALYZER_TEXT", the property's own key, an
' English phrase and an argument array. Nothing is cached here, so each read repeats the lookup
' and allocates a new argument array. Only DrillDown and Sort take a parameter, which goes into
' both the English phrase and the argument array; every other property passes an empty array.
Partial Friend NotInheritable Class BExAddInTexts

#Region "Misc"

    ''' <summary>
    ''' Label for the "no choice made" entry, under key 314. Its key sits next to the keys of
    ''' [Default] and Selection, so these three belong together. If the wording changes, keep the
    ''' key unchanged, because the key is what identifies the entry in the shared text group.
    ''' </summary>
    Friend Shared ReadOnly Property None() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "314", "None", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The brackets are needed because Default is a reserved word in Visual Basic, so callers also
    ''' write BExAddInTexts.[Default]. It reads key 315 ("Default Text"), which is a separate entry
    ''' from TextDefault (key T01, "Default"). A change to one of them does not affect the other.
    ''' </summary>
    Friend Shared ReadOnly Property [Default]() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "315", "Default Text", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Uses the letter-prefixed key T01 rather than a number from the 3xx run around it. Key T01
    ''' and key 315 are looked up independently, even though both English phrases begin with
    ''' "Default".
    ''' </summary>
    Friend Shared ReadOnly Property TextDefault() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "T01", "Default", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Selection() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "316", "Selection", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property GeneralProperties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "317", "General Properties", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DefaultWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "318", "Default Workbook", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CalculateValue() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "319", "Calculate Value", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Declared Public while its neighbours are Friend. Because the enclosing class is Friend, it
    ''' can still only be reached from inside this assembly, so the wider modifier does not expose
    ''' it to other assemblies.
    ''' </summary>
    Public Shared ReadOnly Property PleaseUseANewName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "320", "Name already exists; choose a different name for the data provider", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' ChooseQuery (321) and AssignName (322) supply the two prompts for setting up a data
    ''' provider. PleaseUseANewName (320) is the message for a name that is already taken.
    ''' </summary>
    Friend Shared ReadOnly Property ChooseQuery() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "321", "Select a query", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property AssignName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "322", "Enter a name for the data provider", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Reads the letter-prefixed key I03. The limit of 30 characters appears only in the wording,
    ''' and this property does nothing to enforce it. Any code that checks the length keeps its own
    ''' number, so if the limit changes, that number and this text must be changed together.
    ''' </summary>
    Friend Shared ReadOnly Property InfoDataProviderName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "I03", "Data Provider name is restricted to 30 characters", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' InsertDropDownBox (323) and Button (324) are short captions in the same numbered run as the
    ''' data-provider prompts above them.
    ''' </summary>
    Friend Shared ReadOnly Property InsertDropDownBox() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "323", "Insert Dropdown Box", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Button() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "324", "Button", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Message text for when the Visual Basic project of the workbook cannot be reached. It is the
    ''' counterpart of the macro captions AttachMacroToWorkbook and DeleteMacros further down.
    ''' </summary>
    Friend Shared ReadOnly Property AccesstoVisualbasicprojectfailed() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "325", "Could not access MS Visual Basic project", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Message for a lost back-end connection. Keys 327 to 329 are not used in this class, so the
    ''' run jumps from 326 to SaveWorkbook at 330.
    ''' </summary>
    Friend Shared ReadOnly Property BackendCutTheConnection() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "326", "Disconnected from back-end system", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SaveWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "330", "Save Workbook", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The property name does not match the English wording it passes, "Display Connection
    ''' Parameters". Callers get whatever the lookup returns for key 331, so go by that key and
    ''' wording, not by the name.
    ''' </summary>
    Friend Shared ReadOnly Property YourConnectionParametersAreAsFollows() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "331", "Display Connection Parameters", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' This and the properties down to DBHost are field labels for connection and system details,
    ''' with keys 332 to 355. Keys 335, 341 and 348 are skipped in this run, so do not assume that
    ''' the next free key follows the last one used.
    ''' </summary>
    Friend Shared ReadOnly Property Client() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "332", "Client", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property User() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "333", "User", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Language() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "334", "Language", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SystemInformation() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "336", "System Information", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property NotImplemented() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "337", "Not Implemented", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Application Server (338) is one of several labels that identify where the session runs. Host
    ''' (342) and DBHost (355, "Database Host") are separate entries with their own keys, so each
    ''' can be worded independently.
    ''' </summary>
    Friend Shared ReadOnly Property ApplicationServer() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "338", "Application Server", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CharacterType() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "339", "Character Type", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Database() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "340", "Database", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Host sits at key 342, after the gap at 341 that follows Database (340).
    ''' </summary>
    Friend Shared ReadOnly Property Host() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "342", "Host", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DatabaseSystem() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "343", "Database System", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property FloatingType() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "344", "Floating Type", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property IntegerType() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "345", "Integer Type", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property IPAddress() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "346", "IP Address", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property OperatingSystem() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "347", "Operating System", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Protocol sits at key 349, after the gap at 348 that follows OperatingSystem (347).
    ''' </summary>
    Friend Shared ReadOnly Property Protocol() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "349", "Protocol", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SAPRelease() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "350", "SAP Release", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SystemID() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "351", "System ID", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SystemName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "352", "System Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property TimeZone() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "353", "Time Zone", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' UserName (354) is a different entry from User (333) and from CurrentUser (380). Each has its
    ''' own key, so changing one wording leaves the others as they are.
    ''' </summary>
    Friend Shared ReadOnly Property UserName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "354", "User Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DBHost() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "355", "Database Host", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Label for thread information, at key 356, the last entry before the workbook settings block
    ''' begins.
    ''' </summary>
    Friend Shared ReadOnly Property BExThreads() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "356", "BEx Threads", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayWarnings (357) pairs with DoNotDisplayWarnings (421). The other message-level
    ''' captions, DisplayErrors and DisplayInformation, live in the 416 to 421 run, so this one is
    ''' numbered away from its siblings.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayWarnings() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "357", "Display Warnings", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' AssociatedCharts (358), Description (359) and Role (360) are general captions placed just
    ''' before the workbook settings run that starts at WorkbookSettings.
    ''' </summary>
    Friend Shared ReadOnly Property AssociatedCharts() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "358", "Associated Charts", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Description() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "359", "Description", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Role() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "360", "Role", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Heading for the workbook settings group. The option captions from HideWorkbookDuringRender
    ''' (362) to RefreshWorkbookOnOpen (365) follow directly after it, then the load-state texts 366
    ''' to 368.
    ''' </summary>
    Friend Shared ReadOnly Property WorkbookSettings() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "361", "Workbook Settings", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property HideWorkbookDuringRender() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "362", "Hide Workbook During Render", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property ProcessVariablesOnRefresh() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "363", "Process Variables on Refresh", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The English wording is "Password-Protect Workbook", which is more specific than the property
    ''' name. The password entry labels are Password (425) and ConfirmPassword (424).
    ''' </summary>
    Friend Shared ReadOnly Property ProtectWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "364", "Password-Protect Workbook", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property RefreshWorkbookOnOpen() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "365", "Refresh Workbook on Open", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' LoadedFromServer (366) and WorkbookNotLoadedFromServer (368) are the two state texts.
    ''' WorkbookName (367) lies between them, so the keys do not pair up next to each other.
    ''' </summary>
    Friend Shared ReadOnly Property LoadedFromServer() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "366", "Loaded from Server", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property WorkbookName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "367", "Workbook Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property WorkbookNotLoadedFromServer() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "368", "Workbook Not Loaded from Server", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' From here the captions describe a query. Most "Display ..." toggles (370 to 379, 386, 388)
    ''' have a matching value label, such as DisplayKeyDate (374) with KeyDate (381), or
    ''' DisplayQueryDescription (386) with QueryDescription (387).
    ''' </summary>
    Friend Shared ReadOnly Property QueryName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "369", "Query Name", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The property name says author, but the wording is "Display Created By". Its value label is
    ''' Author (385), whose wording is also "Created By", so both follow the "Created By" phrasing.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayQueryAuthor() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "370", "Display Created By", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayLastChangedBy() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "371", "Display Last Changed By", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Toggle caption at key 372 for showing the InfoProvider name. The matching value label is
    ''' InfoProvider (378).
    ''' </summary>
    Friend Shared ReadOnly Property DisplayInfoProviderName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "372", "Display InfoProvider Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayQueryTechnicalName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "373", "Display Query Technical Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayKeyDate() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "374", "Display Key Date", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayLastChangedAtTime (375) pairs with LastChangedTime (383). DisplayLastChangedBy (371)
    ''' pairs with LastChangedBy (382). Both English phrases start with "Last Changed", but they are
    ''' separate entries with separate keys.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayLastChangedAtTime() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "375", "Display Last Changed", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayCurrentUserName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "376", "Display Current User", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayLastRefreshedTime (377) pairs with LastRefreshed (384).
    ''' </summary>
    Friend Shared ReadOnly Property DisplayLastRefreshedTime() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "377", "Display Last Refreshed", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property InfoProvider() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "378", "InfoProvider", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayCaption (379) is a display toggle that has no matching value label in this class.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayCaption() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "379", "Display Caption", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CurrentUser() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "380", "Current User", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property KeyDate() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "381", "Key Date", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property LastChangedBy() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "382", "Last Changed By", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property LastChangedTime() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "383", "Last Changed", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property LastRefreshed() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "384", "Last Refreshed", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Author() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "385", "Created By", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayQueryDescription() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "386", "Display Query Description", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property QueryDescription() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "387", "Query Description", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayRolluptime (388) is worded "Display Rollup Time". The following StatusOfData (389) is
    ''' a separate label, not the value that this toggle shows.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayRolluptime() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "388", "Display Rollup Time", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property StatusOfData() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "389", "Status of Data", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' RemoveDrillAcross (390) and DrillAcross (391) are the drill-across pair.
    ''' </summary>
    Friend Shared ReadOnly Property RemoveDrillAcross() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "390", "Remove Drill Across", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The wording "Drill Down in Columns" is the same as DrillDownColumns (509), but the key is
    ''' different (391). The two are translated and maintained as independent entries, so editing
    ''' one does not change the other.
    ''' </summary>
    Friend Shared ReadOnly Property DrillAcross() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "391", "Drill Down in Columns", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Keys 393 to 408 are captions for a dimension and filter display element. Keys 400 and 401 do
    ''' not appear, so the run jumps from DisplaySettings (399) to DisplayStaticFilterValues (402).
    ''' </summary>
    Friend Shared ReadOnly Property AvailableDimensions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "393", "Available Dimensions", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayDimensionsHorizontally() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "394", "Display Dimensions Horizontally", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayFilterTexts() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "395", "Display Filter Texts", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Label for a count setting, at key 396. This property only supplies the caption; any range
    ''' for the number itself is handled elsewhere.
    ''' </summary>
    Friend Shared ReadOnly Property NumberOfDimensionsPerRow() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "396", "Number of Dimensions Per Row", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property AllowFiltering() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "397", "Allow Filtering", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property AllowNavigation() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "398", "Allow Navigation", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplaySettings() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "399", "Display Settings", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayStaticFilterValues() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "402", "Display Static Filter Values", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayVariableValues() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "403", "Display Variable Values", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The property names say "On" but the wording says "from": "Display Dimensions from Rows",
    ''' "from Free Characteristics" and "from Columns" (404 to 406). Go by the returned text when
    ''' matching a caption to the option it describes.
    ''' </summary>
    Friend Shared ReadOnly Property ShowDimensionsOnRows() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "404", "Display Dimensions from Rows", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property ShowDimensionsonFreeCharacteristics() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "405", "Display Dimensions from Free Characteristics", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property ShowDimensionsOnColumns() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "406", "Display Dimensions from Columns", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayDimensions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "407", "Display Dimensions", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayLabel() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "408", "Display Label", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The name says "Attach" but the wording is "Add Macro to Workbook". Its counterpart is
    ''' DeleteMacros (410).
    ''' </summary>
    Friend Shared ReadOnly Property AttachMacroToWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "409", "Add Macro to Workbook", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DeleteMacros() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "410", "Delete Macros", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' FilterListProperties (411) and FilterListName (412) caption the settings of a filter list.
    ''' DisplayCharacteristicText (413) and SelectedDimensions (414) continue that run.
    ''' </summary>
    Friend Shared ReadOnly Property FilterListProperties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "411", "Properties for List of Filters", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property FilterListName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "412", "Filter List Name", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayCharacteristicText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "413", "Display Characteristic Text", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SelectedDimensions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "414", "Selected Dimensions", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property PresentationStyle() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "415", "Presentation Style", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DisplayErrors (416), DisplayInformation (417), NoMessages (418) and the three "Do Not
    ''' Display" captions (419 to 421) form the message-level choices. DisplayWarnings (357), the
    ''' missing positive choice for warnings, sits much earlier in the key range.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayErrors() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "416", "Display Errors", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayInformation() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "417", "Display Information", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property NoMessages() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "418", "No Messages", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DoNotDisplayErrors() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "419", "Do Not Display Errors", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DoNotDisplayInformation() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "420", "Do Not Display Information", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DoNotDisplayWarnings() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "421", "Do Not Display Warnings", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DeselectAll (422) and SelectAll (423) are list-action captions, with the deselect key
    ''' numbered before the select key.
    ''' </summary>
    Friend Shared ReadOnly Property DeselectAll() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "422", "Deselect All", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SelectAll() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "423", "Select All", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' ConfirmPassword (424) comes before Password (425) in key order. Both are labels only; no
    ''' password value passes through this class.
    ''' </summary>
    Friend Shared ReadOnly Property ConfirmPassword() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "424", "Confirm Password", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Password() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "425", "Password", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property ReadMode() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "426", "Read Mode", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property InsertText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "427", "Insert Text", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' ClassicStyle (428), CustomStyle (429) and DisplayStyle (430) are the style captions.
    ''' PresentationStyle (415) is a separate label in the filter-list run.
    ''' </summary>
    Friend Shared ReadOnly Property ClassicStyle() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "428", "Classic Style", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CustomStyle() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "429", "Custom Style", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayStyle() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "430", "Display Style", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayVariableValueTexts() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "431", "Display Variable Value Texts", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayAllStaticFilters() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "432", "Display All Static Filters", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' A full-sentence notice at key 433, including its final period. Keys 434 to 440 are not used
    ''' in this class, so the next entry is key 441.
    ''' </summary>
    Friend Shared ReadOnly Property DimensionsWillBeFetchedOnceTheVariablesAreFilled() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "433", "Dimensions will be fetched once the variables are filled.", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The English wording ends with a colon and a space, so any text a caller puts after it is
    ''' already separated from the prompt. Trimming that ending would join the prompt and the
    ''' appended text directly.
    ''' </summary>
    Friend Shared ReadOnly Property PleaseProvidePasswordForWorksheet() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "441", "Please provide password for worksheet: ", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property UseXLSFileFormat() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "442", "Use XLS File Format", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property TheSelectionIsNotInAValidRange() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "443", "This selection is not in a valid range", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Key 445 closes the 4xx run. Key 444 is not used here, and the navigation captions start at
    ''' 501.
    ''' </summary>
    Friend Shared ReadOnly Property OptimizeForLargeWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "445", "Optimize for Large Workbook", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' From key 501 on, the captions are for filter, drilldown, sort and hierarchy actions. Those
    ''' that end in "..." (SelectFilterValue 503, QueryProperties 507) have wording that signals a
    ''' follow-up dialog.
    ''' </summary>
    Friend Shared ReadOnly Property KeepFilterValue() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "501", "Keep Filter Value", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property KeepFilterValueOnAxis() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "502", "Keep Filter Value on Axis", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SelectFilterValue() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "503", "Select Filter Value...", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property RemoveFilter() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "504", "Remove Filter", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Properties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "505", "Properties", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CurrencyConversion() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "506", "Currency Conversion", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property QueryProperties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "507", "Query Properties...", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The English phrase is built by concatenation, and iString is also passed as the only element
    ''' of the argument array. For example, iString "Region" passes "Add Drilldown According to
    ''' Region in Rows" together with {"Region"}. If iString is Nothing, &amp; treats it as an empty
    ''' string, so the phrase becomes "Add Drilldown According to  in Rows" with two spaces, while
    ''' the array holds Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property DrillDown(ByVal iString As String) As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "508", "Add Drilldown According to " & iString & " in Rows", New String() {iString})
        End Get
    End Property

    ''' <summary>
    ''' DrillDownColumns (509) and DrillDownRow (510) are fixed captions without a parameter, unlike
    ''' DrillDown above.
    ''' </summary>
    Friend Shared ReadOnly Property DrillDownColumns() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "509", "Drill Down in Columns", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property DrillDownRow() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "510", "Drill Down in Rows", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' RemoveDrillDown (511) and SwapAxes (512) are further single-step navigation captions with
    ''' fixed wording.
    ''' </summary>
    Friend Shared ReadOnly Property RemoveDrillDown() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "511", "Remove Drilldown", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SwapAxes() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "512", "Swap Axes", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SelectValue() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "513", "Select Value", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' ActivateHierarchy (514) pairs with DeactivateHierarchy (520). ExpandHierarchyNode (521) and
    ''' CollapseHierarchyNode (522) follow right after the deactivate caption.
    ''' </summary>
    Friend Shared ReadOnly Property ActivateHierarchy() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "514", "Activate Hierarchy", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' The property name is Back, but the wording is "Back One Navigation Step". BackToStart (516)
    ''' and Forward (517) complete the navigation-history captions. Key 518 is not used in this
    ''' class.
    ''' </summary>
    Friend Shared ReadOnly Property Back() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "515", "Back One Navigation Step", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property BackToStart() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "516", "Back to Start", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property Forward() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "517", "Forward", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property SimpleMenu() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "519", "Simple Menu", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' DeactivateHierarchy reads key 520, after SimpleMenu at 519. Its English phrase is passed
    ''' exactly as written.
    ''' </summary>
    Friend Shared ReadOnly Property DeactivateHierarchy() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "520", "Deactivate Hiearchy", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property ExpandHierarchyNode() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "521", "Expand Hierarchy Node", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property CollapseHierarchyNode() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "522", "Collapse Hierarchy Node", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' FilterAndDrillDown (523) ends with "By", so it reads as the start of a phrase. Key 524 is
    ''' not used here.
    ''' </summary>
    Friend Shared ReadOnly Property FilterAndDrillDown() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "523", "Filter and Drill Down By", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' Works like DrillDown: iText is inserted after "Sort " and also passed as the single
    ''' argument. For example, iText "Ascending" passes "Sort Ascending" with {"Ascending"}. That is
    ''' the same English as SortAscending (526), but it uses key 525, so the two can be translated
    ''' differently.
    ''' </summary>
    Friend Shared ReadOnly Property Sort(ByVal iText As String) As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "525", "Sort " & iText, New String() {iText})
        End Get
    End Property

    Friend Shared ReadOnly Property SortAscending() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "526", "Sort Ascending", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' AscendingByKey (527) and AscendingByText (528) are the two ascending sort options.
    ''' </summary>
    Friend Shared ReadOnly Property AscendingByKey() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "527", "Ascending by Key", New String() {})
        End Get
    End Property

    Friend Shared ReadOnly Property AscendingByText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "528", "Ascending by Text", New String() {})
        End Get
    End Property

    ''' <summary>
    ''' SortDescending (529) is the last key in this class. It has no "by key" or "by text" variants
    ''' here, unlike the ascending case.
    ''' </summary>
    Friend Shared ReadOnly Property SortDescending() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "529", "Sort Descending", New String() {})
        End Get
    End Property
#End Region

End Class
