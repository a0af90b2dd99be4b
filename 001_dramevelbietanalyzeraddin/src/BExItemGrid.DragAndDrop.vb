' Implements drag and drop on the grid item. OnDrag maps the Excel cell where a drag starts to a
' grid cell. If the grid is online, navigation is on and that cell is a characteristic caption,
' value or structure member, it fills the drag source with a type, a dimension and the selected
' values. OnDrop maps the drop cell and the drag cell the same way, requires both items to share
' one DataProvider, and stores a drop action and a cursor in the handler. The action is one of
' exchange, add drilldown, expand, set filter values or set members. Both methods need
' pGridClipArea.RecalcBuffer to succeed before any coordinate conversion.
Imports System.Drawing
Imports dramevel.bi.et.analyzer.api

Partial Public Class BExItemGrid
    Inherits BExExcelItem

    ''' <summary>
    ''' Checks if the drag source is suitable for drop on a BEx Analyzer special item
    ''' Build a drag source object and pass it to OnDrop if drop may be allowed.
    ''' </summary>
    ''' <param name="cDragSource">Reference to a not initialized BExDragSource object </param>
    ''' <returns>True if the drag source is suitable and OnDrop should be called</returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnDrag(ByVal cDragSource As BExDragAndDropProcessor.BExDragSource) As Boolean

        ' A grid whose DataProvider is offline cannot be dragged from; without a DataProvider this
        ' check is skipped.
        If Not DataProvider Is Nothing Then
            If Not DataProvider.Online Then
                Return False
            End If
        End If

        ' With pNavigation False the item takes part in no drag at all.
        If Not pNavigation Then
            Return False
        End If

        ' Exit Function in a Boolean function returns False, so a failed buffer recalculation
        ' rejects the drag just like the Return False lines.
        If Not pGridClipArea.RecalcBuffer(False) Then
            Exit Function
        End If

        Dim lDragRange As Object
        ' Only the top-left cell of the source range matters below, because Column and Row of a
        ' multi-cell Excel range refer to its first cell.
        lDragRange = Range(cDragSource.SheetName, cDragSource.RangeAddress)

        Dim lDragCellCoordinatesInItemRange As Point
        ' Converts the sheet column and row into a position relative to the item's range.
        lDragCellCoordinatesInItemRange = Me.GetCoordinatesInItemRange(lDragRange.Column, lDragRange.Row, True)

        Dim lDragCoordinatesInModel As Point
        ' Adding 1 before GetCoordinatesInModel and subtracting 1 after it moves from item-range
        ' offsets to the positions that method works with and back. For example, item offset (2,0)
        ' is passed as (3,1); a model answer of (5,1) gives grid cell (4,0).
        lDragCoordinatesInModel = pGridClipArea.GetCoordinatesInModel(lDragCellCoordinatesInItemRange.X + 1, lDragCellCoordinatesInItemRange.Y + 1)

        Dim lDRAGStartCellColRow As Point
        lDRAGStartCellColRow.X = lDragCoordinatesInModel.X - 1
        lDRAGStartCellColRow.Y = lDragCoordinatesInModel.Y - 1


        ' A start cell outside the result grid, such as a header row above it, cannot be dragged.
        If Not DataProvider.Result.Grid.isCellInBounds(lDRAGStartCellColRow) Then
            Return False
        End If

        '2008.9.12, add try catch clause.
        Dim lCellType As BExGrid.BExCellType
        ' CellType is first read inside Try so that a NullReferenceException rejects the drag with
        ' False before the Select below reads it again.
        Try
            lCellType = DataProvider.Result.Grid.CellType(lDRAGStartCellColRow)
        Catch ex As NullReferenceException
            Return False
        End Try


        Select Case DataProvider.Result.Grid.CellType(lDRAGStartCellColRow)

            ' A caption or name cell drags the whole characteristic, so no values are collected.
            Case BExGrid.BExCellType.CHA_CAPTION, BExGrid.BExCellType.CHA_NAME
                cDragSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption
                cDragSource.Dimension = DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                Return True

            Case BExGrid.BExCellType.CHA_VALUE, BExGrid.BExCellType.CHA_KEY

                ' Both And operands are evaluated. The test spots a selection covering a whole
                ' sheet, 65536 by 256 cells or 1048576 by 16384 cells, and rejects it unless
                ' IsSubSet accepts it against the grid's data range. Any smaller selection passes
                ' at once.
                If (Not CBool(BExConnect.ExcelApplication.selection.rows.count = 65536 And BExConnect.ExcelApplication.selection.columns.count = 256) AndAlso _
                        Not CBool(BExConnect.ExcelApplication.selection.rows.count = 1048576 And BExConnect.ExcelApplication.selection.columns.count = 16384)) _
                    OrElse IsSubSet(BExConnect.ExcelApplication.selection, Me.pGridClipArea.DataRange) Then
                    cDragSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicValues
                Else
                    Return False
                End If

                ' The dragged dimension comes from the start cell, not from the rest of the
                ' selection.
                cDragSource.Dimension = DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                ' Selections with more rows than cMaxSelectionRows are first cut down to the
                ' item's range before values are read.
                If BExConnect.ExcelApplication.selection.rows.count > cMaxSelectionRows Then
                    'member selection to description dialog
                    GetSelectedValuesSelection(BExConnect.ExcelApplication.selection, cDragSource)
                Else
                    GetSelectedValues(BExConnect.ExcelApplication.Selection, cDragSource)
                End If
                Return True

            ' A structure member follows the same selection rules as characteristic values but is
            ' tagged as StructureMember, which OnDrop handles by rebuilding member order.
            Case BExGrid.BExCellType.STRUCTUREMEMBER

                If (Not CBool(BExConnect.ExcelApplication.selection.rows.count = 65536 And BExConnect.ExcelApplication.selection.columns.count = 256) AndAlso _
                        Not CBool(BExConnect.ExcelApplication.selection.rows.count = 1048576 And BExConnect.ExcelApplication.selection.columns.count = 16384)) _
                    OrElse IsSubSet(BExConnect.ExcelApplication.selection, pGridClipArea.DataRange) Then
                    cDragSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.StructureMember
                Else
                    Return False
                End If

                cDragSource.Dimension = DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                If BExConnect.ExcelApplication.selection.rows.count > cMaxSelectionRows Then
                    'member selection to description dialog
                    GetSelectedValuesSelection(BExConnect.ExcelApplication.selection, cDragSource)
                Else
                    GetSelectedValues(BExConnect.ExcelApplication.Selection, cDragSource)
                End If
                Return True

            ' Data cells, result cells and every other cell type are not drag sources.
            Case Else
                Return False

        End Select

    End Function


    ''' <summary>
    '''  Sets the cDropHandler with drop zone informations incl. drop action object
    ''' </summary>
    ''' <param name="iTargetRange">The drop target range copied from excel </param>
    ''' <param name="cDropHandler">returns some drop handling informations, incl. the drop action object</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnDrop(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)
        ' Any NullReferenceException in the body ends up in the outer Catch, which only traces it;
        ' the handler then keeps whatever HandleDrop and Cursor it already had. Other exception
        ' types are not caught here.
        Try
            Dim lDragRange As Object

            Dim lDragCoordinatesInModel As Point
            Dim lCursorCellColRow As Point
            Dim lDRAGStartCellColRow As Point
            Dim lDropCoordinatesInModel As Point
            Dim lDropCellCoordinatesInItemRange As Point
            Dim lDropZoneCellColRow As Point
            Dim lTargetDimension As BExDimension
            Dim lIsDropEqualDrag As Boolean = False

            ' The same preconditions as in OnDrag: navigation enabled, an online DataProvider and
            ' a successful buffer recalculation.
            If Not pNavigation Then
                Exit Sub
            End If

            If DataProvider Is Nothing Then
                Exit Sub
            Else
                If DataProvider.Online = False Then
                    Exit Sub
                End If
            End If

            If pGridClipArea.RecalcBuffer(False) = False Then
                Exit Sub
            End If

            'Calculate Drop coords
            lCursorCellColRow = GetCoordinatesInItemRange(iTargetRange.Column, iTargetRange.Row, True)
            ' Despite its name, lDRAGStartCellColRow holds the grid cell under the drop target,
            ' worked out with the same +1/−1 conversion as in OnDrag.
            lDragCoordinatesInModel = pGridClipArea.GetCoordinatesInModel(lCursorCellColRow.X + 1, lCursorCellColRow.Y + 1)
            'TargetCell as .NET type Point
            lDRAGStartCellColRow.X = lDragCoordinatesInModel.X - 1
            lDRAGStartCellColRow.Y = lDragCoordinatesInModel.Y - 1

            ' The drag range is resolved again from the stored sheet name and address, and its
            ' grid cell goes into lDropZoneCellColRow.
            lDragRange = Range(cDropHandler.DragSource.SheetName, cDropHandler.DragSource.RangeAddress)

            'dragCoords
            lDropCellCoordinatesInItemRange = Me.GetCoordinatesInItemRange(lDragRange.Column, lDragRange.Row, True)
            lDropCoordinatesInModel = pGridClipArea.GetCoordinatesInModel(lDropCellCoordinatesInItemRange.X + 1, lDropCellCoordinatesInItemRange.Y + 1)
            lDropZoneCellColRow.X = lDropCoordinatesInModel.X - 1
            lDropZoneCellColRow.Y = lDropCoordinatesInModel.Y - 1

            ' True when the target column lies at or left of the dragged column. The structure
            ' member branch uses this to place dragged members before or after the target.
            If lDRAGStartCellColRow.X <= lDropZoneCellColRow.X Then
                lIsDropEqualDrag = True
            End If

            If cDropHandler.DragSource Is Nothing Then
                Exit Sub
            End If

            If cDropHandler.DragSource.Item Is Nothing Then
                Exit Sub
            End If

            If cDropHandler.DragSource.Item.DataProvider Is Nothing Then
                Exit Sub
            End If

            ' Drops are only handled between cells of the same DataProvider; dragging from another
            ' grid sets no action.
            If Not Me.DataProvider Is cDropHandler.DragSource.Item.DataProvider Then
                Exit Sub
            End If

            Try
                ' A target cell without a readable dimension ends the drop with no action.
                lTargetDimension = Me.DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
            Catch ex As Exception
                Exit Sub
            End Try

            Select Case cDropHandler.DragSource.DragDropSourceType
                Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption
                    ' Dropping a characteristic onto itself does nothing.
                    If lTargetDimension Is cDropHandler.DragSource.Dimension Then
                        Exit Sub
                    End If
                    Select Case Me.DataProvider.Result.Grid.CellType(lDRAGStartCellColRow)

                        Case BExGrid.BExCellType.CHA_NAME, BExGrid.BExCellType.CHA_CAPTION
                            ' Dropping onto another caption swaps the dragged dimension with the
                            ' InfoObject of the target caption.
                            cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropExchange(cDropHandler.DragSource.Dimension, Me.DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow).InfoObject)
                            cDropHandler.Cursor = BExDragAndDropProcessor.psDropExchangeCursor

                        Case BExGrid.BExCellType.STRUCTUREMEMBER
                            If lTargetDimension Is Nothing Then Exit Sub
                            ' Posit + 1 inserts the dragged characteristic right after the target
                            ' dimension on that dimension's axis, and the cursor shows which axis.
                            cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddDrilldown(cDropHandler.DragSource.Dimension, lTargetDimension.Axis, lTargetDimension.Posit + 1)
                            If lTargetDimension.Axis = BExDimension.BExAxis.COL Then
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                            Else
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                            End If
                        ' Value, key and empty cells get the same add-drilldown action as
                        ' structure members.
                        Case BExGrid.BExCellType.CHA_VALUE, BExGrid.BExCellType.CHA_KEY, BExGrid.BExCellType.NONE
                            If lTargetDimension Is Nothing Then Exit Sub
                            cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddDrilldown(cDropHandler.DragSource.Dimension, lTargetDimension.Axis, lTargetDimension.Posit + 1)
                            If lTargetDimension.Axis = BExDimension.BExAxis.COL Then
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                            Else
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                            End If

                        Case BExGrid.BExCellType.RESULT_MEMBER_TEXT

                            Dim lAxis As BExDimension.BExAxis
                            ' A result text in or left of the first data column, with a dragged
                            ' dimension whose Axis is not 0, expands on the row axis. The cell one
                            ' column to the left is checked first, and the drop is dropped if that
                            ' cell already belongs to the dragged dimension.
                            If lDRAGStartCellColRow.X <= Me.DataProvider.Result.Grid.FirstDataCell.X AndAlso cDropHandler.DragSource.Dimension.Axis <> 0 Then
                                ' At column 0 there is no left neighbour, so the check is skipped
                                ' and ROW is used directly.
                                If lDRAGStartCellColRow.X >= 1 Then
                                    lDRAGStartCellColRow.X -= 1
                                    Dim LeftTarget As BExDimension = Me.DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                                    If Not LeftTarget Is Nothing Then
                                        If LeftTarget Is cDropHandler.DragSource.Dimension Then
                                            Exit Sub
                                        End If
                                    End If
                                End If
                                lAxis = BExDimension.BExAxis.ROW
                            Else
                                ' Otherwise, a result text in or above the first data row expands
                                ' on the column axis after the same check on the cell above. A
                                ' result text inside the data area sets no action.
                                If lDRAGStartCellColRow.Y <= Me.DataProvider.Result.Grid.FirstDataCell.Y Then
                                    If lDRAGStartCellColRow.Y >= 1 Then
                                        lDRAGStartCellColRow.Y -= 1
                                        Dim UpperTarget As BExDimension = Me.DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                                        If Not UpperTarget Is Nothing Then
                                            If UpperTarget Is cDropHandler.DragSource.Dimension Then
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                    lAxis = BExDimension.BExAxis.COL
                                Else
                                    Exit Sub
                                End If
                            End If

                            cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropExpand(cDropHandler.DragSource.Dimension, lAxis)
                            If lAxis = BExDimension.BExAxis.COL Then
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                            Else
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                            End If

                    End Select

                Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicValues

                    Dim lIsSubresult As Boolean = False

                    ' Dropping values back onto their own non-structure dimension is ignored. For
                    ' a structure the dimension test is skipped, so the InfoObject test below
                    ' decides.
                    If Not lTargetDimension.IsStructure Then
                        If lTargetDimension Is cDropHandler.DragSource.Dimension Then
                            Exit Sub
                        End If
                    End If

                    'check if the infoobject of the dragsource and the dropsource are the same
                    Try
                        ' If either dimension is Nothing the NullReferenceException is swallowed
                        ' and lIsSubresult stays False, which leads to the drilldown branch.
                        If cDropHandler.DragSource.Dimension.InfoObject = lTargetDimension.InfoObject Then
                            lIsSubresult = True
                        End If
                    Catch ex As NullReferenceException
                    End Try


                    ' Same InfoObject: the dragged values are moved in front of the target member
                    ' by rebuilding the filter list in member order.
                    If lIsSubresult Then
                        'Subresult selection filter or keyfigure change
                        'Add to filter members
                        Dim lBexFilterDescription As BExFilters.BexFilterDescription
                        Dim lCurrentTargetMember As String
                        Dim lMemberListToBeFiltered As System.Collections.IList
                        lCurrentTargetMember = Me.DataProvider.Result.Grid.CellValue(lDRAGStartCellColRow)
                        lMemberListToBeFiltered = New System.Collections.ArrayList
                        ' Walks the target dimension's members in order, skipping the key "SUMME"
                        ' and keys already listed. At the target member all dragged values are
                        ' inserted first. Then the member itself is added unless it equals the
                        ' first dragged value. Example: members A, B, C, D, target cell C, dragged
                        ' [A]. A is skipped as the first dragged value, B is added, at C the list
                        ' gets A and then C, and D is added, giving [B, A, C, D].
                        For Each lMemberDesc As DictionaryEntry In lTargetDimension.CharacteristicMembers
                            If lMemberDesc.Key <> "SUMME" Then
                                If Not lMemberListToBeFiltered.Contains(lMemberDesc.Key) Then
                                    If lMemberDesc.Key = lCurrentTargetMember Then
                                        For Each lBexFilterDescription In cDropHandler.DragSource.Values
                                            If Not lMemberListToBeFiltered.Contains(lBexFilterDescription.Value) Then
                                                lMemberListToBeFiltered.Add(lBexFilterDescription.Value)
                                            End If
                                        Next
                                    End If
                                    If Not lMemberListToBeFiltered.Contains(lMemberDesc.Key) Then
                                        ' Only the first dragged value is compared here, so with
                                        ' several dragged values the others are kept out by the
                                        ' Contains checks once they have been inserted at the
                                        ' target.
                                        Dim lBE As BExFilters.BexFilterDescription = cDropHandler.DragSource.Values(0)
                                        If Not (lBE.Value = lMemberDesc.Key) Then
                                            lMemberListToBeFiltered.Add(lMemberDesc.Key)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' The True argument is passed through to DropSetFilterValues unchanged;
                        ' the cursor shows a placement rather than a drilldown.
                        cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropSetFilterValues(cDropHandler.DragSource.Dimension, lMemberListToBeFiltered, True)
                        cDropHandler.Cursor = BExDragAndDropProcessor.psDropPlaceCursor
                    Else
                        Try
                            ' A Nothing target dimension raises a NullReferenceException here. It
                            ' is swallowed, and the next line leaves without setting a cursor.
                            cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddDrilldown(cDropHandler.DragSource.Dimension, lTargetDimension.Axis, lTargetDimension.Posit + 1)
                        Catch ex As NullReferenceException
                        End Try
                        If lTargetDimension Is Nothing Then Exit Sub
                        If lTargetDimension.Axis = BExDimension.BExAxis.COL Then
                            cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                        Else
                            cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                        End If

                    End If

                Case BExDragAndDropProcessor.BExDragDropSourceType.StructureMember

                    ' A structure member dropped onto a cell of the same InfoObject reorders the
                    ' visible members; anything else falls to the Select in the Else branch.
                    If Not lTargetDimension Is Nothing AndAlso cDropHandler.DragSource.Dimension.InfoObject = lTargetDimension.InfoObject Then

                        Dim lMemberUID As String
                        ' The target cell's value is compared with each member's ElementUID to
                        ' find the insertion point.
                        lMemberUID = Me.DataProvider.Result.Grid.CellValue(lDRAGStartCellColRow)

                        If Me.DataProvider.Result.Grid.CellType(lDRAGStartCellColRow) = BExGrid.BExCellType.STRUCTUREMEMBER Then
                            If lDRAGStartCellColRow = lDropCellCoordinatesInItemRange Then
                                Exit Sub 'does likely not occure
                            End If
                        End If

                        Dim lNewMemberList As System.Collections.IList
                        lNewMemberList = New System.Collections.ArrayList
                        ' Only SHOWN members are kept, in their current order. A member already in
                        ' the list is skipped, so a dragged member inserted earlier is not added
                        ' twice.
                        For Each lBexMember As BExMember In lTargetDimension.Members
                            If lBexMember.Visiblity = BExMember.BExVisibility.SHOWN Then
                                If Not lNewMemberList.Contains(lBexMember.ElementUID) Then
                                    Dim lAlreadyIncludedMember As Boolean
                                    lAlreadyIncludedMember = False
                                    ' The counter starts at the number of dragged values. When
                                    ' dropping left it drops before each check, so the last value
                                    ' sees 0; when dropping right it drops after, so the first
                                    ' value sees the full count. This places the target member
                                    ' after or before the dragged ones.
                                    Dim lListCountForEndeLogic As Integer
                                    lListCountForEndeLogic = cDropHandler.DragSource.Values.Count
                                    For Each lBexMemberShown As Object In cDropHandler.DragSource.Values
                                        If lIsDropEqualDrag Then
                                            lListCountForEndeLogic -= 1
                                        End If
                                        Dim lBexMemberToInsertInSelectionList As Object
                                        ' A filter description that matches the current member
                                        ' marks it as already included, so the member is not added
                                        ' again at its old position; values of other types are
                                        ' compared by their ToString text.
                                        If TypeOf (lBexMemberShown) Is BExFilters.BexFilterDescription Then
                                            lBexMemberToInsertInSelectionList = CType(lBexMemberShown, BExFilters.BexFilterDescription).Value
                                            If lBexMemberToInsertInSelectionList = lBexMember.ElementUID Then
                                                lAlreadyIncludedMember = True
                                            End If
                                        Else
                                            lBexMemberToInsertInSelectionList = lBexMemberShown.ToString
                                            If lBexMemberToInsertInSelectionList = lBexMember.ElementUID Then
                                                lAlreadyIncludedMember = False
                                            End If
                                        End If
                                        If lBexMember.ElementUID = lMemberUID Then
                                            ' Dropping left inserts every dragged value and then
                                            ' the target. Example: shown M1..M4, dragged [M4],
                                            ' target M2 gives [M1, M4, M2, M3], and M4 is later
                                            ' skipped as already listed.
                                            If lIsDropEqualDrag Then
                                                If Not lNewMemberList.Contains(lBexMemberToInsertInSelectionList) Then
                                                    lNewMemberList.Add(lBexMemberToInsertInSelectionList)
                                                End If
                                                If lListCountForEndeLogic = 0 And Not lNewMemberList.Contains(lBexMember.ElementUID) Then
                                                    lNewMemberList.Add(lBexMember.ElementUID)
                                                End If
                                            Else
                                                ' Dropping right adds the target first and then the
                                                ' dragged values. Example: shown M1..M4, dragged
                                                ' [M1], target M3 gives [M2, M3, M1, M4], because M1
                                                ' was marked already included when its own turn
                                                ' came.
                                                If lListCountForEndeLogic = cDropHandler.DragSource.Values.Count And Not lNewMemberList.Contains(lBexMember.ElementUID) Then
                                                    lNewMemberList.Add(lBexMember.ElementUID)
                                                End If
                                                If Not lNewMemberList.Contains(lBexMemberToInsertInSelectionList) Then
                                                    lNewMemberList.Add(lBexMemberToInsertInSelectionList)
                                                End If
                                            End If
                                        End If
                                        If Not lIsDropEqualDrag Then
                                            lListCountForEndeLogic -= 1
                                        End If
                                    Next
                                    ' Members that are neither the target nor dragged keep their
                                    ' place by being added after the scan.
                                    If Not lNewMemberList.Contains(lBexMember.ElementUID) And Not lAlreadyIncludedMember Then
                                        lNewMemberList.Add(lBexMember.ElementUID)
                                    End If
                                End If
                            End If
                        Next

                        ' The new order is applied as the full member list of the dragged
                        ' dimension.
                        cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropSetMembers(cDropHandler.DragSource.Dimension, lNewMemberList)
                        cDropHandler.Cursor = BExDragAndDropProcessor.psDropExchangeCursor
                    Else
                        Select Case Me.DataProvider.Result.Grid.CellType(lDRAGStartCellColRow)

                            Case BExGrid.BExCellType.CHA_CAPTION, BExGrid.BExCellType.CHA_NAME
                                ' Onto a caption of another characteristic, the target dimension
                                ' is exchanged with the dragged structure's InfoObject, the
                                ' reverse of the caption case above.
                                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropExchange(lTargetDimension, cDropHandler.DragSource.Dimension.InfoObject)
                                cDropHandler.Cursor = BExDragAndDropProcessor.psDropExchangeCursor

                            Case BExGrid.BExCellType.CHA_VALUE, BExGrid.BExCellType.CHA_KEY, BExGrid.BExCellType.STRUCTUREMEMBER, BExGrid.BExCellType.NONE
                                ' The dimension is read again for the drop cell before the
                                ' drilldown is built after it.
                                lTargetDimension = Me.DataProvider.Result.Grid.CellDimension(lDRAGStartCellColRow)
                                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddDrilldown(cDropHandler.DragSource.Dimension, lTargetDimension.Axis, lTargetDimension.Posit + 1)
                                If lTargetDimension.Axis = BExDimension.BExAxis.COL Then
                                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                                Else
                                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                                End If
                            Case BExGrid.BExCellType.RESULT_MEMBER, BExGrid.BExCellType.RESULT_MEMBER_TEXT
                                Dim lAxis As BExDimension.BExAxis
                                ' The result cell's column is compared with its row: X greater
                                ' than Y expands on the column axis, otherwise on the row axis.
                                ' For example, cell (5,2) gives COL and cell (1,4) gives ROW.
                                If lDRAGStartCellColRow.X > lDRAGStartCellColRow.Y Then
                                    lAxis = BExDimension.BExAxis.COL
                                Else
                                    lAxis = BExDimension.BExAxis.ROW
                                End If
                                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropExpand(cDropHandler.DragSource.Dimension, lAxis)
                                If lAxis = BExDimension.BExAxis.COL Then
                                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillColCursor
                                Else
                                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropDrillRowCursor
                                End If
                        End Select
                    End If
            End Select
        Catch ex As NullReferenceException
            ' Tracing is the only handling, so a failed drop leaves no visible error.
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The dragged values are the characteristic values of the selected cells, picked as the
    ''' context menu picks them.
    ''' </summary>
    Private Sub GetSelectedValues(ByVal iSelection As Object, ByVal cDragSource As BExDragAndDropProcessor.BExDragSource)
        ' Passing Areas lets a multi-area selection contribute the values of all its areas, read
        ' the same way as for the grid's context menu.
        cDragSource.Values = New BExItemGridContextMenu(Me).GetSelectedValues(cDragSource.Dimension, iSelection.Areas)
    End Sub

    ''' <summary>
    ''' A very large selection (whole columns) is first cut down to the grid's range.
    ''' </summary>
    Private Sub GetSelectedValuesSelection(ByVal iSelection As Object, ByVal cDragSource As BExDragAndDropProcessor.BExDragSource)
        ' Intersect keeps only the selected cells that lie in the item's Range, so a whole-column
        ' selection shrinks to the grid before its values are read.
        GetSelectedValues(BExConnect.ExcelApplication.Intersect(iSelection, Range), cDragSource)
    End Sub

End Class
