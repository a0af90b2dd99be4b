Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

''' <summary>
''' A data provider's query: its definition, InfoProvider and fact rows as the backend serves them
''' (APPLICATION=OLAP commands through the net interface), and the navigation state of its
''' dimensions. The result is computed from these in the engine (BExResult).
''' </summary>
Public Class BExRequest

    ''' <summary>An entry of a query-view list: the query itself or a saved view.</summary>
    Public Class QueryView
        ''' <summary>
        ''' GetQueryViews below only creates entries of type E_QueryViewIsBEx.
        ''' </summary>
        Public Enum QueryViewType
            E_QueryViewIsInternal = 0
            E_QueryViewIsBEx = 1
            E_QueryViewResetQuery = 2
        End Enum

        Private pPresentation As BExDimension.BExDimensionPresentation
        Private pKey As String
        Private pText As String
        Private pType As QueryViewType

        Public Sub New(ByVal iPresentation As BExDimension.BExDimensionPresentation, ByVal iKey As String, ByVal iText As String, ByVal iType As QueryViewType)
            pPresentation = iPresentation
            pKey = iKey
            pText = iText
            pType = iType
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return pKey
            End Get
        End Property

        Public ReadOnly Property Type As QueryViewType
            Get
                Return pType
            End Get
        End Property

        ''' <summary>The entry as a list shows it: key, text or both.</summary>
        Public ReadOnly Property Presentation As String
            Get
                ' Combines key and text according to the presentation given to the constructor.
                Return BExDimension.Present(pPresentation, pKey, pText)
            End Get
        End Property
    End Class

    Private pDataProvider As BExDataProvider
    Private pDefinition As XmlElement
    Private pInfoProvider As XmlElement
    Private pDimensions As BExDimensions
    Private pCells As BExCells
    Private pProperties As BExProperties
    Private pState As BExState
    Private pConditions As BExConditions
    Private pExceptions As BExExceptions
    Private pRecieverList As BExRecieverList
    Private pHandle As String
    ''' <summary>
    ''' Fact column name to its index in every fact row; ReadFacts rebuilds it from the backend's
    ''' COLUMNS list.
    ''' </summary>
    Private pFactColumns As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' The backend's fact rows followed by the data provider's unsaved plan rows;
    ''' BExPlanning.AddPlanRow appends to both lists.
    ''' </summary>
    Private pFacts As New List(Of String())
    Friend pVariableValue As String = ""
    ''' <summary>
    ''' A navigation record that arrived before the query was loaded; Load applies it and then
    ''' clears it.
    ''' </summary>
    Private pPending As BExDeSer_Request?

    Friend Sub New(ByVal iDataProvider As BExDataProvider)
        pDataProvider = iDataProvider
        ' Eight uppercase hex characters from a new GUID, for example "3F2A9C01"; each request
        ' gets its own.
        pHandle = Guid.NewGuid.ToString("N").Substring(0, 8).ToUpperInvariant
        ' Dimensions, conditions, exceptions and receivers created here are replaced by Load.
        ' Cells, properties and state keep their instances across loads.
        pDimensions = New BExDimensions(Me)
        pCells = New BExCells(Me)
        pProperties = New BExProperties(Me)
        pState = New BExState(Me)
        pConditions = New BExConditions(Me)
        pExceptions = New BExExceptions(Me)
        pRecieverList = New BExRecieverList(Me)
    End Sub

#Region "Backend"
    ''' <summary>
    ''' Sends an OLAP command (APPLICATION=OLAP, CMD, name/value pairs) through the net interface and
    ''' returns the reply's root element (Nothing for an empty reply). An error message of the backend is thrown as an exception.
    ''' </summary>
    Friend Shared Function Backend(ByVal iCmd As String, ByVal ParamArray iParameters() As String) As XmlElement
        Dim lParameter As New BExParameter
        lParameter.Add("APPLICATION", "OLAP")
        lParameter.Add("CMD", iCmd)
        ' Parameters come as name/value pairs; with an odd count the last name is passed over. For
        ' example, five strings give the pairs (0,1) and (2,3), and string 4 is dropped.
        For lIndex As Integer = 0 To iParameters.Length - 2 Step 2
            ' A Nothing value is sent as "".
            lParameter.Add(iParameters(lIndex), If(iParameters(lIndex + 1), ""))
        Next
        Dim lReply As String = Nothing
        Dim lMessages As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
        CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParameter.ToString, lReply, Nothing, lMessages, Nothing)
        If lMessages IsNot Nothing Then
            For Each lMessage As RSR_XLS_RFC.BICS_PROV_MESSAGE In lMessages
                ' Only error ("E") and abort ("A") messages stop the call, and the first one found
                ' is thrown; other message types are passed over.
                If lMessage.Msgty = "E" OrElse lMessage.Msgty = "A" Then Throw New BExRfcException(lMessage.Text)
            Next
        End If
        ' An empty reply yields Nothing instead of an XML element.
        If String.IsNullOrEmpty(lReply) Then Return Nothing
        Dim lDocument As New XmlDocument
        ' StripBOM runs first so a leading byte-order mark does not reach LoadXml.
        lDocument.LoadXml(BExFileServices.StripBOM(lReply))
        Return lDocument.DocumentElement
    End Function

    ''' <summary>
    ''' Reads a query (by name, else by the data provider's GENUNIID; or, with neither or an InfoProvider's "!!" query, the InfoProvider itself) with its InfoProvider,
    ''' master data and fact rows, and sets the query's start navigation.
    ''' </summary>
    Friend Sub Load(ByVal iQuery As String, ByVal iInfoCube As String)
        ' A query is read when it has a name or the data provider has a GENUNIID, unless the name
        ' starts with "!!". With neither, or with "!!", the InfoProvider is opened without a
        ' query.
        If (iQuery <> "" OrElse pDataProvider.GenUniId <> "") AndAlso Not iQuery.StartsWith("!!") Then
            pDefinition = Backend("GET_QUERY", "QUERY", iQuery, "GENUNIID", pDataProvider.GenUniId)
            ' With a query, its definition's INFOCUBE replaces the iInfoCube argument.
            iInfoCube = pDefinition.GetAttribute("INFOCUBE")
        Else
            pDefinition = Nothing
            If iInfoCube = "" AndAlso iQuery.StartsWith("!!") Then iInfoCube = iQuery.Substring(3) ' "!!A<InfoProvider>" names it
        End If
        ' The InfoProvider must be read before DefaultDefinition runs, because that builds the
        ' definition from it.
        pInfoProvider = Backend("GET_INFOPROVIDER", "INFOCUBE", iInfoCube)
        If pDefinition Is Nothing Then pDefinition = DefaultDefinition()
        ' A new collection replaces the old dimensions; once it holds any dimension, Deserialize
        ' and Serialize stop using the pending record.
        pDimensions = New BExDimensions(Me)
        For Each lElement As XmlElement In pDefinition.SelectNodes("CHARACTERISTIC|STRUCTURE")
            Dim lDimension As BExDimension
            If lElement.Name = "STRUCTURE" Then
                lDimension = New BExDimension(Me, lElement)
            Else
                Dim lName As String = lElement.GetAttribute("NAME")
                ' The InfoProvider supplies the characteristic's text; an unknown characteristic
                ' takes its name as text.
                Dim lCharacteristic As XmlElement = CType(pInfoProvider.SelectSingleNode("CHARACTERISTIC[@NAME='" & lName & "']"), XmlElement)
                lDimension = New BExDimension(Me, lName, If(lCharacteristic Is Nothing, lName, lCharacteristic.GetAttribute("TEXT")))
                ' One GET_MASTER_DATA call is made per characteristic; structures get no master
                ' data.
                lDimension.SetMasterData(Backend("GET_MASTER_DATA", "IOBJNM", lName))
            End If
            pDimensions.Add(lDimension)
        Next
        ' Conditions, exceptions and receivers are rebuilt for the definition just read.
        pConditions = New BExConditions(Me)
        pExceptions = New BExExceptions(Me)
        pRecieverList = New BExRecieverList(Me)
        ' Facts are read before ApplyDefinition, which ends with Invalidate, so the first result
        ' is computed on the new facts and start filters.
        ReadFacts()
        ApplyDefinition()
        ' The pending navigation is applied after the start navigation so the stored state
        ' overrides it. It is cleared first, so ReadRecords and later Deserialize calls do not see
        ' it again.
        If pPending IsNot Nothing Then
            Dim lPending As BExDeSer_Request = pPending.Value
            pPending = Nothing
            ReadRecords(lPending.Dimensions, lPending.Members, lPending.Attributes, lPending.Cells, lPending.Drill)
            pConditions.Deserialize(lPending)
        End If
    End Sub

    ''' <summary>Reads the InfoProvider's fact rows (again).</summary>
    Friend Sub ReadFacts()
        Dim lReply As XmlElement = Backend("GET_FACTS", "INFOCUBE", InfoCube)
        pFactColumns.Clear()
        pFacts.Clear()
        ' The reply holds the column names ";"-separated in COLUMNS and each row in an R element.
        ' For example, "REGION;YEAR;AMOUNT" maps REGION to 0, YEAR to 1 and AMOUNT to 2.
        Dim lColumns() As String = lReply.SelectSingleNode("COLUMNS").InnerText.Split(";"c)
        For lIndex As Integer = 0 To lColumns.Length - 1
            ' A repeated column name keeps the later index.
            pFactColumns(lColumns(lIndex)) = lIndex
        Next
        For Each lRow As XmlElement In lReply.SelectNodes("R")
            pFacts.Add(lRow.InnerText.Split(";"c))
        Next
        ' Unsaved plan rows are appended again so a reread keeps their effect. RESET_AREA clears
        ' them before its reread, and Save clears them after a successful write.
        pFacts.AddRange(BExPlanning.PlanRows(pDataProvider))
        Invalidate()
    End Sub

    ''' <summary>An InfoProvider opened without a query: its characteristics free, its key figures in the columns.</summary>
    Private Function DefaultDefinition() As XmlElement
        Dim lDocument As New XmlDocument
        Dim lQuery As XmlElement = lDocument.CreateElement("QUERY")
        lDocument.AppendChild(lQuery)
        ' NAME is "", so Query reads "" and the properties fall back to the data provider's query.
        lQuery.SetAttribute("NAME", "")
        lQuery.SetAttribute("TEXT", pInfoProvider.GetAttribute("TEXT"))
        lQuery.SetAttribute("INFOCUBE", pInfoProvider.GetAttribute("NAME"))
        For Each lCharacteristic As XmlElement In pInfoProvider.SelectNodes("CHARACTERISTIC")
            Dim lElement As XmlElement = lDocument.CreateElement("CHARACTERISTIC")
            lElement.SetAttribute("NAME", lCharacteristic.GetAttribute("NAME"))
            ' Every characteristic starts in the free characteristics.
            lElement.SetAttribute("AXIS", "FREE")
            lQuery.AppendChild(lElement)
        Next
        Dim lStructure As XmlElement = lDocument.CreateElement("STRUCTURE")
        ' One structure on the columns holds a member per key figure; its ELTUID and KEYFIGURE are
        ' both the key figure's name.
        lStructure.SetAttribute("NAME", "1STRUC")
        lStructure.SetAttribute("TEXT", "Key Figures")
        lStructure.SetAttribute("AXIS", "COLUMN")
        lQuery.AppendChild(lStructure)
        For Each lKeyFigure As XmlElement In pInfoProvider.SelectNodes("KEYFIGURE")
            Dim lMember As XmlElement = lDocument.CreateElement("MEMBER")
            lMember.SetAttribute("ELTUID", lKeyFigure.GetAttribute("NAME"))
            lMember.SetAttribute("TEXT", lKeyFigure.GetAttribute("TEXT"))
            lMember.SetAttribute("KEYFIGURE", lKeyFigure.GetAttribute("NAME"))
            lStructure.AppendChild(lMember)
        Next
        Return lQuery
    End Function

    ''' <summary>Sets every dimension to the navigation the query definition starts with.</summary>
    Private Sub ApplyDefinition()
        For Each lElement As XmlElement In pDefinition.SelectNodes("CHARACTERISTIC|STRUCTURE")
            ' Looks the dimension up by the element's NAME, as Load added it.
            Dim lDimension As BExDimension = pDimensions(lElement.GetAttribute("NAME"))
            ' The AXIS attribute is parsed case-insensitively, so "column" and "COLUMN" give the
            ' same axis.
            lDimension.pAxis = CType([Enum].Parse(GetType(BExDimension.BExAxis), If(lElement.GetAttribute("AXIS"), "FREE"), True), BExDimension.BExAxis)
            ' Positions are numbered from the dimensions already on the same axis, so each axis
            ' follows the definition's element order.
            lDimension.pPosit = pDimensions.OnAxis(lDimension.pAxis).Count + 1
            If lElement.HasAttribute("PRESENTATION") Then lDimension.SetPresentation(CType([Enum].Parse(GetType(BExDimension.BExDimensionPresentation), lElement.GetAttribute("PRESENTATION"), True), BExDimension.BExDimensionPresentation))
            ' Result rows are suppressed always when SUPPRESS_RESULTS is "X", otherwise never.
            lDimension.SetResultSuppression(If(lElement.GetAttribute("SUPPRESS_RESULTS") = "X", BExDimension.BExSuppressResult.always, BExDimension.BExSuppressResult.never))
            ' Every dimension restarts sorted by key, ascending.
            lDimension.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.ascending, "")
            ' Filters are replaced by the definition's FILTER elements. SIGN "E" excludes and
            ' anything else includes; OPT is prefixed with "Op", so "BT" parses as OpBT.
            lDimension.Filters.Lines.Clear()
            For Each lFilter As XmlElement In lElement.SelectNodes("FILTER")
                lDimension.Filters.Lines.Add(BExFilters.NewLine(If(lFilter.GetAttribute("SIGN") = "E", BExFilters.BExSign.SignE, BExFilters.BExSign.SignI), _
                    CType([Enum].Parse(GetType(BExFilters.BExOperator), "Op" & lFilter.GetAttribute("OPT"), True), BExFilters.BExOperator), _
                    lFilter.GetAttribute("LOW"), lFilter.GetAttribute("HIGH")))
            Next
            ' All structure members are visible again.
            For Each lMember As BExMember In lDimension.Members
                lMember.pVisibility = BExMember.BExVisibility.SHOWN
            Next
            Dim lHierarchyName As String = lElement.GetAttribute("HIERARCHY")
            ' An unnamed or unknown hierarchy leaves the dimension without an active hierarchy.
            lDimension.pCurrentHierarchy = If(lHierarchyName = "", Nothing, lDimension.Hierarchies.FirstOrDefault(Function(h) h.Name = lHierarchyName))
            lDimension.pHierarchyActive = lDimension.pCurrentHierarchy IsNot Nothing
            ' Drill states are dropped, and the expand level falls back to 1 when EXPAND_LEVEL is
            ' missing.
            lDimension.pDrillStates.Clear()
            lDimension.pExpandLevel = If(lElement.HasAttribute("EXPAND_LEVEL"), CInt(lElement.GetAttribute("EXPAND_LEVEL")), 1)
        Next
        ' Cell sorts are cleared with the rest of the navigation.
        pCells.ClearSort()
        Invalidate()
    End Sub
#End Region

#Region "Public members"
    Public ReadOnly Property DataProvider As BExDataProvider
        Get
            Return pDataProvider
        End Get
    End Property

    Public ReadOnly Property Dimensions As BExDimensions
        Get
            Return pDimensions
        End Get
    End Property

    Public ReadOnly Property Cells As BExCells
        Get
            Return pCells
        End Get
    End Property

    Public ReadOnly Property Properties As BExProperties
        Get
            Return pProperties
        End Get
    End Property

    Public ReadOnly Property State As BExState
        Get
            Return pState
        End Get
    End Property

    Public ReadOnly Property Conditions As BExConditions
        Get
            Return pConditions
        End Get
    End Property

    Public ReadOnly Property Exceptions As BExExceptions
        Get
            Return pExceptions
        End Get
    End Property

    Public ReadOnly Property RecieverList As BExRecieverList
        Get
            Return pRecieverList
        End Get
    End Property

    ''' <summary>The request's id in this session.</summary>
    Public ReadOnly Property Handle As String
        Get
            Return pHandle
        End Get
    End Property

    ''' <summary>A formatted report: one structure on the rows, one on the columns and no characteristic drilled down, so every data cell is fixed by two structure members.</summary>
    Public ReadOnly Property IsFormattable As Boolean
        Get
            ' Each axis must hold exactly one dimension and a structure must exist for rows and
            ' for columns; for example, drilling a characteristic onto the rows makes the row
            ' count 2 and the report no longer formattable.
            Return pDimensions.StructureRows IsNot Nothing AndAlso pDimensions.StructureColumns IsNot Nothing AndAlso _
                pDimensions.OnAxis(BExDimension.BExAxis.ROW).Count = 1 AndAlso pDimensions.OnAxis(BExDimension.BExAxis.COLUMN).Count = 1
        End Get
    End Property

    ''' <summary>Back to the start navigation of the query.</summary>
    Public Sub Reset()
        ' Without a definition there is no start navigation, so nothing changes.
        If pDefinition IsNot Nothing Then ApplyDefinition()
    End Sub

    ''' <summary>
    ''' The query and its saved views as a table of QueryView (column 0): iOwnViews lists the views
    ''' saved by the add-in, iBookmarkViews the others; at most iMaxCount entries (0: all).
    ''' </summary>
    Public Function GetQueryViews(ByVal iOwnViews As Boolean, ByVal iBookmarkViews As Boolean, ByVal iPresentation As BExDimension.BExDimensionPresentation, ByVal iMaxCount As Integer) As DataTable
        Dim lTable As New DataTable
        lTable.Columns.Add("VIEW", GetType(Object))
        ' Asks for the views of this query and InfoProvider.
        Dim lReply As XmlElement = Backend("GET_QUERY_VIEWS", "QUERY", Query, "INFOCUBE", InfoCube)
        For Each lView As XmlElement In lReply.SelectNodes("VIEW")
            ' A view is the add-in's own when its OWNER equals the connection's BW user.
            Dim lOwn As Boolean = lView.GetAttribute("OWNER") = CommunicationFactory.SAPConnection.BWUser
            If (lOwn AndAlso Not iOwnViews) OrElse (Not lOwn AndAlso Not iBookmarkViews) Then Continue For
            ' The limit is checked before adding, so with iMaxCount 2 the third passing view ends
            ' the loop; 0 means no limit.
            If iMaxCount > 0 AndAlso lTable.Rows.Count >= iMaxCount Then Exit For
            ' The row's single column holds the QueryView object itself.
            lTable.Rows.Add(New QueryView(iPresentation, lView.GetAttribute("NAME"), lView.GetAttribute("TEXT"), QueryView.QueryViewType.E_QueryViewIsBEx))
        Next
        Return lTable
    End Function
#End Region

#Region "Navigation records"
    ''' <summary>The navigation as records: dimensions, structure members, display attributes, query cells, filter lines and drill states.</summary>
    Friend Sub WriteRecords(ByRef eDimensions As BExDeSer_Dim(), ByRef eMembers As BExDeSer_Mem(), ByRef eAttributes As BExDeSer_Atr(), ByRef eCells As BExDeSer_Cel(), ByRef eDrill As BExDeSer_Drill())
        Dim lDimensions As New List(Of BExDeSer_Dim)
        Dim lMembers As New List(Of BExDeSer_Mem)
        Dim lAttributes As New List(Of BExDeSer_Atr)
        Dim lDrill As New List(Of BExDeSer_Drill)
        For Each lDimension As BExDimension In pDimensions
            ' Enums are written by name with ToString, which ParseEnum reads back
            ' case-insensitively in ReadRecords.
            lDimensions.Add(New BExDeSer_Dim With {.IOBJNM = lDimension.InfoObject, .AXIS = lDimension.Axis.ToString, .POSIT = lDimension.Posit, _
                .PRESENTATION = lDimension.Presentation.ToString, .TEXTTYPE = lDimension.TextType.ToString, .SORTTYPE = lDimension.SortType.ToString, _
                .SORTDIRECTION = lDimension.SortDirection.ToString, .SORTOBJECT = lDimension.SortObject, .SUPPRESSRESULTS = lDimension.SuppressResults.ToString, _
                .RESULTACCESS = lDimension.ResultSetAcessMode.ToString, .DETAILS = If(lDimension.DetailsOnSelection, "X", ""), .CUMULATION = If(lDimension.Cumulation, "X", ""), _
                .HIERARCHY = lDimension.HierarchyName, .HIERARCHYACTIVE = If(lDimension.pHierarchyActive, "X", ""), .EXPANDLEVEL = lDimension.pExpandLevel})
            For Each lMember As BExMember In lDimension.Members
                ' A member's formula is written only when it has a term; ReadRecords rebuilds
                ' local formulas from this text.
                lMembers.Add(New BExDeSer_Mem With {.IOBJNM = lDimension.InfoObject, .ELTUID = lMember.ElementUID, .POSIT = lMember.Position, .TEXT = lMember.Text, _
                    .VISIBLE = If(lMember.Visiblity = BExMember.BExVisibility.SHOWN, "X", ""), .FORMULA = If(lMember.pTerm Is Nothing, "", lMember.pTerm.Serialize), _
                    .EMPHASIS = If(lMember.pEmphasis, "X", ""), .SCALING = lMember.pScalingFactor, .PRECISION = lMember.pPrecision})
            Next
            For Each lAttribute As BExAttribute In lDimension.Attributes
                lAttributes.Add(New BExDeSer_Atr With {.IOBJNM = lDimension.InfoObject, .ATTRINM = lAttribute.AttributeName, .VISIBLE = If(lAttribute.Visible, "X", ""), _
                    .POSIT = lAttribute.Position, .PRESENTATION = lAttribute.Presentation.ToString, .TEXTTYPE = lAttribute.TextType.ToString})
            Next
            For Each lLine As BExFilters.BExSelectOptionLine In lDimension.Filters.Lines
                ' Filter lines share the drill records with TYPE "F". OPT drops the "Op" prefix of
                ' the operator name, so OpBT is written as "BT".
                lDrill.Add(New BExDeSer_Drill With {.IOBJNM = lDimension.InfoObject, .TYPE = "F", .SIGN = If(lLine.Sign = BExFilters.BExSign.SignE, "E", "I"), _
                    .OPT = lLine.Operator.ToString.Substring(2), .LOW = lLine.LowExt, .HIGH = lLine.HighExt})
            Next
            For Each lState As KeyValuePair(Of String, String) In lDimension.pDrillStates
                ' Drill states are written with their state as TYPE and their key as LOW.
                lDrill.Add(New BExDeSer_Drill With {.IOBJNM = lDimension.InfoObject, .TYPE = lState.Value, .LOW = lState.Key})
            Next
        Next
        Dim lCells As New List(Of BExDeSer_Cel)
        For Each lCell As BExCell In pCells
            ' Each query cell is stored by its two ELTUIDs. SORT is "A" or "D" for a flat sort and
            ' "" otherwise.
            lCells.Add(New BExDeSer_Cel With {.ELTUID1 = lCell.Eltuid1, .ELTUID2 = lCell.Eltuid2, .EMPHASIS = If(lCell.Emphasis, "X", ""), .SCALING = lCell.ScalingFactor, _
                .PRECISION = lCell.Precision, .APPLYTORESULTS = If(lCell.ApplyToResults, "X", ""), .CUMULATE = If(lCell.Cumulate, "X", ""), _
                .PERCENTLEVEL = lCell.PerCentLevel.ToString, .LOCALAGGREGATION = lCell.LocalAggregation.ToString, .DIRECTION = lCell.DirectionForCalculation.ToString, _
                .SORT = If(lCell.FlatSortType = BExCell.BExSortType.BExCellSortA, "A", If(lCell.FlatSortType = BExCell.BExSortType.BExCellSortD, "D", ""))})
        Next
        eDimensions = lDimensions.ToArray
        eMembers = lMembers.ToArray
        eAttributes = lAttributes.ToArray
        eCells = lCells.ToArray
        eDrill = lDrill.ToArray
    End Sub

    ''' <summary>Sets the navigation from records (see WriteRecords); records of unknown dimensions are passed over.</summary>
    Friend Sub ReadRecords(ByVal iDimensions As BExDeSer_Dim(), ByVal iMembers As BExDeSer_Mem(), ByVal iAttributes As BExDeSer_Atr(), ByVal iCells As BExDeSer_Cel(), ByVal iDrill As BExDeSer_Drill())
        ' A Nothing array counts as empty.
        For Each lRecord As BExDeSer_Dim In If(iDimensions, {})
            Dim lDimension As BExDimension = pDimensions(lRecord.IOBJNM)
            ' Records of dimensions this query lacks are passed over.
            If lDimension Is Nothing Then Continue For
            lDimension.pAxis = ParseEnum(Of BExDimension.BExAxis)(lRecord.AXIS)
            lDimension.pPosit = lRecord.POSIT
            lDimension.SetPresentation(ParseEnum(Of BExDimension.BExDimensionPresentation)(lRecord.PRESENTATION))
            lDimension.SetTextType(ParseEnum(Of BExDimension.BExDimensionTextType)(lRecord.TEXTTYPE))
            lDimension.Sort(ParseEnum(Of BExDimension.BExSortType)(lRecord.SORTTYPE), ParseEnum(Of BExDimension.BExSortDirection)(lRecord.SORTDIRECTION), lRecord.SORTOBJECT)
            lDimension.SetResultSuppression(ParseEnum(Of BExDimension.BExSuppressResult)(lRecord.SUPPRESSRESULTS))
            lDimension.SetResultAccessMode(ParseEnum(Of BExDimension.BExResultSetAcessMode)(lRecord.RESULTACCESS))
            lDimension.SetDetailOnSelection(lRecord.DETAILS = "X")
            lDimension.SetCumulation(lRecord.CUMULATION = "X")
            lDimension.pCurrentHierarchy = lDimension.Hierarchies.FirstOrDefault(Function(h) h.Name = lRecord.HIERARCHY)
            lDimension.pHierarchyActive = lRecord.HIERARCHYACTIVE = "X"
            lDimension.pExpandLevel = lRecord.EXPANDLEVEL
            ' Drill states and filters are cleared here and refilled from the drill records at the
            ' end, so a dimension without drill records ends unfiltered.
            lDimension.pDrillStates.Clear()
            lDimension.Filters.Lines.Clear()
        Next
        ' Members are processed in POSIT order. A local formula the query lacks is created first
        ' without a term, so formulas parsed in the next loop can refer to members defined at any
        ' position.
        For Each lRecord As BExDeSer_Mem In If(iMembers, {}).OrderBy(Function(r) r.POSIT)
            Dim lDimension As BExDimension = pDimensions(lRecord.IOBJNM)
            If lDimension Is Nothing Then Continue For
            If lDimension.Members.Item(lRecord.ELTUID) Is Nothing AndAlso lRecord.FORMULA <> "" Then lDimension.Members.AddLocalFormula(lRecord.ELTUID, lRecord.TEXT, Nothing)
            Dim lMember As BExMember = lDimension.Members.Item(lRecord.ELTUID)
            If lMember Is Nothing Then Continue For
            lMember.pVisibility = If(lRecord.VISIBLE = "X", BExMember.BExVisibility.SHOWN, BExMember.BExVisibility.Hidden)
            lMember.pEmphasis = lRecord.EMPHASIS = "X"
            lMember.pScalingFactor = lRecord.SCALING
            lMember.pPrecision = lRecord.PRECISION
        Next
        ' Formulas are parsed only after every local formula exists, so a formula may name a
        ' member created after it.
        For Each lRecord As BExDeSer_Mem In If(iMembers, {})
            Dim lDimension As BExDimension = pDimensions(lRecord.IOBJNM)
            If lDimension IsNot Nothing AndAlso lRecord.FORMULA <> "" Then lDimension.Members.Item(lRecord.ELTUID).pTerm = BExMembers.BExTerm.Parse(lRecord.FORMULA, lDimension.Members)
        Next
        For Each lDimension As BExDimension In pDimensions
            Dim lName As String = lDimension.InfoObject
            ' Each dimension's members are reordered by the stored POSIT; dimensions without
            ' member records keep their order.
            Dim lOrder As List(Of BExDeSer_Mem) = If(iMembers, {}).Where(Function(r) r.IOBJNM = lName).OrderBy(Function(r) r.POSIT).ToList
            If lOrder.Count > 0 Then lDimension.Members.Reorder(lOrder.Select(Function(r) r.ELTUID))
        Next
        For Each lRecord As BExDeSer_Atr In If(iAttributes, {})
            Dim lDimension As BExDimension = pDimensions(lRecord.IOBJNM)
            Dim lAttribute As BExAttribute = If(lDimension Is Nothing, Nothing, lDimension.Attributes(lRecord.ATTRINM))
            ' Unknown dimensions or attributes are passed over.
            If lAttribute Is Nothing Then Continue For
            lAttribute.SetPresentation(ParseEnum(Of BExAttribute.BExPresentation)(lRecord.PRESENTATION), ParseEnum(Of BExDimension.BExDimensionTextType)(lRecord.TEXTTYPE), lRecord.POSIT)
            lAttribute.SetVisibility(lRecord.VISIBLE = "X")
        Next
        ' Sorts are cleared first, so only the records' cells end up sorted.
        pCells.ClearSort()
        For Each lRecord As BExDeSer_Cel In If(iCells, {})
            ' Each record addresses the query cell by its two ELTUIDs.
            Dim lCell As BExCell = pCells.QueryCell(lRecord.ELTUID1, lRecord.ELTUID2)
            lCell.SetValueProperties(lRecord.EMPHASIS = "X", lRecord.SCALING, lRecord.PRECISION)
            lCell.SetListCalculation(lRecord.APPLYTORESULTS = "X", lRecord.CUMULATE = "X", ParseEnum(Of BExCell.BExPerCentLevel)(lRecord.PERCENTLEVEL), _
                ParseEnum(Of BExCell.BExLocalAggregation)(lRecord.LOCALAGGREGATION), ParseEnum(Of BExCell.BExDirectionForCalculation)(lRecord.DIRECTION))
            ' SORT "D" sorts descending; any other non-empty value sorts ascending.
            If lRecord.SORT <> "" Then lCell.Sort(If(lRecord.SORT = "D", BExDimension.BExSortDirection.descending, BExDimension.BExSortDirection.ascending))
        Next
        For Each lRecord As BExDeSer_Drill In If(iDrill, {})
            Dim lDimension As BExDimension = pDimensions(lRecord.IOBJNM)
            If lDimension Is Nothing Then Continue For
            ' TYPE "F" marks a filter line and any other TYPE a drill state, matching
            ' WriteRecords.
            If lRecord.TYPE = "F" Then
                lDimension.Filters.Lines.Add(BExFilters.NewLine(If(lRecord.SIGN = "E", BExFilters.BExSign.SignE, BExFilters.BExSign.SignI), _
                    ParseEnum(Of BExFilters.BExOperator)("Op" & lRecord.OPT), lRecord.LOW, lRecord.HIGH))
            Else
                ' A later record for the same key overwrites the earlier state.
                lDimension.pDrillStates(lRecord.LOW) = lRecord.TYPE
            End If
        Next
        Invalidate()
    End Sub

    Private Shared Function ParseEnum(Of T)(ByVal iName As String) As T
        ' The name is parsed case-insensitively; an unknown name raises an exception from
        ' Enum.Parse.
        Return CType([Enum].Parse(GetType(T), iName, True), T)
    End Function

    ''' <summary>Writes the navigation into the workbook's request record (the pending one while the query is not read yet).</summary>
    Friend Sub Serialize(ByRef cDeSer As BExDeSer_Request)
        ' Before Load the dimensions are empty, so the pending record is passed on unchanged and
        ' saving before the query is read loses nothing.
        If pDimensions.Count = 0 AndAlso pPending IsNot Nothing Then
            cDeSer.Dimensions = pPending.Value.Dimensions
            cDeSer.Members = pPending.Value.Members
            cDeSer.Attributes = pPending.Value.Attributes
            cDeSer.Cells = pPending.Value.Cells
            cDeSer.Drill = pPending.Value.Drill
            Return
        End If
        WriteRecords(cDeSer.Dimensions, cDeSer.Members, cDeSer.Attributes, cDeSer.Cells, cDeSer.Drill)
    End Sub

    Friend ReadOnly Property HasPendingNavigation As Boolean
        Get
            Return pPending IsNot Nothing
        End Get
    End Property

    ''' <summary>Reads the navigation from the workbook's request record; before the query is read it is kept until Load (which also hands the record's conditions and exceptions to the new Conditions).</summary>
    Friend Sub Deserialize(ByVal iDeSer As BExDeSer_Request)
        ' Before Load the record waits in pPending; afterwards it is applied at once.
        If pDimensions.Count = 0 Then
            pPending = iDeSer
        Else
            ReadRecords(iDeSer.Dimensions, iDeSer.Members, iDeSer.Attributes, iDeSer.Cells, iDeSer.Drill)
        End If
    End Sub

    ''' <summary>The navigation as XML (query views): the records of WriteRecords under NAVIGATION with QUERY and INFOCUBE.</summary>
    Friend Function WriteNavigation() As XmlElement
        Dim lDimensions As BExDeSer_Dim() = Nothing
        Dim lMembers As BExDeSer_Mem() = Nothing
        Dim lAttributes As BExDeSer_Atr() = Nothing
        Dim lCells As BExDeSer_Cel() = Nothing
        Dim lDrill As BExDeSer_Drill() = Nothing
        WriteRecords(lDimensions, lMembers, lAttributes, lCells, lDrill)
        Dim lDocument As New XmlDocument
        Dim lRoot As XmlElement = lDocument.CreateElement("NAVIGATION")
        lDocument.AppendChild(lRoot)
        lRoot.SetAttribute("QUERY", Query)
        lRoot.SetAttribute("INFOCUBE", InfoCube)
        ' Each record array is serialized on its own; XmlSerializer names its root after the
        ' element type, such as ArrayOfBExDeSer_Dim, which ReadNavigation looks for.
        For Each lRecords As Object In New Object() {lDimensions, lMembers, lAttributes, lCells, lDrill}
            Dim lWriter As New IO.StringWriter
            Dim lSerializer As New Serialization.XmlSerializer(lRecords.GetType)
            lSerializer.Serialize(lWriter, lRecords)
            Dim lPart As New XmlDocument
            lPart.LoadXml(lWriter.ToString)
            ' ImportNode is needed because the part was parsed into a different XmlDocument.
            lRoot.AppendChild(lDocument.ImportNode(lPart.DocumentElement, True))
        Next
        Return lRoot
    End Function

    Friend Sub ReadNavigation(ByVal iNavigation As XmlElement)
        Dim lRecords As New List(Of Object)
        For Each lType As Type In {GetType(BExDeSer_Dim()), GetType(BExDeSer_Mem()), GetType(BExDeSer_Atr()), GetType(BExDeSer_Cel()), GetType(BExDeSer_Drill())}
            ' A missing part gives Nothing, which ReadRecords treats as no records.
            Dim lPart As XmlElement = CType(iNavigation.SelectSingleNode("ArrayOf" & lType.GetElementType.Name), XmlElement)
            lRecords.Add(If(lPart Is Nothing, Nothing, New Serialization.XmlSerializer(lType).Deserialize(New XmlNodeReader(lPart))))
        Next
        ReadRecords(CType(lRecords(0), BExDeSer_Dim()), CType(lRecords(1), BExDeSer_Mem()), CType(lRecords(2), BExDeSer_Atr()), CType(lRecords(3), BExDeSer_Cel()), CType(lRecords(4), BExDeSer_Drill()))
    End Sub
#End Region

#Region "Engine"
    ''' <summary>The query definition (the backend's GET_QUERY reply); conditions, exceptions and variables read their parts of it.</summary>
    Friend ReadOnly Property Definition As XmlElement
        Get
            Return pDefinition
        End Get
    End Property

    Friend ReadOnly Property InfoProvider As XmlElement
        Get
            Return pInfoProvider
        End Get
    End Property

    Friend ReadOnly Property Query As String
        Get
            ' Unlike BExProperties.Query, this gives "" instead of falling back to the data
            ' provider's query name.
            Return If(pDefinition Is Nothing, "", pDefinition.GetAttribute("NAME"))
        End Get
    End Property

    Friend ReadOnly Property QueryText As String
        Get
            Return If(pDefinition Is Nothing, "", pDefinition.GetAttribute("TEXT"))
        End Get
    End Property

    Friend ReadOnly Property InfoCube As String
        Get
            ' The InfoProvider's NAME; "" before Load has read it.
            Return If(pInfoProvider Is Nothing, "", pInfoProvider.GetAttribute("NAME"))
        End Get
    End Property

    Friend ReadOnly Property InfoCubeText As String
        Get
            Return If(pInfoProvider Is Nothing, "", pInfoProvider.GetAttribute("TEXT"))
        End Get
    End Property

    Friend ReadOnly Property FactColumns As Dictionary(Of String, Integer)
        Get
            Return pFactColumns
        End Get
    End Property

    Friend ReadOnly Property Facts As List(Of String())
        Get
            Return pFacts
        End Get
    End Property

    ''' <summary>The key figure's definition in the InfoProvider (DECIMALS, UNIT, AGGREGATION).</summary>
    Friend Function KeyFigure(ByVal iName As String) As XmlElement
        ' Nothing for an empty name or before the InfoProvider is read. BExPlanning uses a Nothing
        ' result to tell characteristic columns from key figure columns.
        If pInfoProvider Is Nothing OrElse String.IsNullOrEmpty(iName) Then Return Nothing
        ' The name is placed directly into the XPath expression.
        Return CType(pInfoProvider.SelectSingleNode("KEYFIGURE[@NAME='" & iName & "']"), XmlElement)
    End Function

    ''' <summary>Marks the result out of date; the next read of the data provider's result recomputes it.</summary>
    Friend Sub Invalidate()
        ' Invalidation is kept on the data provider, which owns the result.
        pDataProvider.Invalidate()
    End Sub

    Friend Sub AddMessage(ByVal iText As String)
        pDataProvider.Application.Messages.AddRenderMessage(iText, BExMessage.MessageType.Error_, "BExRequest", "", "", False, "", "", "", "")
    End Sub

    ''' <summary>Whether a fact row passes the filters (and variable restrictions) of every characteristic but iExcept.</summary>
    Friend Function PassesFilters(ByVal iFact() As String, Optional ByVal iExcept As BExDimension = Nothing) As Boolean
        For Each lDimension As BExDimension In pDimensions
            ' Structures and iExcept are skipped, and characteristics without a fact column pass
            ' any row.
            If lDimension.IsStructure OrElse lDimension Is iExcept Then Continue For
            Dim lColumn As Integer
            If Not pFactColumns.TryGetValue(lDimension.InfoObject, lColumn) Then Continue For
            ' A row must pass the navigation filters and, when the variable container gives lines,
            ' those restrictions as well.
            If Not lDimension.Filters.Passes(iFact(lColumn)) Then Return False
            Dim lVariableLines As List(Of BExFilters.BExSelectOptionLine) = pDataProvider.VariableContainer.VariableRestrictions(lDimension.InfoObject, Me)
            If lVariableLines IsNot Nothing AndAlso lVariableLines.Count > 0 AndAlso Not lDimension.Filters.Passes(iFact(lColumn), lVariableLines) Then Return False
        Next
        Return True
    End Function

    ''' <summary>The values of a characteristic posted in the fact rows that pass the other characteristics' filters.</summary>
    Friend Function PostedValues(ByVal iDimension As BExDimension) As List(Of String)
        Dim lColumn As Integer
        Dim lValues As New HashSet(Of String)
        If pFactColumns.TryGetValue(iDimension.InfoObject, lColumn) Then
            For Each lFact As String() In pFacts
                ' The HashSet keeps each value once; for example, rows posting "A", "B", "A" give
                ' "A" and "B".
                If PassesFilters(lFact, iDimension) Then lValues.Add(lFact(lColumn))
            Next
        End If
        ' Returns the values in the order that SortKeys gives them.
        Return iDimension.SortKeys(lValues)
    End Function
#End Region

End Class
