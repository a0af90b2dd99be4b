''' <summary>
''' The items of an application by name. Items are created from a parameter (RENDER_CLASS names the
''' item class in the host's assembly) and deleted with their objects.
''' </summary>
Public Class BExItems
    Implements IEnumerable

    Private ReadOnly pApplication As BExApplication
    Private ReadOnly pItems As New List(Of BExItem)

    Friend Sub New(ByVal iApplication As BExApplication)
        pApplication = iApplication
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return pItems.Count
        End Get
    End Property

    ''' <summary>The item of that name (any case), or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal iName As String) As BExItem
        Get
            Return pItems.Find(Function(i) String.Equals(i.Name, iName, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>A number that no item name ends with as "_number" yet: one more than the highest in use.</summary>
    Public Function GetItemNameNumber() As String
        Dim lHighest As Integer = 0
        For Each lItem As BExItem In pItems
            Dim lNumber As Integer
            If Integer.TryParse(lItem.Name.Substring(lItem.Name.LastIndexOf("_"c) + 1), lNumber) Then lHighest = Math.Max(lHighest, lNumber)
        Next
        Return CStr(lHighest + 1)
    End Function

    ''' <summary>
    ''' Creates the item that iParameter describes: an instance of RENDER_CLASS from the host's
    ''' assembly, named ITEM_NAME, built by its Create. An item of the same name is replaced.
    ''' </summary>
    Friend Function Create(ByVal iParameter As BExParameter) As BExItem
        Dim lClass As Type = pApplication.ExecutingAssembly.GetType(iParameter.Item("RENDER_CLASS"), False, True)
        If lClass Is Nothing OrElse Not GetType(BExItem).IsAssignableFrom(lClass) Then
            Throw New BExItem.CreationFailed("Unknown item class " & iParameter.Item("RENDER_CLASS"))
        End If
        If Item(iParameter.Item("ITEM_NAME")) IsNot Nothing Then Delete(iParameter.Item("ITEM_NAME"))
        Dim lItem As BExItem = CType(Activator.CreateInstance(lClass), BExItem)
        lItem.Attach(pApplication)
        pItems.Add(lItem)
        Try
            lItem.Create(iParameter)
        Catch
            pItems.Remove(lItem)
            Throw
        End Try
        Return lItem
    End Function

    ''' <summary>Deletes the item with its objects (OnDelete) and releases it.</summary>
    Public Sub Delete(ByVal iName As String)
        Dim lItem As BExItem = Item(iName)
        If lItem Is Nothing Then Return
        pItems.Remove(lItem)
        Try
            lItem.OnDelete()
        Finally
            lItem.Dispose()
        End Try
    End Sub

    Friend Sub Remove(ByVal iItem As BExItem)
        pItems.Remove(iItem)
    End Sub

    ''' <summary>A copy of the items, safe to walk while items are deleted.</summary>
    Friend Function ToArray() As BExItem()
        Return pItems.ToArray
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return pItems.ToArray.GetEnumerator
    End Function

End Class
