Namespace FormulaParser

    ''' <summary>
    ''' A formula node. Its kids are one of: NUMBER or MEMBER; FORMULA operator FORMULA;
    ''' "(" FORMULA ")"; FUNCTION "(" FORMULA ")".
    ''' </summary>
    Public Class FORMULA
        Inherits SYMBOL
        Private ReadOnly mKids As New ArrayList

        Public Sub New(ByVal ParamArray iKids As SYMBOL())
            yytext = String.Concat(iKids.Select(Function(k) k.yytext))
            mKids.AddRange(iKids)
        End Sub

        Public ReadOnly Property kids As ArrayList
            Get
                Return mKids
            End Get
        End Property
    End Class

End Namespace
