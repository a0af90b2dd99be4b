Imports System.Xml

''' <summary>
''' An exception of a request: data cells of the definition's structure members (or ALL) whose
''' value lies in a term's range get the term's alert level, restricted by characteristics
''' (totals only, a fixed value) and, with ApplyToResultsOnly, to results cells.
''' </summary>
Public Class BExException

    Public Enum BExExceptionState
        Deactivated = 0
        Activated = 1
    End Enum

    Public ReadOnly Property Request As BExRequest
    Public ReadOnly Property ElementUId As String
    ''' <summary>
    ''' Set only by the constructor, from the iStatic argument that FromXml passes through.
    ''' </summary>
    Public ReadOnly Property [Static] As Boolean
    ''' <summary>
    ''' Both collections are created with the exception and cannot be replaced. FromXml fills them
    ''' through NewExceptionTerm and NewCharRestriction.
    ''' </summary>
    Public ReadOnly Property Terms As New BExExceptionTerms
    Public ReadOnly Property Restrictions As New BExCharacteristicRestrictions
    Public Property Text As String = ""
    Public Property Active As Boolean
    Public Property ApplyToResultsOnly As Boolean
    ''' <summary>The add-in colours such an exception itself after the list calculation (BExItemGrid), the engine does not.</summary>
    Public Property ExceptionAfterListCalc As Boolean
    ''' <summary>
    ''' AlertLevel treats an empty value or "ALL" as matching every cell. Any other value must equal
    ''' the cell's Eltuid1 (for DefinitionStructure2, its Eltuid2).
    ''' </summary>
    Public Property DefinitionStructure1 As String = ""
    Public Property DefinitionStructure2 As String = ""

    Friend Sub New(ByVal iRequest As BExRequest, ByVal iElementUId As String, ByVal iStatic As Boolean)
        Request = iRequest
        ElementUId = iElementUId
        [Static] = iStatic
    End Sub

    ''' <summary>
    ''' Returns the same flag as ApplyToResultsOnly.
    ''' </summary>
    Public ReadOnly Property NotAppliesToDataCells As Boolean
        Get
            Return ApplyToResultsOnly
        End Get
    End Property

    ''' <summary>
    ''' The exception as lines: the structure lines (InfoObject 1STRUC, Low the defining member, High
    ''' ALL: the cells it colours; index 2 holds the second structure's) and then one line per term.
    ''' </summary>
    Public ReadOnly Property Factors As BExFactors
        Get
            Dim lFactors As New BExFactors
            ' The first line always describes structure 1, whether or not the request has
            ' structures.
            lFactors.NewFactor(Nothing, Nothing, BExFactor.BExFactorOperator.Range, BExFactor.BExFactorSign.Default, DefinitionStructure1, "", "", "ALL", "", "1STRUC")
            If Request.Dimensions.Structure2 IsNot Nothing Then
                ' The loop runs twice, so the second structure's line is written at both index 1
                ' and index 2.
                For lIndex As Integer = 1 To 2
                    lFactors.NewFactor(Nothing, Nothing, BExFactor.BExFactorOperator.Range, BExFactor.BExFactorSign.Default, DefinitionStructure2, "", "", "ALL", "", "1STRUC")
                Next
            End If
            For Each lTerm As BExExceptionTerm In Terms
                Dim lOperator As BExFactor.BExFactorOperator = BExFactor.BExFactorOperator.Range
                ' A term without High becomes a one-sided comparison on Low. BetweenExcluding
                ' becomes cCOGT and every other operator becomes cCOGE. For example, Low 100 with
                ' an empty High under BetweenExcluding gives cCOGT 100. A term with High stays
                ' Range.
                If String.IsNullOrEmpty(lTerm.High) Then lOperator = If(lTerm.Operator = BExExceptionTerm.BExExcTermOperator.BetweenExcluding, BExFactor.BExFactorOperator.cCOGT, BExFactor.BExFactorOperator.cCOGE)
                lFactors.NewFactor(Nothing, Nothing, lOperator, BExFactor.BExFactorSign.Default, lTerm.Low, "", "", lTerm.High, lTerm.AlertLevel, "")
            Next
            Return lFactors
        End Get
    End Property

    Public Sub SetActive(ByVal iActive As Boolean)
        Active = iActive
        ' Setting Active alone does not invalidate the request; this method also invalidates it.
        Request.Invalidate()
    End Sub

    Public Sub UpdateToServer()
        ' Sends nothing itself; it only invalidates the request.
        Request.Invalidate()
    End Sub

#Region "Definition"
    ''' <summary>
    ''' Reads an EXCEPTION element: ID, TEXT, ACTIVE, STRUCTURE1, STRUCTURE2, AFTERLISTCALC,
    ''' RESULTSONLY, TERM lines (ALERTLEVEL, OPT, LOW, HIGH) and RESTRICTION lines (IOBJNM, OPT, VALUE).
    ''' </summary>
    Friend Shared Function FromXml(ByVal iRequest As BExRequest, ByVal iElement As XmlElement, ByVal iStatic As Boolean) As BExException
        ' GetAttribute returns an empty string for a missing attribute. A flag attribute is
        ' therefore true only when it reads exactly "X".
        Dim lException As New BExException(iRequest, iElement.GetAttribute("ID"), iStatic)
        lException.Text = iElement.GetAttribute("TEXT")
        lException.Active = iElement.GetAttribute("ACTIVE") = "X"
        lException.DefinitionStructure1 = iElement.GetAttribute("STRUCTURE1")
        lException.DefinitionStructure2 = iElement.GetAttribute("STRUCTURE2")
        lException.ExceptionAfterListCalc = iElement.GetAttribute("AFTERLISTCALC") = "X"
        lException.ApplyToResultsOnly = iElement.GetAttribute("RESULTSONLY") = "X"
        For Each lTerm As XmlElement In iElement.SelectNodes("TERM")
            ' Enum.Parse ignores case but throws on an empty or unknown OPT, which aborts reading
            ' the whole element.
            lException.Terms.NewExceptionTerm(lTerm.GetAttribute("ALERTLEVEL"), CType([Enum].Parse(GetType(BExExceptionTerm.BExExcTermOperator), lTerm.GetAttribute("OPT"), True), BExExceptionTerm.BExExcTermOperator), _
                lTerm.GetAttribute("LOW"), lTerm.GetAttribute("HIGH"))
        Next
        For Each lRestriction As XmlElement In iElement.SelectNodes("RESTRICTION")
            lException.Restrictions.NewCharRestriction(lRestriction.GetAttribute("IOBJNM"), CType([Enum].Parse(GetType(BExCharacteristicRestriction.BExChaRestrictionOperator), lRestriction.GetAttribute("OPT"), True), BExCharacteristicRestriction.BExChaRestrictionOperator), _
                lRestriction.GetAttribute("VALUE"))
        Next
        Return lException
    End Function

    Friend Function ToXml() As XmlElement
        ' The element belongs to a fresh XmlDocument, so a caller must import it before appending
        ' it to another document.
        Dim lElement As XmlElement = New XmlDocument().CreateElement("EXCEPTION")
        lElement.SetAttribute("ID", ElementUId)
        lElement.SetAttribute("TEXT", Text)
        ' Flags are written as "X" or "", the form FromXml reads back.
        lElement.SetAttribute("ACTIVE", If(Active, "X", ""))
        lElement.SetAttribute("STRUCTURE1", DefinitionStructure1)
        lElement.SetAttribute("STRUCTURE2", DefinitionStructure2)
        lElement.SetAttribute("AFTERLISTCALC", If(ExceptionAfterListCalc, "X", ""))
        lElement.SetAttribute("RESULTSONLY", If(ApplyToResultsOnly, "X", ""))
        For Each lTerm As BExExceptionTerm In Terms
            Dim lLine As XmlElement = lElement.OwnerDocument.CreateElement("TERM")
            lLine.SetAttribute("ALERTLEVEL", lTerm.AlertLevel)
            ' Operators are written by enum name, which FromXml's Enum.Parse accepts.
            lLine.SetAttribute("OPT", lTerm.Operator.ToString)
            lLine.SetAttribute("LOW", lTerm.Low)
            lLine.SetAttribute("HIGH", lTerm.High)
            lElement.AppendChild(lLine)
        Next
        For Each lRestriction As BExCharacteristicRestriction In Restrictions
            Dim lLine As XmlElement = lElement.OwnerDocument.CreateElement("RESTRICTION")
            lLine.SetAttribute("IOBJNM", lRestriction.Iobjnm)
            lLine.SetAttribute("OPT", lRestriction.Operator.ToString)
            lLine.SetAttribute("VALUE", lRestriction.ValueExt)
            lElement.AppendChild(lLine)
        Next
        Return lElement
    End Function
#End Region

    ''' <summary>The alert level the exception gives a data cell (row and column tuple index), 0 for none; the highest matching term wins.</summary>
    Friend Function AlertLevel(ByVal iResult As BExResult, ByVal iRow As Integer, ByVal iColumn As Integer) As Integer
        Dim lCell As BExDataCell = iResult.DataCells(iRow, iColumn)
        ' A cell without a value always gets 0. With ApplyToResultsOnly, so does any cell that is
        ' not a results cell.
        If Not lCell.Value.HasValue OrElse (ApplyToResultsOnly AndAlso Not lCell.IsResult) Then Return 0
        ' Without a Cell both element ids are empty, so only a structure definition of "" or "ALL"
        ' lets such a cell through.
        Dim lEltuid1 As String = If(lCell.Cell Is Nothing, "", lCell.Cell.Eltuid1)
        Dim lEltuid2 As String = If(lCell.Cell Is Nothing, "", lCell.Cell.Eltuid2)
        ' For example, DefinitionStructure1 "A1" and a cell Eltuid1 of "A2" give 0, while "ALL"
        ' passes any cell.
        If DefinitionStructure1 <> "" AndAlso DefinitionStructure1 <> "ALL" AndAlso DefinitionStructure1 <> lEltuid1 Then Return 0
        If DefinitionStructure2 <> "" AndAlso DefinitionStructure2 <> "ALL" AndAlso DefinitionStructure2 <> lEltuid2 Then Return 0
        For Each lRestriction As BExCharacteristicRestriction In Restrictions
            ' The restriction's characteristic is looked up on the rows first, using that row
            ' tuple's keys. It is then looked up on the columns with the column tuple's keys. If
            ' it is on neither axis, the restriction is ignored.
            Dim lIndex As Integer = iResult.RowDimensions.FindIndex(Function(d) d.InfoObject = lRestriction.Iobjnm)
            Dim lKeys() As String = iResult.RowTuples(iRow).Keys
            If lIndex < 0 Then
                lIndex = iResult.ColumnDimensions.FindIndex(Function(d) d.InfoObject = lRestriction.Iobjnm)
                lKeys = iResult.ColumnTuples(iColumn).Keys
            End If
            If lIndex < 0 Then Continue For
            ' TotalsOnly lets a cell through only where the tuple's key for that characteristic is
            ' Nothing. FixedValue lets it through only where the key equals ValueExt. Every
            ' restriction must pass.
            If lRestriction.Operator = BExCharacteristicRestriction.BExChaRestrictionOperator.TotalsOnly AndAlso lKeys(lIndex) IsNot Nothing Then Return 0
            If lRestriction.Operator = BExCharacteristicRestriction.BExChaRestrictionOperator.FixedValue AndAlso lKeys(lIndex) <> lRestriction.ValueExt Then Return 0
        Next
        ' Every term is tested and the largest alert level among those that hold is kept. For
        ' example, matching terms with levels 2 and 5 give 5, and no matching term gives 0.
        Dim lLevel As Integer = 0
        For Each lTerm As BExExceptionTerm In Terms
            If lTerm.Holds(lCell.Value.Value) Then lLevel = Math.Max(lLevel, CInt(BExCondition.Number(lTerm.AlertLevel)))
        Next
        Return lLevel
    End Function

End Class
