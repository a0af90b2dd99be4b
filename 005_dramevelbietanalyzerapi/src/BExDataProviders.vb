''' <summary>The data providers of an application, by name (case-insensitive); Item of an unknown name gives Nothing.</summary>
Public Class BExDataProviders
    Implements IEnumerable

    Private pApplication As BExApplication
    ''' <summary>
    ''' Providers are kept in the order they were added. Position is set on insertion but can be
    ''' changed later (ToDataProvider sets it), so this order can differ from the order by position.
    ''' </summary>
    Private pList As New List(Of BExDataProvider)

    Friend Sub New(ByVal iApplication As BExApplication)
        pApplication = iApplication
    End Sub

    ''' <summary>Adds a new, unassigned data provider (or returns the one of that name).</summary>
    Friend Function Add(ByVal iName As String) As BExDataProvider
        ' Add does nothing new for a name that is already present, ignoring case: adding "DP_1"
        ' after "dp_1" returns the first provider.
        Dim lDataProvider As BExDataProvider = Item(iName)
        If lDataProvider Is Nothing Then
            lDataProvider = New BExDataProvider(pApplication, iName)
            ' The position is the count before adding: the third provider gets 3. After a Remove,
            ' a later Add can repeat a position that is still held; removing one of three and
            ' adding again gives 3 twice.
            lDataProvider.Position = pList.Count + 1
            pList.Add(lDataProvider)
        End If
        Return lDataProvider
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return pList.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iName As String) As BExDataProvider
        Get
            ' Returns the first match, ignoring case, or Nothing.
            Return pList.FirstOrDefault(Function(d) String.Equals(d.Name, iName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Public Sub Remove(ByVal iName As String)
        ' For an unknown name, Item gives Nothing. Add never stores Nothing, so List.Remove finds
        ' nothing and the list is unchanged.
        pList.Remove(Item(iName))
    End Sub

    Public Function GetDataProvidersSortedByPosition() As List(Of BExDataProvider)
        ' OrderBy is stable, so providers with equal positions keep their insertion order.
        Return pList.OrderBy(Function(d) d.Position).ToList
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates a copy, so removing providers inside a For Each over this collection does not
        ' break the loop.
        Return pList.ToList.GetEnumerator()
    End Function

End Class
