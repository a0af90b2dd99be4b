Namespace FormulaParser

    ''' <summary>
    ''' Token for "^"; ParsePower groups it from the right.
    ''' </summary>
    Public Class POWER
        Inherits SYMBOL
    End Class

End Namespace
