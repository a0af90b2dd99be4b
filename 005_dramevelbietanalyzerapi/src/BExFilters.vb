''' <summary>
''' The filter of one dimension: select-option lines (sign, operator, low, high). Without lines
''' every value passes; a value passes when an including line holds it (or there is none) and no
''' excluding line does. A line on a hierarchy node holds every leaf below the node.
''' </summary>
Public Class BExFilters
    Implements IEnumerable

    Public Enum BExSign
        SignI = 0
        INCL = 0
        cIncluding = 0
        SignE = 1
        EXC = 1
        cExcluding = 1
    End Enum

    Public Enum BExOperator
        OpEQ = 0
        OpBT = 1
        OpNE = 2
        OpGT = 3
        OpGE = 4
        OpLT = 5
        OpLE = 6
        OpCP = 7
    End Enum

    ''' <summary>One select-option line, in external (key) format. For a hierarchy node HighExt holds the node's InfoObject.</summary>
    Public Structure BExSelectOptionLine
        Public Property Sign As BExSign
        Public Property [Operator] As BExOperator
        Public Property LowExt As String
        Public Property HighExt As String
    End Structure

    ''' <summary>A value picked on the sheet: its key (or hierarchy node) and the InfoObject of the node.</summary>
    Public Structure BexFilterDescription
        Public Property Value As String
        Public Property NodeName As String
        Public Property Sign As BExSign
    End Structure

    Private pDimension As BExDimension
    Private pLines As New List(Of BExSelectOptionLine)

    Friend Sub New(ByVal iDimension As BExDimension)
        pDimension = iDimension
    End Sub

    Public ReadOnly Property Dimension As BExDimension
        Get
            Return pDimension
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return pLines.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As BExFilter
        Get
            Return New BExFilter(pLines(iIndex))
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pLines.Select(Function(l) New BExFilter(l)).ToList.GetEnumerator()
    End Function

    Friend ReadOnly Property Lines As List(Of BExSelectOptionLine)
        Get
            Return pLines
        End Get
    End Property

    ''' <summary>True when every line includes one single value.</summary>
    Public ReadOnly Property IsOnlySingleValues As Boolean
        Get
            Return pLines.All(Function(l) l.Sign = BExSign.SignI AndAlso l.Operator = BExOperator.OpEQ)
        End Get
    End Property

    Public Sub RemoveFilter()
        pLines.Clear()
        Changed()
    End Sub

    ''' <summary>Filters on one value (key); "!ALL" removes the filter, "!MUL_SEL" keeps the current multiple selection.</summary>
    Public Sub SetFilterValue(ByVal iValue As String)
        If iValue = "!MUL_SEL" Then Return
        pLines.Clear()
        If iValue <> "!ALL" Then pLines.Add(NewLine(BExSign.SignI, BExOperator.OpEQ, iValue, ""))
        Changed()
    End Sub

    ''' <summary>
    ''' Sets the filter to the values given: keys (strings), BexFilterDescription or
    ''' BExSelectOptionLine. With iExclude they are excluded; with iAdd they join the current lines.
    ''' </summary>
    Public Sub SetFilterValues(ByVal iValues As Object, ByVal iExclude As Boolean, ByVal iAdd As Boolean)
        If Not iAdd Then pLines.Clear()
        For Each lValue As Object In CType(iValues, IEnumerable)
            Dim lLine As BExSelectOptionLine
            If TypeOf lValue Is BExSelectOptionLine Then
                lLine = CType(lValue, BExSelectOptionLine)
            ElseIf TypeOf lValue Is BexFilterDescription Then
                Dim lDescription As BexFilterDescription = CType(lValue, BexFilterDescription)
                lLine = NewLine(lDescription.Sign, BExOperator.OpEQ, lDescription.Value, If(lDescription.NodeName, ""))
            Else
                lLine = NewLine(BExSign.SignI, BExOperator.OpEQ, CStr(lValue), "")
            End If
            If iExclude Then lLine.Sign = BExSign.SignE
            If Not pLines.Contains(lLine) Then pLines.Add(lLine)
        Next
        Changed()
    End Sub

    ''' <summary>Adds values to the filter; with iExclude they are excluded (values dragged out of the grid).</summary>
    Public Sub AddFilterValues(ByVal iValues As ICollection, ByVal iExclude As Boolean)
        SetFilterValues(iValues, iExclude, True)
    End Sub

    ''' <summary>
    ''' Sets the filter from values typed on the sheet: each is a key or a text of the characteristic,
    ''' "!v" excludes v, "a - b" is a range. With iExclude every value is excluded.
    ''' </summary>
    Public Sub SetFilterValuesExt(ByVal iValues As String(), ByVal iExclude As Boolean)
        pLines.Clear()
        For Each lText As String In iValues
            Dim lValue As String = lText.Trim
            If lValue = "" Then Continue For
            Dim lSign As BExSign = If(iExclude, BExSign.SignE, BExSign.SignI)
            If lValue.StartsWith("!") Then
                lSign = BExSign.SignE
                lValue = lValue.Substring(1).Trim
            End If
            Dim lRange As Integer = lValue.IndexOf(" - ")
            If lRange > 0 Then
                pLines.Add(NewLine(lSign, BExOperator.OpBT, ToKey(lValue.Substring(0, lRange).Trim), ToKey(lValue.Substring(lRange + 3).Trim)))
            Else
                pLines.Add(NewLine(lSign, BExOperator.OpEQ, ToKey(lValue), ""))
            End If
        Next
        Changed()
    End Sub

    ''' <summary>Lets the user select the filter values in the selector, starting from the current ones.</summary>
    Public Sub InvokeSelector()
        Dim lSelector As New selector.BExSelectorDialog.SelUIDialog(pDimension)
        If lSelector.ShowSelector Then SetFilterValues(lSelector.FilterLines, False, False)
    End Sub

    Friend Sub Changed()
        pDimension.Request.Invalidate()
    End Sub

    Private Function ToKey(ByVal iValue As String) As String
        Dim lKey As String = Nothing
        If pDimension.CharacteristicMembers.ResolveKey(iValue, lKey) = BExCharacteristicMembers.BExLookUp.cPosFiltered Then Return lKey
        Return iValue
    End Function

    Friend Shared Function NewLine(ByVal iSign As BExSign, ByVal iOperator As BExOperator, ByVal iLow As String, ByVal iHigh As String) As BExSelectOptionLine
        Dim lLine As New BExSelectOptionLine
        lLine.Sign = iSign
        lLine.Operator = iOperator
        lLine.LowExt = iLow
        lLine.HighExt = iHigh
        Return lLine
    End Function

    Friend Shared Function OperatorText(ByVal iOperator As BExOperator) As String
        Return {"=", "-", "<>", ">", ">=", "<", "<=", "*"}(iOperator)
    End Function

    ''' <summary>Whether a value passes lines (this filter's, or e.g. a variable's).</summary>
    Friend Function Passes(ByVal iKey As String, ByVal iLines As IEnumerable(Of BExSelectOptionLine)) As Boolean
        Dim lHasIncluding As Boolean = False
        Dim lIncluded As Boolean = False
        For Each lLine As BExSelectOptionLine In iLines
            If lLine.Sign = BExSign.SignI Then
                lHasIncluding = True
                If Not lIncluded AndAlso Holds(lLine, iKey) Then lIncluded = True
            ElseIf Holds(lLine, iKey) Then
                Return False
            End If
        Next
        Return lIncluded OrElse Not lHasIncluding
    End Function

    Friend Function Passes(ByVal iKey As String) As Boolean
        Return Passes(iKey, pLines)
    End Function

    Private Function Holds(ByVal iLine As BExSelectOptionLine, ByVal iKey As String) As Boolean
        Dim lHierarchy As BExHierarchy = pDimension.CurrentHierarchy
        Select Case iLine.Operator
            Case BExOperator.OpEQ
                If iKey = iLine.LowExt Then Return True
                Return lHierarchy IsNot Nothing AndAlso lHierarchy.IsBelow(iKey, iLine.LowExt)
            Case BExOperator.OpNE : Return iKey <> iLine.LowExt
            Case BExOperator.OpBT : Return Compare(iKey, iLine.LowExt) >= 0 AndAlso Compare(iKey, iLine.HighExt) <= 0
            Case BExOperator.OpGT : Return Compare(iKey, iLine.LowExt) > 0
            Case BExOperator.OpGE : Return Compare(iKey, iLine.LowExt) >= 0
            Case BExOperator.OpLT : Return Compare(iKey, iLine.LowExt) < 0
            Case BExOperator.OpLE : Return Compare(iKey, iLine.LowExt) <= 0
            Case BExOperator.OpCP : Return iKey Like iLine.LowExt.Replace("+", "?")
        End Select
        Return False
    End Function

    Private Shared Function Compare(ByVal iA As String, ByVal iB As String) As Integer
        Dim lA, lB As Double
        If Double.TryParse(iA, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lA) AndAlso _
           Double.TryParse(iB, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, lB) Then Return lA.CompareTo(lB)
        Return String.CompareOrdinal(iA, iB)
    End Function

End Class
