Namespace FormulaParser

    ''' <summary>
    ''' Token for ")"; ParseOperand takes it to close a bracket.
    ''' </summary>
    Public Class CLOSING_BRACKET
        Inherits SYMBOL
    End Class

End Namespace
