' Builds the right-click menu for a navigation block item on a worksheet. BuildMenu first calls
' the base menu, then needs a data provider with a request and a dimension found at the clicked
' cell; if any of these is missing it returns False. Navigation entries such as back, filter,
' drill and sort are added only when the stored navigation block allows navigation. Property
' dialogs are added whenever a dimension is found.
Option Explicit On
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)>
Public Class BExItemNavBlockContextMenu
    Inherits BExItemContextMenu

    Dim pItem As BExItemNavBlock

    Protected Overrides Function BuildMenu(iAreas As Object) As Boolean

        ' When the base BuildMenu returns True, this method returns False without adding its own
        ' entries.
        If (MyBase.BuildMenu(iAreas))
            Return False
        End If

        If Item.DataProvider Is Nothing OrElse Item.DataProvider.Request Is Nothing
            Return False
        End If

        ' The dimension is looked up by workbook name, sheet name and the address of the first
        ' selected area.
        Dim lDim As BExDimension = Item.GetInfoObjectFromLocation(Item.Application.Workbook.Name, Item.Worksheet.Name, iAreas.item(1).Address)

        If lDim Is Nothing
            Return False
        End If

        If pItem.AllowNavigation

            AddMenuItemBack()

            AddMenuItemBackToStart()

            AddSeparator(False)

            BuildMenuPlanning()


            If Not lDim Is Nothing
                AddMenuItemSelectFilterValue(lDim)
                AddMenuItemRemoveFilter(lDim.Filters)
                If lDim.IsStructure Then
                    AddMenuItemAddLocalFormula(lDim)
                End If
                AddMenuItemDrillDown(lDim, False, Nothing)
                AddMenuItemRemoveDrillDown(lDim)
                AddMenuItemDrillAcross(lDim, 0, Nothing)
                AddSeparator(False)

                ' Expand-to-level needs an active hierarchy on a dimension that is not a
                ' structure.
                If lDim.HierarchyActive And Not lDim.IsStructure
                    AddMenuItemExpandToLevel(lDim)
                End If

                If Not lDim.IsStructure
                    BuildMenuSort(lDim)
                End If
            End If
        End If

        If Not lDim Is Nothing
            AddMenuItemCharacteristicPropertiesDialouge(lDim)
        End If

        AddMenuItemQueryPropertiesDialog()


        ' Drill across sheets is offered only for a column dimension with no hierarchy and only
        ' single-value filters, and only when navigation is allowed.
        If lDim.Axis = BExDimension.BExAxis.COLUMN And lDim.HierarchyActive = False And _
            lDim.Filters.IsOnlySingleValues And lDim.HierarchyName = "" And pItem.AllowNavigation Then
            AddMenuItemDrillAcrossSheets(lDim)
        End If

        If Not Item.DataProvider Is Nothing And Item.DataProvider.Request.Conditions.Count>0
            AddSeparator(False)
            AddMenuItemCurrentConditions()
        End If

        Return True
    End Function

    Friend Sub New(iItem As BExExcelItem)

        MyBase.New(iItem, BExConnect.HWND)
        ' The item is converted implicitly, so iItem must be a navigation block at run time.
        pItem = iItem

    End Sub

End Class
