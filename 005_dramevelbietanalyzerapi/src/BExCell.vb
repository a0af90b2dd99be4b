''' <summary>
''' The settings of the data cells of one structure member (or of the intersection of two):
''' highlighting, scaling, decimals, local calculations and the sort by its values.
''' </summary>
Public Class BExCell

    Public Enum BExDirectionForCalculation
        BExCellLcDall = 0
        BExCellLcDsp = 1
        BExCellLcDzs = 2
    End Enum

    Public Enum BExLocalAggregation
        BExAggregationUndefined = 0
        BExAggregationSummation = 1
        BExAggregationSummationOfRoundedValues = 2
        BExAggregationMaximum = 3
        BExAggregationMinimum = 4
        BExAggregationCount = 5
        BExAggregationNonzeroCount = 6
        BExAggregationAverageResult = 7
        BExAggregationAverageNozeroResult = 8
        BExAggregationFirst = 9
        BExAggregationLast = 10
        BExAggregationStandardDeviation = 11
        BExAggregationVariance = 12
        BExAggregationSuppression = 13
    End Enum

    Public Enum BExPerCentLevel
        BExCELL_LC_SUP = 0
        BExCELL_LC_CUMNV = 1
        BExCELL_LC_CUMVC = 2
        BExCELL_LC_CUMCS = 3
        BExCELL_LC_CUMZS = 4
        BExCELL_LC_CUMMX = 5
        BExCELL_LIST_MIN = 6
        BExCELL_LC_CUR = 7
        BExCELL_LIST_CUR = 8
        BExCELL_LC_CUM = 9
        BExCELL_LC_MESS = 10
        BExCELL_LC_RK = 11
        BExCELL_LC_RKO = 12
    End Enum

    Public Enum BExSortType
        BExCellSortNone = 0
        BExCellSortA = 1
        BExCellSortD = 2
    End Enum

    Private pCells As BExCells
    Private pEltuid1 As String
    Private pEltuid2 As String
    ''' <summary>
    ''' Nothing means the cell has no setting of its own, and the getters then fall back to the
    ''' members. SetValueProperties fills all three at once, and nothing here sets them back to
    ''' Nothing.
    ''' </summary>
    Private pEmphasis As Boolean?
    Private pScalingFactor As Integer?
    Private pPrecision As Integer?
    Private pApplyToResults As Boolean
    Private pCumulate As Boolean
    ''' <summary>
    ''' Until SetListCalculation runs, the defaults are percent level SUP, undefined aggregation and
    ''' calculation along all (DALL), with no cumulation and no application to results.
    ''' </summary>
    Private pPerCentLevel As BExPerCentLevel = BExPerCentLevel.BExCELL_LC_SUP
    Private pLocalAggregation As BExLocalAggregation = BExLocalAggregation.BExAggregationUndefined
    Private pDirection As BExDirectionForCalculation = BExDirectionForCalculation.BExCellLcDall

    Friend Sub New(ByVal iCells As BExCells, ByVal iEltuid1 As String, ByVal iEltuid2 As String)
        pCells = iCells
        pEltuid1 = iEltuid1
        ' Nothing becomes "", so QueryCell finds this cell again for either form and MemberOf
        ' treats "" as having no second member.
        pEltuid2 = If(iEltuid2, "")
    End Sub

    Public ReadOnly Property Cells As BExCells
        Get
            Return pCells
        End Get
    End Property

    Public ReadOnly Property Eltuid1 As String
        Get
            Return pEltuid1
        End Get
    End Property

    Public ReadOnly Property Eltuid2 As String
        Get
            Return pEltuid2
        End Get
    End Property

    Public ReadOnly Property Member1 As BExMember
        Get
            Return MemberOf(pCells.Request.Dimensions.Structure1, pEltuid1)
        End Get
    End Property

    Public ReadOnly Property Member2 As BExMember
        Get
            Return MemberOf(pCells.Request.Dimensions.Structure2, pEltuid2)
        End Get
    End Property

    Private Shared Function MemberOf(ByVal iStructure As BExDimension, ByVal iEltuid As String) As BExMember
        ' A missing structure or an empty key gives Nothing without touching Members. A cell of a
        ' single structure member therefore has Member2 = Nothing.
        If iStructure Is Nothing OrElse iEltuid = "" Then Return Nothing
        Return iStructure.Members.Item(iEltuid)
    End Function

    Public ReadOnly Property Text As String
        Get
            Dim lTexts As New List(Of String)
            If Member1 IsNot Nothing Then lTexts.Add(Member1.Text)
            If Member2 IsNot Nothing Then lTexts.Add(Member2.Text)
            ' Only the present members' texts are joined: members "Revenue" and "Plan" give
            ' "Revenue / Plan", one member gives just its text, and none gives "".
            Return String.Join(" / ", lTexts)
        End Get
    End Property

    Public ReadOnly Property Emphasis As Boolean
        Get
            If pEmphasis.HasValue Then Return pEmphasis.Value
            ' Without an override, the cell is emphasized when either of its members is.
            Return (Member1 IsNot Nothing AndAlso Member1.pEmphasis) OrElse (Member2 IsNot Nothing AndAlso Member2.pEmphasis)
        End Get
    End Property

    ''' <summary>Values are shown divided by 10 to this power.</summary>
    Public ReadOnly Property ScalingFactor As Integer
        Get
            If pScalingFactor.HasValue Then Return pScalingFactor.Value
            ' Without an override, the larger of the members' factors is used, and an absent
            ' member counts as 0: factors 3 and 6 give 6, and a single member with -2 gives 0.
            Return Math.Max(If(Member1 Is Nothing, 0, Member1.pScalingFactor), If(Member2 Is Nothing, 0, Member2.pScalingFactor))
        End Get
    End Property

    ''' <summary>Decimal places: the cell's, else its members', else the key figure's.</summary>
    Public ReadOnly Property Precision As Integer
        Get
            If pPrecision.HasValue Then Return pPrecision.Value
            ' The first member with a non-negative precision wins, Member1 before Member2. A
            ' negative member precision counts as unset.
            For Each lMember As BExMember In {Member1, Member2}
                If lMember IsNot Nothing AndAlso lMember.pPrecision >= 0 Then Return lMember.pPrecision
            Next
            ' Next comes the DECIMALS attribute of each member's key figure element, in the same
            ' order. CInt throws when that attribute is not numeric.
            For Each lMember As BExMember In {Member1, Member2}
                If lMember Is Nothing Then Continue For
                Dim lKeyFigure As Xml.XmlElement = pCells.Request.KeyFigure(lMember.pKeyFigure)
                If lKeyFigure IsNot Nothing AndAlso lKeyFigure.HasAttribute("DECIMALS") Then Return CInt(lKeyFigure.GetAttribute("DECIMALS"))
            Next
            ' With no cell, member or key figure setting, 2 decimals are shown.
            Return 2
        End Get
    End Property

    Public Sub SetValueProperties(ByVal iEmphasis As Boolean, ByVal iScalingFactor As Integer, ByVal iPrecision As Integer)
        pEmphasis = iEmphasis
        pScalingFactor = iScalingFactor
        pPrecision = iPrecision
        ' Once set, these overrides win over the member settings in Emphasis, ScalingFactor and
        ' Precision.
        pCells.Request.Invalidate()
    End Sub

    Public ReadOnly Property ApplyToResults As Boolean
        Get
            Return pApplyToResults
        End Get
    End Property

    Public ReadOnly Property Cumulate As Boolean
        Get
            Return pCumulate
        End Get
    End Property

    Public ReadOnly Property PerCentLevel As BExPerCentLevel
        Get
            Return pPerCentLevel
        End Get
    End Property

    Public ReadOnly Property LocalAggregation As BExLocalAggregation
        Get
            Return pLocalAggregation
        End Get
    End Property

    Public ReadOnly Property DirectionForCalculation As BExDirectionForCalculation
        Get
            Return pDirection
        End Get
    End Property

    ''' <summary>
    ''' Local calculations on the shown values: single values calculated as iPerCentLevel (also on
    ''' results with iApplyToResults), cumulated with iCumulate, results calculated as
    ''' iLocalAggregation, along iDirection.
    ''' </summary>
    Public Sub SetListCalculation(ByVal iApplyToResults As Boolean, ByVal iCumulate As Boolean, ByVal iPerCentLevel As BExPerCentLevel, ByVal iLocalAggregation As BExLocalAggregation, ByVal iDirection As BExDirectionForCalculation)
        pApplyToResults = iApplyToResults
        pCumulate = iCumulate
        pPerCentLevel = iPerCentLevel
        pLocalAggregation = iLocalAggregation
        pDirection = iDirection
        ' Invalidating the request makes the result be computed again with the new local
        ' calculation.
        pCells.Request.Invalidate()
    End Sub

    ''' <summary>Sorts the values of the axis opposite to the structure by this cell's values.</summary>
    Public Sub Sort(ByVal iDirection As BExDimension.BExSortDirection)
        ' The sort is held by the collection, so the request has at most one sort cell; sorting by
        ' another cell replaces this one.
        pCells.SetSort(Me, iDirection)
    End Sub

    Public ReadOnly Property FlatSortType As BExSortType
        Get
            ' A cell that is not the collection's sort cell reports no sort. Any direction other
            ' than descending reports ascending.
            If pCells.SortCell IsNot Me Then Return BExSortType.BExCellSortNone
            Return If(pCells.SortDirection = BExDimension.BExSortDirection.descending, BExSortType.BExCellSortD, BExSortType.BExCellSortA)
        End Get
    End Property

End Class
