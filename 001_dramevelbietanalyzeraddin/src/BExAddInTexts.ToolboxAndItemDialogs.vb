' Supplies the add-in's user-visible strings: connection commands, design toolbar captions, macro
' and theme actions, about and error dialogs, dimension and drilldown navigation, settings labels,
' design-item property dialogs and planning hints. Every text is a shared read-only property whose
' getter calls the imported BWTextReport with three things: a text pool name, a numeric key
' written as a string, and an English wording. The getter returns whatever that call gives back.
' Nothing is cached, so each read of a property makes a fresh call, and the properties share no
' state with one another. Properties that take arguments put the argument values into the English
' wording and also pass them as extra arguments, in parameter order.
Imports dramevel.bi.et.Communication.BExTextPool

Partial Friend NotInheritable Class BExAddInTexts
    ''' <summary>
    ''' Connect and Disconnect use the adjacent keys 683 and 684 in the RSR_BEXANALYZER_TEXT pool.
    ''' Keys are strings, so a key has to be written with exactly its digits rather than as a
    ''' number.
    ''' </summary>
    Friend Shared ReadOnly Property Connect() As String
        Get
            ' The result is returned by assigning to the property name, which is the Visual Basic
            ' equivalent of Return. Every getter in this class follows that pattern, so no getter
            ' has any other exit or side effect.
            Connect = BWTextReport("RSR_BEXANALYZER_TEXT", "683", "Connect")
        End Get
    End Property
    Friend Shared ReadOnly Property Disconnect() As String
        Get
            Disconnect = BWTextReport("RSR_BEXANALYZER_TEXT", "684", "Disconnect")
        End Get
    End Property
    Friend Shared ReadOnly Property BusinessExplorer() As String
        Get
            BusinessExplorer = BWTextReport("RSR_BEXANALYZER_TEXT", "687", "Business Explorer")
        End Get
    End Property
    ''' <summary>
    ''' The English wording for key 688 reads "Design Toolbar" even though the property is named
    ''' DesignToolbox. Callers get whatever BWTextReport returns for that key, not the property
    ''' name.
    ''' </summary>
    Friend Shared ReadOnly Property DesignToolbox() As String
        Get
            DesignToolbox = BWTextReport("RSR_BEXANALYZER_TEXT", "688", "Design Toolbar")
        End Get
    End Property
    Friend Shared ReadOnly Property ContextMenuforSelectedCell() As String
        Get
            ContextMenuforSelectedCell = BWTextReport("RSR_BEXANALYZER_TEXT", "689", "Context Menu for Selected Cell")
        End Get
    End Property
    Friend Shared ReadOnly Property ExitDesignMode() As String
        Get
            ExitDesignMode = BWTextReport("RSR_BEXANALYZER_TEXT", "690", "Exit Design Mode")
        End Get
    End Property
    ''' <summary>
    ''' Keys 691 to 695 form the group for VBA macros in a workbook: the removal and addition
    ''' success messages, the "Add Macros" caption, and two texts for when the workbook's VBA
    ''' project cannot be accessed.
    ''' </summary>
    Friend Shared ReadOnly Property MacrosSuccesfullyRemovedFromWorkbook() As String
        Get
            MacrosSuccesfullyRemovedFromWorkbook = BWTextReport("RSR_BEXANALYZER_TEXT", "691", "VBA macros successfully removed from workbook")
        End Get
    End Property
    Friend Shared ReadOnly Property AttachMacros() As String
        Get
            AttachMacros = BWTextReport("RSR_BEXANALYZER_TEXT", "692", "Add Macros")
        End Get
    End Property
    Friend Shared ReadOnly Property MacrosSuccesfullyAttachedToTheWorkbook() As String
        Get
            MacrosSuccesfullyAttachedToTheWorkbook = BWTextReport("RSR_BEXANALYZER_TEXT", "693", "VBA macros successfully added to workbook")
        End Get
    End Property
    Friend Shared ReadOnly Property NoAccessToVBProjectOfTheWorkbook() As String
        Get
            ' The menu path is part of this single string for key 694. It is fetched as one unit,
            ' not assembled from separate menu captions, so changing the path means changing this
            ' wording.
            NoAccessToVBProjectOfTheWorkbook = BWTextReport("RSR_BEXANALYZER_TEXT", "694", "To allow access, choose Tools -> Macro -> Security -> Trusted Publishers and select Trust Access to Visual Basic Project")
        End Get
    End Property
    Friend Shared ReadOnly Property NoMacroAccess() As String
        Get
            NoMacroAccess = BWTextReport("RSR_BEXANALYZER_TEXT", "695", "No Macro Access")
        End Get
    End Property
    ''' <summary>
    ''' Keys 696 to 699 label the theme actions, in this order: read workbook styles into the
    ''' selected theme, remove a theme, create a theme, and save the front-end theme collection.
    ''' </summary>
    Friend Shared ReadOnly Property ReadStylesFromWorkbookAndWriteItToSelectedTheme() As String
        Get
            ReadStylesFromWorkbookAndWriteItToSelectedTheme = BWTextReport("RSR_BEXANALYZER_TEXT", "696", "Read Styles from Workbook and Write Them to Selected Theme")
        End Get
    End Property
    Friend Shared ReadOnly Property DeleteTheSelecetedTheme() As String
        Get
            DeleteTheSelecetedTheme = BWTextReport("RSR_BEXANALYZER_TEXT", "697", "Remove Selected Theme from Front-End Theme Collection")
        End Get
    End Property
    Friend Shared ReadOnly Property CreateANewThemeOnTheFrontend() As String
        Get
            CreateANewThemeOnTheFrontend = BWTextReport("RSR_BEXANALYZER_TEXT", "698", "Create New Theme in Front-End Theme Collection")
        End Get
    End Property
    Friend Shared ReadOnly Property SaveTheThemeCollectionToTheBW() As String
        Get
            SaveTheThemeCollectionToTheBW = BWTextReport("RSR_BEXANALYZER_TEXT", "699", "Save Front-End Theme Collection to SAP BI")
        End Get
    End Property
    ''' <summary>
    ''' This is the first property that takes an argument. Visual Basic allows parameters on a
    ''' read-only property, so callers write ThemeSucessfullyRemovedFromTheFrontendCollection(name)
    ''' and get back a String. The argument is not stored, so every call builds its text from
    ''' scratch.
    ''' </summary>
    Friend Shared ReadOnly Property ThemeSucessfullyRemovedFromTheFrontendCollection(ByVal iThemeName As String) As String
        Get
            ' Example: with iThemeName "Blue", the third argument becomes "Theme Blue removed from
            ' front-end theme collection" and "Blue" is also passed as the fourth. If iThemeName
            ' is Nothing, the & operator treats it as an empty string, giving "Theme  removed…"
            ' with two spaces, while Nothing itself goes in the fourth argument.
            ThemeSucessfullyRemovedFromTheFrontendCollection = BWTextReport("RSR_BEXANALYZER_TEXT", "700", "Theme " & iThemeName & " removed from front-end theme collection", iThemeName)
        End Get
    End Property
    Friend Shared ReadOnly Property About() As String
        Get
            About = BWTextReport("RSR_BEXANALYZER_TEXT", "701", "About...")
        End Get
    End Property
    Friend Shared ReadOnly Property FinalRelease() As String
        Get
            ' The release number is literal text in this wording. It is not taken from the running
            ' assembly, so a release change has to be made in the string or the pool.
            FinalRelease = BWTextReport("RSR_BEXANALYZER_TEXT", "703", "Final Release 7")
        End Get
    End Property
    Friend Shared ReadOnly Property Copyright() As String
        Get
            ' The year range is literal in this wording and is not computed from any clock value.
            Copyright = BWTextReport("RSR_BEXANALYZER_TEXT", "702", "Copyright © 1997 - 2007")
        End Get
    End Property
    Friend Shared ReadOnly Property Version(ByVal iVersion As String) As String
        Get
            ' Example: with iVersion "7.0", the third argument is "Version 7.0" and "7.0" follows
            ' as the fourth. The prefix "Version " always comes before the value in the English
            ' wording.
            Version = BWTextReport("RSR_BEXANALYZER_TEXT", "704", "Version " & iVersion, iVersion)
        End Get
    End Property
    Friend Shared ReadOnly Property Visit() As String
        Get
            Visit = BWTextReport("RSR_BEXANALYZER_TEXT", "705", "Visit")
        End Get
    End Property
    ''' <summary>
    ''' Keys 706 to 708 are three separate sentences for a critical error: that it happened, that
    ''' the program will terminate, and a pointer to the trace. Each is fetched separately, so any
    ''' joining into one message happens at the call site.
    ''' </summary>
    Friend Shared ReadOnly Property ACriticalProgramErrorOccurred() As String
        Get
            ACriticalProgramErrorOccurred = BWTextReport("RSR_BEXANALYZER_TEXT", "706", "A critical program error has occurred.")
        End Get
    End Property
    Friend Shared ReadOnly Property TheProgramHasToClose() As String
        Get
            TheProgramHasToClose = BWTextReport("RSR_BEXANALYZER_TEXT", "707", "The program will now terminate.")
        End Get
    End Property
    Friend Shared ReadOnly Property PleaseReferToTheTraceForFurtherInformation() As String
        Get
            PleaseReferToTheTraceForFurtherInformation = BWTextReport("RSR_BEXANALYZER_TEXT", "708", "Please refer to the trace for further information")
        End Get
    End Property
    Friend Shared ReadOnly Property PleaseEnterACorrectRange() As String
        Get
            PleaseEnterACorrectRange = BWTextReport("RSR_BEXANALYZER_TEXT", "709", "Enter a correct range")
        End Get
    End Property
    Friend Shared ReadOnly Property PleaseSelectAQueryOrAView() As String
        Get
            PleaseSelectAQueryOrAView = BWTextReport("RSR_BEXANALYZER_TEXT", "710", "Select a query or query view")
        End Get
    End Property
    ''' <summary>
    ''' Keys 711 to 713 follow the same pattern for server communication failures. They give a
    ''' sentence for the error, a "Detailed Description:" heading, and the notice that the
    ''' connection to the BI server was dropped.
    ''' </summary>
    Friend Shared ReadOnly Property ServerError() As String
        Get
            ServerError = BWTextReport("RSR_BEXANALYZER_TEXT", "711", "An error occurred while communicating with the BI server.")
        End Get
    End Property
    Friend Shared ReadOnly Property DetailedDescription() As String
        Get
            DetailedDescription = BWTextReport("RSR_BEXANALYZER_TEXT", "712", "Detailed Description:")
        End Get
    End Property
    Friend Shared ReadOnly Property ConnectionClosed() As String
        Get
            ConnectionClosed = BWTextReport("RSR_BEXANALYZER_TEXT", "713", "As a result of this error, the system has been disconnected from the BI server.")
        End Get
    End Property
    ''' <summary>
    ''' Keys 714 to 717 label the four actions on displayed dimensions. The down and up moves sit at
    ''' the two ends of that range (714 and 717), with remove and add between them.
    ''' </summary>
    Friend Shared ReadOnly Property MoveTheSelectedDisplayedDimensionDown() As String
        Get
            MoveTheSelectedDisplayedDimensionDown = BWTextReport("RSR_BEXANALYZER_TEXT", "714", "Move Selected Displayed Dimension Down")
        End Get
    End Property
    Friend Shared ReadOnly Property RemoveSelectedDimensionsFromTheDisplayedDimensions() As String
        Get
            ' Key 715's wording is returned unchanged, so any correction to the text belongs in
            ' the wording or the pool, not in this property.
            RemoveSelectedDimensionsFromTheDisplayedDimensions = BWTextReport("RSR_BEXANALYZER_TEXT", "715", "Remove Delected Dimensions from Displayed Dimensions")
        End Get
    End Property
    Friend Shared ReadOnly Property AddTheSelectedDimensionsToTheDisplayedDimensions() As String
        Get
            AddTheSelectedDimensionsToTheDisplayedDimensions = BWTextReport("RSR_BEXANALYZER_TEXT", "716", "Add Selected Dimensions to Displayed Dimensions")
        End Get
    End Property
    Friend Shared ReadOnly Property MoveTheSelectedDisplayedDimensionUp() As String
        Get
            MoveTheSelectedDisplayedDimensionUp = BWTextReport("RSR_BEXANALYZER_TEXT", "717", "Move Selected Displayed Dimension Up")
        End Get
    End Property
    ''' <summary>
    ''' Keys 718 to 720 are three consecutive sentences about the SAP GUI connection: a status
    ''' sentence, a statement that SAP GUI is not active for the current connection, and a reconnect
    ''' question. Key 748 further down holds the matching log-on caption.
    ''' </summary>
    Friend Shared ReadOnly Property TheStandardTransportSystemIsActive() As String
        Get
            TheStandardTransportSystemIsActive = BWTextReport("RSR_BEXANALYZER_TEXT", "718", "The Standard Transport System is Active.")
        End Get
    End Property
    Friend Shared ReadOnly Property AndYouAreNotConnectedWithAttachedSapgui() As String
        Get
            AndYouAreNotConnectedWithAttachedSapgui = BWTextReport("RSR_BEXANALYZER_TEXT", "719", "SAP GUI connection is not activated for current connection to BI system.")
        End Get
    End Property
    Friend Shared ReadOnly Property DoYouWantToReconnectWithSapGuiAttached() As String
        Get
            DoYouWantToReconnectWithSapGuiAttached = BWTextReport("RSR_BEXANALYZER_TEXT", "720", "Do you want to reconnect to BI system and activate SAP GUI connection?")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayIcons() As String
        Get
            DisplayIcons = BWTextReport("RSR_BEXANALYZER_TEXT", "721", "Display Icons")
        End Get
    End Property
    ''' <summary>
    ''' Key 722 supplies only a label. The maximum value itself does not come from this class.
    ''' </summary>
    Friend Shared ReadOnly Property MaximumNumberOfDisplayedValues() As String
        Get
            MaximumNumberOfDisplayedValues = BWTextReport("RSR_BEXANALYZER_TEXT", "722", "Maximum Number of Displayed Values")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplaySuccessMessages() As String
        Get
            DisplaySuccessMessages = BWTextReport("RSR_BEXANALYZER_TEXT", "723", "Display Success Messages")
        End Get
    End Property
    ''' <summary>
    ''' Keys 724 and 725 cover the two password problems separately: a wrong password and two
    ''' entries that do not match.
    ''' </summary>
    Friend Shared ReadOnly Property ThePasswordIsWrong() As String
        Get
            ThePasswordIsWrong = BWTextReport("RSR_BEXANALYZER_TEXT", "724", "Incorrect Password")
        End Get
    End Property
    Friend Shared ReadOnly Property PasswordsDoNotMatch() As String
        Get
            PasswordsDoNotMatch = BWTextReport("RSR_BEXANALYZER_TEXT", "725", "Passwords Do Not Match")
        End Get
    End Property
    ''' <summary>
    ''' DoNotDisplaySuccessMessages (726) is the negative counterpart of DisplaySuccessMessages
    ''' (723). They are separate keys, not one text with a flag.
    ''' </summary>
    Friend Shared ReadOnly Property DoNotDisplaySuccessMessages() As String
        Get
            DoNotDisplaySuccessMessages = BWTextReport("RSR_BEXANALYZER_TEXT", "726", "Do Not Display Success Messages")
        End Get
    End Property
    Friend Shared ReadOnly Property Type() As String
        Get
            Type = BWTextReport("RSR_BEXANALYZER_TEXT", "727", "Type")
        End Get
    End Property
    Friend Shared ReadOnly Property TransferValues() As String
        Get
            TransferValues = BWTextReport("RSR_BEXANALYZER_TEXT", "728", "Transfer Values")
        End Get
    End Property
    Friend Shared ReadOnly Property SaveValues() As String
        Get
            SaveValues = BWTextReport("RSR_BEXANALYZER_TEXT", "729", "Save Values")
        End Get
    End Property
    ''' <summary>
    ''' Keys 730 and 731 label the message class and message number fields. Names for messages as a
    ''' design item come later, at keys 765 and 766.
    ''' </summary>
    Friend Shared ReadOnly Property MessageClass() As String
        Get
            MessageClass = BWTextReport("RSR_BEXANALYZER_TEXT", "730", "Message Class")
        End Get
    End Property
    Friend Shared ReadOnly Property MessageNumber() As String
        Get
            MessageNumber = BWTextReport("RSR_BEXANALYZER_TEXT", "731", "Message Number")
        End Get
    End Property
    ''' <summary>
    ''' Example: with iRequiredVersion "7.0", the third argument is "Incompatible BW System. Version
    ''' 7.0 Required." and "7.0" is passed again as the fourth. The value is inserted as given, with
    ''' no formatting or validation.
    ''' </summary>
    Friend Shared ReadOnly Property IncompatibleBWSystemVersionXRequired(ByVal iRequiredVersion As String) As String
        Get
            IncompatibleBWSystemVersionXRequired = BWTextReport("RSR_BEXANALYZER_TEXT", "732", "Incompatible BW System. Version " & iRequiredVersion & " Required.", iRequiredVersion)
        End Get
    End Property
    Friend Shared ReadOnly Property DeleteItem() As String
        Get
            DeleteItem = BWTextReport("RSR_BEXANALYZER_TEXT", "733", "Delete Design Item")
        End Get
    End Property
    Friend Shared ReadOnly Property CurrentlyThereAreNoMessages() As String
        Get
            CurrentlyThereAreNoMessages = BWTextReport("RSR_BEXANALYZER_TEXT", "734", "No messages available")
        End Get
    End Property
    ''' <summary>
    ''' Keys 734 and 735 are the two states of a message indicator: none available, or available and
    ''' opened by double-click.
    ''' </summary>
    Friend Shared ReadOnly Property ThereAreMessageDoubleClickToDisplay() As String
        Get
            ThereAreMessageDoubleClickToDisplay = BWTextReport("RSR_BEXANALYZER_TEXT", "735", "Messages available; double-click to display them")
        End Get
    End Property
    Friend Shared ReadOnly Property StaticParameters() As String
        Get
            StaticParameters = BWTextReport("RSR_BEXANALYZER_TEXT", "736", "Static Parameters")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayFilters() As String
        Get
            DisplayFilters = BWTextReport("RSR_BEXANALYZER_TEXT", "737", "Display Filters")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayTextElements() As String
        Get
            DisplayTextElements = BWTextReport("RSR_BEXANALYZER_TEXT", "738", "Display Text Elements")
        End Get
    End Property
    Friend Shared ReadOnly Property AvailableAttributes() As String
        Get
            AvailableAttributes = BWTextReport("RSR_BEXANALYZER_TEXT", "739", "Available Attributes")
        End Get
    End Property
    Friend Shared ReadOnly Property NodePresentation() As String
        Get
            NodePresentation = BWTextReport("RSR_BEXANALYZER_TEXT", "740", "Node Presentation")
        End Get
    End Property
    Friend Shared ReadOnly Property SelectedAttributes() As String
        Get
            SelectedAttributes = BWTextReport("RSR_BEXANALYZER_TEXT", "741", "Selected Attributes")
        End Get
    End Property
    Friend Shared ReadOnly Property Slicer1() As String
        Get
            Slicer1 = BWTextReport("RSR_BEXANALYZER_TEXT", "742", "Slicer")
        End Get
    End Property
    Friend Shared ReadOnly Property CurrentDefaultWorkbook() As String
        Get
            CurrentDefaultWorkbook = BWTextReport("RSR_BEXANALYZER_TEXT", "743", "Current Default Workbook")
        End Get
    End Property
    ''' <summary>
    ''' Keys 743 to 747 label the default workbook, local history and trace file settings. "Use
    ''' Default" and "Use Current" are generic labels, not tied to one setting by anything in this
    ''' code.
    ''' </summary>
    Friend Shared ReadOnly Property MaximumNumberofObjectsinLocalHistory() As String
        Get
            MaximumNumberofObjectsinLocalHistory = BWTextReport("RSR_BEXANALYZER_TEXT", "744", "Maximum Number of Objects in Local History")
        End Get
    End Property
    Friend Shared ReadOnly Property UseDefault() As String
        Get
            UseDefault = BWTextReport("RSR_BEXANALYZER_TEXT", "745", "Use Default")
        End Get
    End Property
    Friend Shared ReadOnly Property TraceFileName() As String
        Get
            TraceFileName = BWTextReport("RSR_BEXANALYZER_TEXT", "746", "Name of Trace File")
        End Get
    End Property
    Friend Shared ReadOnly Property UseCurrent() As String
        Get
            UseCurrent = BWTextReport("RSR_BEXANALYZER_TEXT", "747", "Use Current")
        End Get
    End Property
    Friend Shared ReadOnly Property LogonwithAttachedSAPGUI() As String
        Get
            LogonwithAttachedSAPGUI = BWTextReport("RSR_BEXANALYZER_TEXT", "748", "Log On and Activate SAP GUI Connection")
        End Get
    End Property
    ''' <summary>
    ''' Only two properties use the RSR_BEXANALYZER_TEXT_DE pool, with keys "008" and "066". Because
    ''' keys are strings, their leading zeros are kept. Such a key only identifies a text together
    ''' with its pool name, so the two must be changed together.
    ''' </summary>
    Friend Shared ReadOnly Property ShowMessagesForProblemAnalysis() As String
        Get
            ShowMessagesForProblemAnalysis = BWTextReport("RSR_BEXANALYZER_TEXT_DE", "008", "Show messages for problem analysis")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayMessagesAutomatically() As String
        Get
            DisplayMessagesAutomatically = BWTextReport("RSR_BEXANALYZER_TEXT_DE", "066", "Display messages automatically")
        End Get
    End Property
    ''' <summary>
    ''' RecordTrace takes key 749 and ButtonName below takes 751. Key 750 belongs to General, which
    ''' is declared much further down.
    ''' </summary>
    Friend Shared ReadOnly Property RecordTrace() As String
        Get
            RecordTrace = BWTextReport("RSR_BEXANALYZER_TEXT", "749", "Record Trace")
        End Get
    End Property
    ''' <summary>
    ''' Keys 751 to 772 label the name field and the properties heading for each design item. The
    ''' items are button, dropdown box, checkbox group, radio button group, condition list,
    ''' exception list, message, analysis grid and navigation pane, with a few shared labels such as
    ''' Constants and Filters among them.
    ''' </summary>
    Friend Shared ReadOnly Property ButtonName() As String
        Get
            ButtonName = BWTextReport("RSR_BEXANALYZER_TEXT", "751", "Name of Button")
        End Get
    End Property
    Friend Shared ReadOnly Property ButtonProperties() As String
        Get
            ButtonProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "752", "Properties of Button")
        End Get
    End Property
    Friend Shared ReadOnly Property DropdownBoxName() As String
        Get
            DropdownBoxName = BWTextReport("RSR_BEXANALYZER_TEXT", "753", "Name of Dropdown Box")
        End Get
    End Property
    Friend Shared ReadOnly Property DropdownBoxProperties() As String
        Get
            DropdownBoxProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "754", "Properties of Dropdown Box")
        End Get
    End Property
    Friend Shared ReadOnly Property CheckboxGroupName() As String
        Get
            CheckboxGroupName = BWTextReport("RSR_BEXANALYZER_TEXT", "755", "Name of Checkbox Group")
        End Get
    End Property
    Friend Shared ReadOnly Property CheckboxGroupProperties() As String
        Get
            CheckboxGroupProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "756", "Properties of Checkbox Group")
        End Get
    End Property
    Friend Shared ReadOnly Property RadioButtonGroupName() As String
        Get
            RadioButtonGroupName = BWTextReport("RSR_BEXANALYZER_TEXT", "757", "Name of Radio Button Group")
        End Get
    End Property
    Friend Shared ReadOnly Property RadioButtonGroupProperties() As String
        Get
            RadioButtonGroupProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "758", "Properties of Radio Button Group")
        End Get
    End Property
    Friend Shared ReadOnly Property ConditionListName() As String
        Get
            ConditionListName = BWTextReport("RSR_BEXANALYZER_TEXT", "759", "Name of List of Conditions")
        End Get
    End Property
    Friend Shared ReadOnly Property ConditionListProperties() As String
        Get
            ConditionListProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "760", "Properties of List of Conditions")
        End Get
    End Property
    Friend Shared ReadOnly Property ExceptionListName() As String
        Get
            ExceptionListName = BWTextReport("RSR_BEXANALYZER_TEXT", "761", "Name of List of Exceptions")
        End Get
    End Property
    Friend Shared ReadOnly Property ExceptionListProperties() As String
        Get
            ExceptionListProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "762", "Properties of List of Exceptions")
        End Get
    End Property
    Friend Shared ReadOnly Property Constants() As String
        Get
            Constants = BWTextReport("RSR_BEXANALYZER_TEXT", "763", "Constants")
        End Get
    End Property
    Friend Shared ReadOnly Property Filters() As String
        Get
            Filters = BWTextReport("RSR_BEXANALYZER_TEXT", "764", "Filters")
        End Get
    End Property
    Friend Shared ReadOnly Property MessageName() As String
        Get
            MessageName = BWTextReport("RSR_BEXANALYZER_TEXT", "765", "Message Name")
        End Get
    End Property
    Friend Shared ReadOnly Property MessageProperties() As String
        Get
            MessageProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "766", "Properties for Messages")
        End Get
    End Property
    ''' <summary>
    ''' Clipping (767) sits between the message and analysis-grid labels. It is not paired with a
    ''' name key.
    ''' </summary>
    Friend Shared ReadOnly Property Clipping() As String
        Get
            Clipping = BWTextReport("RSR_BEXANALYZER_TEXT", "767", "Clipping")
        End Get
    End Property
    Friend Shared ReadOnly Property AnalysisGridName() As String
        Get
            AnalysisGridName = BWTextReport("RSR_BEXANALYZER_TEXT", "768", "Name of Analysis Grid")
        End Get
    End Property
    Friend Shared ReadOnly Property AnalysisGridProperties() As String
        Get
            AnalysisGridProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "769", "Properties of Analysis Grid")
        End Get
    End Property
    Friend Shared ReadOnly Property Formula() As String
        Get
            ' The property is named Formula but its English wording is "Use Formulas".
            Formula = BWTextReport("RSR_BEXANALYZER_TEXT", "770", "Use Formulas")
        End Get
    End Property
    ''' <summary>
    ''' NavigationPaneProperties has key 771 and NavigationPaneName has 772. This reverses the
    ''' name-then-properties key order used by the other design items.
    ''' </summary>
    Friend Shared ReadOnly Property NavigationPaneProperties() As String
        Get
            NavigationPaneProperties = BWTextReport("RSR_BEXANALYZER_TEXT", "771", "Properties of Navigation Pane")
        End Get
    End Property
    Friend Shared ReadOnly Property NavigationPaneName() As String
        Get
            NavigationPaneName = BWTextReport("RSR_BEXANALYZER_TEXT", "772", "Name of Navigation Pane")
        End Get
    End Property
    Friend Shared ReadOnly Property RemoveFromDrillDown(ByVal iCaption As String) As String
        Get
            ' Example: with iCaption "Region", the third argument is "Remove Region from
            ' drilldown" and "Region" is also passed as the fourth.
            RemoveFromDrillDown = BWTextReport("RSR_BEXANALYZER_TEXT", "773", "Remove " & iCaption & " from drilldown", iCaption)
        End Get
    End Property
    Friend Shared ReadOnly Property AddD1ToDrillDownAfterD2(ByVal iCaption1 As String, ByVal iCaption2 As String) As String
        Get
            ' Example: with iCaption1 "Region" and iCaption2 "Country", the wording is "Add Region
            ' after Country in drilldown", followed by "Region" and then "Country" as extra
            ' arguments. Swapping the parameters swaps both the wording and the order of the extra
            ' arguments.
            AddD1ToDrillDownAfterD2 = BWTextReport("RSR_BEXANALYZER_TEXT", "774", "Add " & iCaption1 & " after " & iCaption2 & " in drilldown", iCaption1, iCaption2)
        End Get
    End Property
    Friend Shared ReadOnly Property ExchangeD1WithD2(ByVal iCaption1 As String, ByVal iCaption2 As String) As String
        Get
            ' Example: "Year" and "Month" give "Swap Year with Month.", ending with a full stop.
            ' Unlike AddD1ToDrillDownAfterD2's wording, this one keeps the terminal period.
            ExchangeD1WithD2 = BWTextReport("RSR_BEXANALYZER_TEXT", "775", "Swap " & iCaption1 & " with " & iCaption2 & ".", iCaption1, iCaption2)
        End Get
    End Property
    Friend Shared ReadOnly Property ExcludeFromFilter() As String
        Get
            ExcludeFromFilter = BWTextReport("RSR_BEXANALYZER_TEXT", "776", "Exclude From Filter")
        End Get
    End Property
    ''' <summary>
    ''' Key 777 is a complete sentence with no argument. It does not name the object or the target
    ''' that was refused.
    ''' </summary>
    Friend Shared ReadOnly Property DropNotPossible() As String
        Get
            DropNotPossible = BWTextReport("RSR_BEXANALYZER_TEXT", "777", "You cannot drop object here")
        End Get
    End Property
    Friend Shared ReadOnly Property ReorderTheMembersOf(ByVal iCaption As String) As String
        Get
            ' Example: with iCaption "Product", the wording is "Change order of elements for
            ' Product", with "Product" as the fourth argument.
            ReorderTheMembersOf = BWTextReport("RSR_BEXANALYZER_TEXT", "778", "Change order of elements for " & iCaption, iCaption)
        End Get
    End Property
    Friend Shared ReadOnly Property FilterTheSelectedValues() As String
        Get
            FilterTheSelectedValues = BWTextReport("RSR_BEXANALYZER_TEXT", "779", "Filter selected value")
        End Get
    End Property
    Friend Shared ReadOnly Property AddD1ToDrillDown(ByVal iCaption As String) As String
        Get
            ' Keys 780 and 781 differ only in "Drill Down" versus "Drill Across". Both insert the
            ' caption the same way, so "Region" gives "Add Region to Drill Down." and "Add Region
            ' to Drill Across.".
            AddD1ToDrillDown = BWTextReport("RSR_BEXANALYZER_TEXT", "780", "Add " & iCaption & " to Drill Down.", iCaption)
        End Get
    End Property
    Friend Shared ReadOnly Property AddD1ToDrillAccross(ByVal iCaption As String) As String
        Get
            AddD1ToDrillAccross = BWTextReport("RSR_BEXANALYZER_TEXT", "781", "Add " & iCaption & " to Drill Across.", iCaption)
        End Get
    End Property
    Friend Shared ReadOnly Property BExAnalyzer() As String
        Get
            ' The local variable adds no behavior. Its value ends up assigned to the property
            ' name, exactly as in the other getters.
            Dim lBExAnalyzer As String = BWTextReport("RSR_BEXANALYZER_TEXT", "782", "BEx Analyzer")
            BExAnalyzer = lBExAnalyzer
        End Get
    End Property
    Friend Shared ReadOnly Property Help() As String
        Get
            Help = BWTextReport("RSR_BEXANALYZER_TEXT", "783", "Application Help...")
        End Get
    End Property
    Friend Shared ReadOnly Property ApplyNewStyles() As String
        Get
            ' Keys 785 to 787 cover theme application: apply new styles, reapply a theme before
            ' rendering, or use no theme at all.
            ApplyNewStyles = BWTextReport("RSR_BEXANALYZER_TEXT", "785", "Apply New Styles")
        End Get
    End Property
    Friend Shared ReadOnly Property ReapplyThemeBeforeRendering() As String
        Get
            ReapplyThemeBeforeRendering = BWTextReport("RSR_BEXANALYZER_TEXT", "786", "Reapply Theme Before Rendering")
        End Get
    End Property
    Friend Shared ReadOnly Property DonotUseATheme() As String
        Get
            DonotUseATheme = BWTextReport("RSR_BEXANALYZER_TEXT", "787", "Do Not Use a Theme")
        End Get
    End Property
    Friend Shared ReadOnly Property Cumulated() As String
        Get
            Cumulated = BWTextReport("RSR_BEXANALYZER_TEXT", "788", "Cumulated")
        End Get
    End Property
    Friend Shared ReadOnly Property Calculations() As String
        Get
            Calculations = BWTextReport("RSR_BEXANALYZER_TEXT", "789", "Calculations")
        End Get
    End Property
    ''' <summary>
    ''' ShowZerosAs (790) is only a label. The replacement shown for zero values does not come from
    ''' this class.
    ''' </summary>
    Friend Shared ReadOnly Property ShowZerosAs() As String
        Get
            ShowZerosAs = BWTextReport("RSR_BEXANALYZER_TEXT", "790", "Show Zeros As")
        End Get
    End Property
    Friend Shared ReadOnly Property ConvertToCurrency() As String
        Get
            ConvertToCurrency = BWTextReport("RSR_BEXANALYZER_TEXT", "791", "Convert to Currency")
        End Get
    End Property
    ''' <summary>
    ''' PropertiesWithDots keeps the trailing "..." in its wording, in the same way as About (701),
    ''' Help (783) and SaveView (804).
    ''' </summary>
    Friend Shared ReadOnly Property PropertiesWithDots() As String
        Get
            PropertiesWithDots = BWTextReport("RSR_BEXANALYZER_TEXT", "792", "Properties...")
        End Get
    End Property
    Friend Shared ReadOnly Property Keyfigure() As String
        Get
            Keyfigure = BWTextReport("RSR_BEXANALYZER_TEXT", "793", "Keyfigure")
        End Get
    End Property
    ''' <summary>
    ''' The wording names a transaction code inside the text itself. It is part of the string for
    ''' key 794, not a separate value.
    ''' </summary>
    Friend Shared ReadOnly Property LaunchLegacyVersion() As String
        Get
            LaunchLegacyVersion = BWTextReport("RSR_BEXANALYZER_TEXT", "794", "Launch SAP BW 3.x BEx Analyzer from SAP GUI (RRMX)")
        End Get
    End Property
    Friend Shared ReadOnly Property DisplayFormats() As String
        Get
            DisplayFormats = BWTextReport("RSR_BEXANALYZER_TEXT", "795", "Display Formats")
        End Get
    End Property
    Friend Shared ReadOnly Property QueryTechName() As String
        Get
            QueryTechName = BWTextReport("RSR_BEXANALYZER_TEXT", "796", "Query Tech Name")
        End Get
    End Property
    Friend Shared ReadOnly Property ChangedAt() As String
        Get
            ChangedAt = BWTextReport("RSR_BEXANALYZER_TEXT", "797", "Changed At")
        End Get
    End Property
    Friend Shared ReadOnly Property RelevanceOfDataDate() As String
        Get
            ' The properties are named RelevanceOfData… but the English wording reads "Status of
            ' Data". Date and time are split across keys 798 and 799.
            RelevanceOfDataDate = BWTextReport("RSR_BEXANALYZER_TEXT", "798", "Status of Data (Date)")
        End Get
    End Property
    Friend Shared ReadOnly Property RelevanceOfDataHour() As String
        Get
            RelevanceOfDataHour = BWTextReport("RSR_BEXANALYZER_TEXT", "799", "Status of Data (Time)")
        End Get
    End Property
    Friend Shared ReadOnly Property General() As String
        Get
            ' General's key 750 falls numerically between RecordTrace (749) and ButtonName (751),
            ' yet it is declared here among the 790s and 800s.
            General = BWTextReport("RSR_BEXANALYZER_TEXT", "750", "General")
        End Get
    End Property
    Friend Shared ReadOnly Property TheWorkbookCouldNotBeFound() As String
        Get
            ' Key 802 covers a workbook missing on the server. Key 816 at the end of the class
            ' covers a missing default workbook. They are distinct messages.
            TheWorkbookCouldNotBeFound = BWTextReport("RSR_BEXANALYZER_TEXT", "802", "Cannot find workbook on server")
        End Get
    End Property
    Friend Shared ReadOnly Property Query() As String
        Get
            Query = BWTextReport("RSR_BEXANALYZER_TEXT", "803", "Query")
        End Get
    End Property
    Friend Shared ReadOnly Property SaveView() As String
        Get
            SaveView = BWTextReport("RSR_BEXANALYZER_TEXT", "804", "Save view...")
        End Get
    End Property
    Friend Shared ReadOnly Property Broadcaster() As String
        Get
            Broadcaster = BWTextReport("RSR_BEXANALYZER_TEXT", "806", "BEx Broadcaster...")
        End Get
    End Property
    ''' <summary>
    ''' This property and UseSAPStandard are declared Public while the others are Friend. Because
    ''' the class itself is Friend, Public gives them no wider reach outside the assembly.
    ''' </summary>
    Public Shared ReadOnly Property GlobalDefaultWorkbook() As String
        Get
            GlobalDefaultWorkbook = BWTextReport("RSR_BEXANALYZER_TEXT", "807", "Global Default Workbook")
        End Get
    End Property
    Public Shared ReadOnly Property UseSAPStandard() As String
        Get
            UseSAPStandard = BWTextReport("RSR_BEXANALYZER_TEXT", "808", "Use SAP Standard")
        End Get
    End Property
    Friend Shared ReadOnly Property CreateNewQuery() As String
        Get
            CreateNewQuery = BWTextReport("RSR_BEXANALYZER_TEXT", "809", "Create New Query...")
        End Get
    End Property
    Friend Shared ReadOnly Property EditQuery(ByVal iQueryName As String) As String
        Get
            ' Example: with iQueryName "Sales", the wording is "Edit Query 'Sales'...". The single
            ' quotes and dots come from the wording, and a name that itself contains a quote is
            ' inserted unchanged.
            EditQuery = BWTextReport("RSR_BEXANALYZER_TEXT", "810", "Edit Query '" & iQueryName & "'...", iQueryName)
        End Get
    End Property
    Friend Shared ReadOnly Property DisplaySystemNameInLocalHistory() As String
        Get
            ' Key 811 is a further local history setting. It follows 744 in meaning but not in key
            ' order.
            DisplaySystemNameInLocalHistory = BWTextReport("RSR_BEXANALYZER_TEXT", "811", "Display System Name in Local History")
        End Get
    End Property
    ''' <summary>
    ''' Keys 812 to 815 form the manual planning group: three hint sentences for entering values and
    ''' the "Manual Planning" caption itself.
    ''' </summary>
    Friend Shared ReadOnly Property ToEnterAbssoulteValue() As String
        Get
            ToEnterAbssoulteValue = BWTextReport("RSR_BEXANALYZER_TEXT", "812", "To enter an absolute value, type in the value and press return.")
        End Get
    End Property
    Friend Shared ReadOnly Property YouCanChangeAllSelectedValues() As String
        Get
            YouCanChangeAllSelectedValues = BWTextReport("RSR_BEXANALYZER_TEXT", "813", "To change multiple values, select them, enter the new value in one cell and then press <STRG>+<RETURN>. Special Hint: Use Excel Paste Special for more advanced calculations.")
        End Get
    End Property
    Friend Shared ReadOnly Property ToChangeExistingValue() As String
        Get
            ' The formula forms such as x+13% are literal text in the wording. Nothing here parses
            ' or evaluates them.
            ToChangeExistingValue = BWTextReport("RSR_BEXANALYZER_TEXT", "814", "To change the existing value, type for example x+13%, x-11%,  x*90%, or x+47 or x*2")
        End Get
    End Property
    Friend Shared ReadOnly Property ManualPlanning() As String
        Get
            ManualPlanning = BWTextReport("RSR_BEXANALYZER_TEXT", "815", "Manual Planning")
        End Get
    End Property
    ''' <summary>
    ''' Key 816 is the highest key in the class. It is declared last, after key 815, so the final
    ''' block does run in order.
    ''' </summary>
    Friend Shared ReadOnly Property TheDefaultWorkbookCouldNotBeFound() As String
        Get
            TheDefaultWorkbookCouldNotBeFound = BWTextReport("RSR_BEXANALYZER_TEXT", "816", "Cannot find default workbook")
        End Get
    End Property
End Class 'BExAddInTexts
