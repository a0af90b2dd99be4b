Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>The entries of a selection.</summary>
    Friend Class SelSelectedValues
        Inherits CollectionBase
        Implements ISelFullSelectedValues

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue Implements ISelFullSelectedValues.Item
            Get
                ' The cast succeeds because Add accepts only SelSelectedValue; an index outside
                ' the list throws.
                Return CType(List(iIndex), ISelFullSelectedValue)
            End Get
        End Property

        Friend Sub Add(ByVal iValue As SelSelectedValue)
            ' Entries keep the order in which they were added, and Item reads them by that
            ' position.
            List.Add(iValue)
        End Sub

        Friend Sub Remove(ByVal iValue As SelSelectedValue)
            ' SelSelectedValue does not override Equals, so this removes the same instance that
            ' was added.
            List.Remove(iValue)
        End Sub

    End Class

End Namespace
