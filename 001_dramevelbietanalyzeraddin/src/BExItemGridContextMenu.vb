' Builds the right-click menu for a query result grid placed on a worksheet, picking entries from
' the type of the grid cell under the first selected area. Sheet positions from the Excel areas
' collection are turned into grid points by Item.GetItemCoordinates, and each point is looked up
' in Item.DataProvider.Result.Grid for its cell type, dimension, value and cell. CheckSelection
' decides whether a selection is uniform enough: every cell must share the upper-left cell's type
' and dimension. BuildMenu then lets the base class try first, adds navigation entries, and passes
' the cell type to one of the per-type builders, which fill the menu through inherited AddMenuItem
' and BuildMenu helpers.
Imports dramevel.bi.et.analyzer.api.BExGrid
Imports dramevel.bi.et.analyzer.api


<CLSCompliant(False)> Public Class BExItemGridContextMenu
    Inherits BExItemContextMenu

    ''' <summary>
    ''' Narrows the base item to the grid item; the base value is converted implicitly on return, so
    ''' every Item access below reaches grid-only members such as ClipArea and DataProvider.
    ''' </summary>
    Public Overloads ReadOnly Property Item() As BExItemGrid
        Get
            Return MyBase.Item
        End Get
    End Property


    ''' <summary>
    ''' Returns True only when the base class reports it handled the click, and then adds nothing
    ''' here; every other path returns False. iAreas is the late-bound areas collection, indexed
    ''' from 1.
    ''' </summary>
    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean

        If MyBase.BuildMenu(iAreas) Then
            Return True
        End If

        ' Grid point of the top-left cell of the first area; this single cell alone decides which
        ' builder runs, even when several areas are selected.
        Dim rPoint As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)

        AddMenuItemBack()
        AddMenuItemBackToStart()

        ' Convert-to-formula is offered only when clipping is Full on both the X and the Y axis.
        If Item.ClipArea.ClipModeX = BExClipAreaAbstract.ClipMode.Full AndAlso Item.ClipArea.ClipModeY = BExClipAreaAbstract.ClipMode.Full Then
            AddMenuItemConvertToFormula(Item)
        End If

        AddSeparator(False)

        ' With no provider, no result, or a point outside the grid, the menu stops after the
        ' navigation entries and separator.
        If Item.DataProvider Is Nothing OrElse _
        Item.DataProvider.Result Is Nothing OrElse _
        Not Item.DataProvider.Result.Grid.isCellInBounds(rPoint) Then
            Return False
        End If

        ' Check the type of grid cell the click occured in
        Select Case Item.DataProvider.Result.Grid.CellType(rPoint)
            ' Text and hierarchy data cells share the characteristic menu; the cell type is passed
            ' on so the filter builder can drop value-based entries for TEXT cells.
            Case BExCellType.TEXT, BExCellType.DATACELL_HIERARCHY, BExCellType.DATACELL_HIERARCHYLEAF
                BuildMenuForCharacteristic(iAreas, rPoint, Item.DataProvider.Result.Grid.CellType(rPoint))
            Case BExCellType.CAPTION_VARIABLES, BExCellType.CAPTION_STRUCTURE
                BuildMenuForCaption(iAreas)
            Case BExCellType.KEY, BExCellType.TEXTKEY
                ' Key cells get only the receiver list, built from the cell's dimension with zero
                ' row and column and the cell's own value as the last argument.
                BuildMenuRecieverList(Item.DataProvider.Result.Grid.CellDimension(rPoint).Request, 0, 0, Item.DataProvider.Result.Grid.CellDimension(rPoint).InfoObject, "", True, "", Item.DataProvider.Result.Grid.CellValue(rPoint))
            Case BExCellType.DATACELL
                BuildMenuForData(iAreas, rPoint)
            Case BExCellType.STRUCTURE_MEMBERS
                BuildMenuForStructureMember(iAreas)
        End Select

        Return False

    End Function


    ' Build the menu strucutre for a filter cell
    Private Sub BuildMenuFilter(ByVal iAreas As Object, ByVal icelltype As BExGrid.BExCellType)

        ' Recomputes the clicked point from iAreas rather than receiving it from the caller.
        Dim rPoint As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)
        Dim rDimension As BExDimension = Item.DataProvider.Result.Grid.CellDimension(rPoint)

        ' Keep-filter entries use the values GetSelectedValues picks from the selection; a TEXT
        ' cell gets only the select-value and remove-filter entries.
        If icelltype <> BExCellType.TEXT Then
            AddMenuItemKeepFilterValues(rDimension.Filters, GetSelectedValues(rDimension, iAreas))
            AddMenuItemKeepFilterValuesOnAxis(rDimension.Filters, GetSelectedValues(rDimension, iAreas))
        End If

        AddMenuItemSelectFilterValue(rDimension)

        If icelltype <> BExCellType.TEXT Then
            BuildMenuFilterDrillDown(rDimension, iAreas)
        End If

        If rDimension IsNot Nothing Then
            AddMenuItemRemoveFilter(rDimension.Filters)
        End If


    End Sub


    ' Menu structure if the selected cell is a characteristic's cell,text or key.
    Private Sub BuildMenuForCharacteristic(ByVal iAreas As Object, ByVal iCoordinate As Point, ByVal iCellType As BExGrid.BExCellType)

        ' Returns before adding anything when the cell has no dimension, so a characteristic menu
        ' is never half built.
        Dim rPoint As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)
        Dim rDimension As BExDimension = Item.DataProvider.Result.Grid.CellDimension(rPoint)
        If rDimension Is Nothing Then
            Return
        End If

        BuildMenuPlanning()

        ' Filters
        BuildMenuFilter(iAreas, iCellType)

        AddSeparator(False)

        ' Exchange
        AddMenuItemExchange(rDimension)
        ' Drill Downs
        BuildMenuDrillDown(rDimension.Axis, rDimension)
        AddMenuItemRemoveDrillDown(rDimension)
        AddMenuItemSwapAxes()

        AddSeparator(False)

        menuHierarchy(iAreas, rDimension)

        ' Sort
        BuildMenuSort(rDimension)

        AddSeparator(False)

        AddMenuItemCharacteristicPropertiesDialouge(rDimension)

        AddMenuItemQueryPropertiesDialog()

        ' The receiver list gets the first element returned by GetSelectedValues, together with
        ' the grid row, column and node object name at iCoordinate.
        BuildMenuRecieverList(rDimension.Request, Item.DataProvider.Result.Grid.CellRow(iCoordinate.X, iCoordinate.Y), Item.DataProvider.Result.Grid.CellColumn(iCoordinate.X, iCoordinate.Y), rDimension.InfoObject, GetSelectedValues(rDimension, iAreas)(0).Value, True, Item.DataProvider.Result.Grid.CellNodeIObjnm(iCoordinate.X, iCoordinate.Y), Nothing)

        ' The current-conditions entry appears here only when the request already holds
        ' conditions.
        If Item.DataProvider.Request.Conditions.Count > 0 Then
            AddSeparator(False)
            AddMenuItemCurrentConditions()
        End If

    End Sub

    ' Menu structure if the selected cell is a data cell
    Private Sub BuildMenuForData( _
        ByVal iAreas As Object, _
        ByVal iCoordinate As Point)

        Dim rCell As BExCell = Nothing
        Dim rPoint As Point
        Dim rValueNumeric As Double
        ' Copies the current culture's decimal and group separators. NumberStyles.Float allows a
        ' decimal point but no group separators, so in a culture using a comma decimal "12,5"
        ' parses to 12.5, while "1.234,5" fails.
        Dim numberFormatInfo As New System.Globalization.NumberFormatInfo
        numberFormatInfo.NumberDecimalSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        numberFormatInfo.NumberGroupSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
        Try
            ' On a failed parse TryParse leaves rValueNumeric at 0; if the late-bound value cannot
            ' be converted to a string, the catch sets 1000.0 instead.
            Double.TryParse(iAreas.item(1).value, Globalization.NumberStyles.Float, numberFormatInfo, rValueNumeric)
        Catch ex As System.InvalidCastException
            rValueNumeric = 1000.0
        End Try

        ' Collects the grid cells of every area for which IsSubSet against the item range returns
        ' True; other areas are skipped whole. An area two columns by three rows starting at grid
        ' (4,5) visits X 4..5 and Y 5..7, six points, and keeps only the non-Nothing cells.
        Dim rCellList As New List(Of BExCell)
        For Each lArea As Object In iAreas
            If BExExcelItem.IsSubSet(Item.Range, lArea) Then
                Dim lPointstart As Point = Item.GetItemCoordinates(lArea.Column, lArea.Row)
                For lColumn As Integer = lPointstart.X To lPointstart.X + lArea.columns.count - 1
                    For lRow As Integer = lPointstart.Y To lPointstart.Y + lArea.rows.count - 1
                        rPoint.X = lColumn
                        rPoint.Y = lRow
                        rCell = Item.DataProvider.Result.Grid.Cell(rPoint)
                        If Not rCell Is Nothing Then
                            rCellList.Add(rCell)
                        End If
                    Next
                Next
            End If
        Next

        ' The loop reused rPoint, so it is reset to the first area's top-left cell before the sort
        ' checks read it.
        rPoint = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)

        ' If nothing was collected, rCell is still Nothing, from its initial value or from the
        ' last failed lookup, and the properties entry below is skipped.
        If rCellList.Count > 0 Then
            rCell = rCellList.Item(0)
        End If

        If Not rCell Is Nothing Then
            Dim lIsSorteable As Boolean = False
            ' Sorting is allowed by the global switch, or, with a single key-figure structure,
            ' when the symbol for this column (structure on columns) or row (structure on rows) is
            ' a VALUE. Symbols are read with a +1 offset, in row 1 or column 1.
            If BExUtil.isActiveANA_ALLOW_STR_SORT = True Then
                lIsSorteable = True
            Else
                If Item.DataProvider.Request.Dimensions.Structure2 Is Nothing Then
                    If Not Item.DataProvider.Request.Dimensions.Structure1 Is Nothing Then
                        If Item.DataProvider.Request.Dimensions.Structure1.ContainsKeyfigure Then
                            If Item.DataProvider.Request.Dimensions.Structure1.Axis = BExDimension.BExAxis.COLUMN Then
                                If Not Item.DataProvider.Result.Symbols(rPoint.X + 1, 1) Is Nothing Then
                                    If Item.DataProvider.Result.Symbols(rPoint.X + 1, 1).Type = BExSymbol.SymbolType.VALUE Then
                                        lIsSorteable = True
                                    End If
                                End If
                            Else
                                If Not Item.DataProvider.Result.Symbols(1, rPoint.Y + 1) Is Nothing Then
                                    If Item.DataProvider.Result.Symbols(1, rPoint.Y + 1).Type = BExSymbol.SymbolType.VALUE Then
                                        lIsSorteable = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' With two structures, sorting is allowed when either of them lies on the row
                    ' axis.
                    If Item.DataProvider.Request.Dimensions.Structure2.Axis = BExDimension.BExAxis.ROW Or Item.DataProvider.Request.Dimensions.Structure1.Axis = BExDimension.BExAxis.ROW Then
                        lIsSorteable = True
                    End If
                End If
            End If

            ' A multi-cell selection is captioned with the shared "Selection" text; a single cell
            ' passes an empty caption.
            If (rCellList.Count > 1) Then
                AddMenuItemCellPropertiesDialouge(rCellList.ToArray, BExAddInTexts.Selection, lIsSorteable, Nothing)
            Else
                AddMenuItemCellPropertiesDialouge(rCellList.ToArray, "", lIsSorteable, Nothing)
            End If
        End If

        AddMenuItemQueryPropertiesDialog()
        AddMenuItemExplain(iCoordinate)

        AddSeparator(False)
        AddMenuItemCurrentConditions()
        ' Receives rCell, which may be Nothing, and the number parsed above as the starting value
        ' for the new condition.
        AddMenuItemCreateCondition(rCell, rValueNumeric)

        BuildMenuPlanning()

        ' Uses the request-wide receiver overload, unlike the dimension-specific call in the
        ' characteristic menu.
        BuildMenuRecieverList(Item.DataProvider.Request, Item.DataProvider.Result.Grid.CellRow(iCoordinate.X, iCoordinate.Y), Item.DataProvider.Result.Grid.CellColumn(iCoordinate.X, iCoordinate.Y), Item.DataProvider.Result.Grid.CellDimension(iCoordinate))

    End Sub

    ' Menu structure if the selected cell is a structure member
    Private Sub BuildMenuForStructureMember(ByVal iAreas As Object)

        Dim rBeforeSort As Boolean = False
        Dim rMember As BExMember = Nothing
        Dim rPoint As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)
        Dim rDimension As BExDimension = Item.DataProvider.Result.Grid.CellDimension(rPoint)

        AddMenuItemAddLocalFormula(rDimension)
        ' The member is found by using the cell's value as its key in the dimension's Members;
        ' only local-formula members get the change and delete entries.
        If rDimension.Members.Item(Item.DataProvider.Result.Grid.CellValue(rPoint)).Type = BExMember.BExMemberType.LOCAL_FORMULA Then
            AddMenuItemChangeLocalFormula(rDimension.Members.Item(Item.DataProvider.Result.Grid.CellValue(rPoint)))
            AddMenuItemDeleteLocalFormula(rDimension.Members.Item(Item.DataProvider.Result.Grid.CellValue(rPoint)))
        End If

        BuildMenuFilter(iAreas, BExCellType.STRUCTURE_MEMBERS)

        ' Offers drill-down onto the free axis without a current dimension.
        BuildMenuDrillDown(BExDimension.BExAxis.FREE, Nothing)

        AddSeparator(False)

        AddMenuItemSwapAxes()

        ' Without the global switch, sorting by this member needs a single structure that is the
        ' clicked dimension, contains key figures and has a VALUE symbol at (X+1, Y+1).
        If BExUtil.isActiveANA_ALLOW_STR_SORT = True Then
            rBeforeSort = True
        Else
            If Item.DataProvider.Request.Dimensions.Structure2 Is Nothing Then
                If Item.DataProvider.Request.Dimensions.Structure1.InfoObject = rDimension.InfoObject And Item.DataProvider.Request.Dimensions.Structure1.ContainsKeyfigure And Item.DataProvider.Result.Symbols(rPoint.X + 1, rPoint.Y + 1) IsNot Nothing AndAlso Item.DataProvider.Result.Symbols(rPoint.X + 1, rPoint.Y + 1).Type = BExSymbol.SymbolType.VALUE Then
                    rBeforeSort = True
                End If
            End If
        End If

        If rBeforeSort Then
            AddSeparator(False)
            BuildMenuSortKeyFigure(rDimension, rDimension.Members.Item(Item.DataProvider.Result.Grid.CellValue(rPoint)))
        End If
        AddSeparator(False)


        Dim rCellList As New List(Of BExCell)
        Dim rCellplainText As String = ""
        Dim rCell As BExCell
        ' A member above the first data row is a column header, so the data cells below it in that
        ' column are gathered; otherwise the member heads a row, and the cells to its right are
        ' gathered. A FirstDataCell coordinate of -1 means no data cells, and nothing is gathered.
        If rPoint.Y < Item.DataProvider.Result.Grid.FirstDataCell.Y Then
            If Not Item.DataProvider.Result.Grid.FirstDataCell.Y = -1 Then
                For lRow As Integer = Item.DataProvider.Result.Grid.FirstDataCell.Y To Item.DataProvider.Result.Grid.Rows - 1
                    rCell = Item.DataProvider.Result.Grid.Cell(New Point(rPoint.X, lRow))
                    If Not rCell Is Nothing Then
                        ' Only the first found cell sets the caption: a header member "Sales" on
                        ' the header axis gives "Sales / *", the other case gives "* / " plus
                        ' Member2's text, and any exception falls back to the "Selection" text.
                        If rCellplainText Is Nothing OrElse rCellplainText = "" Then
                            Try
                                If rCell.Member1.Members.Dimension.Axis = BExDimension.BExAxis.COLUMN Then
                                    rCellplainText = rCell.Member1.Text & " / *"
                                Else
                                    rCellplainText = "* / " & rCell.Member2.Text
                                End If
                            Catch ex As Exception
                                rCellplainText = BExAddInTexts.Selection
                            End Try
                        End If
                        rCellList.Add(rCell)
                    End If
                Next
            End If
        Else
            If Not Item.DataProvider.Result.Grid.FirstDataCell.X = -1 Then
                For lColumn As Integer = Item.DataProvider.Result.Grid.FirstDataCell.X To Item.DataProvider.Result.Grid.Columns - 1
                    rCell = Item.DataProvider.Result.Grid.Cell(New Point(lColumn, rPoint.Y))
                    If Not rCell Is Nothing Then
                        If rCellplainText Is Nothing OrElse rCellplainText = "" Then
                            Try
                                If rCell.Member1.Members.Dimension.Axis = BExDimension.BExAxis.ROW Then
                                    rCellplainText = rCell.Member1.Text & " / *"
                                Else
                                    rCellplainText = "* / " & rCell.Member2.Text
                                End If
                            Catch ex As Exception
                                rCellplainText = BExAddInTexts.Selection
                            End Try
                        End If
                        rCellList.Add(rCell)
                    End If
                Next
            End If
        End If

        If Not rCellList.Count = 0 Then



            ' With two structures, the member passed on belongs to whichever structure is the
            ' clicked dimension; with one structure it stays Nothing.
            If Not Item.DataProvider.Request.Dimensions.Structure2 Is Nothing Then
                If Item.DataProvider.Request.Dimensions.Structure1.InfoObject = rDimension.InfoObject Then
                    rMember = rCellList.Item(0).Member1
                End If
                If Item.DataProvider.Request.Dimensions.Structure2.InfoObject = rDimension.InfoObject Then
                    rMember = rCellList.Item(0).Member2
                End If
            End If

            AddMenuItemCellPropertiesDialouge(rCellList.ToArray, rCellplainText, rBeforeSort, rMember)
        End If


        AddMenuItemQueryPropertiesDialog()

        BuildMenuPlanning()

        ' Uses the structure-specific row and column lookups and passes False where the
        ' characteristic menu passes True.
        BuildMenuRecieverList(rDimension.Request, Item.DataProvider.Result.Grid.CellRowStruct(rPoint.X, rPoint.Y), Item.DataProvider.Result.Grid.CellColumnStruct(rPoint.X, rPoint.Y), rDimension.InfoObject, Item.DataProvider.Result.Grid.CellValue(rPoint), False, Nothing, Nothing)

        If Item.DataProvider.Request.Conditions.Count > 0 Then
            AddSeparator(False)
            AddMenuItemCurrentConditions()
        End If

    End Sub

    ''' <summary>
    ''' Returns True without inspecting cells when there is no server state, no provider, no online
    ''' connection or no result.
    ''' </summary>
    Public Overrides Function CheckSelection(ByVal iAreas As Object) As Boolean

        If Not Me.Item.Application.ServerStateExists Then
            Return True
        End If

        If Item.DataProvider Is Nothing Then
            Return True
        End If

        If Not Item.DataProvider.Online Then
            Return True
        End If

        If Item.DataProvider.Result Is Nothing Then
            Return True
        End If

        ' Determine the index of the cell in the selection upper left cell
        Dim lCellUpperLeft As Point = Item.GetItemCoordinates(iAreas.item(1).Column, iAreas.item(1).Row)

        Dim rStringType As String
        Dim rColumnNumber As Integer
        Dim rRowNumber As Integer
        Dim rPoint As Point

        Dim rGrid As BExGrid = Item.DataProvider.Result.Grid
        Try
            ' The upper-left cell type is kept in a String and compared by value against every
            ' other cell's type.
            rStringType = rGrid.CellType(lCellUpperLeft) ' CellType of upper left cell
        Catch ex As System.NullReferenceException

            ' A NullReferenceException while reading the upper-left cell type rejects the
            ' selection.
            Return False
        End Try
        Dim rDimension As BExDimension = rGrid.CellDimension(lCellUpperLeft)

        ' Every cell of every area must match. A selection spanning a data cell and a header cell,
        ' or two data cells of different dimensions (compared by reference with IsNot), returns
        ' False at the first mismatch.
        For Each lArea In iAreas
            lCellUpperLeft = Item.GetItemCoordinates(lArea.Column, lArea.Row)
            For rColumnNumber = lCellUpperLeft.X To lCellUpperLeft.X + lArea.columns.count - 1
                For rRowNumber = lCellUpperLeft.Y To lCellUpperLeft.Y + lArea.rows.count - 1
                    rPoint.X = rColumnNumber
                    rPoint.Y = rRowNumber
                    If rGrid.CellType(rPoint) <> rStringType Then
                        Return False
                    End If

                    If rGrid.CellDimension(rPoint) IsNot rDimension Then
                        Return False
                    End If
                Next rRowNumber
            Next rColumnNumber
        Next

        Return True

    End Function

    Friend Sub New(ByVal iItem As BExExcelItem)

        ' Passes the window handle held by BExConnect to the base menu.
        MyBase.New(iItem, BExConnect.HWND)

    End Sub

    ''' <summary>
    ''' Writes each selector selection into the parameter as five keyed entries sharing a 1-based
    ''' index: two selections produce indices 1 and 2, ten entries in all.
    ''' </summary>
    Private Sub CopySelectionToParameter(ByVal lSelector As selector.BExSelectorDialog.SelUIDialog, ByRef iParameter As BExParameter)
        Dim index As Integer = 0
        For Each selectedValue As selector.api.ISelFullSelectedValue In lSelector.Selections
            index += 1
            iParameter.Add("FILTER_IOBJNM", index, selectedValue.InfoObjectName)
            iParameter.Add("FILTER_VALUE_LOW_EXT", index, selectedValue.ValueLowExt)
            iParameter.Add("FILTER_VALUE_HIGH_EXT", index, selectedValue.ValueHighExt)
            iParameter.Add("FILTER_OPERATOR", index, selectedValue.ValueOperator)
            iParameter.Add("FILTER_SIGN", index, selectedValue.ValueSign)

        Next
    End Sub

    ''' <summary>
    ''' Expand/collapse and expand-to entries are always added; expand-to-level only when the
    ''' dimension's hierarchy is active.
    ''' </summary>
    Private Sub menuHierarchy(ByVal iAreas As Object, ByVal iDimension As BExDimension)

        AddMenuItemExpandCollapse(iAreas, iDimension)
        AddMenuItemExpandToUhry(iAreas, iDimension)
        ' Create the Menu for the node functionality.
        If Not iDimension.HierarchyActive Then
            Return
        End If

        AddMenuItemExpandToLevel(iDimension)

    End Sub
End Class
