Namespace FormulaParser

    ''' <summary>
    ''' The grammar of local formulas: + and - bind weakest, then * and /, then ^ (from the
    ''' right); operands are numbers, members, bracketed formulas and FUNCTION(formula).
    ''' </summary>
    Public Class syntax
        Inherits Parser

        ''' <summary>
        ''' Parse calls this entry point. The whole token list must form one sum, or Parse throws on
        ''' the first leftover token.
        ''' </summary>
        Protected Overrides Function Start() As SYMBOL
            Return ParseSum()
        End Function

        Private Function ParseSum() As FORMULA
            ' Sums are the lowest level, so their operands are products: 1+2*3 groups 2*3 first.
            Return ParseLeftToRight(AddressOf ParseProduct, GetType(PLUS), GetType(MINUS))
        End Function

        Private Function ParseProduct() As FORMULA
            Return ParseLeftToRight(AddressOf ParsePower, GetType(TIMES), GetType(BY))
        End Function

        ''' <summary>Operands from iNext joined by either operator, grouped from the left: 10-4-3 is (10-4)-3.</summary>
        Private Function ParseLeftToRight(ByVal iNext As Func(Of FORMULA), ByVal iOperator1 As Type, ByVal iOperator2 As Type) As FORMULA
            ' Each pass makes the tree built so far the left kid. At the end Peek gives Nothing,
            ' and IsInstanceOfType(Nothing) is False, so the loop stops.
            Dim lLeft As FORMULA = iNext()
            While iOperator1.IsInstanceOfType(Peek()) OrElse iOperator2.IsInstanceOfType(Peek())
                lLeft = New FORMULA(lLeft, Take(), iNext())
            End While
            Return lLeft
        End Function

        Private Function ParsePower() As FORMULA
            Dim lBase As FORMULA = ParseOperand()
            ' The right side recurses into ParsePower, so 2^3^2 becomes 2^(3^2).
            If TypeOf Peek() Is POWER Then Return New FORMULA(lBase, Take(), ParsePower())
            Return lBase
        End Function

        Private Function ParseOperand() As FORMULA
            ' An untyped Take throws "Unexpected end of the formula" on empty input or a trailing
            ' operator such as "1+".
            Dim lToken As SYMBOL = Take()
            If TypeOf lToken Is NUMBER OrElse TypeOf lToken Is MEMBER Then Return New FORMULA(lToken)
            ' Both bracket tokens stay as kids, so yytext keeps the brackets. A missing ")" makes
            ' the typed Take throw.
            If TypeOf lToken Is OPENING_BRACKET Then Return New FORMULA(lToken, ParseSum(), Take(GetType(CLOSING_BRACKET)))
            ' Every name token is a FUNCTION, so a bare name such as "abc" with no "(" fails here.
            If TypeOf lToken Is [FUNCTION] Then Return New FORMULA(lToken, Take(GetType(OPENING_BRACKET)), ParseSum(), Take(GetType(CLOSING_BRACKET)))
            ' An operator or ")" where an operand belongs, as in "*2", ends up here.
            Throw New ToolsStopException("Unexpected '" & lToken.yytext & "'")
        End Function
    End Class

End Namespace
