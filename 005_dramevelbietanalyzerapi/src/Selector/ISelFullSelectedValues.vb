Namespace Global.dramevel.bi.et.selector.api

    ''' <summary>The entries of a selection.</summary>
    Public Interface ISelFullSelectedValues
        Inherits IEnumerable

        ''' <summary>
        ''' Reads one entry by its position, in addition to the enumeration this interface inherits
        ''' from IEnumerable.
        ''' </summary>
        Default ReadOnly Property Item(ByVal iIndex As Integer) As ISelFullSelectedValue
    End Interface

End Namespace
