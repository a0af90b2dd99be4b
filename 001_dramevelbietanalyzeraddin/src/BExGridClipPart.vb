''' <summary>
''' Holds a rectangular block of cells given by two corner points and tests whether a cell lies
''' inside it. The test is inclusive on both axes and assumes P1 is the top-left and P2 the
''' bottom-right corner.
''' </summary>
<CLSCompliant(False)> Public Class BExGridClipPart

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

    Public Function isCellinPart(ByVal iX As Integer, ByVal iY As Integer) As Boolean

        If pP1.X <= iX AndAlso iX <= pP2.X AndAlso pP1.Y <= iY AndAlso iY <= pP2.Y Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
