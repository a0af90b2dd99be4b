Namespace FormulaParser

    ''' <summary>A function name, such as SQRT.</summary>
    Public Class [FUNCTION]
        Inherits SYMBOL
    End Class

End Namespace
