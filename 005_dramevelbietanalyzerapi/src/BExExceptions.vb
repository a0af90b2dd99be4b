Imports System.Xml

''' <summary>The exceptions of a request: those of the query definition (EXCEPTION elements) and those created in the workbook.</summary>
Public Class BExExceptions
    Implements IEnumerable

    Private pRequest As BExRequest
    Private pList As List(Of BExException)
    ''' <summary>
    ''' Handed to BExConditions.Load on the first access to List that finds a definition; setting it
    ''' after that has no effect here.
    ''' </summary>
    Friend Pending As BExDeSer_Con()

    Friend Sub New(ByVal iRequest As BExRequest)
        pRequest = iRequest
    End Sub

    Private ReadOnly Property List As List(Of BExException)
        Get
            ' Without a definition each access returns a new empty list and caches nothing; once
            ' loaded, the list is kept.
            If pList Is Nothing Then
                If pRequest.Definition Is Nothing Then Return New List(Of BExException)
                pList = BExConditions.Load(pRequest, Pending, "E", "EXCEPTION", AddressOf BExException.FromXml)
            End If
            Return pList
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iElementUId As String) As BExException
        Get
            ' Nothing when no exception has the id; the first match if several do.
            Return List.FirstOrDefault(Function(e) e.ElementUId = iElementUId)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public ReadOnly Property ExceptionList As ArrayList
        Get
            ' A copy: adding to or removing from it leaves the collection unchanged.
            Return New ArrayList(List)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList.GetEnumerator
    End Function

    Public Function AddNew() As BExException
        ' The new id is a 32-character upper-case hex GUID (format N); unlike Remove, adding does
        ' not invalidate the request.
        Dim lException As New BExException(pRequest, Guid.NewGuid.ToString("N").ToUpperInvariant, False)
        List.Add(lException)
        Return lException
    End Function

    Public Sub Remove(ByVal iException As BExException)
        List.Remove(iException)
        pRequest.Invalidate()
    End Sub

    ''' <summary>Gives every data cell of a computed result the highest alert level of the active exceptions.</summary>
    Friend Sub Apply(ByVal iResult As BExResult)
        ' Exceptions flagged ExceptionAfterListCalc are left out here, as are inactive ones.
        Dim lExceptions As List(Of BExException) = List.Where(Function(e) e.Active AndAlso Not e.ExceptionAfterListCalc).ToList
        For lRow As Integer = 0 To iResult.RowTuples.Count - 1
            For lColumn As Integer = 0 To iResult.ColumnTuples.Count - 1
                ' Starts at 0 and keeps the highest level returned, e.g. 3 and 7 give 7; with no
                ' exceptions each cell is reset to 0.
                Dim lLevel As Integer = 0
                For Each lException As BExException In lExceptions
                    lLevel = Math.Max(lLevel, lException.AlertLevel(iResult, lRow, lColumn))
                Next
                iResult.DataCells(lRow, lColumn).AlertLevel = CType(lLevel, BExDataCell.BExAlertLevel)
            Next
        Next
    End Sub

End Class
