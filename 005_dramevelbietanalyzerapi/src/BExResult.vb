Imports dramevel.bi.et.Communication

''' <summary>
''' The result of a request, computed from its fact rows and navigation: the tuples of each axis
''' (characteristic values, hierarchy nodes, structure members and results rows), the data cells,
''' and from these the grid with its formats and icons, and the text elements.
''' </summary>
Public Class BExResult

    ''' <summary>
    ''' One row or column of an axis: a key per dimension of the axis (Nothing where the tuple sums
    ''' over the dimension), the results level (the dimension whose results it shows, -1 for none)
    ''' and the indexes of the fact rows it covers (ascending).
    ''' </summary>
    Friend Class BExTuple
        ''' <summary>
        ''' The key of each of the axis's dimensions: a value or node name for characteristics, the
        ''' member's ElementUID for structures (always set, even in results tuples), and Nothing
        ''' where a results tuple sums over the dimension.
        ''' </summary>
        Public Keys() As String
        ''' <summary>
        ''' The hierarchy node level per dimension; 0 for flat values and for dimensions the tuple
        ''' sums over, so a value above 0 marks a hierarchy node.
        ''' </summary>
        Public Levels() As Integer
        ''' <summary>Per dimension: 0 no hierarchy node with children, 1 expanded node, 2 collapsed node.</summary>
        Public NodeStates() As Integer
        ''' <summary>
        ''' The index of the dimension whose results this tuple shows; 0 marks the overall result,
        ''' which gets its own caption and styles in the grid.
        ''' </summary>
        Public ResultOf As Integer = -1
        ''' <summary>
        ''' This holds the list reference passed in rather than a copy, so tuples built from the
        ''' same group or node share one list; it must stay ascending because Intersect merges these
        ''' lists.
        ''' </summary>
        Public Facts As List(Of Integer)
        ''' <summary>
        ''' Cleared by SuppressZeros; BuildGrid skips invisible tuples, and LocalCalculations
        ''' ignores invisible positions.
        ''' </summary>
        Public Visible As Boolean = True
    End Class

    ''' <summary>
    ''' Caption of a results tuple for any dimension but the first on its axis.
    ''' </summary>
    Private Const cResult As String = "Result"
    ''' <summary>
    ''' Caption of a results tuple for the axis's first dimension, which sums over all of the axis's
    ''' characteristics.
    ''' </summary>
    Private Const cOverallResult As String = "Overall Result"

    Private pRequest As BExRequest
    Friend RowDimensions As List(Of BExDimension)
    Friend ColumnDimensions As List(Of BExDimension)
    Friend RowTuples As New List(Of BExTuple)
    Friend ColumnTuples As New List(Of BExTuple)
    ''' <summary>(row tuple, column tuple)</summary>
    Friend DataCells(,) As BExDataCell
    ''' <summary>
    ''' Indexes into the request's fact rows that pass its filters, added in order and so ascending;
    ''' every tuple's Facts is drawn from this list and keeps that order.
    ''' </summary>
    Private pFacts As New List(Of Integer)
    Private pGrid As BExGrid
    Private pFormats As New BExFormats
    Private pSymbols As New BExSymbols
    Private pTextElements As New BExTextElements

    ''' <summary>
    ''' The steps run in a fixed order: filter the facts, build both axes, fill the cells, then
    ''' apply conditions, zero suppression, local calculations and exceptions to those cells, and
    ''' finally lay out the grid.
    ''' </summary>
    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
        RowDimensions = iRequest.Dimensions.OnAxis(BExDimension.BExAxis.ROW)
        ColumnDimensions = iRequest.Dimensions.OnAxis(BExDimension.BExAxis.COLUMN)
        ' Without an InfoProvider the facts, axes and text elements stay empty; BuildGrid still
        ' runs and produces an empty grid because pFacts is empty.
        If iRequest.InfoProvider IsNot Nothing Then
            For lIndex As Integer = 0 To iRequest.Facts.Count - 1
                If iRequest.PassesFilters(iRequest.Facts(lIndex)) Then pFacts.Add(lIndex)
            Next
            ' The row axis puts each results tuple before the members it sums when
            ' ResultPositionColumns is Top; otherwise results follow them.
            RowTuples = BuildAxis(RowDimensions, iRequest.Properties.ResultPositionColumns = BExProperties.BExResultPositionColumns.Top)
            ' The column axis puts results before their members when ResultPositionRows is Left.
            ColumnTuples = BuildAxis(ColumnDimensions, iRequest.Properties.ResultPositionRows = BExProperties.BExResultPositionRows.Left)
            ' Needs both axes complete, since the cell array is sized by their tuple counts.
            ComputeCells()
            ' Conditions run on the computed cell values, before zero suppression and local
            ' calculations change what is shown.
            iRequest.Conditions.Apply(Me)
            ' Zero suppression runs before the local calculations, so hidden rows and columns take
            ' no part in running totals, percentages or ranks.
            SuppressZeros()
            LocalCalculations()
            ' Exceptions run after the local calculations, so they see the values those
            ' calculations wrote.
            iRequest.Exceptions.Apply(Me)
            BuildTextElements()
        End If
        ' Runs even when no InfoProvider is set, so Grid is never Nothing after construction.
        BuildGrid()
    End Sub

    Friend ReadOnly Property Request As BExRequest
        Get
            Return pRequest
        End Get
    End Property

    Public ReadOnly Property Grid As BExGrid
        Get
            Return pGrid
        End Get
    End Property

    Public ReadOnly Property Formats As BExFormats
        Get
            Return pFormats
        End Get
    End Property

    Public ReadOnly Property Symbols As BExSymbols
        Get
            Return pSymbols
        End Get
    End Property

    Public ReadOnly Property TextElements As BExTextElements
        Get
            Return pTextElements
        End Get
    End Property

#Region "Axes"
    ''' <summary>
    ''' Starts the recursion at the axis's first dimension with all filtered facts and one scratch
    ''' array each for keys, levels and node states. With no dimensions the arrays are empty and a
    ''' single tuple covering every fact is produced.
    ''' </summary>
    Private Function BuildAxis(ByVal iDimensions As List(Of BExDimension), ByVal iResultsFirst As Boolean) As List(Of BExTuple)
        Dim lTuples As New List(Of BExTuple)
        Dim lCount As Integer = iDimensions.Count
        AddTuples(iDimensions, 0, pFacts, New String(lCount - 1) {}, New Integer(lCount - 1) {}, New Integer(lCount - 1) {}, -1, iResultsFirst, lTuples)
        Return lTuples
    End Function

    ''' <summary>Adds the tuples of dimension iLevel and below for the facts iFacts, then (unless suppressed) its results.</summary>
    Private Sub AddTuples(ByVal iDimensions As List(Of BExDimension), ByVal iLevel As Integer, ByVal iFacts As List(Of Integer), ByVal iKeys() As String, ByVal iLevels() As Integer, ByVal iStates() As Integer, ByVal iResultOf As Integer, ByVal iResultsFirst As Boolean, ByVal cTuples As List(Of BExTuple))
        ' All dimensions have been fixed. The scratch arrays are shared and overwritten as the
        ' recursion continues, so each tuple takes its own copies.
        If iLevel = iDimensions.Count Then
            Dim lTuple As New BExTuple
            lTuple.Keys = CType(iKeys.Clone, String())
            lTuple.Levels = CType(iLevels.Clone, Integer())
            lTuple.NodeStates = CType(iStates.Clone, Integer())
            lTuple.ResultOf = iResultOf
            lTuple.Facts = iFacts
            cTuples.Add(lTuple)
            Return
        End If
        Dim lDimension As BExDimension = iDimensions(iLevel)
        ' A structure splits the axis into one branch per shown member that passes its filter
        ' without narrowing the facts; it produces no results tuple of its own.
        If lDimension.IsStructure Then
            For Each lMember As BExMember In lDimension.Members
                If lMember.Visiblity <> BExMember.BExVisibility.SHOWN OrElse Not lDimension.Filters.Passes(lMember.ElementUID) Then Continue For
                iKeys(iLevel) = lMember.ElementUID
                AddTuples(iDimensions, iLevel + 1, iFacts, iKeys, iLevels, iStates, iResultOf, iResultsFirst, cTuples)
            Next
            ' Clears the slot so that sibling and results branches do not inherit the last member.
            iKeys(iLevel) = Nothing
            Return
        End If
        ' Inside a results branch, each later characteristic is summed over: its key stays Nothing
        ' and the facts are not narrowed, so the results tuple of dimension i has Nothing for
        ' every non-structure key after i.
        If iResultOf >= 0 Then
            AddTuples(iDimensions, iLevel + 1, iFacts, iKeys, iLevels, iStates, iResultOf, iResultsFirst, cTuples)
            Return
        End If
        ' Marks where this dimension's tuples begin, so results can be inserted ahead of them when
        ' iResultsFirst is set.
        Dim lStart As Integer = cTuples.Count
        Dim lValues As Integer
        ' With an active hierarchy, lValues counts only the roots that have data, not the expanded
        ' children below them.
        If lDimension.HierarchyActive Then
            For Each lRoot As BExHierarchy.Node In lDimension.CurrentHierarchy.Roots
                If AddNode(iDimensions, iLevel, lRoot, iFacts, iKeys, iLevels, iStates, iResultsFirst, cTuples) Then lValues += 1
            Next
        Else
            Dim lGroups As Dictionary(Of String, List(Of Integer)) = Group(lDimension, iFacts)
            ' Each group's fact list becomes the facts of its whole subtree; only the order of the
            ' keys depends on SortKeys and SortByValue.
            For Each lKey As String In SortByValue(lDimension, iDimensions, lDimension.SortKeys(lGroups.Keys), lGroups)
                iKeys(iLevel) = lKey
                AddTuples(iDimensions, iLevel + 1, lGroups(lKey), iKeys, iLevels, iStates, -1, iResultsFirst, cTuples)
                lValues += 1
            Next
        End If
        ' The slots are cleared before the results branch, so the results tuple has Nothing, level
        ' 0 and state 0 for this dimension.
        iKeys(iLevel) = Nothing
        iLevels(iLevel) = 0
        iStates(iLevel) = 0
        ' Conditional suppression drops the results when at most one value is shown, because that
        ' results tuple would repeat its single member.
        Dim lSuppress As Boolean = lDimension.SuppressResults = BExDimension.BExSuppressResult.always OrElse _
            (lDimension.SuppressResults = BExDimension.BExSuppressResult.conditional AndAlso lValues <= 1)
        ' With no values there is no data below this point, so no results tuple is made either.
        If lValues = 0 OrElse lSuppress Then Return
        Dim lResults As New List(Of BExTuple)
        ' Results are built in a separate list with ResultOf = iLevel. Example: rows A (a1, a2)
        ' and B (b1, b2) with results last give a1b1, a1b2, [a1,Nothing] (ResultOf 1), a2b1, a2b2,
        ' [a2,Nothing] (ResultOf 1), then [Nothing,Nothing] (ResultOf 0).
        AddTuples(iDimensions, iLevel + 1, iFacts, iKeys, iLevels, iStates, iLevel, iResultsFirst, lResults)
        ' With results first they go to lStart, ahead of every tuple this dimension produced for
        ' the current parent.
        cTuples.InsertRange(If(iResultsFirst, lStart, cTuples.Count), lResults)
    End Sub

    ''' <summary>Adds a hierarchy node that has data and, when it is expanded, its children; False when it has no data.</summary>
    Private Function AddNode(ByVal iDimensions As List(Of BExDimension), ByVal iLevel As Integer, ByVal iNode As BExHierarchy.Node, ByVal iFacts As List(Of Integer), ByVal iKeys() As String, ByVal iLevels() As Integer, ByVal iStates() As Integer, ByVal iResultsFirst As Boolean, ByVal cTuples As List(Of BExTuple)) As Boolean
        ' A fact belongs to a node when its value in this characteristic's fact column lies below
        ' the node in the current hierarchy; Where keeps the facts ascending.
        Dim lDimension As BExDimension = iDimensions(iLevel)
        Dim lColumn As Integer = pRequest.FactColumns(lDimension.InfoObject)
        Dim lFacts As List(Of Integer) = iFacts.Where(Function(f) lDimension.CurrentHierarchy.IsBelow(pRequest.Facts(f)(lColumn), iNode.Name)).ToList
        ' A node without data is skipped together with its whole subtree, and the caller does not
        ' count it.
        If lFacts.Count = 0 Then Return False
        Dim lExpanded As Boolean = lDimension.IsExpanded(iNode.Name, iNode.Level)
        iKeys(iLevel) = iNode.Name
        iLevels(iLevel) = iNode.Level
        ' Leaves get state 0; nodes with children get 1 when expanded and 2 when collapsed, which
        ' later selects the expand or collapse symbol.
        iStates(iLevel) = If(iNode.Children.Count = 0, 0, If(lExpanded, 1, 2))
        ' The node's own tuples are added before its children's, so a parent always precedes its
        ' descendants on the axis.
        AddTuples(iDimensions, iLevel + 1, lFacts, iKeys, iLevels, iStates, -1, iResultsFirst, cTuples)
        If lExpanded Then
            For Each lChild As BExHierarchy.Node In iNode.Children
                ' Children stay at the same dimension index and are drawn only from the parent's
                ' facts; their return value is not used.
                AddNode(iDimensions, iLevel, lChild, lFacts, iKeys, iLevels, iStates, iResultsFirst, cTuples)
            Next
        End If
        Return True
    End Function

    ''' <summary>The facts by the dimension's value, each list ascending.</summary>
    Private Function Group(ByVal iDimension As BExDimension, ByVal iFacts As List(Of Integer)) As Dictionary(Of String, List(Of Integer))
        ' The lists keep the order of iFacts, so each is ascending when iFacts is.
        Dim lGroups As New Dictionary(Of String, List(Of Integer))
        Dim lColumn As Integer
        ' A characteristic without a fact column yields no groups; AddTuples then adds nothing for
        ' this branch, including its results.
        If Not pRequest.FactColumns.TryGetValue(iDimension.InfoObject, lColumn) Then Return lGroups
        For Each lFact As Integer In iFacts
            Dim lKey As String = pRequest.Facts(lFact)(lColumn)
            If Not lGroups.ContainsKey(lKey) Then lGroups(lKey) = New List(Of Integer)
            lGroups(lKey).Add(lFact)
        Next
        Return lGroups
    End Function

    ''' <summary>With a sort by the values of a query cell (on the axis without the structure), orders the keys by their value.</summary>
    Private Function SortByValue(ByVal iDimension As BExDimension, ByVal iAxis As List(Of BExDimension), ByVal iKeys As List(Of String), ByVal iGroups As Dictionary(Of String, List(Of Integer))) As List(Of String)
        Dim lCell As BExCell = pRequest.Cells.SortCell
        ' Sorting by value applies only when a sort cell with a first member is set and the axis
        ' has no structure; otherwise the SortKeys order stands.
        If lCell Is Nothing OrElse lCell.Member1 Is Nothing OrElse iAxis.Any(Function(d) d.IsStructure) Then Return iKeys
        ' Groups whose value is Nothing (no facts, no key figure column, or a formula without a
        ' result) sort as Double.MinValue: first ascending, last descending.
        Dim lValues As Dictionary(Of String, Double) = iKeys.ToDictionary(Function(k) k, Function(k) If(MemberValue(lCell.Member1, iGroups(k)), Double.MinValue))
        Dim lSorted As List(Of String) = iKeys.OrderBy(Function(k) lValues(k)).ToList
        ' OrderBy is stable, so reversing its ascending result also reverses the order of keys
        ' with equal values.
        If pRequest.Cells.SortDirection = BExDimension.BExSortDirection.descending Then lSorted.Reverse()
        Return lSorted
    End Function
#End Region

#Region "Data cells"
    Private Sub ComputeCells()
        ' One cell for each pair of row and column tuple, indexed (row, column) as DataCells is
        ' everywhere else.
        ReDim DataCells(RowTuples.Count - 1, ColumnTuples.Count - 1)
        Dim lStructure1 As BExDimension = pRequest.Dimensions.Structure1
        Dim lStructure2 As BExDimension = pRequest.Dimensions.Structure2
        For lRow As Integer = 0 To RowTuples.Count - 1
            For lColumn As Integer = 0 To ColumnTuples.Count - 1
                Dim lMember1 As BExMember = MemberOf(lStructure1, RowTuples(lRow), ColumnTuples(lColumn))
                Dim lMember2 As BExMember = MemberOf(lStructure2, RowTuples(lRow), ColumnTuples(lColumn))
                Dim lCell As New BExDataCell
                ' An absent structure member is passed to QueryCell as an empty UID.
                lCell.Cell = pRequest.Cells.QueryCell(If(lMember1 Is Nothing, "", lMember1.ElementUID), If(lMember2 Is Nothing, "", lMember2.ElementUID))
                ' A cell counts as a result when either its row or its column sums over a
                ' dimension.
                lCell.IsResult = RowTuples(lRow).ResultOf >= 0 OrElse ColumnTuples(lColumn).ResultOf >= 0
                ' The facts of a cell are those that its row and column both cover; both lists are
                ' ascending, as Intersect requires.
                Dim lFacts As List(Of Integer) = Intersect(RowTuples(lRow).Facts, ColumnTuples(lColumn).Facts)
                ' When the first structure's member has neither a key figure nor a formula and a
                ' second structure member exists, the second one supplies the value; otherwise the
                ' first is used, or the second when there is no first.
                Dim lMember As BExMember = If(lMember1 IsNot Nothing AndAlso lMember1.pKeyFigure = "" AndAlso lMember1.pTerm Is Nothing AndAlso lMember2 IsNot Nothing, lMember2, If(lMember1, lMember2))
                ' Without any structure member the cell keeps no value.
                If lMember IsNot Nothing Then lCell.Value = MemberValue(lMember, lFacts)
                DataCells(lRow, lColumn) = lCell
            Next
        Next
    End Sub

    ''' <summary>The structure's member a data cell belongs to: from the row or column tuple, or the first shown member that passes its filter when the structure is free.</summary>
    Private Function MemberOf(ByVal iStructure As BExDimension, ByVal iRow As BExTuple, ByVal iColumn As BExTuple) As BExMember
        ' A structure placed on neither axis is free: the first shown member that passes its
        ' filter applies to every cell.
        If iStructure Is Nothing Then Return Nothing
        Dim lIndex As Integer = RowDimensions.IndexOf(iStructure)
        ' Structure keys are set in every tuple, results included, so this lookup always has a
        ' UID.
        If lIndex >= 0 Then Return iStructure.Members.Item(iRow.Keys(lIndex))
        lIndex = ColumnDimensions.IndexOf(iStructure)
        If lIndex >= 0 Then Return iStructure.Members.Item(iColumn.Keys(lIndex))
        For Each lMember As BExMember In iStructure.Members
            If lMember.Visiblity = BExMember.BExVisibility.SHOWN AndAlso iStructure.Filters.Passes(lMember.ElementUID) Then Return lMember
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Merges two ascending lists in one pass, advancing whichever side is smaller. Example:
    ''' [1,3,5] and [3,4,5] give [3,5]; an empty input gives an empty result.
    ''' </summary>
    Private Shared Function Intersect(ByVal iA As List(Of Integer), ByVal iB As List(Of Integer)) As List(Of Integer)
        Dim lResult As New List(Of Integer)
        Dim lA As Integer = 0
        Dim lB As Integer = 0
        Do While lA < iA.Count AndAlso lB < iB.Count
            If iA(lA) = iB(lB) Then
                lResult.Add(iA(lA))
                lA += 1
                lB += 1
            ElseIf iA(lA) < iB(lB) Then
                lA += 1
            Else
                lB += 1
            End If
        Loop
        Return lResult
    End Function

    ''' <summary>
    ''' A member's value over fact rows: its key figure aggregated (SUM, or MIN/MAX as the InfoProvider
    ''' defines it), a local formula computed from the other members; Nothing without fact rows.
    ''' </summary>
    Friend Function MemberValue(ByVal iMember As BExMember, ByVal iFacts As List(Of Integer)) As Double?
        ' A formula is evaluated with a callback that computes each referenced member over the
        ' same facts, so formulas may nest.
        If iMember.pTerm IsNot Nothing Then Return iMember.pTerm.Evaluate(Function(m) MemberValue(m, iFacts))
        Dim lColumn As Integer
        ' An empty fact list or a key figure without a fact column gives Nothing, which leaves the
        ' cell empty.
        If iFacts.Count = 0 OrElse Not pRequest.FactColumns.TryGetValue(iMember.pKeyFigure, lColumn) Then Return Nothing
        Dim lKeyFigure As Xml.XmlElement = pRequest.KeyFigure(iMember.pKeyFigure)
        ' A key figure missing from the InfoProvider defaults to SUM, and any AGGREGATION other
        ' than MIN or MAX is summed too.
        Dim lAggregation As String = If(lKeyFigure Is Nothing, "SUM", lKeyFigure.GetAttribute("AGGREGATION"))
        ' Each fact row's value is parsed and passed through currency translation with its whole
        ' row before aggregation; the sequence is evaluated only by the aggregate chosen below.
        Dim lValues As IEnumerable(Of Double) = iFacts.Select(Function(f) BExCurrencyTranslation.Translate(pRequest, iMember.pKeyFigure, Number(pRequest.Facts(f)(lColumn)), pRequest.Facts(f)))
        Select Case lAggregation
            Case "MIN" : Return lValues.Min
            Case "MAX" : Return lValues.Max
            Case Else : Return lValues.Sum
        End Select
    End Function

    ''' <summary>A key figure value of a fact row (invariant, "" for none).</summary>
    Private Shared Function Number(ByVal iValue As String) As Double
        Dim lValue As Double
        ' TryParse leaves 0 on failure, so empty or unreadable values count as 0; the invariant
        ' culture expects a dot as the decimal separator.
        Double.TryParse(iValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lValue)
        Return lValue
    End Function

    ''' <summary>With zero suppression on, hides the rows (and columns) whose shown data cells are all empty or zero.</summary>
    Private Sub SuppressZeros()
        If pRequest.Properties.ZeroSuppression = BExProperties.BExZeroSuppression.None Then Return
        ' Rows alone are handled when the axis is Rows, columns alone when it is Columns, and both
        ' for any other value.
        Dim lAxis As BExProperties.BExZeroSuppressionAxis = CType(pRequest.Properties.ZeroSuppressionAxis, BExProperties.BExZeroSuppressionAxis)
        If lAxis <> BExProperties.BExZeroSuppressionAxis.Columns Then
            For lRow As Integer = 0 To RowTuples.Count - 1
                ' The lambda below reads this copy rather than the loop variable.
                Dim lRowIndex As Integer = lRow
                ' A row is hidden when every visible column gives an empty or zero cell. With no
                ' column tuples, All is true and every row is hidden.
                If Enumerable.Range(0, ColumnTuples.Count).All(Function(c) Not ColumnTuples(c).Visible OrElse IsZero(DataCells(lRowIndex, c))) Then RowTuples(lRow).Visible = False
            Next
        End If
        ' Columns are judged after the rows and only against rows still visible.
        If lAxis <> BExProperties.BExZeroSuppressionAxis.Rows Then
            For lColumn As Integer = 0 To ColumnTuples.Count - 1
                Dim lColumnIndex As Integer = lColumn
                If Enumerable.Range(0, RowTuples.Count).All(Function(r) Not RowTuples(r).Visible OrElse IsZero(DataCells(r, lColumnIndex))) Then ColumnTuples(lColumn).Visible = False
            Next
        End If
    End Sub

    Private Shared Function IsZero(ByVal iCell As BExDataCell) As Boolean
        ' An empty cell counts as zero for suppression.
        Return Not iCell.Value.HasValue OrElse iCell.Value.Value = 0
    End Function

    ''' <summary>Whether a data cell takes plan values: an input-ready member (INPUT="X" in the query), not a result, input allowed.</summary>
    Private Function CellInputReady(ByVal iCell As BExDataCell) As Boolean
        ' Results, queries that do not allow input and requests without a definition are never
        ' input ready.
        If iCell.IsResult OrElse Not pRequest.Properties.AllowInput OrElse pRequest.Definition Is Nothing Then Return False
        ' Either structure member of the query cell makes the cell input ready when the definition
        ' marks it with INPUT="X".
        For Each lMember As BExMember In {iCell.Cell.Member1, iCell.Cell.Member2}
            If lMember Is Nothing Then Continue For
            Dim lElement As Xml.XmlElement = CType(pRequest.Definition.SelectSingleNode("STRUCTURE/MEMBER[@ELTUID='" & lMember.ElementUID & "']"), Xml.XmlElement)
            If lElement IsNot Nothing AndAlso lElement.GetAttribute("INPUT") = "X" Then Return True
        Next
        Return False
    End Function
#End Region

#Region "Local calculations"
    ''' <summary>
    ''' The local calculations of the query cells on the shown values, along the columns (or, with
    ''' BExCellLcDzs, along the rows): results computed from the single values, cumulation, and single
    ''' values shown as a running aggregate, normalised (in %), ranked or suppressed.
    ''' </summary>
    Private Sub LocalCalculations()
        For Each lCell As BExCell In pRequest.Cells
            ' A query cell with no cumulation, percent level BExCELL_LC_SUP and an undefined local
            ' aggregation has nothing to compute and is skipped.
            If Not lCell.Cumulate AndAlso lCell.PerCentLevel = BExCell.BExPerCentLevel.BExCELL_LC_SUP AndAlso lCell.LocalAggregation = BExCell.BExLocalAggregation.BExAggregationUndefined Then Continue For
            ' By default each column is a line and the rows are its positions; along the rows,
            ' each row is a line across the columns.
            Dim lAlongRows As Boolean = lCell.DirectionForCalculation = BExCell.BExDirectionForCalculation.BExCellLcDzs
            Dim lLines As List(Of BExTuple) = If(lAlongRows, RowTuples, ColumnTuples)
            Dim lPositions As List(Of BExTuple) = If(lAlongRows, ColumnTuples, RowTuples)
            For lLine As Integer = 0 To lLines.Count - 1
                Dim lTuples As New List(Of BExTuple)
                Dim lCells As New List(Of BExDataCell)
                For lPosition As Integer = 0 To lPositions.Count - 1
                    Dim lDataCell As BExDataCell = If(lAlongRows, DataCells(lLine, lPosition), DataCells(lPosition, lLine))
                    ' Only visible positions whose data cell uses this query cell enter the
                    ' calculation, in axis order; the lines themselves are not filtered by
                    ' visibility.
                    If lPositions(lPosition).Visible AndAlso lDataCell.Cell Is lCell Then
                        lTuples.Add(lPositions(lPosition))
                        lCells.Add(lDataCell)
                    End If
                Next
                If lCells.Count > 0 Then Calculate(lCell, lTuples, lCells)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A results tuple covers a single tuple when every key it fixes matches. Example: [a1,Nothing]
    ''' covers [a1,b1] and [a1,b2] but not [a2,b1]; the overall result [Nothing,Nothing] covers
    ''' every single tuple.
    ''' </summary>
    Private Shared Function Covers(ByVal iResult As BExTuple, ByVal iTuple As BExTuple) As Boolean
        Return iTuple.ResultOf < 0 AndAlso Enumerable.Range(0, iResult.Keys.Length).All(Function(k) iResult.Keys(k) Is Nothing OrElse iResult.Keys(k) = iTuple.Keys(k))
    End Function

    Private Sub Calculate(ByVal iCell As BExCell, ByVal iTuples As List(Of BExTuple), ByVal iCells As List(Of BExDataCell))
        ' Indexes into iTuples and iCells, split into single values and results.
        Dim lSingles As List(Of Integer) = Enumerable.Range(0, iTuples.Count).Where(Function(i) iTuples(i).ResultOf < 0).ToList
        Dim lResults As List(Of Integer) = Enumerable.Range(0, iTuples.Count).Where(Function(i) iTuples(i).ResultOf >= 0).ToList
        ' Local aggregation replaces each results value by an aggregate of the non-empty single
        ' values it covers, before any other step.
        If iCell.LocalAggregation <> BExCell.BExLocalAggregation.BExAggregationUndefined Then
            For Each lResult As Integer In lResults
                Dim lValues As List(Of Double) = lSingles.Where(Function(i) Covers(iTuples(lResult), iTuples(i)) AndAlso iCells(i).Value.HasValue).Select(Function(i) iCells(i).Value.Value).ToList
                iCells(lResult).Value = Aggregate(iCell.LocalAggregation, lValues)
            Next
        End If
        ' Snapshot taken after local aggregation; every later step reads it, so cumulation never
        ' feeds the percent-level calculations, which overwrite the cumulated values of their
        ' targets.
        Dim lOriginal As List(Of Double?) = iCells.Select(Function(c) c.Value).ToList
        ' ApplyToResults decides whether results take part in the percent-level calculations or
        ' only single values do.
        Dim lTargets As List(Of Integer) = If(iCell.ApplyToResults, Enumerable.Range(0, iTuples.Count).ToList, lSingles)
        ' Cumulation runs over single values in position order; an empty cell stays empty and does
        ' not break the sum. Example: 5, empty, 3 become 5, empty, 8.
        If iCell.Cumulate Then
            Dim lSum As Double = 0
            For Each lIndex As Integer In lSingles
                lSum += If(lOriginal(lIndex), 0)
                If lOriginal(lIndex).HasValue Then iCells(lIndex).Value = lSum
            Next
        End If
        ' The base for percentages is the original value of the overall results tuple;
        ' FirstOrDefault yields Nothing when there is none.
        Dim lOverall As Double? = lResults.Where(Function(i) iTuples(i).ResultOf = 0).Select(Function(i) lOriginal(i)).FirstOrDefault
        ' Without an overall result, or when it is empty, the base is the sum of the single
        ' values.
        If Not lOverall.HasValue Then lOverall = lSingles.Sum(Function(i) If(lOriginal(i), 0))
        ' Holds the values of the targets seen so far that have a value, in position order.
        Dim lRunning As New List(Of Double)
        For Each lIndex As Integer In lTargets
            Dim lValue As Double? = lOriginal(lIndex)
            ' An empty target keeps its empty value and is not added to the running list.
            If Not lValue.HasValue Then Continue For
            lRunning.Add(lValue.Value)
            Select Case iCell.PerCentLevel
                ' Running average. Example: 2, 4, 9 become 2, 3, 5.
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUMNV : iCells(lIndex).Value = lRunning.Average
                ' Running average of the non-zero values; Nothing while every value so far is
                ' zero.
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUMVC : iCells(lIndex).Value = Aggregate(BExCell.BExLocalAggregation.BExAggregationAverageNozeroResult, lRunning)
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUMCS : iCells(lIndex).Value = lRunning.Count
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUMZS : iCells(lIndex).Value = lRunning.Where(Function(v) v <> 0).Count
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUMMX : iCells(lIndex).Value = lRunning.Max
                Case BExCell.BExPerCentLevel.BExCELL_LIST_MIN : iCells(lIndex).Value = lRunning.Min
                ' Share of the overall base in percent. Example: 25 against an overall of 200
                ' gives 12.5.
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUR, BExCell.BExPerCentLevel.BExCELL_LIST_CUR
                    iCells(lIndex).Value = Percent(lValue.Value, lOverall)
                Case BExCell.BExPerCentLevel.BExCELL_LC_CUM
                    Dim lTuple As BExTuple = iTuples(lIndex)
                    ' For a single value the base is the innermost covering result, the one with
                    ' the greatest ResultOf; for a result it is the result with the greatest
                    ' ResultOf below its own. Without a match, -1 selects the overall base.
                    ' Example: 30 under a results value of 120 gives 25.
                    Dim lResult As Integer = lResults.Where(Function(r) If(lTuple.ResultOf < 0, Covers(iTuples(r), lTuple), iTuples(r).ResultOf < lTuple.ResultOf)).OrderByDescending(Function(r) iTuples(r).ResultOf).DefaultIfEmpty(-1).First
                    iCells(lIndex).Value = Percent(lValue.Value, If(lResult < 0, lOverall, lOriginal(lResult)))
                Case BExCell.BExPerCentLevel.BExCELL_LC_MESS, BExCell.BExPerCentLevel.BExCELL_LC_RK
                    Dim lOthers As IEnumerable(Of Double) = lSingles.Where(Function(i) lOriginal(i).HasValue).Select(Function(i) lOriginal(i).Value)
                    ' Ranks count the single values that are strictly greater. Example: 9, 9, 5
                    ' give 5 rank 3 under BExCELL_LC_RK, but 2 under BExCELL_LC_MESS, which counts
                    ' distinct values.
                    iCells(lIndex).Value = 1 + If(iCell.PerCentLevel = BExCell.BExPerCentLevel.BExCELL_LC_RK, lOthers.Count(Function(v) v > lValue.Value), lOthers.Distinct.Count(Function(v) v > lValue.Value))
                ' This level clears the value of each target that had one.
                Case BExCell.BExPerCentLevel.BExCELL_LC_RKO : iCells(lIndex).Value = Nothing
            End Select
        Next
    End Sub

    Private Shared Function Percent(ByVal iValue As Double, ByVal iBase As Double?) As Double?
        ' An empty or zero base gives Nothing rather than a division by zero.
        If Not iBase.HasValue OrElse iBase.Value = 0 Then Return Nothing
        Return iValue / iBase.Value * 100
    End Function

    Private Shared Function Aggregate(ByVal iAggregation As BExCell.BExLocalAggregation, ByVal iValues As List(Of Double)) As Double?
        Dim lNonZero As List(Of Double) = iValues.Where(Function(v) v <> 0).ToList
        Select Case iAggregation
            ' The counts and suppression are decided before the empty check, so counting an empty
            ' list gives 0 rather than Nothing.
            Case BExCell.BExLocalAggregation.BExAggregationSuppression : Return Nothing
            Case BExCell.BExLocalAggregation.BExAggregationCount : Return iValues.Count
            Case BExCell.BExLocalAggregation.BExAggregationNonzeroCount : Return lNonZero.Count
        End Select
        ' Every other aggregation of an empty list is Nothing.
        If iValues.Count = 0 Then Return Nothing
        Select Case iAggregation
            Case BExCell.BExLocalAggregation.BExAggregationMaximum : Return iValues.Max
            Case BExCell.BExLocalAggregation.BExAggregationMinimum : Return iValues.Min
            Case BExCell.BExLocalAggregation.BExAggregationAverageResult : Return iValues.Average
            ' Average over the non-zero values only, Nothing when all are zero.
            Case BExCell.BExLocalAggregation.BExAggregationAverageNozeroResult : Return If(lNonZero.Count = 0, CType(Nothing, Double?), lNonZero.Average)
            Case BExCell.BExLocalAggregation.BExAggregationFirst : Return iValues.First
            Case BExCell.BExLocalAggregation.BExAggregationLast : Return iValues.Last
            ' Math.Round rounds halves to even by default. Example: 2.5 adds 2 and 3.5 adds 4.
            Case BExCell.BExLocalAggregation.BExAggregationSummationOfRoundedValues : Return iValues.Sum(Function(v) Math.Round(v))
            Case BExCell.BExLocalAggregation.BExAggregationVariance, BExCell.BExLocalAggregation.BExAggregationStandardDeviation
                Dim lMean As Double = iValues.Average
                ' Divides by the count, not the count minus one. Example: 2 and 4 give mean 3,
                ' variance 1 and standard deviation 1.
                Dim lVariance As Double = iValues.Sum(Function(v) (v - lMean) ^ 2) / iValues.Count
                Return If(iAggregation = BExCell.BExLocalAggregation.BExAggregationVariance, lVariance, Math.Sqrt(lVariance))
            ' Any other aggregation, including a total, sums the values.
            Case Else : Return iValues.Sum
        End Select
    End Function
#End Region

#Region "Grid"
    ''' <summary>A lead column (row axis) or lead row (column axis): the dimension, the part shown (K key, T text, A attribute) and the attribute.</summary>
    Private Class LeadLine
        ''' <summary>
        ''' Index of the dimension within the axis's dimension list.
        ''' </summary>
        Public DimensionIndex As Integer
        Public Part As String
        Public Attribute As BExAttribute
        ''' <summary>
        ''' True on the first part of a dimension, where the caption and the result text go.
        ''' </summary>
        Public First As Boolean
        ''' <summary>
        ''' Position of this part among the dimension's parts and their number; both stay 0 on
        ''' attribute lines.
        ''' </summary>
        Public Index As Integer
        Public Count As Integer
        ''' <summary>
        ''' Both when the dimension shows more than one part, otherwise key or text.
        ''' </summary>
        Public Presentation As BExGrid.BExPresentation
    End Class

    Private Shared Function LeadLines(ByVal iDimensions As List(Of BExDimension), ByVal iWithAttributes As Boolean) As List(Of LeadLine)
        Dim lLines As New List(Of LeadLine)
        For lIndex As Integer = 0 To iDimensions.Count - 1
            Dim lDimension As BExDimension = iDimensions(lIndex)
            ' A structure always shows a single text line; a characteristic shows the parts of its
            ' presentation, and lParts(0) below expects at least one.
            Dim lParts As List(Of String) = If(lDimension.IsStructure, New List(Of String) From {"T"}, BExDimension.Parts(lDimension.Presentation))
            Dim lPresentation As BExGrid.BExPresentation = If(lParts.Count > 1, BExGrid.BExPresentation.Both, If(lParts(0) = "K", BExGrid.BExPresentation.KEY, BExGrid.BExPresentation.TEXT))
            For lPart As Integer = 0 To lParts.Count - 1
                lLines.Add(New LeadLine With {.DimensionIndex = lIndex, .Part = lParts(lPart), .First = (lPart = 0), .Index = lPart, .Count = lParts.Count, .Presentation = lPresentation})
            Next
            ' Attribute lines are added only on request and never for a structure, each visible
            ' attribute in Position order after its dimension's own lines.
            If iWithAttributes AndAlso Not lDimension.IsStructure Then
                For Each lAttribute As BExAttribute In lDimension.Attributes.Where(Function(a) a.Visible).OrderBy(Function(a) a.Position)
                    lLines.Add(New LeadLine With {.DimensionIndex = lIndex, .Part = "A", .Attribute = lAttribute, .Presentation = BExGrid.BExPresentation.KEY})
                Next
            End If
        Next
        Return lLines
    End Function

    Private Sub BuildGrid()
        ' Only visible tuples become grid rows and columns.
        Dim lRows As List(Of Integer) = Enumerable.Range(0, RowTuples.Count).Where(Function(r) RowTuples(r).Visible).ToList
        Dim lColumns As List(Of Integer) = Enumerable.Range(0, ColumnTuples.Count).Where(Function(c) ColumnTuples(c).Visible).ToList
        ' Without filtered facts or visible tuples the grid is empty, with no data origin.
        If pFacts.Count = 0 OrElse lRows.Count = 0 OrElse lColumns.Count = 0 Then
            pGrid = New BExGrid(Me, 0, 0, New Point(-1, -1))
            Return
        End If
        Dim lLeadColumns As List(Of LeadLine) = LeadLines(RowDimensions, True)
        Dim lLeadRows As List(Of LeadLine) = LeadLines(ColumnDimensions, False)
        Dim lFirstX As Integer = lLeadColumns.Count
        ' When the rows have dimensions there is always at least one lead row, since their
        ' captions go in the last lead row. Example: rows only, no column dimensions, give one
        ' lead row.
        Dim lFirstY As Integer = If(RowDimensions.Count > 0, Math.Max(1, lLeadRows.Count), lLeadRows.Count)
        ' The data area starts at (lFirstX, lFirstY), after the lead columns and lead rows.
        pGrid = New BExGrid(Me, lFirstX + lColumns.Count, lFirstY + lRows.Count, New Point(lFirstX, lFirstY))
        Dim lKeyFigures As BExDimension = pRequest.Dimensions.GetKeyfigureDimension
        ' Position of the structure among the column dimensions, -1 when it is not on the columns.
        Dim lStructureOnColumns As Integer = ColumnDimensions.FindIndex(Function(d) d.IsStructure)

        For lX As Integer = 0 To lFirstX - 1
            Dim lDimension As BExDimension = RowDimensions(lLeadColumns(lX).DimensionIndex)
            pGrid.ColumnContexts.Add(New BExGrid.BExColumnContext(If(lDimension.IsStructure, BExGrid.BExColumnType.bexcolumnStructure, BExGrid.BExColumnType.bexcolumnDimension), lDimension, Nothing))
            ' Attribute lines get a column context but no axis index.
            If lLeadColumns(lX).Part <> "A" Then pGrid.ColumnIndices.Add(New BExGrid.BExAxisIndexDimension(lDimension, lX, Not lLeadColumns(lX).First, lLeadColumns(lX).Presentation))
        Next
        For lY As Integer = 0 To lLeadRows.Count - 1
            pGrid.RowIndices.Add(New BExGrid.BExAxisIndexDimension(ColumnDimensions(lLeadRows(lY).DimensionIndex), lY, Not lLeadRows(lY).First, lLeadRows(lY).Presentation))
        Next

        ' captions: row characteristics in the last lead row, column characteristics in the last lead column
        For lX As Integer = 0 To lFirstX - 1
            Dim lLine As LeadLine = lLeadColumns(lX)
            Dim lDimension As BExDimension = RowDimensions(lLine.DimensionIndex)
            ' Captions: an attribute's own text, the dimension's text on its first part, and blank
            ' for its further parts.
            Dim lText As String = If(lLine.Part = "A", lLine.Attribute.Text, If(lLine.First, lDimension.Text, ""))
            SetCaption(lX, lFirstY - 1, lDimension, lText)
            ' Characteristic captions carry a sort symbol whose type follows the part the line
            ' shows.
            If Not lDimension.IsStructure Then
                Select Case lLine.Part
                    Case "K" : pSymbols.Add(New BExSymbol(BExSymbol.SymbolType.HIE_SORT_KEY, lX, lFirstY - 1, BExDimension.BExAxis.ROW, "", lDimension.InfoObject, "", 0))
                    Case "T" : pSymbols.Add(New BExSymbol(BExSymbol.SymbolType.HIE_SORT_TXT, lX, lFirstY - 1, BExDimension.BExAxis.ROW, "", lDimension.InfoObject, "", 0))
                    Case "A" : pSymbols.Add(New BExSymbol(BExSymbol.SymbolType.NAV_ATTR_SORT_KEY, lX, lFirstY - 1, BExDimension.BExAxis.ROW, "", lDimension.InfoObject, lLine.Attribute.AttributeName, 0))
                End Select
            End If
        Next
        If lFirstX > 0 Then
            For lY As Integer = 0 To lLeadRows.Count - 1
                ' Column captions go on each dimension's first lead row in the last lead column,
                ' except in the last lead row when row dimensions use it for their own captions.
                If lLeadRows(lY).First AndAlso Not (RowDimensions.Count > 0 AndAlso lY = lFirstY - 1) Then
                    Dim lDimension As BExDimension = ColumnDimensions(lLeadRows(lY).DimensionIndex)
                    SetCaption(lFirstX - 1, lY, lDimension, lDimension.Text)
                End If
            Next
        End If

        ' column headers
        For lIndex As Integer = 0 To lColumns.Count - 1
            Dim lX As Integer = lFirstX + lIndex
            Dim lTuple As BExTuple = ColumnTuples(lColumns(lIndex))
            Dim lPrevious As BExTuple = If(lIndex > 0, ColumnTuples(lColumns(lIndex - 1)), Nothing)
            ' Maps the grid column back to its column tuple's index.
            pGrid.ColumnTupleOf(lX) = lColumns(lIndex)
            Dim lCell As BExCell = Nothing
            ' With the structure on the columns, each grid column carries the query cell of its
            ' structure member.
            If lStructureOnColumns >= 0 Then lCell = pRequest.Cells.QueryCell(lTuple.Keys(lStructureOnColumns))
            pGrid.ColumnContexts.Add(New BExGrid.BExColumnContext(BExGrid.BExColumnType.bexcolumnKeyFigure, Nothing, lCell))
            For lY As Integer = 0 To lLeadRows.Count - 1
                ' The previous visible column tuple allows repeated keys to be left blank.
                SetHeader(lX, lY, lLeadRows(lY), ColumnDimensions, lTuple, lPrevious, BExDimension.BExAxis.COLUMN)
            Next
        Next

        ' rows: lead cells, then data cells
        For lIndex As Integer = 0 To lRows.Count - 1
            Dim lY As Integer = lFirstY + lIndex
            Dim lTuple As BExTuple = RowTuples(lRows(lIndex))
            Dim lPrevious As BExTuple = If(lIndex > 0, RowTuples(lRows(lIndex - 1)), Nothing)
            ' Maps the grid row back to its row tuple's index.
            pGrid.RowTupleOf(lY) = lRows(lIndex)
            For lX As Integer = 0 To lFirstX - 1
                SetHeader(lX, lY, lLeadColumns(lX), RowDimensions, lTuple, lPrevious, BExDimension.BExAxis.ROW)
            Next
            For lColumnIndex As Integer = 0 To lColumns.Count - 1
                SetData(lFirstX + lColumnIndex, lY, lRows(lIndex), lColumns(lColumnIndex), lKeyFigures)
            Next
        Next
    End Sub

    Private Sub SetCaption(ByVal iX As Integer, ByVal iY As Integer, ByVal iDimension As BExDimension, ByVal iText As String)
        ' Caption cells are marked as structure or characteristic captions and are formatted as
        ' text.
        pGrid.Values(iX, iY) = iText
        pGrid.Types(iX, iY) = If(iDimension.IsStructure, BExGrid.BExCellType.CAPTION_STRUCTURE, BExGrid.BExCellType.CAPTION_VARIABLES)
        pGrid.Dimensions(iX, iY) = iDimension
        pFormats.Add("SAPBEXchaText", "", "T", iX, iY)
    End Sub

    ''' <summary>
    ''' A hierarchy node's lead cell when its node type has a presentation of its own: the node type's
    ''' parts fill the characteristic's lead lines in order, the last line takes the rest.
    ''' </summary>
    Private Shared Function NodeTypeText(ByVal iDimension As BExDimension, ByVal iKey As String, ByVal iLine As LeadLine, ByVal iText As String) As String
        ' Returns iText unchanged when the node is not found, its type is unknown or the type has
        ' no presentation of its own.
        Dim lNode As BExHierarchy.Node = iDimension.CurrentHierarchy.Find(iKey)
        Dim lNodeType As BExNodeType = If(lNode Is Nothing, Nothing, iDimension.NodeTypes.Item(lNode.Iobjnm))
        If lNodeType Is Nothing OrElse Not lNodeType.HasOwnPresentation Then Return iText
        ' Text nodes show their own text; other nodes take the characteristic's text of the node
        ' type's text type.
        Dim lText As String = If(lNode.Iobjnm = BExHierarchy.cTextNode, lNode.Text, iDimension.CharacteristicMembers.Text(iKey, lNodeType.TextType))
        Dim lParts As List(Of String) = BExDimension.Parts(lNodeType.Presentation).Select(Function(p) If(p = "K", iKey, lText)).ToList
        If iLine.Index >= lParts.Count Then Return ""
        ' Example: a characteristic with one lead line and a node type showing key and text gives
        ' "key text" on that line; a line beyond the node type's parts stays blank.
        Return If(iLine.Index < iLine.Count - 1, lParts(iLine.Index), String.Join(" ", lParts.Skip(iLine.Index)))
    End Function

    ''' <summary>A lead cell of a row or column tuple for one lead line.</summary>
    Private Sub SetHeader(ByVal iX As Integer, ByVal iY As Integer, ByVal iLine As LeadLine, ByVal iDimensions As List(Of BExDimension), ByVal iTuple As BExTuple, ByVal iPrevious As BExTuple, ByVal iAxis As BExDimension.BExAxis)
        Dim lIndex As Integer = iLine.DimensionIndex
        Dim lDimension As BExDimension = iDimensions(lIndex)
        Dim lKey As String = iTuple.Keys(lIndex)
        pGrid.Dimensions(iX, iY) = lDimension
        ' A Nothing key means the tuple sums over this dimension; only the first line of the
        ' dimension whose results it shows gets a caption, "Overall Result" for the axis's first
        ' dimension.
        If lKey Is Nothing Then
            If iLine.First AndAlso iTuple.ResultOf = lIndex Then
                pGrid.Values(iX, iY) = If(lIndex = 0, cOverallResult, cResult)
                pGrid.Types(iX, iY) = BExGrid.BExCellType.RESULT_MEMBER_TEXT
            End If
            ' Every line of a summed dimension takes the overall style when ResultOf is 0 and the
            ' aggregate style otherwise.
            pFormats.Add(If(iTuple.ResultOf = 0, "SAPBEXresItem", "SAPBEXaggItem"), "", "T", iX, iY)
            Return
        End If
        pGrid.Keys(iX, iY) = lKey
        ' A key repeats when the previous visible tuple has the same keys up to and including this
        ' dimension; structures never blank. Example: rows [a1,b1] then [a1,b2] leave A's cell
        ' empty in the second row.
        Dim lRepeated As Boolean = iPrevious IsNot Nothing AndAlso pRequest.Properties.SuppressRepeatedKeyValues AndAlso Not lDimension.IsStructure AndAlso _
            Enumerable.Range(0, lIndex + 1).All(Function(k) iPrevious.Keys(k) = iTuple.Keys(k))
        Dim lText As String
        Select Case iLine.Part
            Case "K" : lText = lKey
            Case "A" : lText = lDimension.CharacteristicMembers.AttributeValue(lKey, iLine.Attribute.AttributeName)
            Case Else : lText = lDimension.ValueText(lKey)
        End Select
        ' Hierarchy nodes may show the parts of their node type instead of the characteristic's;
        ' attribute lines are left as they are.
        If iLine.Part <> "A" AndAlso iTuple.Levels(lIndex) > 0 Then lText = NodeTypeText(lDimension, lKey, iLine, lText)
        pGrid.Values(iX, iY) = If(lRepeated, "", lText)
        Dim lStyle As String = If(iLine.Part = "A", "SAPBEXstdItemX", "SAPBEXstdItem")
        If lDimension.IsStructure Then
            pGrid.Types(iX, iY) = BExGrid.BExCellType.STRUCTURE_MEMBERS
            pGrid.QueryCells(iX, iY) = pRequest.Cells.QueryCell(lKey)
            ' Column headers of structure members outside results carry the key figure sort
            ' symbol.
            If iAxis = BExDimension.BExAxis.COLUMN AndAlso iTuple.ResultOf < 0 Then pSymbols.Add(New BExSymbol(BExSymbol.SymbolType.KEY_FIGURE_SORT, iX, iY, iAxis, "", lDimension.InfoObject, lKey, 0))
        ElseIf iTuple.Levels(lIndex) > 0 Then
            Dim lNode As BExHierarchy.Node = lDimension.CurrentHierarchy.Find(lKey)
            pGrid.NodeIobjnms(iX, iY) = lNode.Iobjnm
            ' TLevels is one below the node's level, and the level style is capped at 3. Example:
            ' a node of level 6 gets the level-3 style.
            pGrid.TLevels(iX, iY) = lNode.Level - 1
            pGrid.Types(iX, iY) = If(lNode.Children.Count > 0, BExGrid.BExCellType.DATACELL_HIERARCHY, BExGrid.BExCellType.DATACELL_HIERARCHYLEAF)
            If lNode.Children.Count > 0 Then
                lStyle = "SAPBEXHLevel" & CStr(Math.Min(lNode.Level - 1, 3))
                ' Only nodes with children get a symbol on their first line: expanded nodes (state
                ' 1) the positive one, collapsed nodes the negative one.
                If iLine.First Then pSymbols.Add(New BExSymbol(If(iTuple.NodeStates(lIndex) = 1, BExSymbol.SymbolType.HIERARCHY_POSITIVE_NODE, BExSymbol.SymbolType.HIERARCHY_NEGATIVE_NODE), iX, iY, iAxis, lKey, lKey, "", lNode.Level))
            End If
        Else
            ' Flat values are typed KEY on key lines and as hierarchy leaves on text lines.
            pGrid.Types(iX, iY) = If(iLine.Part = "K", BExGrid.BExCellType.KEY, BExGrid.BExCellType.DATACELL_HIERARCHYLEAF)
        End If
        pFormats.Add(lStyle, "", "T", iX, iY)
    End Sub

    Private Sub SetData(ByVal iX As Integer, ByVal iY As Integer, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iKeyFigures As BExDimension)
        Dim lCell As BExDataCell = DataCells(iRow, iColumn)
        ' Values are divided by 10 to the scaling factor. Example: a factor of 3 shows 12500 as
        ' 12.5; empty values are shown as an empty string.
        Dim lScaling As Double = Math.Pow(10, lCell.Cell.ScalingFactor)
        pGrid.Values(iX, iY) = If(lCell.Value.HasValue, CObj(lCell.Value.Value / lScaling), CObj(""))
        pGrid.Types(iX, iY) = BExGrid.BExCellType.DATACELL
        pGrid.Dimensions(iX, iY) = iKeyFigures
        pGrid.QueryCells(iX, iY) = lCell.Cell
        pGrid.IsResult(iX, iY) = lCell.IsResult
        pGrid.InputReady(iX, iY) = CellInputReady(lCell)
        ' A cell is in the overall result when its row or its column tuple has ResultOf 0.
        Dim lOverall As Boolean = RowTuples(iRow).ResultOf = 0 OrElse ColumnTuples(iColumn).ResultOf = 0
        Dim lStyle As String = If(lOverall, "SAPBEXresData", If(lCell.IsResult, "SAPBEXaggData", "SAPBEXstdData"))
        If lCell.Cell.Emphasis Then lStyle &= "Emph"
        ' Style precedence: input-ready overrides an exception, which overrides the result and
        ' emphasis style; the exception style is named after the alert level's enum name.
        If lCell.AlertLevel > 0 Then lStyle = "SAPBEXexc" & [Enum].GetName(GetType(BExDataCell.BExAlertLevel), lCell.AlertLevel)
        If pGrid.InputReady(iX, iY) Then lStyle = "SAPBEXinputData"
        Dim lPrecision As Integer = lCell.Cell.Precision
        ' The precision sets the decimals of the number format. Example: 2 gives "#,##0.00" and 0
        ' gives "#,##0".
        pFormats.Add(lStyle, If(lPrecision > 0, "#,##0." & New String("0"c, lPrecision), "#,##0"), "N", iX, iY)
    End Sub
#End Region

#Region "Text elements"
    ''' <summary>
    ''' Runs only when an InfoProvider is set; reads the query definition's attributes, the
    ''' request's texts and the connection's user.
    ''' </summary>
    Private Sub BuildTextElements()
        Dim lDefinition As Xml.XmlElement = pRequest.Definition
        Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
        Dim lGeneral As BExTextElement.BExSymbolType = BExTextElement.BExSymbolType.General
        pTextElements.Add("AUTHOR", "Author", lDefinition.GetAttribute("AUTHOR"), lGeneral)
        pTextElements.Add("MODUSER", "Last Changed By", lDefinition.GetAttribute("MODUSER"), lGeneral)
        pTextElements.Add("INFOCUBE", "InfoProvider", pRequest.InfoCubeText, lGeneral)
        pTextElements.Add("REPTNAME", "Query Technical Name", pRequest.Query, lGeneral)
        pTextElements.Add("REPTXTLG", "Query Description", pRequest.QueryText, lGeneral)
        ' The key date and the refresh time are taken from the local clock when the result is
        ' built.
        pTextElements.Add("SRDATE", "Key Date", Date.Today.ToShortDateString, lGeneral)
        pTextElements.Add("MODTIME", "Changed At", lDefinition.GetAttribute("MODTIME"), lGeneral)
        ' The current user is blank when there is no connection.
        pTextElements.Add("SYUSER", "Current User", If(lConnection Is Nothing, "", lConnection.BWUser), lGeneral)
        pTextElements.Add("SYUZEIT", "Last Refreshed", Date.Now.ToString, lGeneral)
        pTextElements.Add("ROLLUPTIME", "Status of Data", pRequest.InfoProvider.GetAttribute("LOADTIME"), lGeneral)
        For Each lDimension As BExDimension In pRequest.Dimensions
            ' One element for each dimension with filters, holding the text of its first filter.
            If lDimension.Filters.Count > 0 Then pTextElements.Add(lDimension.InfoObject, lDimension.Text, lDimension.GetFilterText(0), BExTextElement.BExSymbolType.NotDefined)
        Next
        ' Each variable of the query twice: its values as texts (VARIABLE_) and as keys (VARVALUE_).
        For Each lElement As Xml.XmlElement In lDefinition.SelectNodes("VARIABLE")
            ' The variable is looked up by the definition's VNAM and its values are read as texts
            ' of the characteristic it belongs to.
            Dim lVariable As variables.BExVariable = CType(pRequest.DataProvider.VariableContainer.SingleVariables(lElement.GetAttribute("VNAM")), variables.BExVariable)
            Dim lDimension As BExDimension = pRequest.Dimensions(lVariable.InfoObject)
            ' Each range appears as "low - high", or as its low value alone when it has no high
            ' value, with ranges separated by "; ".
            pTextElements.Add("VARIABLE_" & lVariable.Name, lVariable.Text, String.Join("; ", lVariable.Values.Select(Function(l) lDimension.ValueText(l.LowExt) & If(l.HighExt = "", "", " - " & lDimension.ValueText(l.HighExt)))), BExTextElement.BExSymbolType.NotDefined, BExTextElement.BExValueType.Variables)
            pTextElements.Add("VARVALUE_" & lVariable.Name, lVariable.Text, String.Join("; ", lVariable.Values.Select(Function(l) l.LowExt & If(l.HighExt = "", "", " - " & l.HighExt))), BExTextElement.BExSymbolType.NotDefined, BExTextElement.BExValueType.Variable_values)
        Next
    End Sub
#End Region

End Class
