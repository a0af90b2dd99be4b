Namespace FormulaParser

    ''' <summary>A node of a parsed local formula: a token with its text, or a FORMULA with its parts.</summary>
    Public Class SYMBOL
        Private mText As String

        ''' <summary>The text of the token as written in the formula.</summary>
        Public Property yytext As String
            Get
                Return mText
            End Get
            Friend Set(ByVal iText As String)
                mText = iText
            End Set
        End Property
    End Class

End Namespace
