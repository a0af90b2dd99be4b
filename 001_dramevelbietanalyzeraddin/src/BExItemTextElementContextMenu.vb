' Builds the context menu for a text element item by adding two back-navigation entries and a
' query properties entry, but only once the item's data provider is assigned.
Option Explicit On
Option Strict Off

Imports dramevel.spc.remote.client.util
Imports dramevel.spc.remote.client.object.imp
Imports dramevel.spc.remote.shared.command.info

Imports dramevel.bi.et.analyzer.connector.impl
Imports dramevel.bi.et.analyzer.addin.impl
Imports dramevel.bi.et.analyzer.gui.imp
Imports cm = dramevel.bi.et.analyzer.gui.imp.custommenu.command
Imports dramevel.bi.et.analyzer.gui.util
Imports dramevel.bi.et.analyzer.services

<CLSCompliant(False)> _
Public Class BExItemTextElementContextMenu
    Inherits BExItemContextMenu

    Friend Sub New(ByVal iItem As BExExcelItem)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub

    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then Return False

        ' With no assigned data provider, the method returns False and adds none of the entries
        ' below.
        If Item.DataProvider.IsAssigned = False Then Return False


        AddMenuItemBack()
        AddMenuItemBackToStart()

        ' The separator keeps the navigation entries apart from the query properties entry.
        AddSeparator(False)
        AddMenuItemQueryPropertiesDialog()


        ' True reports that the entries were added.
        Return True
    End Function
End Class
