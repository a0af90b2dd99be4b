Imports dramevel.bi.et.Communication

Partial Friend NotInheritable Class BExAddInTexts

    ''' <summary>
    ''' ChangeOrder is the only text here whose result depends on the connection state and the
    ''' server version. Every other property always goes to the lookup.
    ''' </summary>
    Friend Shared ReadOnly Property ChangeOrder() As String
        Get
            ' Without a connection no server text can be read, so the English default at the
            ' end is returned.
            If CommunicationFactory.Connected Then
                ' Servers that pass this version check supply the text themselves. For servers
                ' that fail it, English and German are answered locally.
                If CommunicationFactory.SAPConnection.CheckServerVersion("70010/0002") Then
                    ' Servers that pass the check read key 125 of group RSR_NET_SELECTOR_TEXT. No
                    ' other property in this file uses that group. "Change Order" is passed only
                    ' as the default that goes with the lookup.
                    Return BExTextPool.BWTextReport("RSR_NET_SELECTOR_TEXT", "125", "Change Order")
                Else
                    ' Any language other than EN or DE falls out of the Select. It then takes
                    ' the same server lookup as a server that passes the check.
                    Select Case CommunicationFactory.SAPConnection.BWLanguage
                        ' Only these two language codes get a local literal. Any other BWLanguage
                        ' value matches no Case and drops through to the lookup after End Select.
                        Case "EN"
                            ' Returned straight away, with no call to BExTextPool. This literal is
                            ' the same as the default used by both lookups and by the disconnected
                            ' case.
                            Return "Change Order"
                        Case "DE"
                            ' This is the only non-English literal in this file. Every other
                            ' German text has to come from the text pool.
                            Return "Reihenfolge ändern"
                    End Select
                    ' This is the same group, key and default as the call in the passing branch.
                    ' If one of them changes, change both calls, or the two server paths will
                    ' return different texts.
                    Return BExTextPool.BWTextReport("RSR_NET_SELECTOR_TEXT", "125", "Change Order")
                End If
            End If
            ' Reached only when Connected is False. Each branch inside the connected block ends in
            ' a Return, so a connected call never gets here.
            Return "Change Order"
        End Get
    End Property

    ''' <summary>
    ''' Each text is looked up by group and key, with the English default as the third argument.
    ''' Keys are only unique within their group. For example, "030" is VariantDataprovider in
    ''' RSR_BEXANALYZER_TEXT_DE and B4HanaModeActionCanceled in RSB4HANA. The getter repeats the
    ''' lookup on every read, since nothing is cached in this class.
    ''' </summary>
    Friend Shared ReadOnly Property DeletePlanningFunction() As System.String
        Get
            ' P01 to P08 follow one pattern: Delete, Create, Change and Assign for planning
            ' functions, then the same four for planning sequences. For example,
            ' ChangePlanningSequence is P07, which is P03 plus four.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P01", "Delete Planning Function")
        End Get
    End Property
    ''' <summary>
    ''' P02 is the Create slot for functions. The matching Create slot for sequences is P06.
    ''' </summary>
    Friend Shared ReadOnly Property CreatePlanningFunction() As System.String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P02", "Create Planning Function")
        End Get
    End Property
    Friend Shared ReadOnly Property ChangePlanningFunction() As System.String
        Get
            ' P03 is the Change slot for functions. ChangePlanningSequence uses P07.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P03", "Change Planning Function")
        End Get
    End Property
    Friend Shared ReadOnly Property AssignPlanningFunction() As System.String
        Get
            ' P04 is the last of the function keys. The sequence keys start at P05.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P04", "Assign Planning Function")
        End Get
    End Property
    Friend Shared ReadOnly Property DeletePlanningSequence() As System.String
        Get
            ' P05 opens the sequence block with Delete, in the same order the function block uses
            ' from P01.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P05", "Delete Planning Sequence")
        End Get
    End Property
    Friend Shared ReadOnly Property CreatePlanningSequence() As System.String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P06", "Create Planning Sequence")
        End Get
    End Property
    Friend Shared ReadOnly Property ChangePlanningSequence() As System.String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P07", "Change Planning Sequence")
        End Get
    End Property
    Friend Shared ReadOnly Property AssignPlanningSequence() As System.String
        Get
            ' P08 closes the function and sequence block. The shape texts use the next two keys.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P08", "Assign Planning Sequence")
        End Get
    End Property
    Friend Shared ReadOnly Property AssignShape() As System.String
        Get
            ' P09 and P10 are a pair for shapes: assign, then remove. There are no Create or
            ' Change variants for shapes.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P09", "Assign Shape")
        End Get
    End Property
    Friend Shared ReadOnly Property RemoveAssignedShape() As System.String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P10", "Remove Assigned Shape")
        End Get
    End Property
    Friend Shared ReadOnly Property RefreshRequiredBeforeValueInput() As System.String
        Get
            ' P11 is the last key before the jump to P90. Its default is sentence case, while the
            ' P01 to P10 defaults are title case.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P11", "Refresh required before value input")
        End Get
    End Property
    ''' <summary>
    ''' The keys jump from P11 to P90 in this group. Only the keys listed here are read.
    ''' </summary>
    Friend Shared ReadOnly Property ProcessChangedData() As System.String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P90", "Process Changed Data")
        End Get
    End Property
    Friend Shared ReadOnly Property SpecifyAggregationLevel() As System.String
        Get
            ' P91 and P92 are separate keys even though one default contains the other. Changing
            ' one text in the pool does not change the other.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P91", "Specify Aggregation Level")
        End Get
    End Property
    Friend Shared ReadOnly Property AggregationLevel() As System.String
        Get
            ' AggregationLevel reads P92 on its own. It is not built from SpecifyAggregationLevel.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "P92", "Aggregation Level")
        End Get
    End Property
    ''' <summary>
    ''' The letter prefix (P, G, E, S) is part of the key string, not a separate argument.
    ''' </summary>
    Friend Shared ReadOnly Property NewLogonRequiredForChangesToTakePlace() As System.String
        Get
            ' G01 is the only key in this file that starts with G.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "G01", "New Logon is Required for changes to take place")
        End Get
    End Property
    Friend Shared ReadOnly Property ExceptionAfterListCalculation() As System.String
        Get
            ' E18 is the only key in this file that starts with E. The default holds only "After
            ' List Calculation", so callers get that bare phrase.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E18", "After List Calculation")
        End Get
    End Property
    ''' <summary>
    ''' The dimension name is used twice: appended to the English default and passed in the
    ''' argument array. A change to the parameter has to be made in both places.
    ''' </summary>
    Friend Shared ReadOnly Property AggregationForDimensionNotAllowedForTabularDisplay(ByVal iText As String) As System.String
        Get
            ' Worked example: an iText of "0CALMONTH" gives a default that ends in "Cannot move
            ' 0CALMONTH". An empty iText leaves the default ending in "Cannot move " with a
            ' trailing space.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "S09", "Aggregation is not supported for tabular view. Kindly change the data formatting to 'Multidimensional view' in Query Properties. Cannot move " & iText, New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayMessages() As System.String
        Get
            ' S05 comes after S09 in this file. The order of properties here does not follow the
            ' order of keys within a prefix.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "S05", "Display Messages")
        End Get
    End Property

    ''' <summary>
    ''' The argument array lists sheet before item, the same order the default text uses them.
    ''' </summary>
    Friend Shared ReadOnly Property CantFindWorksheet(ByVal iSheetName As String, ByVal iItemName As String) As System.String
        Get
            ' Key 009 here belongs to RSR_BEXANALYZER_TEXT_DE. Conditions reads 009 from
            ' RSR_BEXANALYZER_TEXT, and the group argument is the only thing that keeps the two
            ' apart.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "009", "Can't find the sheet " & iSheetName & " for the Design Item " & iItemName & " in the Workbook", New String() {iSheetName, iItemName})
        End Get
    End Property

    ''' <summary>
    ''' From here on the group is RSR_BEXANALYZER_TEXT_DE, whose keys are three-digit numbers.
    ''' The default passed is still English.
    ''' </summary>
    Friend Shared ReadOnly Property FromatNotYetSupported() As System.String
        Get
            ' 010 of this group is a different text from ConsiderQueryDefinition, which reads 010
            ' from RSR_BEXANALYZER_TEXT.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "010", "File Format Not Yet Supported!")
        End Get
    End Property

    ' Text for the reset prompt
    Public Shared ReadOnly Property UnsavedPlanValuesWillGetLost() As String
        Get
            ' Keys 021 to 026 are a consecutive run of six prompt texts. In RSR_BEXANALYZER_TEXT,
            ' 021 is DisplayStatisticInformation instead.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "021", "Unsaved Plan Values Will Get Lost")
        End Get
    End Property

    ' Text for the reset prompt
    Public Shared ReadOnly Property DoYouWantToProceed() As String
        Get
            ' 022 holds only the question. Pairing it with the other reset texts is up to the
            ' caller.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "022", "Do You want to proceed?")
        End Get
    End Property

    ' Text for the reset prompt
    Public Shared ReadOnly Property PlanValuesExist() As String
        Get
            ' 023 is a short heading form, next to the longer sentence in 026.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "023", "Plan Values Exist")
        End Get
    End Property

    ' Text for the reset prompt
    Public Shared ReadOnly Property ResetValues() As String
        Get
            ' ResetValues uses 024 and ResetExcelValues uses 025. They are separate keys, so the
            ' two labels can differ by language.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "024", "Reset Values")
        End Get
    End Property
    ' Text for the reset prompt
    Public Shared ReadOnly Property ResetExcelValues() As String
        Get
            ' 025 is the last fixed reset text. 026 takes a workbook argument.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "025", "Reset Excel Values")
        End Get
    End Property

    ' Text for the reset prompt
    Public Shared ReadOnly Property TheWorkbookContainsUnsavedPlanValues(ByVal iWorkbook As String) As String
        Get
            ' As with the other parameterised texts, the workbook name goes both into the
            ' default and into the argument array.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "026", "The Workbook " & iWorkbook & " Contains Unsaved Plan Values", New String() {iWorkbook})
        End Get
    End Property

    ' for the planview running out of Excel before query designer
    Public Shared ReadOnly Property StartOfQueryDesignerNotPossible() As String
        Get
            ' 027 comes straight after the reset run. The comment above it describes a different
            ' context from the reset prompt.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "027", "Start of Query Designer Not Possible")
        End Get
    End Property

    ''' <summary>
    ''' Keys 028 to 033 belong to the parent choice for variable variants. The defaults describe
    ''' three options: automatic, data provider and workbook id.
    ''' </summary>
    Public Shared ReadOnly Property ParentForVariableVariants() As String
        Get
            ' 028 is the heading for the parent choice that keys 029 to 033 fill in.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "028", "Parent for variable variants")
        End Get
    End Property

    ''' <summary>
    ''' 029 is the short label for the Automatic option. Its longer explanation is the tooltip text
    ''' at 031.
    ''' </summary>
    Public Shared ReadOnly Property VariantAutomatic() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "029", "Automatic")
        End Get
    End Property

    ''' <summary>
    ''' 030 is the short label for the Dataprovider option. Its tooltip is 033, not the next key.
    ''' The Workbook option has a tooltip at 032 but no short label among keys 029 to 033.
    ''' </summary>
    Public Shared ReadOnly Property VariantDataprovider() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "030", "Dataprovider")
        End Get
    End Property

    Public Shared ReadOnly Property VariantTtpAutomatic() As String
        Get
            ' This default states the Automatic rule: with exactly one data provider, use it;
            ' otherwise use the workbook id.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "031", "If only one Dataprovider, use Dataprovider, else use Workbook Id")
        End Get
    End Property

    ''' <summary>
    ''' 032 is the tooltip for the Workbook Id option. It sits between the Automatic tooltip (031)
    ''' and the Dataprovider tooltip (033).
    ''' </summary>
    Public Shared ReadOnly Property VariantTtpWorkbook() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "032", "Use Workbook Id as parent")
        End Get
    End Property

    ''' <summary>
    ''' 033 ends the variable-variant run. The next key read in this group is 034.
    ''' </summary>
    Public Shared ReadOnly Property VariantTtpDataprovider() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "033", "Use selected Dataprovider")
        End Get
    End Property

    ''' <summary>
    ''' 034 is followed by 038. This file reads none of 035, 036 and 037 in RSR_BEXANALYZER_TEXT_DE.
    ''' </summary>
    Public Shared ReadOnly Property TabVariables() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "034", "Variables")
        End Get
    End Property

    Public Shared ReadOnly Property SupportSingleDataProviderRefresh() As String
        Get
            ' 038 is the option label. 039 is the action label for the same single data provider
            ' refresh feature.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "038", "Support Single Data Provider Refresh")
        End Get
    End Property

    Public Shared ReadOnly Property RefreshThisQuery() As String
        Get
            ' 039 is a separate key from RefreshThisQuery's label at 038, so the option and the
            ' action can be translated apart.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "039", "Refresh This Query")
        End Get
    End Property

    Public Shared ReadOnly Property Variance() As String
        Get
            ' 040 in this group is Variance. In RSR_BEXANALYZER_TEXT, 040 is the 3.x overwrite
            ' question.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "040", "Variance")
        End Get
    End Property

    Public Shared ReadOnly Property TheWorkbookIsCorruptAndCouldNotBeLoaded() As String
        Get
            ' 041 to 043 are next to each other: the corrupt-workbook message first, then two
            ' choices worded as options.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "041", "The Workbook is Corrupt and Could Not be Loaded")
        End Get
    End Property

    Public Shared ReadOnly Property DoNotRunExitMacros() As String
        Get
            ' 042 is worded as a negative option, "Do Not Run". Its value is its label text, not a
            ' flag.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "042", "Do Not Run Exit Macros")
        End Get
    End Property

    Public Shared ReadOnly Property RunInRepairMode() As String
        Get
            ' 043 is the repair option that sits next to 042.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "043", "Run in Repair Mode")
        End Get
    End Property

    Public Shared ReadOnly Property ReferenceKeys() As String
        Get
            ' 044 is followed by 067. The keys in between are not read from this group in this
            ' file.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "044", "Reference Keys")
        End Get
    End Property

    ' for the message popup
    Public Shared ReadOnly Property MessagePopupTitle() As String
        Get
            ' 067 in this group is the message window title. In RSR_BEXANALYZER_TEXT, 067 is the
            ' DrillAcrossSheets pattern.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "067", "BExAnalyzer Message Window")
        End Get
    End Property

    'BW4HANA
    Friend Shared ReadOnly Property B4HanaModeActionCanceled As String
        Get
            ' RSB4HANA holds the BW4HANA edition texts. Of keys 030 to 035, only 030, 032, 034
            ' and 035 are read here.
            Return BExTextPool.BWTextReport("RSB4HANA", "030", "Action canceled. Use SAP BI Analysis for Microsoft Excel instead.")
        End Get
    End Property

    ''' <summary>
    ''' Worked example: an iObject of "Query" gives the default "Object type Query cannot be created
    ''' in BW4HANA edition", with "Query" also passed as the only argument.
    ''' </summary>
    Friend Shared ReadOnly Property B4HanaModeObjectCannotBeSaved(ByVal iObject As String) As String
        Get
            ' The object type is inserted into the text, so one key covers every type that
            ' cannot be created.
            Return BExTextPool.BWTextReport("RSB4HANA", "032", "Object type " & iObject & " cannot be created in BW4HANA edition", New String() {iObject})
        End Get
    End Property

    Friend Shared ReadOnly Property B4HanaModeXLWB As String
        Get
            ' 034 covers workbooks with one fixed sentence. Unlike 032, it takes no object
            ' argument.
            Return BExTextPool.BWTextReport("RSB4HANA", "034", "Workbooks cannot be maintained or created in BW4HANA edition")
        End Get
    End Property

    Friend Shared ReadOnly Property B4HanaModeTHEM As String
        Get
            ' 035 is the themes counterpart of 034, worded the same way apart from the object
            ' named.
            Return BExTextPool.BWTextReport("RSB4HANA", "035", "Themes cannot be maintained or created in BW4HANA edition")
        End Get
    End Property

    ' Texts that the forms and menus read and that no other part declared; keys 002 to 074.
    Friend Shared ReadOnly Property AddLocalFormula() As String
        Get
            ' In this run, keys 002 to 063 follow the alphabetical order of the property names. A
            ' new text goes on a new key, because renumbering would change which stored text each
            ' existing property reads.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "002", "Add Local Formula")
        End Get
    End Property
    Friend Shared ReadOnly Property AllowInput() As String
        Get
            ' 003 is a label. Whether input is allowed depends on code elsewhere, not on this
            ' text.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "003", "Allow Input")
        End Get
    End Property
    Friend Shared ReadOnly Property Apply() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "004", "Apply")
        End Get
    End Property
    Friend Shared ReadOnly Property AskWehtherToTransferBeforeNavigation() As String
        Get
            ' 005, 022 and 061 are the three transfer-before-navigation choices: ask, do not
            ' transfer, and transfer. They are spread across the run because of the alphabetical
            ' ordering.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "005", "Ask Whether to Transfer Before Navigation")
        End Get
    End Property
    Friend Shared ReadOnly Property Behaviour() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "006", "Behaviour")
        End Get
    End Property
    Friend Shared ReadOnly Property Bookmarks() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "007", "Bookmarks")
        End Get
    End Property
    Friend Shared ReadOnly Property CollectStatisticInformation() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "008", "Collect Statistic Information")
        End Get
    End Property
    Friend Shared ReadOnly Property Conditions() As String
        Get
            ' 009 in this group is Conditions. CantFindWorksheet uses 009 in the DE group, so both
            ' group and key are needed to pick a text.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "009", "Conditions")
        End Get
    End Property
    Friend Shared ReadOnly Property ConsiderQueryDefinition() As String
        Get
            ' 010 in this group is ConsiderQueryDefinition. The DE group's 010 is the file-format
            ' message.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "010", "Consider Query Definition")
        End Get
    End Property
    Friend Shared ReadOnly Property ConvertToFormula() As String
        Get
            ' 011 and 012 both start with "Convert to" and are still separate texts.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "011", "Convert to Formula")
        End Get
    End Property
    Friend Shared ReadOnly Property ConverttoCurrencyAsDefinedinQuery() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "012", "Convert to Currency as Defined in Query")
        End Get
    End Property
    Friend Shared ReadOnly Property Copy() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "013", "Copy")
        End Get
    End Property
    Friend Shared ReadOnly Property DataProviderNotAssigned() As String
        Get
            ' 014 and 028 both report an assignment that is missing: one for the data provider,
            ' one for the InfoProvider.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "014", "Data Provider Not Assigned")
        End Get
    End Property
    Friend Shared ReadOnly Property Dimension() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "015", "Dimension")
        End Get
    End Property
    Friend Shared ReadOnly Property DimensionTable() As String
        Get
            ' 016 is its own key, even though its default starts with the text of 015.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "016", "Dimension Table")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayALLEntry() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "017", "Display ALL Entry")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayHierarchyIcons() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "018", "Display Hierarchy Icons")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayOptions() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "019", "Display Options")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplaySortIcons() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "020", "Display Sort Icons")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayStatisticInformation() As String
        Get
            ' 021 here is a statistic option. The DE group's 021 is the unsaved-plan-values
            ' warning.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "021", "Display Statistic Information")
        End Get
    End Property
    Friend Shared ReadOnly Property DoNotTransferBeforeNavigation() As String
        Get
            ' 022 is the "do not transfer" choice that pairs with 005 and 061.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "022", "Do Not Transfer Before Navigation")
        End Get
    End Property
    Friend Shared ReadOnly Property DocumentationNotAvailablePleaseContactYourAdmin() As String
        Get
            ' 023 is a full sentence shown when documentation is missing. It takes no argument.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "023", "Documentation not available. Please contact your administrator.")
        End Get
    End Property
    Friend Shared ReadOnly Property Documents() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "024", "Documents")
        End Get
    End Property
    Friend Shared ReadOnly Property Edit() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "025", "Edit")
        End Get
    End Property
    Friend Shared ReadOnly Property ExpandToLevel() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "026", "Expand to Level")
        End Get
    End Property
    Friend Shared ReadOnly Property Explain() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "027", "Explain")
        End Get
    End Property
    Friend Shared ReadOnly Property InfoProviderNotAssignedToDataProvider() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "028", "InfoProvider Not Assigned to Data Provider")
        End Get
    End Property
    Friend Shared ReadOnly Property Items() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "029", "Items")
        End Get
    End Property
    Friend Shared ReadOnly Property LaunchAnalyerWheneverExcelStarts() As String
        Get
            ' 030 is read from three groups in this file: here, in RSR_BEXANALYZER_TEXT_DE
            ' (VariantDataprovider) and in RSB4HANA (B4HanaModeActionCanceled).
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "030", "Launch the Add-in Whenever Excel Starts")
        End Get
    End Property
    Friend Shared ReadOnly Property Masterdata() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "031", "Master Data")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveBottomCol() As String
        Get
            ' 032 to 034 are the move-to-bottom texts for columns, free characteristics and rows.
            ' 035 to 037 repeat that order for top. For example, MoveTopRows is 037, which is
            ' MoveBottomRows' 034 plus three.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "032", "Move Selected Dimension of Columns to the Bottom")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveBottomFree() As String
        Get
            ' 033 is the free-characteristics slot in the bottom block. Its top counterpart is
            ' 036.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "033", "Move Selected Dimension of Free Characteristics to the Bottom")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveBottomRows() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "034", "Move Selected Dimension of Rows to the Bottom")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveTopCol() As String
        Get
            ' 035 opens the top block with columns, matching 032 in the bottom block.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "035", "Move Selected Dimension of Columns to the Top")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveTopFree() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "036", "Move Selected Dimension of Free Characteristics to the Top")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveTopRows() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "037", "Move Selected Dimension of Rows to the Top")
        End Get
    End Property
    Friend Shared ReadOnly Property NavigationState() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "038", "Navigation State")
        End Get
    End Property
    Friend Shared ReadOnly Property NotApplicable() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "039", "Not Applicable")
        End Get
    End Property
    Friend Shared ReadOnly Property OverwriteTheOld3xWorkbookWithThisUpgradedOne() As String
        Get
            ' 040 and 047 both concern upgraded 3.x workbooks: the overwrite question and the save
            ' label.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "040", "Overwrite the old 3.x workbook with this upgraded one?")
        End Get
    End Property
    Friend Shared ReadOnly Property OwnViews() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "041", "Own Views")
        End Get
    End Property
    Friend Shared ReadOnly Property PleaseEnterACorrectRangeWithThreeColumns() As String
        Get
            ' 042 names the three-column rule only in its text. This file does not check the
            ' column count.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "042", "Please enter a correct range with three columns")
        End Get
    End Property
    Friend Shared ReadOnly Property PleaseEnterADescription() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "043", "Please enter a description")
        End Get
    End Property
    Friend Shared ReadOnly Property PostedValues() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "044", "Posted Values")
        End Get
    End Property
    Friend Shared ReadOnly Property QueryViews() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "045", "Query Views")
        End Get
    End Property
    Friend Shared ReadOnly Property ResultAccess() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "046", "Result Access")
        End Get
    End Property
    Friend Shared ReadOnly Property SaveUpgraded3xWorkbook() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "047", "Save Upgraded 3.x Workbook")
        End Get
    End Property
    Friend Shared ReadOnly Property ShowOriginalCurrency() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "048", "Show Original Currency")
        End Get
    End Property
    Friend Shared ReadOnly Property SortAscendingByKey() As String
        Get
            ' 049 to 052 cover the four sort texts: ascending by key, ascending by text,
            ' descending by key, descending by text.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "049", "Sort Ascending by Key")
        End Get
    End Property
    Friend Shared ReadOnly Property SortAscendingByText() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "050", "Sort Ascending by Text")
        End Get
    End Property
    Friend Shared ReadOnly Property SortDescendingByKey() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "051", "Sort Descending by Key")
        End Get
    End Property
    Friend Shared ReadOnly Property SortDescendingByText() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "052", "Sort Descending by Text")
        End Get
    End Property
    Friend Shared ReadOnly Property Statistic() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "053", "Statistic")
        End Get
    End Property
    Friend Shared ReadOnly Property Styles() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "054", "Styles")
        End Get
    End Property
    Friend Shared ReadOnly Property Submit() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "055", "Submit")
        End Get
    End Property
    Friend Shared ReadOnly Property SuppressRepeatedKeyValues() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "056", "Suppress Repeated Key Values")
        End Get
    End Property
    Friend Shared ReadOnly Property SyntaxErrorInFormula() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "057", "Syntax error in formula")
        End Get
    End Property
    Friend Shared ReadOnly Property TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell() As String
        Get
            ' 058 is a full sentence with its advice built in. It takes no cell argument.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "058", "The cell is already occupied by an item. Choose a different cell.")
        End Get
    End Property
    Friend Shared ReadOnly Property Themes() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "059", "Themes")
        End Get
    End Property
    Friend Shared ReadOnly Property ThereAreVariablesPleaseChangeVariableValues() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "060", "There are variables. Please change the variable values.")
        End Get
    End Property
    Friend Shared ReadOnly Property TranferBeforeNavigation() As String
        Get
            ' 061 is the plain "transfer" choice in the trio with 005 and 022.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "061", "Transfer Before Navigation")
        End Get
    End Property
    Friend Shared ReadOnly Property UseCurrencyTranslation() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "062", "Use Currency Translation")
        End Get
    End Property
    Friend Shared ReadOnly Property WebAnalyzer() As String
        Get
            ' 063 ends the alphabetical run. The next key, 064, takes an argument.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "063", "Web Analysis")
        End Get
    End Property
    Friend Shared ReadOnly Property Change(ByVal iText As String) As String
        Get
            ' Worked example: an iText of "Filter" gives the default "Change Filter", and "Filter"
            ' is passed as the only argument.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "064", "Change " & iText, New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property Delete(ByVal iText As String) As String
        Get
            ' Delete reads 075, not 065, because 065 and 066 are taken by CreateNewQueryBasedOn.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "075", "Delete " & iText, New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property DrillAcross(ByVal iText As String) As String
        Get
            ' 076 puts the argument in the middle of the default. For example, "Customer" gives
            ' "Add Drilldown According to Customer in Columns".
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "076", "Add Drilldown According to " & iText & " in Columns", New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property CreateNewQueryBasedOn(Optional ByVal iQueryName As String = "") As String
        Get
            ' If the name is omitted, empty or Nothing, this line returns 065 with no argument
            ' array, because Nothing = "" is True in Visual Basic. Any other name falls through to
            ' 066.
            If iQueryName = "" Then Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "065", "Create New Query Based On...")
            ' 066 wraps the name in quotes. For example, "ZQ1" gives "Create New Query Based On
            ' 'ZQ1'...".
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "066", "Create New Query Based On '" & iQueryName & "'...", New String() {iQueryName})
        End Get
    End Property
    Friend Shared ReadOnly Property DrillAcrossSheets(ByVal iText As String) As String
        Get
            ' 067 puts the argument in the middle, as in "Drill Material Across Sheets" for an
            ' iText of "Material".
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "067", "Drill " & iText & " Across Sheets", New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property PropertiesForAttribute(ByVal iText As String) As String
        Get
            ' 068 appends the attribute name after a space, in the same way as the other
            ' appended-argument texts.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "068", "Properties For Attribute " & iText, New String() {iText})
        End Get
    End Property
    Friend Shared ReadOnly Property ResultAccessMode(ByVal iMode As api.BExDimension.BExResultSetAcessMode) As String
        Get
            ' Three named members get their own keys, 069 to 071.
            Select Case iMode
                Case api.BExDimension.BExResultSetAcessMode.overwrite : Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "069", "Overwrite")
                Case api.BExDimension.BExResultSetAcessMode.read : Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "070", "Read")
                Case api.BExDimension.BExResultSetAcessMode.add : Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "071", "Add")
                ' Any value not matched above, whatever enum member it is, gets 072 with the
                ' default "Add Rows".
                Case Else : Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "072", "Add Rows")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Text of a condition, exception or restriction operator, followed by the value when one is
    ''' given.
    ''' </summary>
    Friend Shared ReadOnly Property OperatorText(ByVal iOperator As Object, Optional ByVal iValue As String = "") As String
        Get
            ' iOperator must not be Nothing, because ToString is called on it directly. Matching
            ' then uses the resulting name text, so values of different types that produce the
            ' same name map the same way.
            Dim lText As String = iOperator.ToString()
            Select Case lText
                ' The six comparison codes map to fixed symbols, with no text pool lookup. A
                ' symbol is the same in every language.
                Case "cCOEQ" : lText = "="
                Case "cCOLT" : lText = "<"
                Case "cCOGT" : lText = ">"
                Case "cCOLE" : lText = "<="
                Case "cCOGE" : lText = ">="
                Case "cCONE" : lText = "<>"
                ' Two names share key 073, so "BetweenIncluding" and "Range" always produce the
                ' same text.
                Case "BetweenIncluding", "Range" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "073", "Between (Including Limits)")
                Case "BetweenExcluding" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "074", "Between (Excluding Limits)")
                ' "Group" maps to key 077, whose default is "Not Between".
                Case "Group" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "077", "Not Between")
                ' 078 to 081 are the deviation and average operators, looked up in the same group
                ' as the Between texts.
                Case "cCOabweich" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "078", "Deviation from Average (%)")
                Case "cCOSEDelt" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "079", "Deviation from Average (% of Standard Deviation)")
                Case "cCOPerOref" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "080", "Above Average (%)")
                Case "cCOPerVref" : lText = BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "081", "Below Average (%)")
                ' From here on, the text comes from other properties of this class (Top, Bottom,
                ' Everything and so on) instead of a direct pool call.
                Case "TopN" : lText = Top
                Case "BottomN" : lText = Bottom
                Case "AllHierarchyNodesAndMasterData" : lText = Everything
                Case "AllHierarchyNodes" : lText = EverythingExceptTotals
                Case "TotalsOnly" : lText = Totalsonly
                Case "FixedValue" : lText = FixedValue
                Case "Level" : lText = Level
            End Select
            ' Worked example: "cCOEQ" with "100" gives "= 100". A name that matches no Case is
            ' kept as it is, so "Foo" with an empty value gives "Foo". An empty or Nothing value
            ' adds nothing, so there is no trailing space.
            If iValue <> "" Then lText &= " " & iValue
            Return lText
        End Get
    End Property
    Friend Shared ReadOnly Property BExConditionState(ByVal iActive As Boolean) As String
        Get
            ' Conditions and exceptions share the Active and InActive texts, so both state lists
            ' show the same two words.
            If iActive Then Return Active
            Return InActive
        End Get
    End Property
    Friend Shared ReadOnly Property BExExceptionState(ByVal iState As api.BExException.BExExceptionState) As String
        Get
            ' Only Activated maps to Active. Every other exception state, whatever it is, shows
            ' InActive.
            If iState = api.BExException.BExExceptionState.Activated Then Return Active
            Return InActive
        End Get
    End Property

End Class
