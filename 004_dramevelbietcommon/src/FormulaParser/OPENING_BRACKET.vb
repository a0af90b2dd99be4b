Namespace FormulaParser

    ''' <summary>
    ''' Token for "("; it opens a bracketed formula or a function's argument.
    ''' </summary>
    Public Class OPENING_BRACKET
        Inherits SYMBOL
    End Class

End Namespace
