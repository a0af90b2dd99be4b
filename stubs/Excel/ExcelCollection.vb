''' <summary>
''' Excel stand-in: the base of the object model's collections. Members are found 1-based by
''' number or by name (case does not matter); a miss raises what Excel raises. For Each walks a
''' copy, so a loop may delete members as it goes.
''' </summary>
Public MustInherit Class ExcelCollection(Of T As Class)
    Implements IEnumerable

    Friend ReadOnly Items As List(Of T)

    ''' <summary>A collection of its own members, or a view of a list its owner keeps.</summary>
    Protected Sub New(Optional ByVal iItems As List(Of T) = Nothing)
        Items = If(iItems, New List(Of T))
    End Sub

    ''' <summary>The name a member is found by.</summary>
    Protected MustOverride Function KeyOf(ByVal iItem As T) As String

    ''' <summary>The members that count and For Each see (all but hidden ones).</summary>
    Friend Overridable Function Listed() As List(Of T)
        Return Items
    End Function

    Protected Overridable Function NotFound(ByVal iIndex As Object) As Exception
        Return ExcelError.Com("Subscript out of range: " & CStr(iIndex))
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Object) As T
        Get
            Dim lItem As T = Find(Index)
            If lItem Is Nothing Then Throw NotFound(Index)
            Return lItem
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Listed().Count
        End Get
    End Property

    Friend Overridable Function Find(ByVal iIndex As Object) As T
        If TypeOf iIndex Is String Then
            Return Items.FirstOrDefault(Function(x) String.Equals(KeyOf(x), CStr(iIndex), StringComparison.OrdinalIgnoreCase))
        End If
        Dim i As Integer = CInt(iIndex)
        Dim lListed As List(Of T) = Listed()
        If i < 1 OrElse i > lListed.Count Then Return Nothing
        Return lListed(i - 1)
    End Function

    ''' <summary>The first of Prefix1, Prefix2, ... that no member is named.</summary>
    Protected Function FreeName(ByVal iPrefix As String) As String
        Dim n As Integer = 1
        Do While Find(iPrefix & n) IsNot Nothing
            n += 1
        Loop
        Return iPrefix & n
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Listed().ToArray().GetEnumerator()
    End Function
End Class
