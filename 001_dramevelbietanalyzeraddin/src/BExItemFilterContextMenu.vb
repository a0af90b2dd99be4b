' Builds a filter item's right-click menu with Back, Back to start, a separator and the query
' properties dialog, unless the base builder already returned True.
Imports dramevel.bi.et.analyzer.api

<System.CLSCompliant(False)> Public Class BExItemFilterContextMenu
    Inherits BExItemContextMenu

    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then
            Exit Function
        End If

        AddMenuItemBack()
        AddMenuItemBackToStart()
        AddSeparator(False)

        AddMenuItemQueryPropertiesDialog()

        BuildMenu = True
    End Function
    Friend Sub New(ByVal iItem As BExExcelItem)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub
End Class
