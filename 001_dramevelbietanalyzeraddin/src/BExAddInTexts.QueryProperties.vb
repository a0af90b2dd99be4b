Option Strict On
Option Explicit On

Imports dramevel.bi.et.Communication


Partial Friend NotInheritable Class BExAddInTexts

	''' <summary>
	''' Every property reads its text through BExTextPool.BWTextReport. Each call passes the pool
	''' name, a three-digit text number as a string, the English default and an array of arguments.
	''' Nothing is cached in this class, so each read calls BWTextReport again. Texts without
	''' arguments pass an empty array rather than Nothing.
	''' </summary>
	Friend Shared ReadOnly Property ExchangeWith(iText As String) As String
		Get
			' The argument is used twice, once concatenated into the English default and once
			' passed in the array with the pool text. For iText = "Rows" the default reads "Swap
			' Rows With". If iText is Nothing, VB's & treats it as an empty string, giving "Swap
			' With" with two spaces.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "532", "Swap " & iText & " With", New String() {iText})
		End Get
	End Property


	''' <summary>
	''' Key 533 comes right after ExchangeWith's 532 in the same pool. Like every argument-free text
	''' here, each read builds a new zero-length array for BWTextReport.
	''' </summary>
	Friend Shared ReadOnly Property CellType_Structure() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "533", "Structure", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 537 takes no arguments. The default speaks of a BI system while the property name says
	''' BW, so callers get the entry for 537 whatever the name suggests.
	''' </summary>
	Friend Shared ReadOnly Property TheSystemIsNotABWSystem() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "537", "System is not a BI system", New String() {})
		End Get
	End Property

	''' <summary>
	''' With iCurrentVersion = "7.0" and iRequiredVersion = "7.3", the default becomes "BI system
	''' has version  7.0; version 7.3 is required". The two spaces after "version" in the literal
	''' are kept as they are.
	''' </summary>
	Friend Shared ReadOnly Property TheBWSystemHasVersionXButTheAnalzyerRequiresVersionY(iCurrentVersion As String, iRequiredVersion As String) As String
		Get
			' The array lists the arguments in the order they appear in the default, current
			' version first and required version second. Swapping them in the array while leaving
			' the default alone would make the two texts disagree.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "538", "BI system has version  " & iCurrentVersion & "; version " & iRequiredVersion & " is required", New String() {iCurrentVersion, iRequiredVersion})
		End Get
	End Property


	''' <summary>
	''' Key 539 carries the default "Display", not "Presentation". The property name, not the
	''' English text, decides which pool entry is read.
	''' </summary>
	Friend Shared ReadOnly Property Presentation() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "539", "Display", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SortAccordingTo() As String
		Get
			' "Sort By" is key 540 and "Sort Direction" is 541, so these two sort captions sit
			' next to each other in the pool.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "540", "Sort By", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SortDirection() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "541", "Sort Direction", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DescendingByKey() As String
		Get
			' The descending sort texts use 530 and 531, below the neighbouring 540 range. Their
			' numbers are fixed pool keys, not a sequence to keep tidy.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "530", "Descending by Key", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 531 is the text-based partner of DescendingByKey's 530. Each stays tied to its own key,
	''' even though the pair is declared apart from the 540 range.
	''' </summary>
	Friend Shared ReadOnly Property DescendingByText() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "531", "Descending by Text", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 542 has the default "Results Rows", which contains no word for suppressing. Callers get
	''' that caption, not a phrase built from the property name.
	''' </summary>
	Friend Shared ReadOnly Property SuppressResultRows() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "542", "Results Rows", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 543 is a plain caption with no arguments, so the pool entry is returned without anything
	''' inserted.
	''' </summary>
	Friend Shared ReadOnly Property Attributes() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "543", "Attributes", New String() {})
		End Get
	End Property

	''' <summary>
	''' Key 544, "Display Data As", comes just before TabularView (545) and MultidimensionalView
	''' (546) in the key sequence.
	''' </summary>
	Friend Shared ReadOnly Property PresentTheDataIn() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "544", "Display Data As", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property TabularView() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "545", "Tabular View", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MultidimensionalView() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "546", "Multidimensional View", New String() {})
		End Get
	End Property

	''' <summary>
	''' Keys 547 (columns) and 548 (rows) both end their defaults with "Expand To". Neither passes
	''' an argument, so no level is inserted into these texts.
	''' </summary>
	Friend Shared ReadOnly Property DisplayTheColumnsHierarchicallyAndExpandTill() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "547", "Display Columns Hierarchically and Expand To", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property DisplayTheRowsHierarchicallyAndExpandTill() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "548", "Display Rows Hierarchically and Expand To", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 552 is declared ahead of 549 and 550. Each property names its key outright, so moving
	''' declarations around never changes which text is read.
	''' </summary>
	Friend Shared ReadOnly Property DataFormatting() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "552", "Data Formatting", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayOfSigns() As String
		Get
			' The "+/-" in the default is literal text inside the string. The code does no
			' formatting on it.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "549", "Display of +/- Signs", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayOfZeros() As String
		Get
			' Key 550 follows DisplayOfSigns' 549, and the two captions pair up as sign and zero
			' display settings.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "550", "Display of Zeros", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property PresentationOptions() As String
		Get
			' Key 553 resumes the sequence after DataFormatting's 552.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "553", "Presentation Options", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ResultPositionForTheRows() As String
		Get
			' Keys 554 for rows and 555 for columns differ only in the last word of their
			' defaults. Each must keep its own key.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "554", "Position of Result in Rows", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ResultPositionForTheColumns() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "555", "Position of Result in Columns", New String() {})
		End Get
	End Property


	''' <summary>
	''' Inside this class an unqualified Left resolves to this Shared property. Code here that wants
	''' the VB string function must qualify it, for example as Strings.Left.
	''' </summary>
	Friend Shared ReadOnly Property Left() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "556", "Left", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 557 completes the Left/Right pair (556 and 557). Like Left, the name hides the VB
	''' function Right for unqualified use inside this class.
	''' </summary>
	Friend Shared ReadOnly Property Right() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "557", "Right", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 559's default is only the sample "5-". Whatever BWTextReport returns for 559 is what
	''' callers get, the same as for the other sign texts in keys 558 to 561.
	''' </summary>
	Friend Shared ReadOnly Property SignDisplayAfter() As String
		Get
			' The default shows sign placement using the sample value 5. "5-" puts the minus after
			' the number, "-5" before it and "(5)" wraps it in brackets.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "559", "5-", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SignDisplayBefore() As String
		Get
			' Text numbers do not follow the order of the properties. Before is 558 and After is
			' 559, although After is declared first. Each property must keep its own number,
			' because renumbering them into sequence would fetch another entry's text.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "558", "-5", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SignDisplayBrackets() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "560", "(5)", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 561 closes the sign-display group, coming after the three samples in 558, 559 and 560.
	''' </summary>
	Friend Shared ReadOnly Property SignDisplayDefault() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "561", "Default", New String() {})
		End Get
	End Property


	''' <summary>
	''' Key 562 is separate from InActive (632) and Activate (644). The defaults "Active",
	''' "Inactive" and "Activate" are distinct entries, not forms of one key.
	''' </summary>
	Friend Shared ReadOnly Property Active() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "562", "Active", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ActiveAllValuesZero() As String
		Get
			' The default "Active (All Values = 0)" includes the parentheses and the "= 0" as
			' literal characters, passed with no arguments.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "563", "Active (All Values = 0)", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ApplyTo() As String
		Get
			' Key 564 sits between ActiveAllValuesZero (563) and the structure-specific text in
			' 565.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "564", "Apply To", New String() {})
		End Get
	End Property


	''' <summary>
	''' With iStructureName = "Key Figures", the default becomes "Apply Also to Members of Structure
	''' Key Figures", and "Key Figures" is also the single array element.
	''' </summary>
	Friend Shared ReadOnly Property ApplyZeroSuppressionToMembersOf(iStructureName As String) As String
		Get
			' The structure name goes into both the default and the array, as in ExchangeWith.
			' With Nothing the default ends after "Structure ".
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "565", "Apply Also to Members of Structure " & iStructureName, New String() {iStructureName})
		End Get
	End Property


	Friend Shared ReadOnly Property Columns() As String
		Get
			' Keys 566 (Columns), 567 (Rows) and 568 (Rows and Columns) form a run, though the
			' declarations list 568 before 567.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "566", "Columns", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property RowsAndColumns() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "568", "Rows and Columns", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Rows() As String
		Get
			' Rows is keyed 567 and RowsAndColumns 568, although Rows is declared after it. Each
			' number belongs to its property, not to its position in the file.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "567", "Rows", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ZeroSuppression() As String
		Get
			' Key 569 directly follows the row and column choices in 566 to 568.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "569", "Zero Suppression", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayDocumentLinksOnData() As String
		Get
			' The three document-link texts use the consecutive keys 570, 571 and 572 for data,
			' master data and metadata, declared in that same order.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "570", "Display Document Links to Data", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayDocumentLinksOnMasterData() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "571", "Display Document Links to Master Data", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayDocumentLinksOnMetaData() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "572", "Display Document Links to Metadata", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayScalingFactors() As String
		Get
			' Key 573 is a display option and differs from ScalingFactor's 591. The two share
			' wording but are separate entries.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "573", "Display Scaling Factors", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayDragAndRelateLinks() As String
		Get
			' The ampersand in "Drag&Relate" is an ordinary character in the default string. This
			' property does no escaping.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "574", "Display Drag&Relate Links", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Display() As String
		Get
			' This has the same default as Presentation ("Display"), but key 575 instead of 539.
			' Keep them apart for the same reason as the two "Hide" texts.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "575", "Display", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayWithoutUnit() As String
		Get
			' Keys 576 and 577 follow Display's 575, giving the three display choices consecutive
			' numbers.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "576", "Display Without Currency/Unit", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DoNotDisplay() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "577", "Do not Display", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayAs() As String
		Get
			' The trailing "..." is part of the default text itself, passed as is with no
			' arguments.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "578", "Display as ...", New String() {})
		End Get
	End Property


	''' <summary>
	''' If iText is Nothing, VB's &amp; makes the default "Local Query Properties of " with a
	''' trailing space, and the array holds a single Nothing element.
	''' </summary>
	Friend Shared ReadOnly Property LocalQueryPropertiesOf(iText As String) As String
		Get
			' The same text goes into both the default and the array. For iText = "Rows" the
			' default reads "Local Query Properties of Rows".
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "579", "Local Query Properties of " & iText, New String() {iText})
		End Get
	End Property


	''' <summary>
	''' With iText = "Key Figures", the default reads "Aggregation is not supported for structure
	''' Key Figures". The default says structure, although the property name says dimension.
	''' </summary>
	Friend Shared ReadOnly Property AggregationForDimensionNotAllowed(iText As String) As String
		Get
			' The structure name is appended to the default and also passed as the single
			' argument, so both must change together.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "580", "Aggregation is not supported for structure " & iText, New String() {iText})
		End Get
	End Property


	Friend Shared ReadOnly Property StartBrowserToViewDocuments() As String
		Get
			' Unlike most captions here, this default ends with a full stop, and that stop is part
			' of the text read for key 581.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "581", "Start Browser to View Documents.", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property PropertiesFor() As String
		Get
			' "Properties for" has no trailing space and no argument slot. This property appends
			' nothing to it.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "582", "Properties for", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property NumberFormat() As String
		Get
			' Key 583 is one of the number-format captions, with ScalingFactor (591) and
			' DecimalPlaces (592) further along the sequence.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "583", "Number Format", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Sorting() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "584", "Sorting", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CalculationsApplyToDisplayedDataOnly() As String
		Get
			' This default is a full sentence ending in a period, read from key 585 with no
			' arguments.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "585", "Calculations apply to displayed data only.", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CalculateResultAs() As String
		Get
			' Keys 586 and 587 differ in case ("As" against "as") in their defaults. Each string
			' is passed exactly as written.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "586", "Calculate Results As", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CalculateSingleValuesAs() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "587", "Calculate Single Values as", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Cumulate() As String
		Get
			' Key 588 takes no arguments and sits between the calculation captions 587 and 589.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "588", "Cumulate", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AlsoApplyToResults() As String
		Get
			' The default ends with a space, so "Also Apply to Results " is passed with that
			' space. Code that compares or joins it must allow for it.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "589", "Also Apply to Results ", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Highlighting() As String
		Get
			' Key 590's default "Highlight " also ends with a space. HighlightStructureMembers
			' uses a separate key, 617, with no trailing space.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "590", "Highlight ", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ScalingFactor() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "591", "Scaling Factor", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property DecimalPlaces() As String
		Get
			' Key 592 follows ScalingFactor's 591, and both take no arguments.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "592", "Decimal Places", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property LeaveSorting() As String
		Get
			' The default for 593 is "Keep Current Sort Order", not a phrase built from the
			' property name.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "593", "Keep Current Sort Order", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AverageResult() As String
		Get
			' Key 598 opens the run of result-calculation texts that continues through 612. The
			' non-zero variant is 599.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "598", "Average", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AverageNonZeroResult() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "599", "Average of Detailed Values That Are Not Zero, Null, or Error", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Count() As String
		Get
			' A Shared property named Count is read as BExAddInTexts.Count. It returns the caption
			' for key 600, not a number.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "600", "Counter for All Detailed Values", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CountNonZero() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "601", "Counter for All Detailed Values That Are Not Zero, Null, or Error", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Maximum() As String
		Get
			' Maximum (602) and Minimum (603) are adjacent keys, declared in the same order.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "602", "Maximum", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Minimum() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "603", "Minimum", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property NormOverallResult() As String
		Get
			' Key 605 is declared before NormQueryResult's 604. The number, not the position,
			' picks the text.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "605", "Normalize According to Overall Result", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property NormQueryResult() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "604", "Normalize According to Unrestricted Overall Result", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property NormResult() As String
		Get
			' Key 606 completes the three normalize texts 604 to 606.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "606", "Normalize According to Next Group Level Result", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property RankedList() As String
		Get
			' Keys 607 and 608 are the plain and Olympic rank captions, adjacent in the pool.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "607", "Rank Number", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property RankedListOlympic() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "608", "Olympic Rank Number", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SuppressValues() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "609", "Hide", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Undefined() As String
		Get
			' The parentheses in "(Nothing Defined)" are literal. The word Nothing here is text,
			' not the VB keyword.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "610", "(Nothing Defined)", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property StandardDeviation() As String
		Get
			' Key 612 follows Undefined's 610 in this class. The result-calculation run resumes at
			' 623 with Summation.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "612", "Standard Deviation", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property QueryViewTechName() As String
		Get
			' Keys 613 and 614 are the technical name and description captions for a query view,
			' declared in key order.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "613", "Query View Technical Name", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property QueryViewDescription() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "614", "Query View Description", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ThereAreMessages() As String
		Get
			' Key 615 takes no arguments. Any message count or content is not part of this text.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "615", "Messages available", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property GlobalSingleDPRefresh() As String
		Get
			' Key 616's default is a full instruction, with "all Running Workbooks" written as is.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "616", "Allow Refresh on Individual Queries for all Running Workbooks", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property HighlightStructureMembers() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "617", "Highlight Structure Members", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Summation() As String
		Get
			' Summation (623) and SummationOfRoundedValues (628) are separate entries, not one
			' text with a modifier.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "623", "Sum", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SuppressResult() As String
		Get
			' This has the same English default, "Hide", as SuppressValues, but under key 624
			' instead of 609. The two are separate pool entries and can differ once translated, so
			' they should not be merged into one property.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "624", "Hide", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property FirstValue() As String
		Get
			' FirstValue (626) and LastValue (627) are adjacent keys.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "626", "First Value", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property LastValue() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "627", "Last Value", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property SummationOfRoundedValues() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "628", "Summation of Rounded Values", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CalculateAlongTheColumns() As String
		Get
			' Key 631 is declared before 629 and 630. The direction texts match
			' UseDefaultDircetion (629) and CalculateAlongTheRows (630) by key only.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "631", "Calculate Along the Columns", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property UseDefaultDircetion() As String
		Get
			' The misspelled name is kept as it stands, because callers refer to it by that name.
			' The key is 629.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "629", "Use Default Direction", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CalculateAlongTheRows() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "630", "Calculate Along the Rows", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property InActive() As String
		Get
			' Key 632 ("Inactive") is separate from Active's 562 and Deactivate's 643.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "632", "Inactive", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property QueryDesigner() As String
		Get
			' The trailing "..." is in the default. TheQueryDesignerIsNotInstalled reads a
			' separate key, 655.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "633", "BEx Query Designer...", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ReportDesigner() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "634", "BEx Report Designer...", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Tools() As String
		Get
			' Key 636 skips past 635 after ReportDesigner's 634. Each property names its key
			' outright.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "636", "Tools", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property CreateException() As String
		Get
			' The exception texts run through consecutive keys from 637 to 642, declared in key
			' order.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "637", "Create Exception", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ChangeExceptionState() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "638", "Change Exception State", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ChangeException() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "639", "Change Exception", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ToggleExceptionState() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "640", "Toggle Exception State", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property DeleteException() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "641", "Delete Exception", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayException() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "642", "Display Exception", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Deactivate() As String
		Get
			' Deactivate (643) and Activate (644) are verbs distinct from the status texts Active
			' (562) and InActive (632).
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "643", "Deactivate", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Activate() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "644", "Activate", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AllowDragAndDrop() As String
		Get
			' Key 645 stands alone as a caption with no arguments.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "645", "Allow Drag and Drop", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property FreeCharacteristics() As String
		Get
			' Key 646 names the free area whose move texts appear later in keys 659, 660, 665 and
			' 666.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "646", "Free Characteristics", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property PleaseEnterANewThemeName() As String
		Get
			' The theme texts occupy 647 to 652, from the name prompt through the save and length
			' messages.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "647", "Enter a new theme name", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ThemeName() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "648", "Theme name", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ThemeAlreadyExists() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "649", "Theme already exists", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ThemeSuccessfullyUpdatedFromWorkbook() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "650", "Theme successfully updated from workbook", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ThemesSuccessfullySaved() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "651", "Themes successfully saved", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property PleaseEnterAThemeNameWithAtMost30Characters() As String
		Get
			' The limit of 30 exists only in this message text, and this property checks no
			' length.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "652", "Enter a theme name with a maximum of 30 characters", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Connection() As String
		Get
			' Key 653 takes no arguments. No connection name is inserted into this text.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "653", "Connection", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AdjustPrintarea() As String
		Get
			' The default "Adjust Print Area" is spelled out, even though the property name runs
			' Printarea together.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "654", "Adjust Print Area", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property TheQueryDesignerIsNotInstalled() As String
		Get
			' Key 655 is separate from QueryDesigner's 633, so the menu caption and this message
			' change independently.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "655", "BEx Query Designer is not installed", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveSelectedDimensionFromColumnsToTheRows() As String
		Get
			' The dimension-move texts use 657 to 660 for moves between areas and 661 to 666 for
			' moves up and down within an area.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "657", "Move Selected Dimensions from Columns to Rows", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveSelectedDimensionFromRowsToTheColumns() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "658", "Move Selected Dimension from Rows to Columns", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property MoveSelectedDimensionFromRowsToTheFreeCharacteristics() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "659", "Move Selected Dimensions from Rows to Free Characteristics", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveSelectedDimensionFromFreeCharateristicsToTheRows() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "660", "Move Selected Dimension from Free Characteristics to Rows", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveUpCol() As String
		Get
			' Keys 661 and 662 handle columns, 663 and 664 rows, and 665 and 666 free
			' characteristics, each as an up-then-down pair.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "661", "Move Selected Dimension of Columns Up One Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveDownCol() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "662", "Move Selected Dimension of Columns Down One Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveUpRows() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "663", "Move Selected Dimension of Rows Up One Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveDownRows() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "664", "Move Selected Dimension of Rows Down One Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveUpFree() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "665", "Move Selected Dimension of Free Characteristics Up One Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property MoveDownFree() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "666", "Move Selected Dimension of Free Characteristics Down One Position", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property MoveDisplayAttributeOnPositionDown() As String
		Get
			' Key 667 is in the main pool, while its last-position counterpart reads "060" from
			' the _DE pool.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "667", "Move Display Attribute Down One Position", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property MoveDisplayAttributeOnLastPositionDown() As String
		Get
			' This text is looked up in a different pool, "RSR_BEXANALYZER_TEXT_DE", so 060 is a
			' key in that pool and has no relation to 667 or 668 in the main pool. The key is
			' passed as the string "060", so its leading zero is part of what is sent.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "060", "Move Display Attribute Down To Last Position", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property MoveDisplayAttributeOnPositionUp() As String
		Get
			' Key 668 is in the main pool. The first-position text beside it reads "061" from the
			' _DE pool.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "668", "Move Display Attribute Up One Position", New String() {})
		End Get
	End Property

	Friend Shared ReadOnly Property MoveDisplayAttributeOnFirstPositionUp() As String
		Get
			' Like the last-position text, this one is keyed "061" in the
			' "RSR_BEXANALYZER_TEXT_DE" pool, not in the main one.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT_DE", "061", "Move Display Attribute Up To First Position", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AddTheSelectedAttributesToTheDisplayedAttributes() As String
		Get
			' Add (669) and remove (670) for displayed attributes are adjacent keys.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "669", "Add Selected Attributes to Displayed Attributes", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property RemoveTheSelectedAttributesFromTheDisplayedAttributes() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "670", "Remove Selected Attributes from Displayed Attributes", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DoNotDisplayTechnicalNames() As String
		Get
			' Keys 671 and 672 are the do-not-display and display pair for technical names.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "671", "Do Not Display Technical Names", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DisplayTechnicalNames() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "672", "Display Technical Names", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property Information() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "673", "Information", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ProvideResultOffline() As String
		Get
			' Key 674's default is "Provide Results Offline", with the plural kept.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "674", "Provide Results Offline", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property ReferenceTheAssignedQueryView() As String
		Get
			' The default for 675 reads "Restore Initial Query View on Refresh", which is not what
			' the property name spells out.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "675", "Restore Initial Query View on Refresh", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DeleteAssignmentOfQueryView() As String
		Get
			' Keys 676 and 677 are the delete and assign pair, and both defaults write
			' "Query/Query View" with a slash.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "676", "Delete Assignment of Query/Query View", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property AssignQueryView() As String
		Get
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "677", "Assign Query/Query View", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property DeleteDataProvider() As String
		Get
			' Key 678 takes no arguments and precedes the keyword-named texts 679 and 680.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "678", "Delete Data Provider", New String() {})
		End Get
	End Property



	''' <summary>
	''' Square brackets let the keyword Goto serve as a property name.
	''' </summary>
	Friend Shared ReadOnly Property [Goto]() As String
		Get
			' Key 679 is read like any other text. The brackets only affect how the property is
			' declared.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "679", "Goto", New String() {})
		End Get
	End Property


	''' <summary>
	''' Square brackets let the keyword New serve as a property name.
	''' </summary>
	Friend Shared ReadOnly Property [New]() As String
		Get
			' Key 680's default "New" is returned through the pool, like the other captions.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "680", "New", New String() {})
		End Get
	End Property


	Friend Shared ReadOnly Property More() As String
		Get
			' The default "More..." ends in three literal dots. Key 681 is the last one in this
			' file.
			Return BExTextPool.BWTextReport("RSR_BEXANALYZER_TEXT", "681", "More...", New String() {})
		End Get
	End Property

End Class
