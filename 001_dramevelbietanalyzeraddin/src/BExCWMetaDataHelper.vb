''' <summary>
''' The command wizard's meta items: the top-level item groups and the children of an item. The
''' add-in holds no command metadata for the wizard, so there are no item groups.
''' </summary>
<CLSCompliant(False)>
Public NotInheritable Class BExCWMetaDataHelper

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property GetTopLevelItemGroups() As BExCWMetaItems
        Get
            Return New BExCWMetaItems
        End Get
    End Property

    Public Shared Function GetChildrenForItem(ByVal iItem As BExCWMetaItem) As BExCWMetaItems
        If iItem.Children Is Nothing Then Return New BExCWMetaItems
        Return iItem.Children
    End Function

End Class
