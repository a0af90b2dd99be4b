''' <summary>The lines of an exception.</summary>
Public Class BExExceptionTerms
    Implements IEnumerable

    ''' <summary>
    ''' Terms in the order added; Friend so other classes of the assembly read it directly.
    ''' </summary>
    Friend List As New List(Of BExExceptionTerm)

    Public Function NewExceptionTerm(ByVal iAlertLevel As String, ByVal iOperator As BExExceptionTerm.BExExcTermOperator, ByVal iLow As String, ByVal iHigh As String) As BExExceptionTerm
        Dim lTerm As New BExExceptionTerm With {.AlertLevel = iAlertLevel, .Operator = iOperator, .Low = iLow, .High = iHigh}
        List.Add(lTerm)
        Return lTerm
    End Function

    Public Sub DeleteExceptionTerm(ByVal iTerm As BExExceptionTerm)
        List.Remove(iTerm)
    End Sub

    ''' <summary>
    ''' Enumerates a copy of the list, so DeleteExceptionTerm may be called inside a For Each over
    ''' this collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList.GetEnumerator
    End Function

End Class
