''' <summary>The formats of a result.</summary>
Public Class BExFormats
    Implements IEnumerable

    Private pList As New List(Of BExFormat)

    ''' <summary>Adds a one-cell format, joining it to the format to its left when style and number format are the same.</summary>
    Friend Sub Add(ByVal iStyle As String, ByVal iVBFormat As String, ByVal iContent As String, ByVal iX As Integer, ByVal iY As Integer)
        If pList.Count > 0 Then
            Dim lLast As BExFormat = pList(pList.Count - 1)
            If lLast.Y1 = iY AndAlso lLast.Y2 = iY AndAlso lLast.X2 = iX - 1 AndAlso lLast.Style = iStyle AndAlso CStr(lLast.VBFormat) = iVBFormat AndAlso lLast.Content = iContent Then
                lLast.X2 = iX
                Return
            End If
        End If
        pList.Add(New BExFormat(iStyle, iVBFormat, iContent, iX, iY, iX, iY))
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.GetEnumerator()
    End Function

    ''' <summary>
    ''' The formats within the grid rectangle (iX1, iY1)-(iX2, iY2), 0-based, cut to it. Each is a
    ''' new copy whose coordinates are 1-based relative to (iX1, iY1), e.g. a cell at (iX1, iY1) gets (1, 1).
    ''' </summary>
    Public Function SubSet(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer) As BExFormat()
        Dim lSubSet As New List(Of BExFormat)
        For Each lFormat As BExFormat In pList
            If lFormat.X2 < iX1 OrElse lFormat.X1 > iX2 OrElse lFormat.Y2 < iY1 OrElse lFormat.Y1 > iY2 Then Continue For
            lSubSet.Add(New BExFormat(lFormat.Style, lFormat.VBFormat, lFormat.Content, _
                Math.Max(lFormat.X1, iX1) - iX1 + 1, Math.Max(lFormat.Y1, iY1) - iY1 + 1, _
                Math.Min(lFormat.X2, iX2) - iX1 + 1, Math.Min(lFormat.Y2, iY2) - iY1 + 1))
        Next
        Return lSubSet.ToArray
    End Function

End Class
