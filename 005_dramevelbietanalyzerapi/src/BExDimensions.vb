''' <summary>
''' The characteristics and structures of a request, by InfoObject; Item of an unknown name gives
''' Nothing. Axis placement is held by each dimension (Axis, Posit); this collection moves them.
''' </summary>
Public Class BExDimensions
    Implements IEnumerable

    Private pRequest As BExRequest
    Private pList As New List(Of BExDimension)

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Friend Sub Add(ByVal iDimension As BExDimension)
        pList.Add(iDimension)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iInfoObject As String) As BExDimension
        Get
            For Each lDimension As BExDimension In pList
                If String.Equals(lDimension.InfoObject, iInfoObject, StringComparison.OrdinalIgnoreCase) Then Return lDimension
            Next
            Return Nothing
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pList.GetEnumerator()
    End Function

    ''' <summary>The dimensions on an axis, ordered by position.</summary>
    Friend Function OnAxis(ByVal iAxis As BExDimension.BExAxis) As List(Of BExDimension)
        Dim lDimensions As List(Of BExDimension) = pList.Where(Function(d) d.Axis = iAxis).ToList
        Return lDimensions.OrderBy(Function(d) d.Posit).ThenBy(Function(d) pList.IndexOf(d)).ToList
    End Function

    Friend Sub Renumber(ByVal iDimensions As List(Of BExDimension))
        For lIndex As Integer = 0 To iDimensions.Count - 1
            iDimensions(lIndex).pPosit = lIndex + 1
        Next
    End Sub

    Public ReadOnly Property RowDimensions As IEnumerable
        Get
            Return OnAxis(BExDimension.BExAxis.ROW)
        End Get
    End Property

    Public ReadOnly Property ColumnDimensions As IEnumerable
        Get
            Return OnAxis(BExDimension.BExAxis.COLUMN)
        End Get
    End Property

    Private Function Structures() As List(Of BExDimension)
        Return pList.Where(Function(d) d.IsStructure).ToList
    End Function

    Public ReadOnly Property StructureCount As Integer
        Get
            Return Structures.Count
        End Get
    End Property

    Public ReadOnly Property Structure1 As BExDimension
        Get
            Return Structures.FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property Structure2 As BExDimension
        Get
            Return Structures.Skip(1).FirstOrDefault
        End Get
    End Property

    ''' <summary>The structure that holds the key figures.</summary>
    Public ReadOnly Property GetKeyfigureDimension As BExDimension
        Get
            Return pList.FirstOrDefault(Function(d) d.ContainsKeyfigure)
        End Get
    End Property

    Public ReadOnly Property StructureRows As BExDimension
        Get
            Return Structures.FirstOrDefault(Function(d) d.Axis = BExDimension.BExAxis.ROW)
        End Get
    End Property

    Public ReadOnly Property StructureColumns As BExDimension
        Get
            Return Structures.FirstOrDefault(Function(d) d.Axis = BExDimension.BExAxis.COLUMN)
        End Get
    End Property

    ''' <summary>Exchanges two dimensions: each takes the other's axis and position.</summary>
    Public Sub Exchange(ByVal iInfoObject1 As String, ByVal iInfoObject2 As String)
        Dim lDimension1 As BExDimension = Item(iInfoObject1)
        Dim lDimension2 As BExDimension = Item(iInfoObject2)
        If lDimension1 Is Nothing OrElse lDimension2 Is Nothing Then Return
        Dim lAxis As BExDimension.BExAxis = lDimension1.pAxis
        Dim lPosit As Integer = lDimension1.pPosit
        lDimension1.pAxis = lDimension2.pAxis
        lDimension1.pPosit = lDimension2.pPosit
        lDimension2.pAxis = lAxis
        lDimension2.pPosit = lPosit
        pRequest.Invalidate()
    End Sub

    ''' <summary>
    ''' Puts the named dimensions on rows, columns and free in the order given. A list that is
    ''' Nothing leaves its axis alone. With iComplete the lists replace the axes exactly; without, the
    ''' named dimensions are added to their axis and the others keep their places.
    ''' </summary>
    Public Sub SetNavigationState(ByVal iRows As ArrayList, ByVal iColumns As ArrayList, ByVal iFree As ArrayList, Optional ByVal iComplete As Boolean = False)
        Dim lAxes() As BExDimension.BExAxis = {BExDimension.BExAxis.ROW, BExDimension.BExAxis.COLUMN, BExDimension.BExAxis.FREE}
        Dim lLists() As ArrayList = {iRows, iColumns, iFree}
        For lIndex As Integer = 0 To 2
            If lLists(lIndex) Is Nothing Then Continue For
            Dim lNew As List(Of BExDimension) = If(iComplete, New List(Of BExDimension), OnAxis(lAxes(lIndex)))
            For Each lName As Object In lLists(lIndex)
                Dim lDimension As BExDimension = Item(CStr(lName))
                If lDimension IsNot Nothing AndAlso Not lNew.Contains(lDimension) Then lNew.Add(lDimension)
            Next
            For Each lDimension As BExDimension In lNew
                lDimension.pAxis = lAxes(lIndex)
            Next
            Renumber(lNew)
        Next
        For Each lAxis As BExDimension.BExAxis In lAxes
            Renumber(OnAxis(lAxis))
        Next
        pRequest.Invalidate()
    End Sub

    ''' <summary>The dimensions named in a column of a table (by InfoObject name or as BExDimension).</summary>
    Public Function DimensionsFromDataSource(ByVal iTable As DataTable, ByVal iColumnName As String) As IEnumerable
        Dim lDimensions As New List(Of BExDimension)
        If iTable Is Nothing Then Return lDimensions
        For Each lRow As DataRow In iTable.Rows
            Dim lValue As Object = lRow(iColumnName)
            Dim lDimension As BExDimension = TryCast(lValue, BExDimension)
            If lDimension Is Nothing AndAlso Not IsDBNull(lValue) Then lDimension = Item(CStr(lValue))
            If lDimension IsNot Nothing Then lDimensions.Add(lDimension)
        Next
        Return lDimensions
    End Function

End Class
