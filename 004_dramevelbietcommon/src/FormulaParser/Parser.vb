Namespace FormulaParser

    ''' <summary>Reads a list of tokens into a tree by the grammar that a subclass gives in Start.</summary>
    Public MustInherit Class Parser
        Private mTokens As IList
        Private mPosition As Integer

        ''' <summary>The tree of the whole token list; ToolsStopException when the tokens do not form a formula.</summary>
        Public Function Parse(ByVal iTokens As ArrayList) As SYMBOL
            mTokens = iTokens
            mPosition = 0
            Dim lTree As SYMBOL = Start()
            If mPosition < mTokens.Count Then Throw New ToolsStopException("Unexpected '" & Peek.yytext & "'")
            Return lTree
        End Function

        Protected MustOverride Function Start() As SYMBOL

        ''' <summary>The next token, Nothing at the end.</summary>
        Protected Function Peek() As SYMBOL
            If mPosition < mTokens.Count Then Return CType(mTokens(mPosition), SYMBOL)
            Return Nothing
        End Function

        ''' <summary>Takes the next token, which must be of type iType when one is given.</summary>
        Protected Function Take(Optional ByVal iType As Type = Nothing) As SYMBOL
            Dim lToken As SYMBOL = Peek()
            If lToken Is Nothing Then Throw New ToolsStopException("Unexpected end of the formula")
            If iType IsNot Nothing AndAlso Not iType.IsInstanceOfType(lToken) Then Throw New ToolsStopException("Unexpected '" & lToken.yytext & "'")
            mPosition += 1
            Return lToken
        End Function
    End Class

End Namespace
