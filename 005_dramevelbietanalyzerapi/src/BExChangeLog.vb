''' <summary>
''' The values typed into the input-ready cells of a data provider that are not yet transferred to
''' the backend (planning), by the result cell (column and row) they change.
''' </summary>
Public Class BExChangeLog

    ''' <summary>The outcome of AddChange: whether the value was accepted and whether it is a change.</summary>
    Public Structure AddChangeResult
        Public nValueSyntaxCorrect As Boolean
        Public nChangeAdded As Boolean
    End Structure

    ''' <summary>A changed cell: result column and row (1-based) and the new value.</summary>
    Friend Structure Change
        Friend Column As Integer
        Friend Row As Integer
        Friend Value As Object
    End Structure

    Private ReadOnly pDataProvider As BExDataProvider
    Private ReadOnly pChanges As New Dictionary(Of Point, Change)
    Private pNewLinesAsked As Boolean

    Friend Sub New(ByVal iDataProvider As BExDataProvider)
        pDataProvider = iDataProvider
    End Sub

    ''' <summary>
    ''' Records iValue for the result cell (iColumn, iRow) when it suits the cell's type (N number
    ''' or empty: a number; D, T: a date or time; C: any) and differs from iOldValue.
    ''' </summary>
    Public Function AddChange(ByVal iValue As Object, ByVal iOldValue As Object, ByVal iOldGridValue As Object, _
                              ByVal iColumn As Integer, ByVal iRow As Integer, ByVal iDataType As Char) As AddChangeResult
        Dim lResult As AddChangeResult
        Select Case iDataType
            Case "D"c, "T"c
                lResult.nValueSyntaxCorrect = IsDate(iValue)
            Case "C"c
                lResult.nValueSyntaxCorrect = True
            Case Else
                lResult.nValueSyntaxCorrect = iValue IsNot Nothing AndAlso IsNumeric(iValue)
        End Select
        If Not lResult.nValueSyntaxCorrect OrElse Object.Equals(iValue, iOldValue) Then Return lResult
        Dim lChange As Change = Nothing
        lChange.Column = iColumn
        lChange.Row = iRow
        lChange.Value = iValue
        pChanges(New Point(iColumn, iRow)) = lChange
        lResult.nChangeAdded = True
        Return lResult
    End Function

    ''' <summary>The value the grid cell (0-based) shows now: the changed one, else the result's.</summary>
    Public Function CurrentValue(ByVal iX As Integer, ByVal iY As Integer) As Object
        Dim lGrid As BExGrid = pDataProvider.Result.Grid
        Dim lChange As Change = Nothing
        If pChanges.TryGetValue(New Point(lGrid.CellColumn(iX, iY), lGrid.CellRow(iX, iY)), lChange) Then Return lChange.Value
        Return lGrid.Data(iX, iY)
    End Function

    ''' <summary>Values are changed and not yet transferred.</summary>
    Public ReadOnly Property PendingChange() As Boolean
        Get
            Return pChanges.Count > 0
        End Get
    End Property

    ''' <summary>Whether the user was already asked about new lines in this interaction.</summary>
    Friend Property NewLinesAsked() As Boolean
        Get
            Return pNewLinesAsked
        End Get
        Set(ByVal value As Boolean)
            pNewLinesAsked = value
        End Set
    End Property

    Public Sub ResetNewLinesAsked()
        pNewLinesAsked = False
    End Sub

    Friend ReadOnly Property Changes() As IEnumerable(Of Change)
        Get
            Return pChanges.Values.ToList
        End Get
    End Property

    ''' <summary>Forgets the changes (after they were transferred, or reset).</summary>
    Friend Sub Clear()
        pChanges.Clear()
    End Sub

End Class
