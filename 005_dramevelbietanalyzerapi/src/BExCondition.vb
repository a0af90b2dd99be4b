Imports System.Xml

''' <summary>
''' A condition of a request: lines (BExFactors) on a structure member's value - thresholds, ranges,
''' deviations from the mean, top or bottom N - and the characteristics it applies to. Applied to
''' a result it hides the tuples of the characteristic values (with their results) that fail a line.
''' </summary>
Public Class BExCondition

    Public Enum BExConditionState
        Inactive = 0
        Active = 1
        ConditionActive = Active
        cActive = Active
        DoesNotApply = 2
    End Enum

    Public ReadOnly Property Request As BExRequest
    Public ReadOnly Property ElementUId As String
    ''' <summary>True for a condition of the query definition (it can be switched, not changed).</summary>
    Public ReadOnly Property [Static] As Boolean
    Public ReadOnly Property Characteristics As BExConditionCharacteristics
    Public ReadOnly Property Factors As New BExFactors
    Private pActive As Boolean
    Private pApplies As Boolean = True
    Public Property Text As String = ""

    Friend Sub New(ByVal iRequest As BExRequest, ByVal iElementUId As String, ByVal iStatic As Boolean)
        Request = iRequest
        ElementUId = iElementUId
        [Static] = iStatic
        Characteristics = New BExConditionCharacteristics(iRequest)
    End Sub

    ''' <summary>Active, Inactive, or DoesNotApply when it is on but the drilldown lacks its characteristics.</summary>
    Public Property Active As BExConditionState
        Get
            If Not pActive Then Return BExConditionState.Inactive
            Return If(pApplies, BExConditionState.Active, BExConditionState.DoesNotApply)
        End Get
        Set(ByVal value As BExConditionState)
            pActive = value <> BExConditionState.Inactive
        End Set
    End Property

    Public Sub SetActive(ByVal iActive As Boolean)
        pActive = iActive
        Request.Invalidate()
    End Sub

    ''' <summary>Takes the changed definition into the request: the result is computed with it again.</summary>
    Public Sub UpdateToServer()
        Request.Invalidate()
    End Sub

#Region "Definition"
    ''' <summary>Reads a CONDITION element: ID, TEXT, ACTIVE, CHARS and FACTOR lines (MEMBER1, MEMBER2, OPT, LOW, HIGH).</summary>
    Friend Shared Function FromXml(ByVal iRequest As BExRequest, ByVal iElement As XmlElement, ByVal iStatic As Boolean) As BExCondition
        Dim lCondition As New BExCondition(iRequest, iElement.GetAttribute("ID"), iStatic)
        lCondition.Text = iElement.GetAttribute("TEXT")
        lCondition.pActive = iElement.GetAttribute("ACTIVE") = "X"
        For Each lName As String In iElement.GetAttribute("CHARS").Split(","c)
            lCondition.Characteristics.NewCharacteristic(lName)
        Next
        For Each lFactor As XmlElement In iElement.SelectNodes("FACTOR")
            lCondition.Factors.NewFactor(FindMember(iRequest, lFactor.GetAttribute("MEMBER1")), FindMember(iRequest, lFactor.GetAttribute("MEMBER2")), _
                CType([Enum].Parse(GetType(BExFactor.BExFactorOperator), lFactor.GetAttribute("OPT"), True), BExFactor.BExFactorOperator), _
                BExFactor.BExFactorSign.Default, lFactor.GetAttribute("LOW"), "", "", lFactor.GetAttribute("HIGH"))
        Next
        Return lCondition
    End Function

    ''' <summary>The structure member with an ElementUID (Nothing for "").</summary>
    Private Shared Function FindMember(ByVal iRequest As BExRequest, ByVal iElementUID As String) As BExMember
        For Each lDimension As BExDimension In iRequest.Dimensions
            If lDimension.IsStructure AndAlso iElementUID <> "" AndAlso lDimension.Members(iElementUID) IsNot Nothing Then Return lDimension.Members(iElementUID)
        Next
        Return Nothing
    End Function

    Friend Function ToXml() As XmlElement
        Dim lElement As XmlElement = New XmlDocument().CreateElement("CONDITION")
        lElement.SetAttribute("ID", ElementUId)
        lElement.SetAttribute("TEXT", Text)
        lElement.SetAttribute("ACTIVE", If(pActive, "X", ""))
        lElement.SetAttribute("CHARS", String.Join(",", Characteristics.List.Select(Function(c) c.Name)))
        For Each lFactor As BExFactor In Factors
            Dim lLine As XmlElement = lElement.OwnerDocument.CreateElement("FACTOR")
            lLine.SetAttribute("MEMBER1", If(lFactor.Member1 Is Nothing, "", lFactor.Member1.ElementUID))
            lLine.SetAttribute("MEMBER2", If(lFactor.Member2 Is Nothing, "", lFactor.Member2.ElementUID))
            lLine.SetAttribute("OPT", lFactor.Operator.ToString)
            lLine.SetAttribute("LOW", lFactor.Low)
            lLine.SetAttribute("HIGH", lFactor.High)
            lElement.AppendChild(lLine)
        Next
        Return lElement
    End Function
#End Region

#Region "Result"
    ''' <summary>A number as the condition dialog stores it.</summary>
    Friend Shared Function Number(ByVal iText As String) As Double
        Dim lValue As Double
        If Not Double.TryParse(iText, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lValue) Then Double.TryParse(iText, lValue)
        Return lValue
    End Function

    ''' <summary>
    ''' Hides the tuples whose characteristic values fail a line. The values are grouped by the
    ''' characteristics the condition applies to, on the axis without the line's structure (or the
    ''' axis of the assigned characteristics); each group's value is the line's member over its facts.
    ''' </summary>
    Friend Sub Apply(ByVal iResult As BExResult)
        pApplies = False
        If Factors.Count = 0 OrElse Characteristics.Count = 0 Then Return
        Dim lFirst As BExFactor = Factors.Cast(Of BExFactor).First
        Dim lKind As BExConditionCharacteristic.BExConditionInfoObject = Characteristics.List(0).InfoObject
        Dim lOnRows As Boolean
        Select Case lKind
            Case BExConditionCharacteristic.BExConditionInfoObject.MostDetailedRows : lOnRows = True
            Case BExConditionCharacteristic.BExConditionInfoObject.MostDetailedColumns : lOnRows = False
            Case BExConditionCharacteristic.BExConditionInfoObject.Assigned : lOnRows = iResult.RowDimensions.Contains(Characteristics.List(0).Dimension)
            Case Else : lOnRows = lFirst.Member1 Is Nothing OrElse Not iResult.RowDimensions.Contains(lFirst.Member1.Members.Dimension)
        End Select
        Dim lDimensions As List(Of BExDimension) = If(lOnRows, iResult.RowDimensions, iResult.ColumnDimensions)
        Dim lTuples As List(Of BExResult.BExTuple) = If(lOnRows, iResult.RowTuples, iResult.ColumnTuples)
        Dim lIndexes As List(Of Integer)
        If lKind = BExConditionCharacteristic.BExConditionInfoObject.Assigned Then
            lIndexes = Characteristics.List.Select(Function(c) lDimensions.IndexOf(c.Dimension)).ToList
            If lIndexes.Contains(-1) Then Return
        Else
            lIndexes = Enumerable.Range(0, lDimensions.Count).Where(Function(i) Not lDimensions(i).IsStructure).ToList
        End If
        If lIndexes.Count = 0 Then Return
        pApplies = True
        Dim lGroups As New Dictionary(Of String, SortedSet(Of Integer))
        For Each lTuple As BExResult.BExTuple In lTuples
            Dim lKey As String = GroupKey(lTuple, lIndexes)
            If lKey Is Nothing Then Continue For
            If Not lGroups.ContainsKey(lKey) Then lGroups(lKey) = New SortedSet(Of Integer)
            lGroups(lKey).UnionWith(lTuple.Facts)
        Next
        Dim lPassing As New HashSet(Of String)(lGroups.Keys)
        For Each lFactor As BExFactor In Factors
            Dim lMember As BExMember = If(lFactor.Member1 IsNot Nothing AndAlso lFactor.Member1.pKeyFigure = "" AndAlso lFactor.Member1.pTerm Is Nothing AndAlso lFactor.Member2 IsNot Nothing, lFactor.Member2, If(lFactor.Member1, lFactor.Member2))
            If lMember Is Nothing Then Continue For
            Dim lValues As New Dictionary(Of String, Double)
            For Each lGroup As KeyValuePair(Of String, SortedSet(Of Integer)) In lGroups
                Dim lValue As Double? = iResult.MemberValue(lMember, lGroup.Value.ToList)
                If lValue.HasValue Then lValues(lGroup.Key) = lValue.Value
            Next
            lPassing.IntersectWith(Passing(lFactor, lValues))
        Next
        For Each lTuple As BExResult.BExTuple In lTuples
            Dim lKey As String = GroupKey(lTuple, lIndexes)
            If lKey IsNot Nothing AndAlso Not lPassing.Contains(lKey) Then lTuple.Visible = False
        Next
    End Sub

    ''' <summary>The tuple's values of the grouping characteristics; Nothing when it sums over one of them.</summary>
    Private Shared Function GroupKey(ByVal iTuple As BExResult.BExTuple, ByVal iIndexes As List(Of Integer)) As String
        If iIndexes.Any(Function(i) iTuple.Keys(i) Is Nothing) Then Return Nothing
        Return String.Join(vbTab, iIndexes.Select(Function(i) iTuple.Keys(i)))
    End Function

    ''' <summary>The groups whose value passes a line.</summary>
    Private Shared Function Passing(ByVal iFactor As BExFactor, ByVal iValues As Dictionary(Of String, Double)) As IEnumerable(Of String)
        Dim lLow As Double = Number(iFactor.Low)
        Dim lHigh As Double = Number(iFactor.High)
        Dim lMean As Double = If(iValues.Count = 0, 0, iValues.Values.Average)
        Dim lDeviation As Double = If(iValues.Count = 0, 0, Math.Sqrt(iValues.Values.Select(Function(v) (v - lMean) ^ 2).Average))
        Select Case iFactor.Operator
            Case BExFactor.BExFactorOperator.TopN
                Return iValues.OrderByDescending(Function(p) p.Value).Take(CInt(lLow)).Select(Function(p) p.Key)
            Case BExFactor.BExFactorOperator.BottomN
                Return iValues.OrderBy(Function(p) p.Value).Take(CInt(lLow)).Select(Function(p) p.Key)
        End Select
        Dim lTest As Func(Of Double, Boolean)
        Select Case iFactor.Operator
            Case BExFactor.BExFactorOperator.cCOEQ : lTest = Function(v) v = lLow
            Case BExFactor.BExFactorOperator.cCONE : lTest = Function(v) v <> lLow
            Case BExFactor.BExFactorOperator.cCOLT : lTest = Function(v) v < lLow
            Case BExFactor.BExFactorOperator.cCOLE : lTest = Function(v) v <= lLow
            Case BExFactor.BExFactorOperator.cCOGT : lTest = Function(v) v > lLow
            Case BExFactor.BExFactorOperator.cCOGE : lTest = Function(v) v >= lLow
            Case BExFactor.BExFactorOperator.Range : lTest = Function(v) v >= lLow AndAlso v <= lHigh
            Case BExFactor.BExFactorOperator.Group : lTest = Function(v) v < lLow OrElse v > lHigh
            ' Deviation from the mean by more than Low percent of the mean; above it; below it; by more than Low percent of the standard deviation.
            Case BExFactor.BExFactorOperator.cCOabweich : lTest = Function(v) Math.Abs(v - lMean) > Math.Abs(lMean) * lLow / 100
            Case BExFactor.BExFactorOperator.cCOPerOref : lTest = Function(v) v > lMean + Math.Abs(lMean) * lLow / 100
            Case BExFactor.BExFactorOperator.cCOPerVref : lTest = Function(v) v < lMean - Math.Abs(lMean) * lLow / 100
            Case Else : lTest = Function(v) Math.Abs(v - lMean) > lDeviation * lLow / 100
        End Select
        Return iValues.Where(Function(p) lTest(p.Value)).Select(Function(p) p.Key)
    End Function
#End Region

End Class
