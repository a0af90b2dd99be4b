Namespace FormulaParser

    ''' <summary>A member name in single quotes, quotes included.</summary>
    Public Class MEMBER
        Inherits SYMBOL
    End Class

End Namespace
