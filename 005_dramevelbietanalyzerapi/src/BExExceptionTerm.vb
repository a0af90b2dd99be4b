''' <summary>A line of an exception: values between Low and High (High empty: no upper bound) get the alert level ("01" to "09").</summary>
Public Class BExExceptionTerm

    Public Enum BExExcTermOperator
        BetweenIncluding = 0
        BetweenExcluding = 1
    End Enum

    Public Property AlertLevel As String
    Public Property [Operator] As BExExcTermOperator
    Public Property Low As String
    Public Property High As String

    Public ReadOnly Property AlertLevelText As String
        Get
            Dim lLevel As Integer
            If Not Integer.TryParse(AlertLevel, lLevel) OrElse lLevel < 1 OrElse lLevel > 9 Then Return ""
            Return [Enum].GetName(GetType(BExDataCell.BExAlertLevel), lLevel)
        End Get
    End Property

    ''' <summary>Whether a value lies in the line's range.</summary>
    Friend Function Holds(ByVal iValue As Double) As Boolean
        Dim lLow As Double = BExCondition.Number(Low)
        Dim lHigh As Double = If(String.IsNullOrEmpty(High), Double.PositiveInfinity, BExCondition.Number(High))
        If [Operator] = BExExcTermOperator.BetweenExcluding Then Return iValue > lLow AndAlso iValue < lHigh
        Return iValue >= lLow AndAlso iValue <= lHigh
    End Function

End Class
