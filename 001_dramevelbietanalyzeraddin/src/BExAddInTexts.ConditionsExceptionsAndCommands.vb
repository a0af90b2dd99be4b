' Supplies user-facing captions, labels and messages for conditions, exceptions, command wizards,
' workbook options and save prompts, each as a read-only Shared property of BExAddInTexts. Nearly
' every getter passes a text group name, a short string key and an English wording to
' BExTextPool.BWTextReport and returns that call's result. The parameterised getters also splice a
' caller value into the English wording and pass the value as a fourth argument. Only NewCondition
' and ToggleConditionState read CommunicationFactory.SAPConnection, using a server version check
' and BWLanguage to choose between BWTextReport and built-in English or German literals. Nothing
' is cached, so every read repeats the call and reflects the connection at that moment.
Imports dramevel.bi.et.Communication

Partial Friend NotInheritable Class BExAddInTexts

    ''' <summary>
    ''' Resolution order: when CheckServerVersion accepts the version string, the text comes from
    ''' BWTextReport under key 898. Otherwise BWLanguage picks a built-in literal for EN or DE, and
    ''' any other language falls back to the same BWTextReport call.
    ''' </summary>
    Friend Shared ReadOnly Property NewCondition() As String
        Get
            ' The version check runs before the language switch, so on a server that passes it the
            ' literals below are never returned, not even in a DE session.
            If CommunicationFactory.SAPConnection.CheckServerVersion("70010/0002") Then
                Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "898", "New Condition")
            End If
            ' Example: if the version check fails and BWLanguage is "DE", the getter returns "Neue
            ' Bedingung". With "FR" it reaches Case Else and returns the BWTextReport result for
            ' key 898.
            Select Case CommunicationFactory.SAPConnection.BWLanguage
                Case "EN"
                    ' This literal is the same English wording that is passed as the third
                    ' BWTextReport argument, so English output is identical on both paths.
                    Return "New Condition"
                Case "DE"
                    Return "Neue Bedingung"
                Case Else
                    ' This is the same call as in the version branch, so languages other than EN
                    ' and DE behave exactly as on a server that passes the version check.
                    Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "898", "New Condition")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Uses the same three-way resolution as NewCondition, under key 899. The two getters share no
    ''' helper, so a change to the version string or the language list must be made in both.
    ''' </summary>
    Friend Shared ReadOnly Property ToggleConditionState() As String
        Get
            ' Same version string as NewCondition; the two must agree, or one caption would switch
            ' sources while the other did not.
            If CommunicationFactory.SAPConnection.CheckServerVersion("70010/0002") Then
                Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "899", "Toggle Condition State")
            End If
            Select Case CommunicationFactory.SAPConnection.BWLanguage
                Case "EN"
                    Return "Toggle Condition State"
                Case "DE"
                    ' Returned only when the version check fails and the session language is DE;
                    ' every other path goes through BWTextReport.
                    Return "Bedingung umschalten"
                Case Else
                    Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "899", "Toggle Condition State")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' From here on, getters skip the version and language checks and always go straight to
    ''' BWTextReport, so any language handling is left to that call. The English wording here reads
    ''' "Planning Modeler...", which differs from the property name; the key decides the text, not
    ''' the name.
    ''' </summary>
    Friend Shared ReadOnly Property PlanningWorkbench() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "900", "Planning Modeler...")
        End Get
    End Property


    ''' <summary>
    ''' The nine exception labels from here to ExceptionGood3 use consecutive keys 908 to 916, in
    ''' declaration order: Bad 7–9, then Critical 4–6, then Good 1–3.
    ''' </summary>
    Friend Shared ReadOnly Property ExceptionBad7() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "908", "Exception Bad 7")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionBad8() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "909", "Exception Bad 8")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionBad9() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "910", "Exception Bad 9")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionCritical4() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "911", "Exception Critical 4")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionCritical5() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "912", "Exception Critical 5")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionCritical6() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "913", "Exception Critical 6")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionGood1() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "914", "Exception Good 1")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionGood2() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "915", "Exception Good 2")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionGood3() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "916", "Exception Good 3")
        End Get
    End Property

    ''' <summary>
    ''' Include and Exclude use keys 940 and 941. The pair is likely to be offered together, so
    ''' changing one key without the other would mix texts from unrelated entries.
    ''' </summary>
    Friend Shared ReadOnly Property Include() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "940", "Include")
        End Get
    End Property

    Friend Shared ReadOnly Property Exclude() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "941", "Exclude")
        End Get
    End Property

    ''' <summary>
    ''' ConditionIsActive (942), IsThisConditionActive (953) and CheckToActivateThisCondition (954)
    ''' are separate keys for related wording, so each needs its own translation entry.
    ''' </summary>
    Friend Shared ReadOnly Property ConditionIsActive() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "942", "Condition is Active")
        End Get
    End Property

    ''' <summary>
    ''' The brackets let the reserved word Operator serve as the property name.
    ''' </summary>
    Friend Shared ReadOnly Property [Operator]() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "943", "Operator")
        End Get
    End Property

    ''' <summary>
    ''' LowValue and HighValue use adjacent keys 944 and 945, following Operator at 943.
    ''' </summary>
    Friend Shared ReadOnly Property LowValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "944", "Low Value")
        End Get
    End Property

    Friend Shared ReadOnly Property HighValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "945", "High Value")
        End Get
    End Property

    Friend Shared ReadOnly Property CharacteristicAssignment() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "946", "Characteristic Assignment")
        End Get
    End Property

    ''' <summary>
    ''' Keys 947 to 951 cover the choices for how characteristics are assigned, starting with this
    ''' heading.
    ''' </summary>
    Friend Shared ReadOnly Property DetermineCharacteristicAssignment() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "947", "Determine Characteristic Assignment")
        End Get
    End Property

    ''' <summary>
    ''' Each assignment option is a separate text: 948 for all drilldown characteristics
    ''' independently, 949 for rows, 950 for columns and 951 for combinations.
    ''' </summary>
    Friend Shared ReadOnly Property AllCharacteristicsInTheDrilldownIndependently() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "948", "All Characteristics in the Drilldown Independently")
        End Get
    End Property

    Friend Shared ReadOnly Property MostDetailedCharacteristicsAlongTheRows() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "949", "Most Detailed Characteristics Along the Rows")
        End Get
    End Property

    Friend Shared ReadOnly Property MostDetailedCharacteristicsAlongTheColumns() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "950", "Most Detailed Characteristics Along the Columns")
        End Get
    End Property

    Friend Shared ReadOnly Property IndividualCharsAndCharsCombinations() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "951", "Individual Characteristics and Characteristic Combinations")
        End Get
    End Property

    Friend Shared ReadOnly Property ConditionSelections() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "952", "Condition Selections")
        End Get
    End Property

    Friend Shared ReadOnly Property IsThisConditionActive() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "953", "Is this condition active?")
        End Get
    End Property

    ''' <summary>
    ''' The property name says "Check", but the English wording passed is "Select to Activate
    ''' Condition". Callers get the key 954 text either way.
    ''' </summary>
    Friend Shared ReadOnly Property CheckToActivateThisCondition() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "954", "Select to Activate Condition")
        End Get
    End Property

    ''' <summary>
    ''' The English wording is "Using Dialog Box", despite the property name.
    ''' </summary>
    Friend Shared ReadOnly Property ViaDialog() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "955", "Using Dialog Box")
        End Get
    End Property

    Friend Shared ReadOnly Property SuppressNewLines() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "956", "Suppress New Lines")
        End Get
    End Property

    ''' <summary>
    ''' Long option labels such as this one at key 957 are passed whole; any shortening for display
    ''' is up to the caller.
    ''' </summary>
    Friend Shared ReadOnly Property DoNotDeleteNumberFormatsWhenConvertingToFormula() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "957", "Do Not Delete Number Formats When Converting to Formula")
        End Get
    End Property

    ''' <summary>
    ''' The name says "Storing", but the English wording says "Saving"; the text follows key 958.
    ''' </summary>
    Friend Shared ReadOnly Property UseCompressionWhenStoringTheWorkbook() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "958", "Use Compression When Saving Workbook")
        End Get
    End Property

    ''' <summary>
    ''' PleaseEnterTheNewThresholdValue (959) and SetThreshold (960) have shorter English wordings
    ''' than their names suggest.
    ''' </summary>
    Friend Shared ReadOnly Property PleaseEnterTheNewThresholdValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "959", "Enter Threshold Value")
        End Get
    End Property

    Friend Shared ReadOnly Property SetThreshold() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "960", "Set Threshold Value")
        End Get
    End Property

    ''' <summary>
    ''' Keys are not strictly consecutive: this one is 961 and the next getter uses 963. Search the
    ''' file for a key before assigning a new one instead of taking the last key plus one.
    ''' </summary>
    Friend Shared ReadOnly Property NotUsed() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "961", "Not Used")
        End Get
    End Property

    ''' <summary>
    ''' The English wording speaks of duplicate variables, matching the name's "same variable only
    ''' once".
    ''' </summary>
    Friend Shared ReadOnly Property DisplaySameVariableOnlyOnce() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "963", "Display Duplicate Variables Only Once")
        End Get
    End Property

    ''' <summary>
    ''' Keys 964 to 966 hold the wizard step texts; BackWizard, much further down, uses B21.
    ''' </summary>
    Friend Shared ReadOnly Property SelectCommandType() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "964", "Select Command Type")
        End Get
    End Property

    ''' <summary>
    ''' The brackets let the reserved word Next serve as the property name.
    ''' </summary>
    Friend Shared ReadOnly Property [Next]() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "965", "Next")
        End Get
    End Property

    Friend Shared ReadOnly Property Finish() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "966", "Finish")
        End Get
    End Property

    ''' <summary>
    ''' DataProviderSpecificCommand (967), PlanningSpecificCommand (977) and WorkbookSpecificCommand
    ''' (983) are the command-type captions, but their keys are spread across the range.
    ''' </summary>
    Friend Shared ReadOnly Property DataProviderSpecificCommand() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "967", "Data Provider-Specific Command")
        End Get
    End Property

    Friend Shared ReadOnly Property FilterCommand() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "968", "Filter Command")
        End Get
    End Property

    Friend Shared ReadOnly Property SetFilter() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "969", "Set Filter")
        End Get
    End Property

    Friend Shared ReadOnly Property VariableName() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "970", "Variable Name")
        End Get
    End Property

    Friend Shared ReadOnly Property VariableValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "971", "Variable Value")
        End Get
    End Property

    ''' <summary>
    ''' ValueHelp, ExecutePlanningFunction and TakeSelectionsFromDataProvider use 974, 973 and 972
    ''' in that order, so declaration order does not follow key order.
    ''' </summary>
    Friend Shared ReadOnly Property ValueHelp() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "974", "Value Help")
        End Get
    End Property

    Friend Shared ReadOnly Property ExecutePlanningFunction() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "973", "Execute Planning Function")
        End Get
    End Property

    ''' <summary>
    ''' The English wording is "Use Selection from Data Provider", singular, unlike the plural
    ''' "Selections" in the name.
    ''' </summary>
    Friend Shared ReadOnly Property TakeSelectionsFromDataProvider() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "972", "Use Selection from Data Provider")
        End Get
    End Property

    Friend Shared ReadOnly Property ExecutePlanningSequence() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "975", "Execute Planning Sequence")
        End Get
    End Property

    Friend Shared ReadOnly Property SetStatus() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "976", "Set Status")
        End Get
    End Property

    Friend Shared ReadOnly Property PlanningSpecificCommand() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "977", "Planning-Specific Command")
        End Get
    End Property

    ''' <summary>
    ''' The property name is spelled AreaOfResonsibility, and callers must use that spelling; the
    ''' English wording passed is spelled normally.
    ''' </summary>
    Friend Shared ReadOnly Property AreaOfResonsibility() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "978", "Area of Responsibility")
        End Get
    End Property

    ''' <summary>
    ''' SessionID, PlanID and Status (979–981) are plain field labels sharing the same pattern.
    ''' </summary>
    Friend Shared ReadOnly Property SessionID() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "979", "Session ID")
        End Get
    End Property

    Friend Shared ReadOnly Property PlanID() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "980", "Plan ID")
        End Get
    End Property

    Friend Shared ReadOnly Property Status() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "981", "Status")
        End Get
    End Property

    Friend Shared ReadOnly Property PlanningSequence() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "982", "Planning Sequence")
        End Get
    End Property

    Friend Shared ReadOnly Property WorkbookSpecificCommand() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "983", "Workbook-Specific Command")
        End Get
    End Property


    ''' <summary>
    ''' DisableDragAndDrop (984) and ToggleDragAndDropState (987) are separate keys, with
    ''' ProcessVariables and Restart between them.
    ''' </summary>
    Friend Shared ReadOnly Property DisableDragAndDrop() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "984", "Disable Drag and Drop")
        End Get
    End Property


    Friend Shared ReadOnly Property ProcessVariables() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "985", "Process Variables")
        End Get
    End Property

    Friend Shared ReadOnly Property Restart() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "986", "Restart")
        End Get
    End Property


    Friend Shared ReadOnly Property ToggleDragAndDropState() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "987", "Toggle Drag and Drop")
        End Get
    End Property


    ''' <summary>
    ''' Keys jump from 987 to 996 here; the gap is unused within this file.
    ''' </summary>
    Friend Shared ReadOnly Property DisplayPersonalizedVariables() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "996", "Display Personalized Variables")
        End Get
    End Property


    Friend Shared ReadOnly Property WorkbookDescription() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "997", "Workbook Description")
        End Get
    End Property


    ''' <summary>
    ''' iText is used twice: it is concatenated into the English wording and passed as the fourth
    ''' BWTextReport argument. Example: iText "Month" gives the English wording "Expand To Month ",
    ''' trailing space included.
    ''' </summary>
    Friend Shared ReadOnly Property ExpandToUhry(ByVal iText As String) As String
        Get
            ' The trailing space after iText is part of the English wording, so callers that
            ' append more text must not add another space.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "999", "Expand To " & iText & " ", iText)
        End Get
    End Property

    ''' <summary>
    ''' Keys switch to a letter-prefixed series from here (B01 onward, later E01 onward). Keys are
    ''' strings, so "B01" and "901" are different keys.
    ''' </summary>
    Friend Shared ReadOnly Property NotExistsValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B01", "Display Non-Existing Value As")
        End Get
    End Property

    ''' <summary>
    ''' NotExistsValue (B01) and NotUniqueValue (B02) are parallel labels for how special cell
    ''' values are shown.
    ''' </summary>
    Friend Shared ReadOnly Property NotUniqueValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B02", "Display Non-Unique Value As")
        End Get
    End Property

    ''' <summary>
    ''' Only the label is produced here. The English wording says the setting is a number of
    ''' seconds; the value itself is handled elsewhere.
    ''' </summary>
    Friend Shared ReadOnly Property CancelPopupDelay() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B03", "Number of Seconds Until Cancel Popup Is Displayed")
        End Get
    End Property

    Friend Shared ReadOnly Property RFCCancelPopup() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B04", "Cancel Server Action")
        End Get
    End Property

    ''' <summary>
    ''' B05 reports overflow by columns and B06 by rows; keep them distinct so the message names the
    ''' axis that overflowed.
    ''' </summary>
    Friend Shared ReadOnly Property ResultSetDoesNotFitTooManyColumns() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B05", "Result set does not fit; it contains too many columns")
        End Get
    End Property

    Friend Shared ReadOnly Property ResultSetDoesNotFitTooManyRows() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B06", "Result set does not fit; it contains too many rows")
        End Get
    End Property

    Friend Shared ReadOnly Property ProvideDetailsOnSelectionOnly() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B07", "Provide Details On Selection Only")
        End Get
    End Property

    Friend Shared ReadOnly Property DrillDownOnConvertToFormula() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B08", "Drill Down On Convert To Formula")
        End Get
    End Property

    Friend Shared ReadOnly Property CopySheet() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B09", "Copy Sheet")
        End Get
    End Property

    Friend Shared ReadOnly Property DoNotWrapCells() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B10", "Do Not Wrap Cells")
        End Get
    End Property

    ''' <summary>
    ''' The property name says "Theming", but the English wording passed is "Do Not Allow New Visual
    ''' Styles".
    ''' </summary>
    Friend Shared ReadOnly Property DoNOtAllowTheming() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B11", "Do Not Allow New Visual Styles")
        End Get
    End Property

    ''' <summary>
    ''' This long message at B12 differs from WorkbookStructureIsProtected at B25, which is only a
    ''' short title. Pick the one that matches the context.
    ''' </summary>
    Friend Shared ReadOnly Property TheWorkbookStructureIsProtectedWorkbookCannotBeUsedInDesignMode() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B12", "Workbook structure is protected; workbook cannot be used in design mode")
        End Get
    End Property

    Friend Shared ReadOnly Property Clear() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B13", "Clear")
        End Get
    End Property

    ''' <summary>
    ''' The English wording contains a hyphen rather than a semicolon, unlike B12; the text is
    ''' passed exactly as written.
    ''' </summary>
    Friend Shared ReadOnly Property SystemIsNotSetToChangeable() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B14", "System is not set to changeable - objects are not changeable")
        End Get
    End Property

    Friend Shared ReadOnly Property PleaseSelectACharacteristic() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B15", "Select a characteristic")
        End Get
    End Property

    Friend Shared ReadOnly Property VisualBasicProjectIsProtected() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B16", "Visual Basic Project Is Protected")
        End Get
    End Property

    ''' <summary>
    ''' The name spells Display as "Dislpay"; callers must use that spelling, and the English
    ''' wording is spelled correctly.
    ''' </summary>
    Friend Shared ReadOnly Property CheckboxGroupDoesNotDislpayCompleteFilter() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B17", "Checkbox group does not display complete filter")
        End Get
    End Property

    Friend Shared ReadOnly Property Colors() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B18", "Colors")
        End Get
    End Property

    ''' <summary>
    ''' The three workbook-format getters draw from a different text group, RSR_EXCEL_RUNTIME, with
    ''' keys 300 to 302. These do not clash with keys of the same number in the other group.
    ''' Example: iFormat "XLSX" gives "Workbook format XLSX is not supported by server".
    ''' </summary>
    Friend Shared ReadOnly Property WBFormatNotSupportedByServer(ByVal iFormat As String) As String
        Get
            Return BExTextPool.BWTextReport("RSR_EXCEL_RUNTIME", "300", "Workbook format " & iFormat & " is not supported by server", iFormat)
        End Get
    End Property

    Friend Shared ReadOnly Property WBFormatNotSupportedByExcel(ByVal iFormat As String) As String
        Get
            ' iFormat is spliced into the English wording and also passed as the fourth argument,
            ' just as in the other parameterised getters.
            Return BExTextPool.BWTextReport("RSR_EXCEL_RUNTIME", "301", "Workbook format " & iFormat & " is supported only from Office Excel 2007 version", iFormat)
        End Get
    End Property

    Friend Shared ReadOnly Property WBFormatCanNotBeSavedByExcel(ByVal iFormat As String) As String
        Get
            ' Here the format is wrapped in single quotes in the English wording, unlike the two
            ' getters above.
            Return BExTextPool.BWTextReport("RSR_EXCEL_RUNTIME", "302", "Workbook with format '" & iFormat & "' cannot be saved with current Excel version", iFormat)
        End Get
    End Property

    Friend Shared ReadOnly Property ResetArea() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B19", "Reset Area")
        End Get
    End Property

    Friend Shared ReadOnly Property DataProviders() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B20", "Data Providers")
        End Get
    End Property

    ''' <summary>
    ''' Named BackWizard, but the English wording is just "Back"; it is the wizard counterpart to
    ''' Next and Finish at 965 and 966.
    ''' </summary>
    Friend Shared ReadOnly Property BackWizard() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B21", "Back")
        End Get
    End Property

    ''' <summary>
    ''' The name says "single value", but the English wording is "Moving Average". B23 is the
    ''' variant that leaves out zero, null or error values.
    ''' </summary>
    Friend Shared ReadOnly Property AverageSingleValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B22", "Moving Average")
        End Get
    End Property

    Friend Shared ReadOnly Property AverageNonZeroSingleValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B23", "Moving Average That Is Not Zero, Null, or Error")
        End Get
    End Property

    Friend Shared ReadOnly Property AddDrillDownAccordingTo() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B24", "Add Drilldown According To")
        End Get
    End Property

    Friend Shared ReadOnly Property WorkbookStructureIsProtected() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B25", "Workbook Structure Is Protected")
        End Get
    End Property

    Friend Shared ReadOnly Property QueryDocuments() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B26", "Query Documents")
        End Get
    End Property

    Friend Shared ReadOnly Property UseDifferentStyleToHighlightDrilldown() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B27", "Use Different Style To Highlight Drilldown")
        End Get
    End Property

    Friend Shared ReadOnly Property FullRefreshOfActiveQueries() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B28", "Full Refresh Of Active Queries")
        End Get
    End Property

    Friend Shared ReadOnly Property ActivateAutomaticRefresh() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B29", "Activate Automatic Refresh")
        End Get
    End Property

    ''' <summary>
    ''' MaximumNumberOfCells (B30) heads a group of cell-count choices running through
    ''' CustomNumberOfCells (B33).
    ''' </summary>
    Friend Shared ReadOnly Property MaximumNumberOfCells() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B30", "Maximum Number Of Cells")
        End Get
    End Property

    ''' <summary>
    ''' iNumber is a String, so the caller must format the number first. Example: iNumber "500"
    ''' gives the English wording "Default Number (500 Cells)", and "500" is also passed as the
    ''' fourth argument.
    ''' </summary>
    Friend Shared ReadOnly Property DefaultNumber(ByVal iNumber As String) As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B31", "Default Number (" & iNumber & " Cells)", iNumber)
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as DefaultNumber under key B32; with iNumber "1000" the English wording is
    ''' "Maximum Number (1000 Cells)".
    ''' </summary>
    Friend Shared ReadOnly Property MaximumNumber(ByVal iNumber As String) As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B32", "Maximum Number (" & iNumber & " Cells)", iNumber)
        End Get
    End Property

    Friend Shared ReadOnly Property CustomNumberOfCells() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B33", "Custom Number Of Cells")
        End Get
    End Property

    ''' <summary>
    ''' Keys jump from B33 to B40 here.
    ''' </summary>
    Friend Shared ReadOnly Property SaveWorkbookBeforeClose() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B40", "Save Workbook Before Close")
        End Get
    End Property

    ''' <summary>
    ''' The workbook name is placed between single quotes and followed by a question mark. Example:
    ''' iWorkbook "Sales" gives "Do you want to save the changes you made to 'Sales'?".
    ''' </summary>
    Friend Shared ReadOnly Property SaveTheWorkbookChanges(ByVal iWorkbook As String) As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B41", "Do you want to save the changes you made to '" & iWorkbook & "'?", iWorkbook)
        End Get
    End Property

    Friend Shared ReadOnly Property SpecifyPositioning() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B42", "Specify Positioning")
        End Get
    End Property

    Friend Shared ReadOnly Property ObjectPositioning() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B43", "Object positioning")
        End Get
    End Property

    ''' <summary>
    ''' B44 to B46 are the three object-positioning choices, under the B43 heading: move and size,
    ''' move only, or neither.
    ''' </summary>
    Friend Shared ReadOnly Property MoveAndSize() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B44", "Move and size with cells")
        End Get
    End Property

    Friend Shared ReadOnly Property MoveAndDontSize() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B45", "Move but don't size with cells")
        End Get
    End Property

    Friend Shared ReadOnly Property DontMoveAndSize() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B46", "Don't move or size with cells")
        End Get
    End Property

    ''' <summary>
    ''' This one-sentence message takes no workbook name; DoYouStillWantToSave, right after it at
    ''' B48, takes one.
    ''' </summary>
    Friend Shared ReadOnly Property NewerWorkbookVersionExists() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B47", "The workbook revision you are currently trying to save is different than the one saved on the server.")
        End Get
    End Property

    Friend Shared ReadOnly Property DoYouStillWantToSave(ByVal iWorkbook As String) As String
        Get
            ' The name is quoted as in SaveTheWorkbookChanges. Example: iWorkbook "Plan" gives "Do
            ' you still want to continue saving the workbook 'Plan'?".
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B48", "Do you still want to continue saving the workbook '" & iWorkbook & "'?", iWorkbook)
        End Get
    End Property

    Friend Shared ReadOnly Property BWServerDeactivatedThisVersionOfAnalyzer() As String
        Get
            ' The English wording starts with "Terminate:" with no space after the colon; that
            ' prefix is part of the text, not something added here.
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B49", "Terminate:The BW server has deactivated this version of the Analyzer")
        End Get
    End Property

    ''' <summary>
    ''' SaveWorkbookWithMacro (B50) is a short title, and SavingWithMacro (B51) is the full
    ''' question.
    ''' </summary>
    Friend Shared ReadOnly Property SaveWorkbookWithMacro() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B50", "Save Workbook with macro?")
        End Get
    End Property

    Friend Shared ReadOnly Property SavingWithMacro() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "B51", "Do you want to save the workbook with macro?")
        End Get
    End Property

    ''' <summary>
    ''' Keys E01 to E17, used from here to the end, hold the exception-definition texts.
    ''' </summary>
    Friend Shared ReadOnly Property ExceptionAlertLevel() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E01", "Alert Level")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionDefinition() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E02", "Definition")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionCellRestriction() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E03", "Cell Restriction")
        End Get
    End Property

    ''' <summary>
    ''' IsThisExceptionActive (E04), CheckToActivateThisException (E05) and ExceptionIsActive (E06)
    ''' mirror the condition texts at 953, 954 and 942, but each has its own key.
    ''' </summary>
    Friend Shared ReadOnly Property IsThisExceptionActive() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E04", "Is this Exception active?")
        End Get
    End Property

    Friend Shared ReadOnly Property CheckToActivateThisException() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E05", "Check to Activate this Exception")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionIsActive() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E06", "Exception is Active")
        End Get
    End Property

    ''' <summary>
    ''' The brackets mark Exception as this property's name; the getter returns the E07 label.
    ''' </summary>
    Friend Shared ReadOnly Property [Exception]() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E07", "Exception")
        End Get
    End Property

    Friend Shared ReadOnly Property DefinedOn() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E08", "Exception Is Defined on")
        End Get
    End Property

    ''' <summary>
    ''' Everything (E09), Totalsonly (E10) and EverythingExceptTotals (E11) are the three scope
    ''' choices under the DefinedOn heading (E08).
    ''' </summary>
    Friend Shared ReadOnly Property Everything() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E09", "Everything")
        End Get
    End Property

    Friend Shared ReadOnly Property Totalsonly() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E10", "Totals Only")
        End Get
    End Property

    Friend Shared ReadOnly Property EverythingExceptTotals() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E11", "Everything Except Totals")
        End Get
    End Property

    ''' <summary>
    ''' FixedValue (E12) and Level (E13) are separate option labels that use the same call pattern.
    ''' </summary>
    Friend Shared ReadOnly Property FixedValue() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E12", "Fixed Value")
        End Get
    End Property

    Friend Shared ReadOnly Property Level() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E13", "Level")
        End Get
    End Property

    ''' <summary>
    ''' ExceptionAffectsEverything (E14) and ExceptionAffectsOnlyResults (E15) are full-sentence
    ''' forms, separate from the short E09 and E10 labels.
    ''' </summary>
    Friend Shared ReadOnly Property ExceptionAffectsEverything() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E14", "Exception Affects Everything")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionAffectsOnlyResults() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E15", "Exception Affects Only Results")
        End Get
    End Property

    Friend Shared ReadOnly Property ExceptionArea() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E16", "Exception Area")
        End Get
    End Property

    ''' <summary>
    ''' This is the plural form under key E17, separate from the singular Exception under E07.
    ''' </summary>
    Friend Shared ReadOnly Property Exceptions() As String
        Get
            Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "E17", "Exceptions")
        End Get
    End Property

End Class
