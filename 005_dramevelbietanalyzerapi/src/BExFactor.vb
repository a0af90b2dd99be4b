''' <summary>
''' A line of a condition or exception: the structure members it looks at, an operator with its
''' values, and for exceptions the alert level a hit gets.
''' </summary>
Public Class BExFactor

    ''' <summary>
    ''' Option turns the first eight operators into select-option codes; the rest are written under
    ''' their enum names.
    ''' </summary>
    Public Enum BExFactorOperator
        cCOEQ = 0
        cCONE = 1
        cCOLT = 2
        cCOLE = 3
        cCOGT = 4
        cCOGE = 5
        Range = 6
        Group = 7
        cCOabweich = 8
        cCOSEDelt = 9
        cCOPerOref = 10
        cCOPerVref = 11
        TopN = 12
        BottomN = 13
    End Enum

    Public Enum BExFactorSign
        [Default] = 0
        cPositive = 0
        EQ = 0
        cNegative = 1
    End Enum

    Private pFactors As BExFactors

    Public Property Member1 As BExMember
    Public Property Member2 As BExMember
    Public Property [Operator] As BExFactorOperator
    ''' <summary>
    ''' Friend fields so BExFactors.NewFactor can set them without public setters.
    ''' </summary>
    Friend Sign As BExFactorSign
    Friend pLow As String
    Friend pHigh As String
    Friend LowUnit As String
    Friend HighUnit As String
    Friend pAlertLevel As String
    Friend Iobjnm As String

    Friend Sub New(ByVal iFactors As BExFactors)
        pFactors = iFactors
    End Sub

    Public Property Low As String
        Get
            Return pLow
        End Get
        Set(ByVal value As String)
            pLow = value
        End Set
    End Property

    Public Property High As String
        Get
            Return pHigh
        End Get
        Set(ByVal value As String)
            pHigh = value
        End Set
    End Property

    ''' <summary>"01" to "09": good (1-3), critical (4-6), bad (7-9).</summary>
    Public ReadOnly Property AlertLevel As String
        Get
            Return pAlertLevel
        End Get
    End Property

    Public ReadOnly Property AlertLevelText As String
        Get
            ' A value that is not a whole number from 1 to 9 gives ""; "07" parses to 7 and gives
            ' the name of the BExAlertLevel member with value 7.
            Dim lLevel As Integer
            If Not Integer.TryParse(pAlertLevel, lLevel) OrElse lLevel < 1 OrElse lLevel > 9 Then Return ""
            Return [Enum].GetName(GetType(BExDataCell.BExAlertLevel), lLevel)
        End Get
    End Property

    ''' <summary>The operator as a select option (EQ, BT, ...).</summary>
    Friend ReadOnly Property [Option] As String
        Get
            ' TopN, for instance, falls to Case Else and yields "TopN".
            Select Case [Operator]
                Case BExFactorOperator.cCOEQ : Return "EQ"
                Case BExFactorOperator.cCONE : Return "NE"
                Case BExFactorOperator.cCOLT : Return "LT"
                Case BExFactorOperator.cCOLE : Return "LE"
                Case BExFactorOperator.cCOGT : Return "GT"
                Case BExFactorOperator.cCOGE : Return "GE"
                Case BExFactorOperator.Range : Return "BT"
                Case BExFactorOperator.Group : Return "NB"
                Case Else : Return [Operator].ToString
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds a flat record; missing members, Low and High become "".
    ''' </summary>
    Friend Function Serialize() As BExDeSer_Fac
        Dim lLine As New BExDeSer_Fac
        lLine.IOBJNM = Iobjnm
        lLine.ELTUID1 = If(Member1 Is Nothing, "", Member1.ElementUID)
        lLine.ELTUID2 = If(Member2 Is Nothing, "", Member2.ElementUID)
        ' Any sign other than cNegative is written as including.
        lLine.SIGN = If(Sign = BExFactorSign.cNegative, "E", "I")
        lLine.OPT = [Option]
        lLine.LOW = If(pLow, "")
        lLine.HIGH = If(pHigh, "")
        ' TryParse leaves ALERTLEVEL at 0 when the level is empty or not a number, as on a
        ' condition line, which gets "" by default from NewFactor.
        Integer.TryParse(pAlertLevel, lLine.ALERTLEVEL)
        Return lLine
    End Function

End Class
