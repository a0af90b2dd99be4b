''' <summary>
''' Holds a span of rows given by two points and tests whether a row index falls inside it. Only the
''' Y values are compared, inclusively, so X is ignored and P1.Y must not exceed P2.Y.
''' </summary>
<CLSCompliant(False)> Public Class BExMessageListClipPart

    Private pP1 As Point
    Private pP2 As Point

    Public Property P1() As Point
        Get
            Return pP1
        End Get
        Set(ByVal Value As Point)
            pP1 = Value
        End Set
    End Property

    Public Property P2() As Point
        Get
            Return pP2
        End Get
        Set(ByVal Value As Point)
            pP2 = Value
        End Set
    End Property

    Public Function isRowInPart(ByVal iY As Integer) As Boolean

        If pP1.Y <= iY AndAlso iY <= pP2.Y Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
