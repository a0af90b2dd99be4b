''' <summary>One line of a dimension's filter as the add-in reads it.</summary>
Public Class BExFilter

    Private pLine As BExFilters.BExSelectOptionLine

    Friend Sub New(ByVal iLine As BExFilters.BExSelectOptionLine)
        pLine = iLine
    End Sub

    Public ReadOnly Property Low As String
        Get
            Return pLine.LowExt
        End Get
    End Property

    ''' <summary>The upper bound of a range; for a single hierarchy node its InfoObject.</summary>
    Public ReadOnly Property High As String
        Get
            Return pLine.HighExt
        End Get
    End Property

    Public ReadOnly Property [Operator] As BExFilters.BExOperator
        Get
            Return pLine.Operator
        End Get
    End Property

    Public ReadOnly Property Sign As BExFilters.BExSign
        Get
            Return pLine.Sign
        End Get
    End Property

End Class
