' Builds the right-click menu for a condition list, offering a state toggle for the condition
' under the clicked cell. The condition is found through the list item's row-keyed lookup.
Imports dramevel.bi.et.analyzer.api

<System.CLSCompliant(False)>
Public Class BExItemConditionListContextMenu
    Inherits BExItemContextMenu

    Public Shadows ReadOnly Property Item() As BExItemConditionList
        Get
            Return DirectCast(MyBase.Item, BExItemConditionList)
        End Get
    End Property

    Private Sub AddMenuItemCreateException(ByVal lException As BExException)
    End Sub
    Private Sub AddMenuItemDeleteException(ByVal lException As BExException)
    End Sub

    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then Exit Function
        Dim pntCell As System.Drawing.Point
        Dim Con As BExCondition
        ' Y plus one gives the 1-based row key of the first clicked cell; a row without a
        ' condition yields Nothing, and no entry is added.
        pntCell = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)
        Con = Item.Condition(pntCell.Y + 1) 'Detect Index from Design
        If Not Con Is Nothing Then
            AddMenuItemToggleConditionState(Con)
        End If

    End Function
    Friend Sub New(ByVal iItem As BExItemConditionList)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub ' New 
End Class
