Namespace FormulaParser

    ''' <summary>
    ''' Token for the "*" operator; ParseProduct joins operands with it.
    ''' </summary>
    Public Class TIMES
        Inherits SYMBOL
    End Class

End Namespace
