''' <summary>The lines of a condition or exception.</summary>
Public Class BExFactors
    Implements IEnumerable

    Private pList As New List(Of BExFactor)

    ''' <summary>Adds a line: members, operator and sign, low value (and units), high value, alert level, InfoObject of the line.</summary>
    Public Function NewFactor(ByVal iMember1 As BExMember, ByVal iMember2 As BExMember, ByVal iOperator As BExFactor.BExFactorOperator, ByVal iSign As BExFactor.BExFactorSign, _
                              ByVal iLow As String, ByVal iLowUnit As String, ByVal iHighUnit As String, ByVal iHigh As String, _
                              Optional ByVal iAlertLevel As String = "", Optional ByVal iIobjnm As String = "") As BExFactor
        Dim lFactor As New BExFactor(Me)
        lFactor.Member1 = iMember1
        lFactor.Member2 = iMember2
        lFactor.Operator = iOperator
        lFactor.Sign = iSign
        lFactor.pLow = iLow
        lFactor.LowUnit = iLowUnit
        lFactor.HighUnit = iHighUnit
        lFactor.pHigh = iHigh
        lFactor.pAlertLevel = iAlertLevel
        lFactor.Iobjnm = iIobjnm
        pList.Add(lFactor)
        Return lFactor
    End Function

    Public Sub DeleteFactor(ByVal iFactor As BExFactor)
        pList.Remove(iFactor)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.ToList.GetEnumerator()
    End Function

    ''' <summary>The lines as serialised records (BExDeSer_Fac), in order.</summary>
    Public ReadOnly Property FacList As ArrayList
        Get
            Return New ArrayList(pList.Select(Function(f) f.Serialize()).ToList)
        End Get
    End Property

End Class
