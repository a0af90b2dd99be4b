''' <summary>The query cells of a request: the settings per structure member (or pair of members).</summary>
Public Class BExCells
    Implements IEnumerable

    Private pRequest As BExRequest
    ''' <summary>
    ''' Holds one cell per (Eltuid1, Eltuid2) pair, created lazily by QueryCell and enumerated in
    ''' creation order.
    ''' </summary>
    Private pList As New List(Of BExCell)
    Private pSortCell As BExCell
    Private pSortDirection As BExDimension.BExSortDirection

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Public ReadOnly Property Request As BExRequest
        Get
            Return pRequest
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.GetEnumerator()
    End Function

    ''' <summary>The cell of a member of the first structure (and one of the second), made on first use.</summary>
    Public Function QueryCell(ByVal iEltuid1 As String, Optional ByVal iEltuid2 As String = "") As BExCell
        ' Nothing is normalized to "" as in BExCell, so a pair asked for with Nothing finds the
        ' stored cell instead of adding a duplicate.
        iEltuid2 = If(iEltuid2, "")
        ' The search is linear. Returning the existing cell keeps its earlier settings.
        Dim lCell As BExCell = pList.FirstOrDefault(Function(c) c.Eltuid1 = iEltuid1 AndAlso c.Eltuid2 = iEltuid2)
        If lCell Is Nothing Then
            lCell = New BExCell(Me, iEltuid1, iEltuid2)
            pList.Add(lCell)
        End If
        Return lCell
    End Function

    Friend ReadOnly Property SortCell As BExCell
        Get
            Return pSortCell
        End Get
    End Property

    Friend ReadOnly Property SortDirection As BExDimension.BExSortDirection
        Get
            Return pSortDirection
        End Get
    End Property

    Friend Sub SetSort(ByVal iCell As BExCell, ByVal iDirection As BExDimension.BExSortDirection)
        pSortCell = iCell
        pSortDirection = iDirection
        pRequest.Invalidate()
    End Sub

    Friend Sub ClearSort()
        ' Only the cell is cleared: pSortDirection stays, the request is not invalidated, and
        ' every cell's FlatSortType then reports none.
        pSortCell = Nothing
    End Sub

End Class
