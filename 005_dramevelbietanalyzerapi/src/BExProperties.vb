''' <summary>
''' The properties of a request's query: what its definition says (the attributes of the QUERY
''' element) and what the user changed in the query properties (kept and stored with the request).
''' A changed value wins over the definition's, the definition's over the default.
''' </summary>
Public Class BExProperties

    ''' <summary>
    ''' TabType and TABULAR are aliases of TabularView, so all three store and read back as 1; a
    ''' property that was never set reads as 0, OLAPType.
    ''' </summary>
    Public Enum BExListFormat
        OLAPType = 0
        TabularView = 1
        TabType = TabularView
        TABULAR = TabularView
    End Enum

    Public Enum BExResultPositionRows
        Right = 0
        Left = 1
    End Enum

    Public Enum BExResultPositionColumns
        Bottom = 0
        Top = 1
    End Enum

    ''' <summary>
    ''' Like the other enums here, SetValue stores this as its integer ("0" to "3") and the getter
    ''' casts the parsed number back.
    ''' </summary>
    Public Enum BExSignPresentation
        NoSeperateSign = 0
        LeadingSigns = 1
        AtEndSigns = 2
        Brackets = 3
    End Enum

    Public Enum BExZeroPresentation
        Display = 0
        DoNotDisplay = 1
        DisplayWithoutUnit = 2
        DisplayAs = 3
    End Enum

    ''' <summary>
    ''' The single member has the same value as BExZeroPresentation.DisplayAs, 3.
    ''' </summary>
    Public Enum BExDisplayZeros
        DisplayAs = BExZeroPresentation.DisplayAs
    End Enum

    ''' <summary>None; rows or columns whose values are all zero are hidden (or only empty ones).</summary>
    Public Enum BExZeroSuppression
        ''' <summary>
        ''' ApplyOnAllColumns is an alias of 1 and ApplyOnDemand an alias of 2, so each name reads
        ''' back as the value of the member it aliases.
        ''' </summary>
        None = 0
        ActiveNoDataOrAllValuesZero = 1
        ApplyOnAllColumns = ActiveNoDataOrAllValuesZero
        Active = 2
        ApplyOnDemand = Active
    End Enum

    ''' <summary>
    ''' SetZeroSuppression stores this as its integer, but ZeroSuppressionAxis returns the raw
    ''' Integer and not this enum.
    ''' </summary>
    Public Enum BExZeroSuppressionAxis
        RowsAndColumns = 0
        Rows = 1
        Columns = 2
    End Enum

    ''' <summary>Disabled: the query is a stored query; Enabled: a temporary query on an InfoProvider.</summary>
    Public Enum BExTempQuery
        ''' <summary>
        ''' TempQuery reads Enabled whenever Query starts with "!", as an InfoProvider query "!!..."
        ''' does.
        ''' </summary>
        Disabled = 0
        Enabled = 1
    End Enum

    ''' <summary>
    ''' The request whose definition supplies the values that were not changed.
    ''' </summary>
    Private ReadOnly pRequest As BExRequest
    ''' <summary>
    ''' Only the values set through the Set methods; case-insensitive ids, so "allow_input" and
    ''' "ALLOW_INPUT" are one entry. Only this dictionary is serialized; definition values are not
    ''' copied into it.
    ''' </summary>
    Private ReadOnly pChanged As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    ''' <summary>A property: the changed value, else the definition's attribute, else "".</summary>
    Private Function Value(ByVal iId As String) As String
        ' A changed value wins even when it is "", so a user change can blank a definition
        ' attribute.
        Dim lValue As String = Nothing
        If pChanged.TryGetValue(iId, lValue) Then Return lValue
        ' XmlElement.GetAttribute gives "" for a missing attribute, so an absent property reads as
        ' "" here too.
        If pRequest.Definition IsNot Nothing Then Return pRequest.Definition.GetAttribute(iId)
        Return ""
    End Function

    Private Function Flag(ByVal iId As String, ByVal iDefault As Boolean) As Boolean
        ' The default applies only when the id is neither changed nor present in the definition;
        ' any present value other than "X" is False. For example, with no ALLOW_INPUT anywhere
        ' AllowInput is True, and with ALLOW_INPUT="" it is False.
        If Not pChanged.ContainsKey(iId) AndAlso (pRequest.Definition Is Nothing OrElse Not pRequest.Definition.HasAttribute(iId)) Then Return iDefault
        Return Value(iId) = "X"
    End Function

    Private Function Number(ByVal iId As String) As Integer
        ' Val reads the leading number and gives 0 for "", so "2" gives 2, "2abc" gives 2, and a
        ' missing property gives 0.
        Return CInt(Val(Value(iId)))
    End Function

    Private Sub SetValue(ByVal iId As String, ByVal iValue As Object)
        ' Booleans become "X" or "", the encoding Flag reads back. Enums become their integer
        ' text, for example BExSignPresentation.Brackets becomes "3". Anything else becomes its
        ' string, with Nothing stored as "".
        If TypeOf iValue Is Boolean Then
            pChanged(iId) = If(CBool(iValue), "X", "")
        ElseIf TypeOf iValue Is [Enum] Then
            pChanged(iId) = CInt(iValue).ToString
        Else
            pChanged(iId) = If(CStr(iValue), "")
        End If
    End Sub

    ''' <summary>
    ''' Only the changed values go into the stored records; definition values are read from the
    ''' definition again after a load.
    ''' </summary>
    Friend Function Serialize() As BExDeSer_Properties()
        Return BExDeSer_Properties.FromDictionary(pChanged)
    End Function

    Friend Sub Deserialize(ByVal iProperties As BExDeSer_Properties())
        ' Fills the changed values from stored records, so they again override the definition.
        BExDeSer_Properties.ToDictionary(iProperties, pChanged)
    End Sub

#Region "From the definition"
    Public ReadOnly Property Query() As String
        Get
            ' A query without a NAME falls back to the data provider's query name, as with the
            ' default definition of an InfoProvider, whose NAME is "".
            Dim lName As String = Value("NAME")
            Return If(lName <> "", lName, pRequest.DataProvider.Query)
        End Get
    End Property

    Public ReadOnly Property QueryDescription() As String
        Get
            Dim lText As String = Value("TEXT")
            ' An empty TEXT falls back to Query, which can itself fall back as above.
            Return If(lText <> "", lText, Query)
        End Get
    End Property

    Public ReadOnly Property InfoCube() As String
        Get
            Dim lInfoCube As String = Value("INFOCUBE")
            ' The definition's INFOCUBE is preferred over the data provider's.
            Return If(lInfoCube <> "", lInfoCube, pRequest.DataProvider.InfoCube)
        End Get
    End Property

    Public ReadOnly Property QueryAuthor() As String
        Get
            Return Value("AUTHOR")
        End Get
    End Property

    Public ReadOnly Property QueryModifier() As String
        Get
            Return Value("MODUSER")
        End Get
    End Property

    Public ReadOnly Property QueryModifiedTime() As String
        Get
            Return Value("MODTIME")
        End Get
    End Property

    Public ReadOnly Property TempQuery() As BExTempQuery
        Get
            ' Uses the fallback-aware Query above, not the request's own Query.
            Return If(Query.StartsWith("!"), BExTempQuery.Enabled, BExTempQuery.Disabled)
        End Get
    End Property
#End Region

#Region "Changeable"
    Public ReadOnly Property AllowInput() As Boolean
        Get
            ' Input is allowed unless the definition or a change says otherwise.
            Return Flag("ALLOW_INPUT", True)
        End Get
    End Property

    ''' <summary>
    ''' BExPlanning's SET_INPUT_MODE sets this for each data provider it handles, with ACTIVE = "X"
    ''' meaning True.
    ''' </summary>
    Public Sub SetAllowInput(ByVal iAllowInput As Boolean)
        SetValue("ALLOW_INPUT", iAllowInput)
    End Sub

    Public ReadOnly Property ListFormat() As BExListFormat
        Get
            ' An unset or non-numeric LIST_FORMAT reads as 0, OLAPType.
            Return CType(Number("LIST_FORMAT"), BExListFormat)
        End Get
    End Property

    Public Sub SetListFormat(ByVal iListFormat As BExListFormat)
        SetValue("LIST_FORMAT", iListFormat)
    End Sub

    Public ReadOnly Property ResultPositionRows() As BExResultPositionRows
        Get
            Return CType(Number("RESULT_POSITION_ROWS"), BExResultPositionRows)
        End Get
    End Property

    Public Sub SetResultPositionRows(ByVal iPosition As BExResultPositionRows)
        SetValue("RESULT_POSITION_ROWS", iPosition)
    End Sub

    Public ReadOnly Property ResultPositionColumns() As BExResultPositionColumns
        Get
            Return CType(Number("RESULT_POSITION_COLUMNS"), BExResultPositionColumns)
        End Get
    End Property

    Public Sub SetResultPositionColumns(ByVal iPosition As BExResultPositionColumns)
        SetValue("RESULT_POSITION_COLUMNS", iPosition)
    End Sub

    Public ReadOnly Property SignPresentation() As BExSignPresentation
        Get
            Return CType(Number("SIGN_PRESENTATION"), BExSignPresentation)
        End Get
    End Property

    Public Sub SetSignPresentation(ByVal iPresentation As BExSignPresentation)
        SetValue("SIGN_PRESENTATION", iPresentation)
    End Sub

    Public ReadOnly Property ZeroPresentation() As BExZeroPresentation
        Get
            ' Zero presentation and its text are stored separately; ZeroText keeps its value
            ' whatever the presentation is.
            Return CType(Number("ZERO_PRESENTATION"), BExZeroPresentation)
        End Get
    End Property

    ''' <summary>The text shown for zero with DisplayAs.</summary>
    Public ReadOnly Property ZeroText() As String
        Get
            Return Value("ZERO_TEXT")
        End Get
    End Property

    ''' <summary>
    ''' Both values are always written together, so the text overrides the definition's even when it
    ''' is Nothing, which is stored as "".
    ''' </summary>
    Public Sub SetZeroPresentation(ByVal iPresentation As BExZeroPresentation, ByVal iZeroText As String)
        SetValue("ZERO_PRESENTATION", iPresentation)
        SetValue("ZERO_TEXT", iZeroText)
    End Sub

    Public ReadOnly Property ZeroSuppression() As BExZeroSuppression
        Get
            Return CType(Number("ZERO_SUPPRESSION"), BExZeroSuppression)
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored integer: 0 means rows and columns, per BExZeroSuppressionAxis.
    ''' </summary>
    Public ReadOnly Property ZeroSuppressionAxis() As Integer
        Get
            Return Number("ZERO_SUPPRESSION_AXIS")
        End Get
    End Property

    Public ReadOnly Property ApplyZeroSuppressionToMembersOfStructure1() As Boolean
        Get
            ' Both structure flags default to False when neither changed nor in the definition.
            Return Flag("ZERO_SUPPRESSION_STRUCTURE1", False)
        End Get
    End Property

    Public ReadOnly Property ApplyZeroSuppressionToMembersOfStructure2() As Boolean
        Get
            Return Flag("ZERO_SUPPRESSION_STRUCTURE2", False)
        End Get
    End Property

    ''' <summary>
    ''' All four ids are written together, so one call overrides every zero-suppression attribute of
    ''' the definition.
    ''' </summary>
    Public Sub SetZeroSuppression(ByVal iSuppression As BExZeroSuppression, ByVal iAxis As BExZeroSuppressionAxis, _
                                 ByVal iStructure1 As Boolean, ByVal iStructure2 As Boolean)
        SetValue("ZERO_SUPPRESSION", iSuppression)
        SetValue("ZERO_SUPPRESSION_AXIS", iAxis)
        SetValue("ZERO_SUPPRESSION_STRUCTURE1", iStructure1)
        SetValue("ZERO_SUPPRESSION_STRUCTURE2", iStructure2)
    End Sub

    Public ReadOnly Property SuppressRepeatedKeyValues() As Boolean
        Get
            ' Repeated keys are suppressed by default.
            Return Flag("SUPPRESS_REPEATED_KEYS", True)
        End Get
    End Property

    Public Sub SetSupppressRepeatedKeyValues(ByVal iSuppress As Boolean)
        SetValue("SUPPRESS_REPEATED_KEYS", iSuppress)
    End Sub

    Public ReadOnly Property DisplayScalingFactor() As Boolean
        Get
            Return Flag("DISPLAY_SCALING_FACTOR", False)
        End Get
    End Property

    Public Sub SetDisplayScalingFactor(ByVal iDisplay As Boolean)
        SetValue("DISPLAY_SCALING_FACTOR", iDisplay)
    End Sub

    Public ReadOnly Property DisplayDocumentLinksOnData() As Boolean
        Get
            Return Flag("DOCUMENTS_DATA", False)
        End Get
    End Property

    Public Sub SetDisplayLinksForDocumentsOnData(ByVal iDisplay As Boolean)
        SetValue("DOCUMENTS_DATA", iDisplay)
    End Sub

    Public ReadOnly Property DisplayDocumentLinksOnMasterData() As Boolean
        Get
            Return Flag("DOCUMENTS_MASTERDATA", False)
        End Get
    End Property

    Public Sub SetDisplayLinksForDocumentsOnMasterData(ByVal iDisplay As Boolean)
        SetValue("DOCUMENTS_MASTERDATA", iDisplay)
    End Sub

    Public ReadOnly Property DisplayDocumentLinksOnMetaData() As Boolean
        Get
            Return Flag("DOCUMENTS_METADATA", False)
        End Get
    End Property

    Public Sub SetDisplayLinksForDocumentsOnMetaData(ByVal iDisplay As Boolean)
        SetValue("DOCUMENTS_METADATA", iDisplay)
    End Sub

    ''' <summary>Hierarchies on the columns are shown as one universal hierarchy (to the level stored with it).</summary>
    Public ReadOnly Property UniversalHierarchyOnColumns() As Boolean
        Get
            ' Active when the stored number is at least 1; the number itself is the level passed
            ' to the setter.
            Return Number("UNIVERSAL_HIERARCHY_COLUMNS") > 0
        End Get
    End Property

    Public Sub SetUniversalPresentationHierarchyOnColumns(ByVal iActive As Boolean, ByVal iLevel As Integer)
        ' Active stores at least 1, so the getter reads True even for level 0. For example, active
        ' with level 3 stores "3", active with level 0 stores "1", and inactive stores "0". The
        ' value is passed as a string, so SetValue stores it unchanged.
        SetValue("UNIVERSAL_HIERARCHY_COLUMNS", If(iActive, Math.Max(iLevel, 1), 0).ToString)
    End Sub

    Public ReadOnly Property UniversalHierarchyOnRows() As Boolean
        Get
            Return Number("UNIVERSAL_HIERARCHY_ROWS") > 0
        End Get
    End Property

    Public Sub SetUniversalPresentationHierarchyOnRows(ByVal iActive As Boolean, ByVal iLevel As Integer)
        SetValue("UNIVERSAL_HIERARCHY_ROWS", If(iActive, Math.Max(iLevel, 1), 0).ToString)
    End Sub

    ''' <summary>The target currency of the translation.</summary>
    Public ReadOnly Property CurrencyName() As String
        Get
            ' Only meaningful when CurrencyTranslationType is "2".
            Return Value("CURRENCY")
        End Get
    End Property

    Public ReadOnly Property CurrencyTranslationName() As String
        Get
            Return Value("CURRENCY_TRANSLATION")
        End Get
    End Property

    ''' <summary>"0": original currencies, "1": as the query definition translates, "2": translated to CurrencyName.</summary>
    Public ReadOnly Property CurrencyTranslationType() As String
        Get
            Dim lType As String = Value("CURRENCY_TRANSLATION_TYPE")
            ' A missing or empty type reads as "0", the original currencies.
            Return If(lType = "", "0", lType)
        End Get
    End Property

    Public ReadOnly Property ConsiderQueryDefinitonForCurrency() As Boolean
        Get
            ' True only for type "1".
            Return CurrencyTranslationType = "1"
        End Get
    End Property

    Public Sub SetCurrencyTranslation(ByVal iCurrency As String, ByVal iTranslation As String, ByVal iConsiderQueryDefinition As Boolean, _
                                      ByVal iOriginalCurrency As Boolean)
        SetValue("CURRENCY", iCurrency)
        SetValue("CURRENCY_TRANSLATION", iTranslation)
        ' iOriginalCurrency False always gives "2", whatever iConsiderQueryDefinition says.
        ' iOriginalCurrency True gives "1" with iConsiderQueryDefinition and "0" without it.
        SetValue("CURRENCY_TRANSLATION_TYPE", If(Not iOriginalCurrency, "2", If(iConsiderQueryDefinition, "1", "0")))
    End Sub
#End Region

End Class
