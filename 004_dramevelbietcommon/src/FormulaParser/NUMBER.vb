Namespace FormulaParser

    ''' <summary>A number, such as 12 or 2.5.</summary>
    Public Class NUMBER
        Inherits SYMBOL
    End Class

End Namespace
