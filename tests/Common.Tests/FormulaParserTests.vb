Imports dramevel.bi.et.common.FormulaParser

Public Class FormulaParserTests

    ' Parses as the local formula dialog does: the tokens into a list, the list through syntax.
    Private Shared Function Parse(ByVal iFormula As String) As SYMBOL
        ' The tokenizer is started on the text and enumerated into an ArrayList, which
        ' syntax.Parse turns into a single tree.
        Dim lTokens As New tokens
        Dim lList As New ArrayList
        lTokens.Start(iFormula)
        For Each lToken As SYMBOL In lTokens
            lList.Add(lToken)
        Next
        Return New syntax().Parse(lList)
    End Function

    ' Walks the tree by the node shapes the dialog's term builder expects.
    Private Shared Function Evaluate(ByVal iNode As SYMBOL) As Double
        ' The invariant culture makes "0.5" read as one half whatever the machine's culture.
        If TypeOf iNode Is NUMBER Then Return Double.Parse(iNode.yytext, Globalization.CultureInfo.InvariantCulture)
        ' Only the member 'Revenue', quotes included in its text, has a value, which is 10; any
        ' other member yields NaN.
        If TypeOf iNode Is MEMBER Then Return If(iNode.yytext = "'Revenue'", 10, Double.NaN)
        Dim lKids As ArrayList = CType(iNode, FORMULA).kids
        If lKids.Count = 1 Then Return Evaluate(CType(lKids(0), SYMBOL))
        If TypeOf lKids(0) Is OPENING_BRACKET Then Return Evaluate(CType(lKids(1), SYMBOL))
        ' Four children mean function, bracket, argument, bracket, and SQRT is the only function
        ' expected; "SQRT(16) + 'Revenue' * 0.5" gives 4 + 5 = 9.
        If lKids.Count = 4 Then
            Assert.Equal("SQRT", CType(lKids(0), [FUNCTION]).yytext)
            Return Math.Sqrt(Evaluate(CType(lKids(2), FORMULA)))
        End If
        ' Anything else is a binary node of left, operator, right. "10-4-3" = 3 and "8/2/2" = 2
        ' need left grouping, while "2^3^2" = 512 is 2^9, so the power groups to the right.
        Dim lLeft As Double = Evaluate(CType(lKids(0), FORMULA))
        Dim lRight As Double = Evaluate(CType(lKids(2), FORMULA))
        If TypeOf lKids(1) Is PLUS Then Return lLeft + lRight
        If TypeOf lKids(1) Is MINUS Then Return lLeft - lRight
        If TypeOf lKids(1) Is TIMES Then Return lLeft * lRight
        If TypeOf lKids(1) Is BY Then Return lLeft / lRight
        Assert.IsType(Of POWER)(lKids(1))
        Return lLeft ^ lRight
    End Function

    <Theory>
    <InlineData("2 + 3 * 4", 14)>
    <InlineData("(2+3)*4", 20)>
    <InlineData("10-4-3", 3)>
    <InlineData("8/2/2", 2)>
    <InlineData("2^3^2", 512)>
    <InlineData("SQRT(16) + 'Revenue' * 0.5", 9)>
    Public Sub ParsesPrecedenceAndAssociativity(ByVal iFormula As String, ByVal iValue As Double)
        Assert.Equal(iValue, Evaluate(Parse(iFormula)))
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("2+")>
    <InlineData("(2+3")>
    <InlineData("2 3")>
    <InlineData("SQRT 4")>
    <InlineData("'Revenue")>
    <InlineData("2 # 3")>
    <InlineData(".")>
    Public Sub RejectsBadFormulas(ByVal iFormula As String)
        ' Each of these inputs has to stop the parser with ToolsStopException instead of returning
        ' a tree.
        Assert.Throws(Of ToolsStopException)(Function() Parse(iFormula))
    End Sub

End Class
