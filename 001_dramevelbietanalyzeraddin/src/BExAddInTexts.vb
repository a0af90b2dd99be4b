' Supplies the add-in's user-facing captions, labels, menu entries and messages as shared
' read-only string properties, on a class that can be neither instantiated nor inherited. Nearly
' every getter makes one call to Communication.BExTextPool.BWTextReport with the group name
' "RSR_BEXANALYZER_TEXT", a three-digit key string and an English literal, and returns whatever
' that call yields. Nothing is cached, so each read repeats the call and reflects the state of the
' text pool and connection at that moment. Three getters take a string and pass it both inside the
' literal and as an extra argument. Only CreateCondition consults the server connection, and it
' chooses between the lookup and fixed English or German strings.
Partial Friend NotInheritable Class BExAddInTexts

    ''' <summary>
    ''' The private, empty constructor together with NotInheritable leaves the shared properties as
    ''' the only way in, so callers write BExAddInTexts.Create and never create an object of this
    ''' class.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the text stored under key "001". As with every getter here, the key string selects
    ''' the entry, not the property name. Renaming a property leaves its text unchanged, while
    ''' editing the key or the group name changes what comes back.
    ''' </summary>
    Friend Shared ReadOnly Property Create() As String
        Get
            ' The argument order is group, key, English literal. The literal is written out in
            ' each getter and not stored anywhere, so editing it here changes only what this one
            ' property passes to BWTextReport.
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "001", "Create")
        End Get
    End Property

    ''' <summary>
    ''' Keys are not contiguous. This one jumps from "001" to "103", and later keys such as "165",
    ''' "434" to "436", "446", "447", "994", "995" and "998" sit among lower ones. A new property
    ''' must therefore get its key by checking every key in the class, not by taking the number
    ''' after its neighbour.
    ''' </summary>
    Friend Shared ReadOnly Property TextName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "103", "Text Name")
        End Get
    End Property

    Friend Shared ReadOnly Property TextProperties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "104", "Properties for Text")
        End Get
    End Property

    Friend Shared ReadOnly Property AutoFit() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "106", "AutoFit")
        End Get
    End Property

    ''' <summary>
    ''' The literal contains a slash and spaces, "Query / Query View", and is passed exactly as
    ''' written. No splitting or trimming happens in this class.
    ''' </summary>
    Friend Shared ReadOnly Property QueryView() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "107", "Query / Query View")
        End Get
    End Property

    Friend Shared ReadOnly Property Range() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "108", "Range")
        End Get
    End Property

    Friend Shared ReadOnly Property TargetDataProvider() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "110", "Target Data Provider")
        End Get
    End Property

    Friend Shared ReadOnly Property ButtonText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "113", "Button Text")
        End Get
    End Property

    Friend Shared ReadOnly Property TextType() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "115", "Text Type")
        End Get
    End Property

    ''' <summary>
    ''' Key "116" is a separate entry from "240", which ChangeDataProvider uses. The create and
    ''' change captions come from different lookups even though both concern data providers.
    ''' </summary>
    Friend Shared ReadOnly Property CreateDataProvider() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "116", "Create Data Provider")
        End Get
    End Property

    ''' <summary>
    ''' Unlike every other getter, this one first asks the shared SAPConnection whether
    ''' CheckServerVersion passes for the literal "70010/0002". When it passes, the result is the
    ''' key "157" lookup, the same call the fallback branch below makes.
    ''' </summary>
    Friend Shared ReadOnly Property CreateCondition() As String
        Get
            ' Both this check and the language read below go through
            ' Communication.CommunicationFactory.SAPConnection. Reading this property therefore
            ' needs that connection object to be reachable, which none of the other getters in
            ' this class require.
            If Communication.CommunicationFactory.SAPConnection.CheckServerVersion("70010/0002") Then
                Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "157", "Create Condition")
            Else
                ' BWLanguage is consulted only when the version check fails. "EN" and "DE" get
                ' fixed strings that never reach the text pool, and any other value falls through
                ' to the key "157" lookup. For example, a connection that fails the check with
                ' language "DE" yields "Bedingung anlegen", while one with "FR" yields exactly
                ' what the passing branch would return.
                Select Case Communication.CommunicationFactory.SAPConnection.BWLanguage
                    Case "EN"
                        ' This wording appears three times in the getter: here, in the passing
                        ' branch and in the fallback. Changing only one of them makes the result
                        ' depend on which branch runs.
                        Return "Create Condition"
                    Case "DE"
                        ' This is the only non-English literal in the class, and this getter is
                        ' the only place that returns a literal directly instead of calling
                        ' BWTextReport.
                        Return "Bedingung anlegen"
                    Case Else
                        Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "157", "Create Condition")
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' Key "158" is a different entry from the "157" used by CreateCondition, so the "Condition"
    ''' and "Create Condition" captions are looked up independently.
    ''' </summary>
    Friend Shared ReadOnly Property Condition() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "158", "Condition")
        End Get
    End Property

    Friend Shared ReadOnly Property WrapText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "159", "Wrap text")
        End Get
    End Property

    ''' <summary>
    ''' Key "164" sits just below "165", which Opening3xWorkbookForUpgrade uses further down. Key
    ''' order and member order in this class do not follow each other.
    ''' </summary>
    Friend Shared ReadOnly Property SaveAndReuseVariables() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "164", "Save and reuse variables")
        End Get
    End Property

    Friend Shared ReadOnly Property Sign() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "168", "Sign")
        End Get
    End Property

    Friend Shared ReadOnly Property VariableType() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "169", "Variable Type")
        End Get
    End Property

    ''' <summary>
    ''' The six Value properties use consecutive keys "170" to "175", in the order LOW, LOW-KEY,
    ''' HIGH, HIGH-KEY, LOW-Text, HIGH-Text. Their hyphenated literals are passed verbatim.
    ''' </summary>
    Friend Shared ReadOnly Property ValueLOW() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "170", "Value-LOW")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueLOWKEY() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "171", "Value-LOW-KEY")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueHIGH() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "172", "Value-HIGH")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueHIGHKEY() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "173", "Value-HIGH-KEY")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueLOWText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "174", "Value-LOW-Text")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueHIGHText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "175", "Value-HIGH-Text")
        End Get
    End Property

    ''' <summary>
    ''' Key "176" begins a run of single-word or short field labels ("InfoObject", "Handle", "Output
    ''' Length") that continues the Value series numerically.
    ''' </summary>
    Friend Shared ReadOnly Property InfoObject() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "176", "InfoObject")
        End Get
    End Property

    Friend Shared ReadOnly Property Handle() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "177", "Handle")
        End Get
    End Property

    Friend Shared ReadOnly Property OutputLength() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "178", "Output Length")
        End Get
    End Property

    Friend Shared ReadOnly Property ParameterSelection() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "179", "Parameter Selection")
        End Get
    End Property

    ''' <summary>
    ''' Uses key "165", which falls numerically between SaveAndReuseVariables ("164") and Sign
    ''' ("168"), although it is declared after "179".
    ''' </summary>
    Friend Shared ReadOnly Property Opening3xWorkbookForUpgrade() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "165", "Opening 3.x workbook for upgrade")
        End Get
    End Property

    Friend Shared ReadOnly Property NoMacrosInvokedOnRefresh() As String 'NOTRANS
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "180", "No macros invoked on refresh")
        End Get
    End Property

    Friend Shared ReadOnly Property InvokeMacroOnRefresh() As String 'NOTRANS
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "181", "Invoke macro on refresh")
        End Get
    End Property

    ''' <summary>
    ''' Keys "182" and "183" continue from "181" above. Key "184" is not used by any property in
    ''' this class.
    ''' </summary>
    Friend Shared ReadOnly Property LocalFormula() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "182", "Local Formula")
        End Get
    End Property

    Friend Shared ReadOnly Property DataProviderName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "183", "Data Provider Name")
        End Get
    End Property

    ''' <summary>
    ''' Returns only the message text. The class performs no number parsing or validation itself.
    ''' </summary>
    Friend Shared ReadOnly Property PleaseEnterAValidNumber() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "185", "Please enter a valid number")
        End Get
    End Property

    Friend Shared ReadOnly Property SAPDefaultWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "186", "SAP Default Workbook")
        End Get
    End Property

    Friend Shared ReadOnly Property RollUpTimeFrom() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "187", "Rollup time From")
        End Get
    End Property

    ''' <summary>
    ''' Returns the text keyed "188", whose literal reads "Use Optimized Storage". Callers reach it
    ''' through the name UseOptimizeStorage, spelled as it stands here.
    ''' </summary>
    Friend Shared ReadOnly Property UseOptimizeStorage() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "188", "Use Optimized Storage")
        End Get
    End Property

    Friend Shared ReadOnly Property ShowCommentsAsExcelComments() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "189", "Show Comments As Excel Comments")
        End Get
    End Property

    ''' <summary>
    ''' The four move captions use consecutive keys "190" to "193", in the order up one, down one,
    ''' to top, to bottom. Each is a full sentence-style label passed as written.
    ''' </summary>
    Friend Shared ReadOnly Property MoveSelectedDataProviderUpOnePosition() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "190", "Move Selected Data Provider Up One Position")
        End Get
    End Property

    Friend Shared ReadOnly Property MoveSelectedDataProviderDownOnePosition() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "191", "Move Selected Data Provider Down One Position")
        End Get
    End Property

    Friend Shared ReadOnly Property MoveSelectedDataProviderToTop() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "192", "Move Selected Data Provider to Top")
        End Get
    End Property

    Friend Shared ReadOnly Property MoveSelectedDataProviderToBottom() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "193", "Move Selected Data Provider to Bottom")
        End Get
    End Property

    ''' <summary>
    ''' Keys "201", "203" and "204" skip "202". The numbering has gaps as well as reorderings, so no
    ''' key can be inferred from its position.
    ''' </summary>
    Friend Shared ReadOnly Property Advanced() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "201", "Advanced")
        End Get
    End Property

    Friend Shared ReadOnly Property Cancel() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "203", "Cancel")
        End Get
    End Property

    Friend Shared ReadOnly Property EnableCellProtection() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "204", "Enable Cell Protection")
        End Get
    End Property

    Friend Shared ReadOnly Property ContextMenu() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "205", "Context Menu")
        End Get
    End Property

    Friend Shared ReadOnly Property DataProvider() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "206", "Data Provider")
        End Get
    End Property

    Friend Shared ReadOnly Property Diagrams() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "207", "Diagrams")
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayServerInformation() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "208", "Display Server Information")
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayTrace() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "209", "Display Trace")
        End Get
    End Property

    ''' <summary>
    ''' Its literal "All" is the same as CellType_All's, but the keys differ ("210" against "294").
    ''' The two can return different texts and are not interchangeable.
    ''' </summary>
    Friend Shared ReadOnly Property All() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "210", "All")
        End Get
    End Property

    ''' <summary>
    ''' The property is spelled Edittable, while its literal is "Editable". Callers must use the
    ''' property name exactly as declared.
    ''' </summary>
    Friend Shared ReadOnly Property Edittable() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "211", "Editable")
        End Get
    End Property

    Friend Shared ReadOnly Property ApplyFormatting() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "212", "Apply Formatting")
        End Get
    End Property

    Friend Shared ReadOnly Property FunctionText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "213", "Function Text")
        End Get
    End Property

    Friend Shared ReadOnly Property DisplayGeneralTextElement() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "214", "Display General Text Element")
        End Get
    End Property

#Region "Buttons and Links"

    ''' <summary>
    ''' Entries inside this region follow the same single-lookup pattern as those above it. The
    ''' region only groups members for navigation and has no effect on behaviour.
    ''' </summary>
    Friend Shared ReadOnly Property InfoCube() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "215", "InfoCube")
        End Get
    End Property

    Friend Shared ReadOnly Property Ok() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "217", "OK")
        End Get
    End Property

    Friend Shared ReadOnly Property Open() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "218", "Open")
        End Get
    End Property

    ''' <summary>
    ''' The literal's trailing "..." is part of the passed string, as it is for OpenWorkbook,
    ''' SaveWorkbookAs and AssignWorkbookToRole.
    ''' </summary>
    Friend Shared ReadOnly Property OpenQuery() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "220", "Open Query...")
        End Get
    End Property

    Friend Shared ReadOnly Property OpenWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "222", "Open Workbook...")
        End Get
    End Property

    Friend Shared ReadOnly Property PauseAutomaticRefresh() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "223", "Pause Automatic Refresh")
        End Get
    End Property

    Friend Shared ReadOnly Property Save() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "225", "Save")
        End Get
    End Property

    Friend Shared ReadOnly Property SaveWorkbookAs() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "226", "Save Workbook As...")
        End Get
    End Property

    ''' <summary>
    ''' Uses key "434" with the literal "Assign To Role...", even though the property name mentions
    ''' a workbook. The three role and personalisation entries take keys "434" to "436" and sit
    ''' between "226" and "228".
    ''' </summary>
    Friend Shared ReadOnly Property AssignWorkbookToRole() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "434", "Assign To Role...")
        End Get
    End Property

    Friend Shared ReadOnly Property PersonalizeWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "435", "Personalize Workbook")
        End Get
    End Property

    Friend Shared ReadOnly Property RemovePersonalizedWorkbook() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "436", "Remove Personalized Workbook")
        End Get
    End Property

    ''' <summary>
    ''' Resumes the lower key sequence at "228", right after the "434" to "436" block above.
    ''' </summary>
    Friend Shared ReadOnly Property ServerConnection() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "228", "Server Connection")
        End Get
    End Property

    Friend Shared ReadOnly Property GlobalSettings() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "229", "Global Settings")
        End Get
    End Property

    Friend Shared ReadOnly Property Trace() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "230", "Trace")
        End Get
    End Property

    ''' <summary>
    ''' The three function-category names are split across keys "231", "446" and "447". The
    ''' mathematical one is not adjacent to the trigonometric and data ones.
    ''' </summary>
    Friend Shared ReadOnly Property MathFunctionName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "231", "Mathematical Functions")
        End Get
    End Property

    Friend Shared ReadOnly Property TrigFunctionName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "446", "Trigonometric Functions")
        End Get
    End Property

    Friend Shared ReadOnly Property DataFunctionName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "447", "Data Functions")
        End Get
    End Property

    Friend Shared ReadOnly Property Add() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "232", "Add")
        End Get
    End Property

    Friend Shared ReadOnly Property Delete() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "233", "Delete")
        End Get
    End Property

    Friend Shared ReadOnly Property Up() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "234", "Up")
        End Get
    End Property

    Friend Shared ReadOnly Property Down() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "235", "Down")
        End Get
    End Property

    Friend Shared ReadOnly Property FilteringAllowed() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "237", "Filtering Allowed")
        End Get
    End Property

    Friend Shared ReadOnly Property Dimensions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "238", "Dimensions")
        End Get
    End Property

    Friend Shared ReadOnly Property CharacteristicStructure() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "239", "Characteristic/Structure")
        End Get
    End Property

    Friend Shared ReadOnly Property ChangeDataProvider() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "240", "Change Data Provider")
        End Get
    End Property

    ''' <summary>
    ''' The name is used twice: it is joined into the English literal and passed again as a fourth
    ''' argument to BWTextReport. With iDPName "DP_1" the literal becomes "Data provider DP_1 does
    ''' not exist". With Nothing, VB's &amp; treats it as an empty string, giving "Data provider
    ''' does not exist" with two spaces, while Nothing itself is passed as the fourth argument.
    ''' </summary>
    Friend Shared ReadOnly Property DataProviderDoesNotExist(ByVal iDPName As String) As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "241", _
                          "Data provider " & iDPName & " does not exist", iDPName)                  '  NOTRANS
        End Get
    End Property

    Friend Shared ReadOnly Property NoApplicableData() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "242", "No applicable data found")
        End Get
    End Property

    ''' <summary>
    ''' Follows the same two-use pattern under key "243". If the parameter changes, both the
    ''' concatenation and the separate argument have to change with it.
    ''' </summary>
    Friend Shared ReadOnly Property DataProviderAlreadyExist(ByVal iDPName As String) As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "243", "Data provider " & iDPName & " already exists", iDPName) 'NOTRANS
        End Get
    End Property

    Friend Shared ReadOnly Property NoDataProviderAssigned() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "244", "No Data Provider Assigned")
        End Get
    End Property

    Friend Shared ReadOnly Property KeyfigureDefinition() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "245", "Key Figure Definition")
        End Get
    End Property

    Friend Shared ReadOnly Property CumulateValues() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "246", "Cumulate Values")
        End Get
    End Property

    Friend Shared ReadOnly Property CalculateResult() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "247", "Calculate Result")
        End Get
    End Property

    ''' <summary>
    ''' Key "248" supplies the busy text and "249" the idle text. Both are read fresh on every
    ''' access, like all properties here.
    ''' </summary>
    Friend Shared ReadOnly Property AnalyzerIsProcessing() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "248", "Processing...")
        End Get
    End Property

    Friend Shared ReadOnly Property Ready() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "249", "Ready")
        End Get
    End Property

    Friend Shared ReadOnly Property ShortText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "251", "Short Text")
        End Get
    End Property

    ''' <summary>
    ''' The property is named MiddleText, but its literal is "Medium Text". It lies between
    ''' ShortText ("251") and LongText ("253") in key order.
    ''' </summary>
    Friend Shared ReadOnly Property MiddleText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "252", "Medium Text")
        End Get
    End Property

    Friend Shared ReadOnly Property LongText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "253", "Long Text")
        End Get
    End Property

    Friend Shared ReadOnly Property Hierarchy() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "254", "Hierarchy")
        End Get
    End Property

    ''' <summary>
    ''' The literal is lowercase "descending", while Ascending's is capitalised. Each is passed
    ''' exactly as written.
    ''' </summary>
    Friend Shared ReadOnly Property Descending() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "255", "descending")
        End Get
    End Property

    Friend Shared ReadOnly Property Ascending() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "256", "Ascending")
        End Get
    End Property

    ''' <summary>
    ''' The property named Conditional returns the entry keyed "257", whose literal is "Display if
    ''' More than One Value".
    ''' </summary>
    Friend Shared ReadOnly Property Conditional() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "257", "Display if More than One Value")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertQuery() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "259", "Insert Query Into Workbook")
        End Get
    End Property

    Friend Shared ReadOnly Property Refresh() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "260", "Refresh")
        End Get
    End Property

    Friend Shared ReadOnly Property ChangeVariableValues() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "262", "Change Variable Values")
        End Get
    End Property

    ''' <summary>
    ''' Map and Label return full sentence literals ("Insert a Map to Workbook", "Insert a Label to
    ''' Workbook") under keys "263" and "264", not single words.
    ''' </summary>
    Friend Shared ReadOnly Property Map() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "263", "Insert a Map to Workbook")
        End Get
    End Property

    Friend Shared ReadOnly Property Label() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "264", "Insert a Label to Workbook")
        End Get
    End Property

    ''' <summary>
    ''' The insert captions skip keys "266", "267", "270", "273", "275" to "277". They are not a
    ''' complete consecutive block.
    ''' </summary>
    Friend Shared ReadOnly Property InsertAnAnalysisGrid() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "265", "Insert Analysis Grid")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertListOfConditions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "268", "Insert List of Conditions")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertListofExceptions() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "269", "Insert List of Exceptions")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertListOfFilters() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "271", "Insert List of Filters")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertNavigationPane() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "272", "Insert Navigation Pane")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertButton() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "274", "Insert Button")
        End Get
    End Property

    Friend Shared ReadOnly Property DesignMode() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "278", "Design Mode")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertRadioButtonGroup() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "279", "Insert Radio Button Group")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertCheckboxGroup() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "280", "Insert Checkbox Group")
        End Get
    End Property

    Friend Shared ReadOnly Property InsertMessages() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "281", "Insert Messages")
        End Get
    End Property

    ''' <summary>
    ''' The property named Alert returns the full literal "Insert Alert into Workbook" under key
    ''' "282".
    ''' </summary>
    Friend Shared ReadOnly Property Alert() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "282", "Insert Alert into Workbook")
        End Get
    End Property

    Friend Shared ReadOnly Property CommandRange() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "283", "Command Range")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueSubmit() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "284", "Value Submit")
        End Get
    End Property

    Friend Shared ReadOnly Property ValueCheck() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "285", "Value Check")
        End Get
    End Property

    ''' <summary>
    ''' The clip mode captions use keys "286" to "288", then "998" for the scroll-and-keep-lead
    ''' variant. The horizontal and vertical labels that follow resume at "289" and "290".
    ''' </summary>
    Friend Shared ReadOnly Property ClipModeClip() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "286", "Clip")
        End Get
    End Property

    Friend Shared ReadOnly Property ClipModeFullsize() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "287", "Full Size")
        End Get
    End Property

    Friend Shared ReadOnly Property ClipModeScroll() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "288", "Scroll")
        End Get
    End Property

    ''' <summary>
    ''' Key "998" lies far from its siblings "286" to "288". Adding another clip mode cannot assume
    ''' the next free key sits near them.
    ''' </summary>
    Friend Shared ReadOnly Property ClipModeScrollKeepLead() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "998", "Scroll and Keep Lead")
        End Get
    End Property

    Friend Shared ReadOnly Property ClipXCoord() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "289", "Horizontal")
        End Get
    End Property

    Friend Shared ReadOnly Property ClipYCoord() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "290", "Vertical")
        End Get
    End Property

    Friend Shared ReadOnly Property Name() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "291", "Name")
        End Get
    End Property

    Friend Shared ReadOnly Property Index() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "292", "Index")
        End Get
    End Property

    ''' <summary>
    ''' The CellType captions run from "294" to "299" and end with CellType_Form at "300". Value
    ''' ("293") and the two planning names ("994", "995") are declared among them without belonging
    ''' to that run.
    ''' </summary>
    Friend Shared ReadOnly Property CellType_All() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "294", "All")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Attribute() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "295", "Attribute")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Caption() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "296", "Caption")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Characteristic() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "297", "Characteristic")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Data() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "298", "Data")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Error() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "299", "Error")
        End Get
    End Property

    Friend Shared ReadOnly Property Value() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "293", "Value")
        End Get
    End Property

    ''' <summary>
    ''' Keys "994" and "995" cover planning function and planning sequence, apart from the "2xx" and
    ''' "3xx" ranges around them.
    ''' </summary>
    Friend Shared ReadOnly Property PlanningFunctionName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "994", "Planning Function")
        End Get
    End Property

    Friend Shared ReadOnly Property PlanningSequenceName() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "995", "Planning Sequence")
        End Get
    End Property

    Friend Shared ReadOnly Property CellType_Form() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "300", "Form")
        End Get
    End Property

    ''' <summary>
    ''' Key "301" follows directly after CellType_Form's "300", while "302" and "303" are not used
    ''' in this class.
    ''' </summary>
    Friend Shared ReadOnly Property ItemExceptionListProperties() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "301", "Properties for List of Exceptions")
        End Get
    End Property

    ''' <summary>
    ''' Same two-use pattern as the data provider messages, under key "304". With iText "Region",
    ''' the literal passed is "Properties For Characteristic Region". A Nothing argument becomes an
    ''' empty string in the concatenation, leaving a trailing space.
    ''' </summary>
    Friend Shared ReadOnly Property PropertiesForCharacteristic(ByVal iText As String) As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "304", "Properties For Characteristic " & iText, iText)
        End Get
    End Property

    ''' <summary>
    ''' The property is named Always, but its literal is "Always Suppress". Callers get the text for
    ''' key "305", whatever the name suggests.
    ''' </summary>
    Friend Shared ReadOnly Property Always() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "305", "Always Suppress")
        End Get
    End Property

    ''' <summary>
    ''' The property is named Never, but its literal is "Always Display" under key "306". The pair
    ''' Always/Never maps to suppress/display, not to the words in their names.
    ''' </summary>
    Friend Shared ReadOnly Property Never() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "306", "Always Display")
        End Get
    End Property

    Friend Shared ReadOnly Property Enhanced() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "307", "Enhanced")
        End Get
    End Property

    ''' <summary>
    ''' Top and Bottom take consecutive keys "308" and "309", right after Enhanced at "307".
    ''' </summary>
    Friend Shared ReadOnly Property Top() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "308", "Top")
        End Get
    End Property

    Friend Shared ReadOnly Property Bottom() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "309", "Bottom")
        End Get
    End Property

    ''' <summary>
    ''' The four display-mode captions Key, KeyAndText, Text and TextAndKey take consecutive keys
    ''' "310" to "313", in the order their literals read.
    ''' </summary>
    Friend Shared ReadOnly Property Key() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "310", "Key")
        End Get
    End Property

    Friend Shared ReadOnly Property KeyAndText() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "311", "Key and Text")
        End Get
    End Property

    Friend Shared ReadOnly Property Text() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "312", "Text")
        End Get
    End Property

    ''' <summary>
    ''' Key "313" is the highest key used in this ascending final run. Keys such as "434" and "998"
    ''' elsewhere are higher, so the next free key has to be found by checking the whole class.
    ''' </summary>
    Friend Shared ReadOnly Property TextAndKey() As String
        Get
            Return Communication.BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "313", "Text and Key")
        End Get
    End Property

#End Region

End Class
