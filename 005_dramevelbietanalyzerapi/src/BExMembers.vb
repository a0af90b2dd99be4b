''' <summary>The members of a structure, in display order.</summary>
Public Class BExMembers
    Implements IEnumerable

    ''' <summary>
    ''' A local formula as a term tree: numbers, members, the operators + - * / ** and functions of
    ''' one argument. Evaluate computes it from the values of the members it names.
    ''' </summary>
    Public Class BExTerm
        ''' <summary>
        ''' A term node is one of three kinds: a member leaf when pMember is set, a number leaf when
        ''' pMember and pOperator are both Nothing, or an operator node whose pLeft is always set
        ''' and whose pRight is Nothing for a one-argument function.
        ''' </summary>
        Private pNumber As Double
        Private pMember As BExMember
        Private pOperator As String
        Private pLeft As BExTerm
        Private pRight As BExTerm

        ''' <summary>A number (Double) or a member (BExMember).</summary>
        Public Sub New(ByVal iValue As Object)
            ' Anything that is not a BExMember goes through CDbl, so Nothing becomes the number 0
            ' and a string is converted by the current culture.
            If TypeOf iValue Is BExMember Then
                pMember = CType(iValue, BExMember)
            Else
                pNumber = CDbl(iValue)
            End If
        End Sub

        ''' <summary>
        ''' Only the combinators below call this, and each passes Me as the left operand, so every
        ''' operator node has one.
        ''' </summary>
        Private Sub New(ByVal iOperator As String, ByVal iLeft As BExTerm, ByVal iRight As BExTerm)
            pOperator = iOperator
            pLeft = iLeft
            pRight = iRight
        End Sub

        ''' <summary>
        ''' Each combinator returns a new node and leaves Me and iTerm unchanged, so subterms can be
        ''' shared. Grouping follows the call chain, not operator precedence: a.Add(b).Mulitply(c)
        ''' is (a + b) * c.
        ''' </summary>
        Public Function Add(ByVal iTerm As BExTerm) As BExTerm
            Return New BExTerm("+", Me, iTerm)
        End Function

        Public Function Substract(ByVal iTerm As BExTerm) As BExTerm
            Return New BExTerm("-", Me, iTerm)
        End Function

        Public Function Mulitply(ByVal iTerm As BExTerm) As BExTerm
            Return New BExTerm("*", Me, iTerm)
        End Function

        Public Function Divide(ByVal iTerm As BExTerm) As BExTerm
            Return New BExTerm("/", Me, iTerm)
        End Function

        Public Function Power(ByVal iTerm As BExTerm) As BExTerm
            Return New BExTerm("**", Me, iTerm)
        End Function

        ''' <summary>
        ''' The function name must match a case in Evaluate. A name without a case there, such as
        ''' DATE or TIME, evaluates to its argument unchanged.
        ''' </summary>
        Private Function Apply(ByVal iFunction As String) As BExTerm
            Return New BExTerm(iFunction, Me, Nothing)
        End Function

        Public ReadOnly Property Exp As BExTerm
            Get
                Return Apply("EXP")
            End Get
        End Property
        Public ReadOnly Property Log As BExTerm
            Get
                Return Apply("LOG")
            End Get
        End Property
        Public ReadOnly Property Log10 As BExTerm
            Get
                Return Apply("LOG10")
            End Get
        End Property
        Public ReadOnly Property NODIM As BExTerm
            Get
                Return Apply("NODIM")
            End Get
        End Property
        Public ReadOnly Property Sqrt As BExTerm
            Get
                Return Apply("SQRT")
            End Get
        End Property
        Public ReadOnly Property Abs As BExTerm
            Get
                Return Apply("ABS")
            End Get
        End Property
        Public ReadOnly Property Ceil As BExTerm
            Get
                Return Apply("CEIL")
            End Get
        End Property
        Public ReadOnly Property Floor As BExTerm
            Get
                Return Apply("FLOOR")
            End Get
        End Property
        Public ReadOnly Property Frac As BExTerm
            Get
                Return Apply("FRAC")
            End Get
        End Property
        Public ReadOnly Property Max0 As BExTerm
            Get
                Return Apply("MAX0")
            End Get
        End Property
        Public ReadOnly Property Min0 As BExTerm
            Get
                Return Apply("MIN0")
            End Get
        End Property
        Public ReadOnly Property Sign As BExTerm
            Get
                Return Apply("SIGN")
            End Get
        End Property
        Public ReadOnly Property Trunc As BExTerm
            Get
                Return Apply("TRUNC")
            End Get
        End Property
        Public ReadOnly Property Sin As BExTerm
            Get
                Return Apply("SIN")
            End Get
        End Property
        Public ReadOnly Property Sinh As BExTerm
            Get
                Return Apply("SINH")
            End Get
        End Property
        Public ReadOnly Property Cos As BExTerm
            Get
                Return Apply("COS")
            End Get
        End Property
        Public ReadOnly Property Cosh As BExTerm
            Get
                Return Apply("COSH")
            End Get
        End Property
        Public ReadOnly Property Tan As BExTerm
            Get
                Return Apply("TAN")
            End Get
        End Property
        Public ReadOnly Property Tanh As BExTerm
            Get
                Return Apply("TANH")
            End Get
        End Property
        Public ReadOnly Property ASin As BExTerm
            Get
                Return Apply("ASIN")
            End Get
        End Property
        Public ReadOnly Property ACos As BExTerm
            Get
                Return Apply("ACOS")
            End Get
        End Property
        Public ReadOnly Property ATan As BExTerm
            Get
                Return Apply("ATAN")
            End Get
        End Property
        Public ReadOnly Property [DATE] As BExTerm
            Get
                Return Apply("DATE")
            End Get
        End Property
        Public ReadOnly Property Time As BExTerm
            Get
                Return Apply("TIME")
            End Get
        End Property
        Public ReadOnly Property NOERR As BExTerm
            Get
                Return Apply("NOERR")
            End Get
        End Property
        Public ReadOnly Property NDiv0 As BExTerm
            Get
                Return Apply("NDIV0")
            End Get
        End Property

        ''' <summary>The members the term reads.</summary>
        Friend Function Members() As List(Of BExMember)
            ' Collects members depth first, left before right, and keeps duplicates: 'A' * 'A'
            ' lists A twice. CheckLocalFormula tests each entry on its own, so duplicates do no
            ' harm there.
            Dim lMembers As New List(Of BExMember)
            If pMember IsNot Nothing Then lMembers.Add(pMember)
            If pLeft IsNot Nothing Then lMembers.AddRange(pLeft.Members)
            If pRight IsNot Nothing Then lMembers.AddRange(pRight.Members)
            Return lMembers
        End Function

        ''' <summary>The term's value; Nothing when a member has no value or the result is not a number.</summary>
        Friend Function Evaluate(ByVal iValue As Func(Of BExMember, Double?)) As Double?
            ' The caller's delegate decides what value a member has. A Nothing from it marks the
            ' value as missing, and that spreads upward through the tree.
            If pMember IsNot Nothing Then Return iValue(pMember)
            If pOperator Is Nothing Then Return pNumber
            ' Both operands are evaluated before either is tested, so the delegate is called for
            ' every member in the tree.
            Dim lLeft As Double? = pLeft.Evaluate(iValue)
            Dim lResult As Double
            If pRight IsNot Nothing Then
                Dim lRight As Double? = pRight.Evaluate(iValue)
                If Not lLeft.HasValue OrElse Not lRight.HasValue Then Return Nothing
                Select Case pOperator
                    Case "+" : lResult = lLeft.Value + lRight.Value
                    Case "-" : lResult = lLeft.Value - lRight.Value
                    Case "*" : lResult = lLeft.Value * lRight.Value
                    ' Division by zero is not caught here: 1/0 gives positive infinity and 0/0
                    ' gives NaN, and the check at the end turns both into Nothing.
                    Case "/" : lResult = lLeft.Value / lRight.Value
                    ' Covers "**" and any other operator text that Parse read from a two-operand
                    ' group.
                    Case Else : lResult = Math.Pow(lLeft.Value, lRight.Value)
                End Select
            Else
                ' A missing argument yields 0 for NOERR and NDIV0 and Nothing for every other
                ' function. The CType is needed because If with 0.0 and a bare Nothing would infer
                ' Double and return 0 for all functions.
                If Not lLeft.HasValue Then Return If(pOperator = "NOERR" OrElse pOperator = "NDIV0", 0.0, CType(Nothing, Double?))
                Dim lX As Double = lLeft.Value
                Select Case pOperator
                    Case "EXP" : lResult = Math.Exp(lX)
                    Case "LOG" : lResult = Math.Log(lX)
                    Case "LOG10" : lResult = Math.Log10(lX)
                    Case "SQRT" : lResult = Math.Sqrt(lX)
                    Case "ABS" : lResult = Math.Abs(lX)
                    Case "CEIL" : lResult = Math.Ceiling(lX)
                    Case "FLOOR" : lResult = Math.Floor(lX)
                    ' Keeps the sign: -2.75 gives -2.75 - (-2) = -0.75.
                    Case "FRAC" : lResult = lX - Math.Truncate(lX)
                    ' Clamps to the non-negative side: -3 gives 0 and 2.5 stays 2.5. MIN0 does the
                    ' same for the other side.
                    Case "MAX0" : lResult = Math.Max(0, lX)
                    Case "MIN0" : lResult = Math.Min(0, lX)
                    Case "SIGN" : lResult = Math.Sign(lX)
                    Case "TRUNC" : lResult = Math.Truncate(lX)
                    Case "SIN" : lResult = Math.Sin(lX)
                    Case "SINH" : lResult = Math.Sinh(lX)
                    Case "COS" : lResult = Math.Cos(lX)
                    Case "COSH" : lResult = Math.Cosh(lX)
                    Case "TAN" : lResult = Math.Tan(lX)
                    Case "TANH" : lResult = Math.Tanh(lX)
                    Case "ASIN" : lResult = Math.Asin(lX)
                    Case "ACOS" : lResult = Math.Acos(lX)
                    Case "ATAN" : lResult = Math.Atan(lX)
                    ' A child operator node never returns NaN or infinity. A member leaf's
                    ' delegate value or a parsed number leaf can, though, and those become 0 here.
                    Case "NOERR", "NDIV0" : lResult = If(Double.IsNaN(lX) OrElse Double.IsInfinity(lX), 0, lX)
                    Case Else : lResult = lX
                End Select
            End If
            ' Non-finite results become Nothing: SQRT of -1 is NaN and LOG of 0 is negative
            ' infinity, so both give Nothing. In NDIV0('A' / 'B') with B = 0, the Nothing from the
            ' division becomes 0.
            If Double.IsNaN(lResult) OrElse Double.IsInfinity(lResult) Then Return Nothing
            Return lResult
        End Function

        ''' <summary>The term in prefix form for the workbook: N:1.5, M:ELTUID, (+ a b), (SQRT a).</summary>
        Friend Function Serialize() As String
            ' Members are written by ElementUID, not by Text, so renaming a member does not break
            ' terms that read it. The "R" format with the invariant culture lets Parse read back
            ' the same Double in any locale. Parse splits on spaces and parentheses, so only
            ' element ids without them survive the round trip.
            If pMember IsNot Nothing Then Return "M:" & pMember.ElementUID
            If pOperator Is Nothing Then Return "N:" & pNumber.ToString("R", Globalization.CultureInfo.InvariantCulture)
            If pRight Is Nothing Then Return "(" & pOperator & " " & pLeft.Serialize & ")"
            Return "(" & pOperator & " " & pLeft.Serialize & " " & pRight.Serialize & ")"
        End Function

        Friend Shared Function Parse(ByVal iText As String, ByVal iMembers As BExMembers) As BExTerm
            ' Parentheses are padded with spaces before splitting: "(+ M:A (SQRT N:4))" gives the
            ' tokens (, +, M:A, (, SQRT, N:4, ), ).
            Dim lTokens As New Queue(Of String)(iText.Replace("(", " ( ").Replace(")", " ) ").Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            Return Parse(lTokens, iMembers)
        End Function

        ''' <summary>
        ''' Recursive descent over the queue. A token with the M: or N: prefix is a leaf. Any other
        ''' token opens a group, which holds the operator, the left operand, an optional right
        ''' operand and the closing parenthesis. Text that runs out of tokens makes Dequeue or Peek
        ''' throw InvalidOperationException.
        ''' </summary>
        Private Shared Function Parse(ByVal iTokens As Queue(Of String), ByVal iMembers As BExMembers) As BExTerm
            Dim lToken As String = iTokens.Dequeue
            ' The id is looked up in iMembers, so a formula can only be parsed once the members it
            ' reads exist. An unknown id gives Nothing, which the constructor turns into the
            ' number 0.
            If lToken.StartsWith("M:") Then Return New BExTerm(iMembers.Item(lToken.Substring(2)))
            If lToken.StartsWith("N:") Then Return New BExTerm(Double.Parse(lToken.Substring(2), Globalization.CultureInfo.InvariantCulture))
            ' The token just dequeued is taken to be the opening parenthesis, and it is not
            ' checked.
            Dim lOperator As String = iTokens.Dequeue
            Dim lLeft As BExTerm = Parse(iTokens, iMembers)
            Dim lRight As BExTerm = Nothing
            ' For "(SQRT M:A)" the token after M:A is ")", so no right operand is read and the
            ' node becomes a one-argument function.
            If iTokens.Peek <> ")" Then lRight = Parse(iTokens, iMembers)
            iTokens.Dequeue()
            Return New BExTerm(lOperator, lLeft, lRight)
        End Function

        ''' <summary>
        ''' Display form only, which Parse cannot read back. Members appear by their Text in quotes,
        ''' every binary group is in parentheses, and functions appear as NAME(arg), e.g.
        ''' SQRT(('Revenue' - 'Cost')).
        ''' </summary>
        Public Overrides Function ToString() As String
            If pMember IsNot Nothing Then Return "'" & pMember.Text & "'"
            If pOperator Is Nothing Then Return pNumber.ToString(Globalization.CultureInfo.InvariantCulture)
            If pRight Is Nothing Then Return pOperator & "(" & pLeft.ToString & ")"
            Return "(" & pLeft.ToString & " " & pOperator & " " & pRight.ToString & ")"
        End Function
    End Class

    ''' <summary>
    ''' The order of pList is the display order, and both BExMember.Position and the enumerator
    ''' follow it.
    ''' </summary>
    Private pDimension As BExDimension
    Private pList As New List(Of BExMember)

    Friend Sub New(ByVal iDimension As BExDimension)
        pDimension = iDimension
    End Sub

    Public ReadOnly Property Dimension As BExDimension
        Get
            Return pDimension
        End Get
    End Property

    ''' <summary>
    ''' Also registers the id and text with the dimension's CharacteristicMembers. It does not
    ''' invalidate the request; AddLocalFormula does that after the term is set.
    ''' </summary>
    Friend Sub Add(ByVal iMember As BExMember)
        pList.Add(iMember)
        pDimension.CharacteristicMembers.AddValue(iMember.ElementUID, iMember.Text)
    End Sub

    ''' <summary>
    ''' Removal is by reference, and the request is invalidated even when the member was not in the
    ''' list.
    ''' </summary>
    Friend Sub Remove(ByVal iMember As BExMember)
        pList.Remove(iMember)
        pDimension.Request.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns the first match by element id, or Nothing when there is none. Parse, SetMembers,
    ''' Reorder and AddLocalFormula rely on that Nothing for unknown ids.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iElementUID As String) As BExMember
        Get
            Return pList.FirstOrDefault(Function(m) m.ElementUID = iElementUID)
        End Get
    End Property

    ''' <summary>
    ''' Gives -1 for an unknown id, so the Position of a member removed by Delete reads 0.
    ''' </summary>
    Friend Function IndexOf(ByVal iElementUID As String) As Integer
        Return pList.FindIndex(Function(m) m.ElementUID = iElementUID)
    End Function

    ''' <summary>
    ''' Enumerates a copy, so a caller can Delete members or call SetMembers inside a For Each
    ''' without List raising its collection-modified exception.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.ToList.GetEnumerator()
    End Function

    ''' <summary>Puts the members in the order given (element ids); members not named follow.</summary>
    Friend Sub Reorder(ByVal iOrder As IEnumerable(Of String))
        ' Unknown ids are dropped and repeated ones are kept once. With A, B, C, D and the order
        ' C, X, A, C, the result is C, A, B, D. Visibility is not touched and the request is not
        ' invalidated.
        Dim lOrdered As List(Of BExMember) = iOrder.Select(Function(e) Item(e)).Where(Function(m) m IsNot Nothing).Distinct.ToList
        pList = lOrdered.Concat(pList.Where(Function(m) Not lOrdered.Contains(m))).ToList
    End Sub

    ''' <summary>
    ''' Counts only SHOWN members; the Integer count is returned as Object.
    ''' </summary>
    Public ReadOnly Property VisibleMemberCount As Object
        Get
            Return pList.Where(Function(m) m.Visiblity = BExMember.BExVisibility.SHOWN).Count
        End Get
    End Property

    ''' <summary>Shows the members given (element ids or BExMember) in that order and hides the others.</summary>
    Public Sub SetMembers(ByVal iMembers As ICollection)
        ' Each entry may be a BExMember, a BexFilterDescription whose Value is an element id, or
        ' an element id string. Other types and unknown ids are skipped, and a member named twice
        ' keeps its first place.
        Dim lOrdered As New List(Of BExMember)
        For Each lValue As Object In iMembers
            Dim lMember As BExMember = TryCast(lValue, BExMember)
            If lMember Is Nothing AndAlso TypeOf lValue Is BExFilters.BexFilterDescription Then lMember = Item(CType(lValue, BExFilters.BexFilterDescription).Value)
            If lMember Is Nothing AndAlso TypeOf lValue Is String Then lMember = Item(CStr(lValue))
            If lMember IsNot Nothing AndAlso Not lOrdered.Contains(lMember) Then lOrdered.Add(lMember)
        Next
        ' When nothing valid was named, visibility and order stay as they are, so this call never
        ' hides every member.
        If lOrdered.Count = 0 Then Return
        ' With A, B, C and the entries "C", "A", C and A are shown and B is hidden, and the new
        ' order is C, A, B.
        For Each lMember As BExMember In pList
            lMember.pVisibility = If(lOrdered.Contains(lMember), BExMember.BExVisibility.SHOWN, BExMember.BExVisibility.Hidden)
        Next
        pList = lOrdered.Concat(pList.Where(Function(m) Not lOrdered.Contains(m))).ToList
        pDimension.Request.Invalidate()
    End Sub

    ''' <summary>
    ''' Checks a local formula: it needs a text and a term that reads only visible members of this
    ''' structure and not the formula itself. A failure goes to the application's messages.
    ''' </summary>
    Public Function CheckLocalFormula(ByVal iElementUID As String, ByVal iText As String, ByVal iTerm As BExTerm) As Boolean
        ' The checks run in order, and only the first failure is reported.
        Dim lError As String = Nothing
        If String.IsNullOrEmpty(iText) Then
            lError = "Enter a description for the formula"
        ElseIf iTerm Is Nothing Then
            lError = "The formula is empty"
        Else
            For Each lMember As BExMember In iTerm.Members
                ' The test is by reference against this list, so a member of another structure
                ' fails. So does the formula's own id, which keeps a formula from reading itself
                ' directly.
                If Not pList.Contains(lMember) OrElse lMember.ElementUID = iElementUID Then
                    lError = "The formula uses a member that cannot be used here: " & lMember.Text
                    Exit For
                End If
            Next
        End If
        ' A failure changes nothing except the request's messages. AddLocalFormula does not run
        ' this check itself.
        If lError Is Nothing Then Return True
        pDimension.Request.AddMessage(lError)
        Return False
    End Function

    ''' <summary>Adds a local formula as a new member, or changes the one with this element id.</summary>
    Public Sub AddLocalFormula(ByVal iElementUID As String, ByVal iText As String, ByVal iTerm As BExTerm)
        ' For a new id, the member is appended at the end, shown, with an empty key figure. For an
        ' existing id, only text and term change, and position and visibility are kept. Setting a
        ' term on a key figure's id makes its Type LocalFormula, and a Nothing term makes it
        ' KeyFigure again.
        Dim lMember As BExMember = Item(iElementUID)
        If lMember Is Nothing Then
            lMember = New BExMember(Me, iElementUID, iText, "")
            Add(lMember)
        Else
            lMember.NewText = iText
        End If
        lMember.pTerm = iTerm
        pDimension.Request.Invalidate()
    End Sub

End Class
