
''' <summary>
''' A characteristic or a structure of a query and its navigation state: axis and position, filter,
''' presentation, sort, results rows, hierarchy and display attributes. Every change marks the
''' request dirty; the next read of the data provider's result recomputes it.
''' </summary>
Public Class BExDimension

#Region "Enums"
    ''' <summary>
    ''' Several names share each value, so ROW, ROWS and RowAxis compare equal, and Measure is the
    ''' same as FREE. Code must compare values, not names.
    ''' </summary>
    Public Enum BExAxis
        ROW = 0
        ROWS = 0
        cAxisRows = 0
        asrows = 0
        RowAxis = 0
        COLUMN = 1
        COL = 1
        COLUMNS = 1
        cAxisColumns = 1
        ascolumns = 1
        FREE = 2
        Filters = 2
        Slicer = 2
        cAxisFree = 2
        Measure = 2
    End Enum

    ''' <summary>
    ''' Values 0-3 are the plain presentations. SetPresentation unfolds 5-7, 8-10 and 12-14 into a
    ''' base presentation plus a text type; for example, keyToTextTechnicalnameText (14) becomes
    ''' KEY_TEXT with text type 3 (LONG). The other values are shown through Parts, which scans
    ''' their names.
    ''' </summary>
    Public Enum BExDimensionPresentation
        KEY = 0
        bdpKey = 0
        bexdimensionKey = 0
        TEXT = 1
        bdpText = 1
        bexdimensionText = 1
        KEY_TEXT = 2
        KeyText = 2
        KeyAndText = 2
        Key_and_Text = 2
        KeyPlusText = 2
        bdpKeyAndText = 2
        bexdimensionKeyText = 2
        keyToText = 2
        TEXT_KEY = 3
        TextKey = 3
        TextAndKey = 3
        Text_and_Key = 3
        TextPlusKey = 3
        bdpTextAndKey = 3
        bexdimensionTextKey = 3
        textToKey = 3
        technicalname = 4
        technicalnameText = 5
        textTechnicalname = 6
        textTechnicalnameText = 7
        keyTechnicalname = 8
        keyTextTechnicalname = 9
        keyTechnicalnameText = 10
        keyToTextTechnicalname = 12
        keyToTextTextTechnicalname = 13
        keyToTextTechnicalnameText = 14
        bexdimensionDescriptionText = 16
        bexdimensionKeyDescriptionText = 17
        bexdimensionTextDescription = 18
        bexdimensionTextKeyDescription = 19
    End Enum

    ''' <summary>
    ''' Aliases share values across meanings: technicalname is 0 (DEFAULT), text is 1 (SHORT),
    ''' textTechnicalname is 2 (MIDDLE) and technicalnameText is 3 (LONG). Each of these behaves
    ''' exactly like the value it shares.
    ''' </summary>
    Public Enum BExDimensionTextType
        TextType_NotSet = -1
        [DEFAULT] = 0
        Default_Text = 0
        technicalname = 0
        [SHORT] = 1
        ShortText = 1
        Short_Text = 1
        MIDDLE = 2
        MID = 2
        MiddleText = 2
        Medium_Text = 2
        [LONG] = 3
        LongText = 3
        Long_Text = 3
        text = 1
        textTechnicalname = 2
        technicalnameText = 3
    End Enum

    ''' <summary>
    ''' GetMemberList only tells Masterdata apart. Default and Result both list the posted values.
    ''' </summary>
    Public Enum BExDimensionReadMode
        [Default] = 0
        D = 0
        Dimension = 0
        Masterdata = 1
        MasterdataTable = 1
        Master = 1
        M = 1
        Result = 2
        Q = 2
        Posted = 2
    End Enum

    Public Enum BExActiveSelection
        [False] = 0
        ALL = 0
        E_All = 0
        VALUE = 1
        E_Single = 1
        MULTIPLE = 2
    End Enum

    Public Enum BExFilterSelection
        cNone = 0
    End Enum

    Public Enum BExHierarchyActiveSettings
        variable = 0
        fixedactive = 1
        fixedactivhierarchy = 2
    End Enum

    Public Enum BExHierarchyNodePosition
        LEFT = 0
    End Enum

    Public Enum BExHierarchyState
        inactive = 0
        active = 1
    End Enum

    Public Enum BExMemberAccessMode
        [Default] = 0
        Posted = 0
        All = 1
        LowestLeaves = 2
        NavigationAttributes = 3
        SelectedLevel = 4
        HighestLevel = 5
        Optimized = 6
        Value = 7
    End Enum

    Public Enum BExResultSetAcessMode
        read = 0
        overwrite = 1
        add = 2
        addRows = 3
    End Enum

    Public Enum BExSortDirection
        ascending = 0
        cAscending = 0
        BExDimASC = 0
        SortDirectionAscending = 0
        descending = 1
        cDescending = 1
        BExDimDSC = 1
        SortDirectionDescending = 1
    End Enum

    Public Enum BExSortType
        datadefault = 0
        cSortKey = 1
        SortByKey = 1
        cSortText = 2
        SortByText = 2
        Text = 2
        cSortKeyFigure = 3
        hierarchic = 4
        manual = 5
    End Enum

    Public Enum BExSummation
        none = 0
        sum = 1
    End Enum

    Public Enum BExSuppressResult
        never = 0
        No = 0
        always = 1
        enabled = 1
        conditional = 2
    End Enum
#End Region

#Region "Nested types"
    ''' <summary>A characteristic value as member lists hand it out (dropdown, checkbox, radio).</summary>
    Public Class CharacteristicValue
        ''' <summary>
        ''' These fixed values decide what ToString shows, whatever the dimension's current settings
        ''' are.
        ''' </summary>
        Private pTextType As BExDimensionTextType
        Private pPresentation As BExDimensionPresentation
        Public Property CharacteristicValueInternal As String
        Public Property CharacteristicValueExternal As String
        Public Property ShortText As String
        Public Property MiddleText As String
        Public Property LongText As String

        Public Sub New(ByVal iTextType As BExDimensionTextType, ByVal iPresentation As BExDimensionPresentation)
            pTextType = iTextType
            pPresentation = iPresentation
        End Sub

        Friend Function Text(ByVal iTextType As BExDimensionTextType) As String
            Dim lText As String
            Select Case iTextType
                Case BExDimensionTextType.SHORT : lText = ShortText
                Case BExDimensionTextType.LONG : lText = LongText
                Case Else : lText = MiddleText
            End Select
            ' Takes the requested text first, then falls back to medium, short, long and finally
            ' the external key, using the first one that is not empty. For example, LONG asked
            ' with an empty long text and a medium text "Plant" gives "Plant". If all are empty,
            ' the result is Nothing. DEFAULT and TextType_NotSet start from the medium text.
            Return {lText, MiddleText, ShortText, LongText, CharacteristicValueExternal}.FirstOrDefault(Function(t) Not String.IsNullOrEmpty(t))
        End Function

        ''' <summary>The value as the presentation shows it: key, text or both.</summary>
        Public Overrides Function ToString() As String
            Return BExDimension.Present(pPresentation, CharacteristicValueExternal, Text(pTextType))
        End Function
    End Class

    ''' <summary>Attributes, hierarchies and node types of a dimension, by name; Item of an unknown name gives Nothing.</summary>
    Public Class BExNamedList(Of T)
        Implements IEnumerable(Of T)
        Private pList As New List(Of T)
        ''' <summary>
        ''' The list keeps every item; the dictionary keeps the last item added under each name.
        ''' </summary>
        Private pNames As New Dictionary(Of String, T)

        Friend Sub Add(ByVal iName As String, ByVal iItem As T)
            pList.Add(iItem)
            ' A repeated name adds a second entry to the list, but lookup by that name then
            ' returns the newer item.
            pNames(iName) = iItem
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return pList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iName As String) As T
            Get
                Dim lItem As T = Nothing
                ' A Nothing name returns Nothing instead of reaching the dictionary, which rejects
                ' null keys. Lookup is case-sensitive, unlike the data provider collection.
                If iName IsNot Nothing Then pNames.TryGetValue(iName, lItem)
                Return lItem
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return pList.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pList.GetEnumerator()
        End Function
    End Class
#End Region

#Region "Fields"
    Private pRequest As BExRequest
    Private pInfoObject As String
    Private pText As String
    Private pIsStructure As Boolean
    Private pContainsKeyfigure As Boolean
    ''' <summary>
    ''' A new dimension starts in the free characteristics, not on rows or columns.
    ''' </summary>
    Friend pAxis As BExAxis = BExAxis.FREE
    Friend pPosit As Integer
    Private pPresentation As BExDimensionPresentation = BExDimensionPresentation.TEXT
    Private pTextType As BExDimensionTextType = BExDimensionTextType.DEFAULT
    Private pSortType As BExSortType = BExSortType.datadefault
    Private pSortDirection As BExSortDirection = BExSortDirection.ascending
    Private pSortObject As String = ""
    Private pSuppressResults As BExSuppressResult = BExSuppressResult.never
    Private pResultAccessMode As BExResultSetAcessMode = BExResultSetAcessMode.read
    Private pDetailsOnSelection As Boolean
    Private pCumulation As Boolean
    Private pFilters As BExFilters
    Private pMembers As BExMembers
    Private pCharacteristicMembers As BExCharacteristicMembers
    ''' <summary>
    ''' The attribute, hierarchy and node type lists are filled only by SetMasterData and stay empty
    ''' when it is not called or receives Nothing.
    ''' </summary>
    Private pAttributes As New BExNamedList(Of BExAttribute)
    Private pHierarchies As New BExNamedList(Of BExHierarchy)
    Private pNodeTypes As New BExNamedList(Of BExNodeType)
    ''' <summary>
    ''' Stays Nothing until a hierarchy is chosen. SetHierarchyState picks the first one when
    ''' activating.
    ''' </summary>
    Friend pCurrentHierarchy As BExHierarchy
    ''' <summary>
    ''' This flag can be True while no hierarchy is set, when activation finds none. Use the
    ''' HierarchyActive property, which checks both.
    ''' </summary>
    Friend pHierarchyActive As Boolean
    ''' <summary>Hierarchy nodes whose drill state differs from the default (expanded up to pExpandLevel).</summary>
    Friend pDrillStates As New Dictionary(Of String, String)
    ''' <summary>
    ''' IsExpanded opens only levels below this value, so the default of 1 leaves even the root
    ''' level (1) collapsed.
    ''' </summary>
    Friend pExpandLevel As Integer = 1
#End Region

#Region "Construction"
    ''' <summary>A characteristic: master data (texts, attributes, hierarchies) comes from the backend.</summary>
    Friend Sub New(ByVal iRequest As BExRequest, ByVal iInfoObject As String, ByVal iText As String)
        pRequest = iRequest
        pInfoObject = iInfoObject
        pText = iText
        ' Every dimension, a structure too, gets all three collections, so none of them is
        ' Nothing.
        pFilters = New BExFilters(Me)
        pCharacteristicMembers = New BExCharacteristicMembers(Me)
        pMembers = New BExMembers(Me)
    End Sub

    ''' <summary>A structure: its members are the key figures (and local formulas) of the query.</summary>
    Friend Sub New(ByVal iRequest As BExRequest, ByVal iStructure As XmlElement)
        ' Reuses the characteristic constructor so that pMembers exists before the structure's
        ' members are added.
        Me.New(iRequest, iStructure.GetAttribute("NAME"), iStructure.GetAttribute("TEXT"))
        pIsStructure = True
        ' Structures show only text; PossiblePresentations offers nothing else for them.
        pPresentation = BExDimensionPresentation.TEXT
        For Each lMember As XmlElement In iStructure.SelectNodes("MEMBER")
            ' Members are kept in document order, which SortKeys and GetMemberList use as the
            ' structure's order.
            pMembers.Add(New BExMember(pMembers, lMember.GetAttribute("ELTUID"), lMember.GetAttribute("TEXT"), lMember.GetAttribute("KEYFIGURE")))
            ' A single member with a KEYFIGURE attribute is enough to mark the structure as
            ' holding key figures.
            If lMember.GetAttribute("KEYFIGURE") <> "" Then pContainsKeyfigure = True
        Next
    End Sub

    ''' <summary>Reads the master data description: attributes, hierarchies and their node types.</summary>
    Friend Sub SetMasterData(ByVal iMasterData As XmlElement)
        If iMasterData Is Nothing Then Return
        Dim lPosition As Integer = 0
        For Each lAttribute As XmlElement In iMasterData.SelectNodes("ATTRIBUTE")
            lPosition += 1
            ' Positions are 1-based in the order of the ATTRIBUTE elements. A repeated NAME gives
            ' two list entries, and lookup returns the later one.
            pAttributes.Add(lAttribute.GetAttribute("NAME"), New BExAttribute(Me, lAttribute.GetAttribute("NAME"), lAttribute.GetAttribute("TEXT"), lPosition))
        Next
        For Each lHierarchy As XmlElement In iMasterData.SelectNodes("HIERARCHY")
            Dim lNew As New BExHierarchy(Me, lHierarchy)
            ' Hierarchies are looked up by Key, which combines name and version, so two versions
            ' of one hierarchy stay apart.
            pHierarchies.Add(lNew.Key, lNew)
        Next
        ' Node types exist only when there is a hierarchy: one for text nodes and one for the
        ' characteristic's own values.
        If pHierarchies.Count > 0 Then
            pNodeTypes.Add(BExHierarchy.cTextNode, New BExNodeType(Me, BExHierarchy.cTextNode, "Hierarchy node"))
            pNodeTypes.Add(pInfoObject, New BExNodeType(Me, pInfoObject, pText))
        End If
        ' Characteristic values and texts are read last, from the same element.
        pCharacteristicMembers.Read(iMasterData)
    End Sub
#End Region

#Region "Identity"
    Public ReadOnly Property Request As BExRequest
        Get
            Return pRequest
        End Get
    End Property

    Public ReadOnly Property InfoObject As String
        Get
            Return pInfoObject
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return pText
        End Get
    End Property

    Public ReadOnly Property IsStructure As Boolean
        Get
            Return pIsStructure
        End Get
    End Property

    Public ReadOnly Property ContainsKeyfigure As Boolean
        Get
            Return pContainsKeyfigure
        End Get
    End Property

    ''' <summary>Characteristics can be drilled down and removed again; the structure too.</summary>
    Public ReadOnly Property AggregationAllowed As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Filters As BExFilters
        Get
            Return pFilters
        End Get
    End Property

    Public ReadOnly Property Members As BExMembers
        Get
            Return pMembers
        End Get
    End Property

    Public ReadOnly Property CharacteristicMembers As BExCharacteristicMembers
        Get
            Return pCharacteristicMembers
        End Get
    End Property

    Public ReadOnly Property Attributes As BExNamedList(Of BExAttribute)
        Get
            Return pAttributes
        End Get
    End Property

    Public ReadOnly Property Hierarchies As BExNamedList(Of BExHierarchy)
        Get
            Return pHierarchies
        End Get
    End Property

    Public ReadOnly Property NodeTypes As BExNamedList(Of BExNodeType)
        Get
            Return pNodeTypes
        End Get
    End Property
#End Region

#Region "Navigation"
    Public ReadOnly Property Axis As BExAxis
        Get
            Return pAxis
        End Get
    End Property

    ''' <summary>Position on the axis, 1-based.</summary>
    Public ReadOnly Property Posit As Integer
        Get
            Return pPosit
        End Get
    End Property

    ''' <summary>Drills down (rows or columns, appended at the end of the axis) or removes the drill-down (free).</summary>
    Public Sub Expand(ByVal iAxis As BExAxis)
        ' Expanding onto the rows or columns axis the dimension is already on does nothing, so it
        ' keeps its place. Expanding to FREE always runs and appends it at the end of the free
        ' list.
        If iAxis = pAxis AndAlso iAxis <> BExAxis.FREE Then Return
        SetNavigationState(iAxis, 0)
    End Sub

    ''' <summary>Places the dimension on an axis at a 1-based position; 0 or a position past the end appends it.</summary>
    Public Sub SetNavigationState(ByVal iAxis As BExAxis, ByVal iPosition As Integer)
        Dim lOthers As List(Of BExDimension) = pRequest.Dimensions.OnAxis(iAxis)
        ' The dimension is removed first, so moving it within its own axis cannot list it twice,
        ' and iPosition counts the other dimensions. On [A, B, C], moving A to 3 leaves [B, C],
        ' where 3 is past the end, so the result is [B, C, A]. Moving C to 1 inserts at index 0,
        ' giving [C, A, B].
        lOthers.Remove(Me)
        If iPosition <= 0 OrElse iPosition > lOthers.Count Then
            lOthers.Add(Me)
        Else
            lOthers.Insert(iPosition - 1, Me)
        End If
        ' The old axis is kept before pAxis changes so that its remaining dimensions can be
        ' renumbered to close the gap. When the axis did not change, lOthers already covers it.
        Dim lOldAxis As BExAxis = pAxis
        pAxis = iAxis
        pRequest.Dimensions.Renumber(lOthers)
        If lOldAxis <> iAxis Then pRequest.Dimensions.Renumber(pRequest.Dimensions.OnAxis(lOldAxis))
        pRequest.Invalidate()
    End Sub
#End Region

#Region "Presentation"
    Public ReadOnly Property Presentation As BExDimensionPresentation
        Get
            Return pPresentation
        End Get
    End Property

    Public ReadOnly Property TextType As BExDimensionTextType
        Get
            Return pTextType
        End Get
    End Property

    ''' <summary>
    ''' A presentation that folds a text type in (5-7 Text, 8-10 Key, 12-14 Key and Text, each with
    ''' Short, Medium, Long text) sets that presentation and text type; any other the default text type.
    ''' </summary>
    Public Sub SetPresentation(ByVal iPresentation As BExDimensionPresentation)
        Dim lValue As Integer = iPresentation
        Select Case lValue
            ' The text type is the offset within each group: 5 gives 1 (SHORT), 6 gives 2 (MIDDLE)
            ' and 7 gives 3 (LONG). The same applies to 8-10 and 12-14.
            Case 5 To 7 : pPresentation = BExDimensionPresentation.TEXT : pTextType = CType(lValue - 4, BExDimensionTextType)
            Case 8 To 10 : pPresentation = BExDimensionPresentation.KEY : pTextType = CType(lValue - 7, BExDimensionTextType)
            Case 12 To 14 : pPresentation = BExDimensionPresentation.KEY_TEXT : pTextType = CType(lValue - 11, BExDimensionTextType)
            ' Any presentation that does not fold in a text type resets the text type to DEFAULT,
            ' so switching from 14 to KEY loses LONG.
            Case Else : pPresentation = iPresentation : pTextType = BExDimensionTextType.DEFAULT
        End Select
        pRequest.Invalidate()
    End Sub

    Friend Sub SetTextType(ByVal iTextType As BExDimensionTextType)
        ' Changes the text type alone; the presentation is kept.
        pTextType = iTextType
        pRequest.Invalidate()
    End Sub

    Public ReadOnly Property PossiblePresentations As List(Of BExDimensionPresentation)
        Get
            If pIsStructure Then Return New List(Of BExDimensionPresentation) From {BExDimensionPresentation.TEXT}
            Return New List(Of BExDimensionPresentation) From {BExDimensionPresentation.KEY, BExDimensionPresentation.TEXT, BExDimensionPresentation.KEY_TEXT, BExDimensionPresentation.TEXT_KEY}
        End Get
    End Property

    Public ReadOnly Property PossibleTextTypes As List(Of BExDimensionTextType)
        Get
            Return New List(Of BExDimensionTextType) From {BExDimensionTextType.DEFAULT, BExDimensionTextType.SHORT, BExDimensionTextType.MIDDLE, BExDimensionTextType.LONG}
        End Get
    End Property

    Public Shared Function PresentationText(ByVal iPresentation As BExDimensionPresentation) As String
        Select Case iPresentation
            Case BExDimensionPresentation.KEY : Return "Key"
            Case BExDimensionPresentation.TEXT : Return "Text"
            Case BExDimensionPresentation.KEY_TEXT : Return "Key and Text"
            Case BExDimensionPresentation.TEXT_KEY : Return "Text and Key"
            ' Other values return an enum name. For a value with several names, which name comes
            ' back is not fixed.
            Case Else : Return iPresentation.ToString
        End Select
    End Function

    ''' <summary>
    ''' Always returns a String. TextType_NotSet and DEFAULT both give "Default Text".
    ''' </summary>
    Public Shared Function PresentationTextType(ByVal iTextType As BExDimensionTextType) As Object
        Select Case iTextType
            Case BExDimensionTextType.SHORT : Return "Short Text"
            Case BExDimensionTextType.MIDDLE : Return "Medium Text"
            Case BExDimensionTextType.LONG : Return "Long Text"
            Case Else : Return "Default Text"
        End Select
    End Function

    ''' <summary>The parts a presentation shows, in order: "K" key, "T" text (e.g. keyToTextTechnicalname gives K, T).</summary>
    Friend Shared Function Parts(ByVal iPresentation As BExDimensionPresentation) As List(Of String)
        ' Lowercasing and dropping the "bexdimension" prefix makes every alias of a value scan to
        ' the same parts. For example, bexdimensionKeyText becomes "keytext", like KeyText, and
        ' KEY_TEXT, KeyAndText and keyToText all give K, T. This is why it does not matter which
        ' alias GetName returns.
        Dim lName As String = [Enum].GetName(GetType(BExDimensionPresentation), iPresentation).ToLowerInvariant.Replace("bexdimension", "")
        Dim lParts As New List(Of String)
        Dim lIndex As Integer = 0
        Do While lIndex < lName.Length
            Dim lPart As String = Nothing
            ' "technicalname" and "key" count as key (K); "text" and "description" count as text
            ' (T). Text between tokens, such as "to", "and", "plus" or "bdp", is skipped one
            ' character at a time.
            For Each lToken As String In {"technicalname", "key", "text", "description"}
                If String.CompareOrdinal(lName, lIndex, lToken, 0, lToken.Length) = 0 Then
                    lPart = If(lToken = "key" OrElse lToken = "technicalname", "K", "T")
                    ' Jumps to the token's last character, because the loop's own step moves one
                    ' more.
                    lIndex += lToken.Length - 1
                    Exit For
                End If
            Next
            ' Each part appears at most once: keyToTextTechnicalname scans as K, T, K and yields
            ' K, T.
            If lPart IsNot Nothing AndAlso Not lParts.Contains(lPart) Then lParts.Add(lPart)
            lIndex += 1
        Loop
        ' A name with no token shows as text only.
        If lParts.Count = 0 Then lParts.Add("T")
        Return lParts
    End Function

    Friend Shared Function Present(ByVal iPresentation As BExDimensionPresentation, ByVal iKey As String, ByVal iText As String) As String
        Dim lValues As New List(Of String)
        For Each lPart As String In Parts(iPresentation)
            lValues.Add(If(lPart = "K", iKey, iText))
        Next
        ' Parts are joined by a space. For example, KEY_TEXT with key "1000" and text "Plant"
        ' gives "1000 Plant", and TEXT_KEY gives "Plant 1000".
        Return String.Join(" ", lValues)
    End Function

    ''' <summary>The text of a value as this dimension shows it (hierarchy nodes, structure members and characteristic values).</summary>
    Friend Function ValueText(ByVal iKey As String) As String
        If pIsStructure Then
            Dim lMember As BExMember = pMembers.Item(iKey)
            ' An unknown structure member shows its key.
            Return If(lMember Is Nothing, iKey, lMember.Text)
        End If
        ' Text nodes of the active hierarchy carry their own text rather than characteristic
        ' master data.
        If pCurrentHierarchy IsNot Nothing AndAlso pHierarchyActive AndAlso pCurrentHierarchy.IsTextNode(iKey) Then Return pCurrentHierarchy.NodeText(iKey)
        Return pCharacteristicMembers.Text(iKey, pTextType)
    End Function
#End Region

#Region "Filter"
    Public ReadOnly Property ActiveSelection As BExActiveSelection
        Get
            If pFilters.Count = 0 Then Return BExActiveSelection.ALL
            ' VALUE needs exactly one including, single-value line. One excluding line, or one
            ' range, already counts as MULTIPLE.
            If pFilters.Count = 1 AndAlso pFilters.IsOnlySingleValues AndAlso pFilters(0).Sign = BExFilters.BExSign.SignI Then Return BExActiveSelection.VALUE
            Return BExActiveSelection.MULTIPLE
        End Get
    End Property

    Public ReadOnly Property ActiveSelectionValue As String
        Get
            If ActiveSelection = BExActiveSelection.VALUE Then Return pFilters(0).Low
            Return ""
        End Get
    End Property

    ''' <summary>The filter as text: "v1; v2; !v3; a - b" in the dimension's (or the given) presentation, at most iMaxLength characters (0: no limit).</summary>
    Public Function GetFilterText(ByVal iMaxLength As Integer, Optional ByVal iPresentation As BExDimensionPresentation = BExDimensionPresentation.TEXT) As String
        ' With no filter the result is "All", even if iMaxLength is shorter.
        If pFilters.Count = 0 Then Return "All"
        Dim lTexts As New List(Of String)
        For Each lFilter As BExFilter In pFilters
            ' Without iPresentation, filter values show as TEXT, not in the dimension's own
            ' presentation.
            Dim lText As String = Present(iPresentation, lFilter.Low, ValueText(lFilter.Low))
            Select Case lFilter.Operator
                ' A range shows as "low - high", equality shows the value alone, and other
                ' operators put their operator text in front of the value.
                Case BExFilters.BExOperator.OpBT : lText &= " - " & Present(iPresentation, lFilter.High, ValueText(lFilter.High))
                Case BExFilters.BExOperator.OpEQ
                Case Else : lText = BExFilters.OperatorText(lFilter.Operator) & " " & lText
            End Select
            ' "!" goes in front of the whole line, operator text included.
            If lFilter.Sign = BExFilters.BExSign.SignE Then lText = "!" & lText
            lTexts.Add(lText)
        Next
        Dim lResult As String = String.Join("; ", lTexts)
        ' The text is cut hard, with no marker. For example, "North; South" with a limit of 8
        ' becomes "North; S".
        If iMaxLength > 0 AndAlso lResult.Length > iMaxLength Then lResult = lResult.Substring(0, iMaxLength)
        Return lResult
    End Function

    ''' <summary>
    ''' The values a filter item offers, one row each: a column named after the InfoObject holds a
    ''' CharacteristicValue (a BExMember for a structure), SORTCRITERIA the display order. Read mode
    ''' Masterdata lists all master data, the others the values posted for the current filters of the
    ''' other characteristics.
    ''' </summary>
    Public Function GetMemberList(ByVal iTextType As BExDimensionTextType, ByVal iPresentation As BExDimensionPresentation, ByVal iReadMode As BExDimensionReadMode, ByVal iMaxCount As Integer) As DataTable
        Dim lTable As New DataTable
        ' The column is typed Object because it holds a BExMember for a structure and a
        ' CharacteristicValue otherwise.
        lTable.Columns.Add(pInfoObject, GetType(Object))
        lTable.Columns.Add("SORTCRITERIA", GetType(Integer))
        Dim lCount As Integer = 0
        ' A structure always lists all its members in order and ignores the read mode, the text
        ' type, the presentation and iMaxCount.
        If pIsStructure Then
            For Each lMember As BExMember In pMembers
                lTable.Rows.Add(lMember, lCount)
                lCount += 1
            Next
            Return lTable
        End If
        Dim lKeys As IEnumerable(Of String)
        If iReadMode = BExDimensionReadMode.Masterdata Then
            lKeys = pCharacteristicMembers.Keys
        Else
            lKeys = pRequest.PostedValues(Me)
        End If
        For Each lKey As String In lKeys
            ' iMaxCount of 0 or less means no limit. With 5, only the first five keys become rows.
            If iMaxCount > 0 AndAlso lCount >= iMaxCount Then Exit For
            ' Each row's value carries the requested text type and presentation, so it displays as
            ' the list asks, independent of the dimension's settings.
            Dim lValue As New CharacteristicValue(iTextType, iPresentation)
            pCharacteristicMembers.Fill(lValue, lKey)
            ' SORTCRITERIA is the 0-based row number in the order the keys were supplied; SortKeys
            ' is not applied here.
            lTable.Rows.Add(lValue, lCount)
            lCount += 1
        Next
        Return lTable
    End Function
#End Region

#Region "Sort"
    Public ReadOnly Property SortType As BExSortType
        Get
            Return pSortType
        End Get
    End Property

    Public ReadOnly Property SortDirection As BExSortDirection
        Get
            Return pSortDirection
        End Get
    End Property

    ''' <summary>The attribute sorted by, or "" for the characteristic itself.</summary>
    Public ReadOnly Property SortObject As String
        Get
            Return pSortObject
        End Get
    End Property

    ''' <summary>Sorts the values by key or text (of the characteristic or, with iSortObject, of one of its attributes).</summary>
    Public Sub Sort(ByVal iSortType As BExSortType, ByVal iSortDirection As BExSortDirection, ByVal iSortObject As String)
        pSortType = iSortType
        pSortDirection = iSortDirection
        ' Nothing becomes "", which means sorting by the characteristic itself.
        pSortObject = If(iSortObject, "")
        ' Clears the sort held by the request's cells, so only this dimension's sort setting
        ' applies.
        pRequest.Cells.ClearSort()
        pRequest.Invalidate()
    End Sub

    Public Function PossibleSortTypes(ByVal iSortObject As String) As List(Of BExSortType)
        Dim lTypes As New List(Of BExSortType) From {BExSortType.SortByKey, BExSortType.SortByText}
        ' Hierarchic sort is offered only for the characteristic itself, and only when it has
        ' hierarchies.
        If String.IsNullOrEmpty(iSortObject) AndAlso pHierarchies.Count > 0 Then lTypes.Add(BExSortType.hierarchic)
        Return lTypes
    End Function

    Public Shared Function DimensionSortType(ByVal iSortType As BExSortType) As Object
        Select Case iSortType
            Case BExSortType.SortByKey : Return "Key"
            Case BExSortType.SortByText : Return "Text"
            Case BExSortType.hierarchic : Return "Hierarchy"
            Case BExSortType.cSortKeyFigure : Return "Key Figure"
            Case BExSortType.manual : Return "Manual"
            Case Else : Return "Default"
        End Select
    End Function

    ''' <summary>Orders keys as the sort settings ask (datadefault: by key).</summary>
    Friend Function SortKeys(ByVal iKeys As IEnumerable(Of String)) As List(Of String)
        Dim lKeys As New List(Of String)(iKeys)
        If pIsStructure Then
            ' A structure keeps its member order, whatever the sort type and direction.
            lKeys.Sort(Function(a, b) pMembers.IndexOf(a).CompareTo(pMembers.IndexOf(b)))
            Return lKeys
        End If
        Dim lSortKey As Func(Of String, String)
        If pSortObject <> "" Then
            ' A sort attribute takes precedence over the sort type: even SortByKey then orders by
            ' the attribute's value.
            lSortKey = Function(k) pCharacteristicMembers.AttributeValue(k, pSortObject)
        ElseIf pSortType = BExSortType.SortByText Then
            lSortKey = Function(k) pCharacteristicMembers.Text(k, pTextType)
        Else
            ' Every other sort type, datadefault and hierarchic included, orders by the key
            ' itself.
            lSortKey = Function(k) k
        End If
        lKeys.Sort(Function(a, b)
                       ' Values compare in the current culture, ignoring case. Ties fall back to
                       ' an ordinal comparison of the keys so the order is fixed: keys "B2" and
                       ' "B1" with the same text sort B1, B2.
                       Dim lCompare As Integer = String.Compare(lSortKey(a), lSortKey(b), StringComparison.CurrentCultureIgnoreCase)
                       If lCompare = 0 Then lCompare = String.CompareOrdinal(a, b)
                       ' Descending negates the whole comparison, tie-break included, so the same
                       ' example gives B2, B1.
                       Return If(pSortDirection = BExSortDirection.descending, -lCompare, lCompare)
                   End Function)
        Return lKeys
    End Function
#End Region

#Region "Results rows and other settings"
    Public ReadOnly Property SuppressResults As BExSuppressResult
        Get
            Return pSuppressResults
        End Get
    End Property

    Public Sub SetResultSuppression(ByVal iSuppressResult As BExSuppressResult)
        pSuppressResults = iSuppressResult
        pRequest.Invalidate()
    End Sub

    ''' <summary>Results rows are summed over the characteristic's values unless they are suppressed.</summary>
    Public ReadOnly Property Summation As BExSummation
        Get
            ' Only always switches summation off; conditional still counts as sum.
            Return If(pSuppressResults = BExSuppressResult.always, BExSummation.none, BExSummation.sum)
        End Get
    End Property

    Public ReadOnly Property ResultSetAcessMode As BExResultSetAcessMode
        Get
            Return pResultAccessMode
        End Get
    End Property

    Public Sub SetResultAccessMode(ByVal iResultAccessMode As BExResultSetAcessMode)
        pResultAccessMode = iResultAccessMode
        pRequest.Invalidate()
    End Sub

    Public ReadOnly Property MemberAccessMode As BExMemberAccessMode
        Get
            ' Any access mode other than read reports all members.
            Return If(pResultAccessMode = BExResultSetAcessMode.read, BExMemberAccessMode.Posted, BExMemberAccessMode.All)
        End Get
    End Property

    Public ReadOnly Property DetailsOnSelection As Boolean
        Get
            Return pDetailsOnSelection
        End Get
    End Property

    Public Sub SetDetailOnSelection(ByVal iDetailsOnSelection As Boolean)
        pDetailsOnSelection = iDetailsOnSelection
        pRequest.Invalidate()
    End Sub

    ''' <summary>Cumulated: each value's cells add up the values before it on the axis.</summary>
    Public ReadOnly Property Cumulation As Boolean
        Get
            Return pCumulation
        End Get
    End Property

    Public Sub SetCumulation(ByVal iCumulation As Boolean)
        pCumulation = iCumulation
        pRequest.Invalidate()
    End Sub
#End Region

#Region "Hierarchy"
    Public ReadOnly Property CurrentHierarchy As BExHierarchy
        Get
            Return pCurrentHierarchy
        End Get
    End Property

    Public ReadOnly Property HierarchyActive As Boolean
        Get
            ' The flag alone is not enough; a current hierarchy must be set as well.
            Return pHierarchyActive AndAlso pCurrentHierarchy IsNot Nothing
        End Get
    End Property

    ''' <summary>The query definitions fix no hierarchy: the user may switch it on and off.</summary>
    Public ReadOnly Property HierarchyActiveSettings As BExHierarchyActiveSettings
        Get
            Return BExHierarchyActiveSettings.variable
        End Get
    End Property

    Public ReadOnly Property HierarchyNodePosition As BExHierarchyNodePosition
        Get
            Return BExHierarchyNodePosition.LEFT
        End Get
    End Property

    Public ReadOnly Property HierarchyName As String
        Get
            Return If(pCurrentHierarchy Is Nothing, "", pCurrentHierarchy.Name)
        End Get
    End Property

    Public ReadOnly Property HierarchyVersion As String
        Get
            Return If(pCurrentHierarchy Is Nothing, "", pCurrentHierarchy.Version)
        End Get
    End Property

    Public ReadOnly Property HierarchyDate As String
        Get
            Return If(pCurrentHierarchy Is Nothing, "", pCurrentHierarchy.DateTo)
        End Get
    End Property

    ''' <summary>The hierarchy's key: name and version.</summary>
    Public ReadOnly Property HierarchySID As String
        Get
            Return If(pCurrentHierarchy Is Nothing, "", pCurrentHierarchy.Key)
        End Get
    End Property

    Public Sub SetHierarchyState(ByVal iState As BExHierarchyState)
        ' Activating chooses the first hierarchy in master data order when none is chosen. With no
        ' hierarchies the flag is set, but HierarchyActive stays False.
        If iState = BExHierarchyState.active AndAlso pCurrentHierarchy Is Nothing AndAlso pHierarchies.Count > 0 Then
            pCurrentHierarchy = pHierarchies.First
        End If
        ' Deactivating keeps the current hierarchy, so activating again returns to it.
        pHierarchyActive = (iState = BExHierarchyState.active)
        pRequest.Invalidate()
    End Sub

    ''' <summary>Levels of the active hierarchy (1 is the root level).</summary>
    Public ReadOnly Property MaxTLevel As Integer
        Get
            ' Gives 0 while no hierarchy is active.
            Return If(HierarchyActive, pCurrentHierarchy.MaxLevel, 0)
        End Get
    End Property

    Public Function TLevelText(ByVal iLevel As Integer) As String
        Return "Level " & CStr(iLevel)
    End Function

    ''' <summary>Expands the hierarchy so that every node above iLevel is open and every node at iLevel or below is closed.</summary>
    Public Sub ExpandToLevel(ByVal iLevel As Integer)
        pExpandLevel = iLevel
        ' Single-node states are dropped so the new level applies to every node. For example,
        ' ExpandToLevel(3) opens levels 1 and 2 everywhere.
        pDrillStates.Clear()
        pRequest.Invalidate()
    End Sub

    ''' <summary>
    ''' Expands ("E") or collapses ("C") the hierarchy node iPosition; without a state the node
    ''' toggles; without a node every node goes back to the default levels. Returns the node's new state.
    ''' </summary>
    Public Function SetDrillState(Optional ByVal iPosition As String = Nothing, Optional ByVal iState As String = Nothing) As Object
        If String.IsNullOrEmpty(iPosition) Then
            ' Without a node only the single-node states are reset; the expand level stays.
            pDrillStates.Clear()
            pRequest.Invalidate()
            Return Nothing
        End If
        ' Without a state the node toggles from its current state, whether explicit or by level.
        ' For example, with pExpandLevel 2, a level-1 node without a state is open and becomes
        ' "C".
        If String.IsNullOrEmpty(iState) Then iState = If(IsExpanded(iPosition, LevelOf(iPosition)), "C", "E")
        ' Stored in uppercase so that IsExpanded's comparison with "E" also matches "e". Any other
        ' state counts as collapsed.
        pDrillStates(iPosition) = iState.ToUpperInvariant
        pRequest.Invalidate()
        Return pDrillStates(iPosition)
    End Function

    Friend Function IsExpanded(ByVal iNode As String, ByVal iLevel As Integer) As Boolean
        Dim lState As String = Nothing
        ' A stored state for the node wins over the level rule.
        If pDrillStates.TryGetValue(iNode, lState) Then Return lState = "E"
        ' By default only levels below pExpandLevel are open: 3 opens levels 1 and 2.
        Return iLevel < pExpandLevel
    End Function

    Private Function LevelOf(ByVal iNode As String) As Integer
        ' Without a current hierarchy every node counts as level 1.
        Return If(pCurrentHierarchy Is Nothing, 1, pCurrentHierarchy.Level(iNode))
    End Function
#End Region

End Class
