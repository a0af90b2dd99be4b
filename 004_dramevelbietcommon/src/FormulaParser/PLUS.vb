Namespace FormulaParser

    ''' <summary>
    ''' Token for the "+" operator; ParseSum joins operands with it.
    ''' </summary>
    Public Class PLUS
        Inherits SYMBOL
    End Class

End Namespace
