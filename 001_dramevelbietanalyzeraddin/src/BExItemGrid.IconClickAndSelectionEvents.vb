' Handles user interaction with the grid item: drops onto empty space, clicks on drill, sort and
' document icons, selection changes inside the data area, handing over entered new lines, and F4
' value help for new planning lines. An icon click carries a command string of the form
' "command:key". The command is split off, a connection is ensured, and then the matching
' dimension or query cell in DataProvider.Request is changed before the application refreshes and
' redraws. Every handler reads the shared DataProvider, pGridClipArea and Application state and
' returns early when the provider is missing, offline or has no server state.
#Const TRACE = True

Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExDimension
Imports dramevel.bi.et.analyzer.api.BExError
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

Partial Public Class BExItemGrid : Inherits BExExcelItem

#Region "DragDrop"
    ''' <summary>
    ''' If cCharacteristicNavigation is true then navigation drag and drop actions are possible
    ''' </summary>
    ''' <param name="iTargetRange"></param>
    ''' <param name="cDropHandler"></param>
    ''' <remarks></remarks>
    Protected Friend Overrides Sub OnDropNoTarget(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)
        Dim lFilterString As String = "" ' vbNullString

        ' Without navigation no HandleDrop or Cursor is assigned, so the drop leaves the query
        ' unchanged.
        If pNavigation = False Then Exit Sub

        With cDropHandler.DragSource
            ' Each case picks the query change from the kind of item dragged and sets both the
            ' HandleDrop action and the cursor the drop processor shows.
            Select Case .DragDropSourceType
                ' A characteristic header dropped outside any target takes that characteristic out
                ' of the drilldown.
                Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption
                    ' remove dimension as drilldown
                    cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropRemoveDrillDown(cDropHandler.DragSource.Dimension)
                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropRemoveDrillCursor

                Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicValues
                    ' add dimension as a filter for the given value
                    Dim lFilters As New ArrayList
                    Dim lFilterDescription As BExFilters.BexFilterDescription = Nothing
                    Dim lFilterLine As BExFilters.BExSelectOptionLine = Nothing

                    ' Operator and sign are set once, so every dragged value that is not a filter
                    ' description becomes an include-equal select option line.
                    lFilterLine.Operator = BExFilters.BExOperator.OpEQ
                    lFilterLine.Sign = BExFilters.BExSign.SignI

                    For Each lFilter As Object In .Values

                        If TypeOf lFilter Is BExFilters.BexFilterDescription Then
                            lFilterDescription = CType(lFilter, BExFilters.BexFilterDescription)
                            ' With an active hierarchy, filter descriptions are skipped and add
                            ' nothing to lFilters.
                            If (.Dimension.HierarchyActive) Then
                                ' BEx do not want to store hierarchay node filters by click. 
                            Else
                                ' Dragged descriptions are forced to include sign before they are
                                ' added, whatever sign they carried.
                                lFilterDescription.Sign = BExFilters.BExSign.SignI

                                lFilters.Add(lFilterDescription)
                            End If
                        Else
                            lFilterLine.Sign = BExFilters.BExSign.SignI
                            lFilterLine.LowExt = lFilterString.ToString
                            lFilters.Add(lFilterLine)
                        End If
                    Next
                    ' When nothing usable was collected, for example only hierarchy node
                    ' descriptions, no drop action is assigned.
                    If lFilters.Count = 0 Then Exit Sub

                    cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddFilterValues(cDropHandler.DragSource.Dimension, lFilters)
                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropFilterExcludeCursor

                ' A structure member is handled by counting how many members of its dimension have
                ' visibility VIn.
                Case BExDragAndDropProcessor.BExDragDropSourceType.StructureMember
                    Dim lIntIn As Integer

                    For Each lMember As BExMember In .Dimension.Members
                        If lMember.Visiblity = BExMember.BExVisibility.VIn Then lIntIn += 1
                    Next
                    ' Exactly one visible member: the structure is put back into the drilldown at
                    ' the first row position. Any other count builds a value filter like the
                    ' characteristic case, but without the hierarchy check and without the
                    ' empty-list exit.
                    If lIntIn = 1 Then
                        ' add dimension as a Drilldown at Position 0
                        cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddDrilldown(cDropHandler.DragSource.Dimension, BExDimension.BExAxis.RowAxis, 0)
                        cDropHandler.Cursor = BExDragAndDropProcessor.psDropRemoveDrillCursor
                    Else
                        ' add dimension as a filter for the given value
                        Dim lFilters As New ArrayList
                        Dim lFilterDescription As BExFilters.BexFilterDescription = Nothing
                        Dim lFilterLine As BExFilters.BExSelectOptionLine = Nothing

                        lFilterLine.Operator = BExFilters.BExOperator.OpEQ
                        lFilterLine.Sign = BExFilters.BExSign.SignI

                        For Each lFilter As Object In .Values
                            If TypeOf lFilter Is BExFilters.BexFilterDescription Then
                                lFilterDescription = CType(lFilter, BExFilters.BexFilterDescription)
                                lFilterDescription.Sign = BExFilters.BExSign.SignI

                                lFilters.Add(lFilterDescription)
                            Else
                                lFilterLine.Sign = BExFilters.BExSign.SignI
                                lFilterLine.LowExt = lFilterString.ToString()

                                lFilters.Add(lFilterLine)
                            End If
                        Next

                        cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropAddFilterValues(cDropHandler.DragSource.Dimension, lFilters)
                        cDropHandler.Cursor = BExDragAndDropProcessor.psDropFilterExcludeCursor
                    End If
            End Select
        End With
    End Sub
#End Region
#Region " Process Icon Click "

    ''' <summary>
    ''' Handles the Click on an Icon or Button which raises and threads the OnScriptCommand Event
    ''' </summary>
    ''' <param name="iShape">the Shape which dispatched the Command, if you don't have a Shape you will
    ''' get it from the Command ID</param>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)

        Dim lCommand As String = "" 'vbNullString
        Dim lCommandTmp As String
        Dim lCommandLen As Integer
        Dim lJkey As String
        Dim lCKey As String
        Dim lDimAttr As String
        Dim dimKey As String
        Dim lDim As BExDimension
        Dim valueKey As String
        Dim lId As String
        Dim lSingleDP As Boolean

        ' Read before the command is parsed because it decides below whether a refresh is run in
        ' place of synchronizing the application.
        lSingleDP = BExUtil.CheckServerSingleDPRefresh()

        ' The command string is split at its first colon: for "CMD:KEY", lCommand is "CMD" and
        ' lJkey is "KEY". With no colon, IndexOf gives -1, lJkey is the whole string and lCommand
        ' stays empty. A leading colon also leaves lCommand empty.
        lCommandTmp = iShape.Command
        lCommandLen = lCommandTmp.IndexOf(":")
        lJkey = lCommandTmp.Substring(lCommandLen + 1)
        If lCommandLen > 0 Then
            lCommand = lCommandTmp.Substring(0, lCommandLen)
        End If
        lId = iShape.Id

        'Determine whether we have to process the command in a new thread:
        'e.g. ICON_DRILLDOWN can be executed without Roundtrip
        If Not (Application.ServerStateExists AndAlso DataProvider.Online) OrElse lSingleDP Then
            'Get online
            If Not CommunicationFactory.Connected Then
                ' If logon does not connect, the click is dropped without changing anything.
                BExConnect.LogOn()
                If Not CommunicationFactory.Connected Then Exit Sub
            End If

            'New thread if application state exists only i.e. there is not already
            '  another thread AND not in input ready mode
            If lSingleDP Then
                ' In single-DP mode this query is refreshed through BExThreads. Otherwise the
                ' application is only flagged to synchronize.
                BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
            Else
                Application.Synchronize = True
            End If
        End If

        ' Checked again after the logon block, because the provider may still be missing or
        ' offline even when connected.
        If Not CommunicationFactory.Connected Then Exit Sub
        If DataProvider Is Nothing OrElse Not DataProvider.Online Then Exit Sub

        ' Select Case True runs only the first matching branch. Drill and document icons are
        ' matched by the shape Id against image file names, and sort buttons by the command part.
        Select Case True
            Case lId = BExSharedImageList.FileName(BExSharedImageList.BExImage.Drill)
                ' For drill icons, the command part names the dimension and the key part is the
                ' member whose drill state is set.
                DataProvider.Request.Dimensions(lCommand).SetDrillState(lJkey, "C")

            Case lId = BExSharedImageList.FileName(BExSharedImageList.BExImage.UnDrill)
                DataProvider.Request.Dimensions(lCommand).SetDrillState(lJkey, "E")

            ' For the plain key and text sorts, the whole key part is the dimension name, and the
            ' empty attribute argument sorts by the dimension itself.
            Case lCommand = cCmdSortKeyAscending
                lDim = DataProvider.Request.Dimensions.Item(lJkey)
                lDim.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.SortDirectionAscending, "")
            Case lCommand = cCmdSortTextAscending
                lDim = DataProvider.Request.Dimensions.Item(lJkey)
                lDim.Sort(BExDimension.BExSortType.SortByText, BExDimension.BExSortDirection.SortDirectionAscending, "")
            Case lCommand = cCmdSortKeyDescending
                lDim = DataProvider.Request.Dimensions.Item(lJkey)
                lDim.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.SortDirectionDescending, "")
            Case lCommand = cCmdSortTextDescending
                If Navigation Then
                    lDim = DataProvider.Request.Dimensions.Item(lJkey)
                    lDim.Sort(BExDimension.BExSortType.SortByText, BExDimension.BExSortDirection.SortDirectionDescending, "")
                End If

            ' Attribute sorts expect the key as "attribute:dimension". For example, "ATTR:DIM"
            ' gives lDimAttr "ATTR" and valueKey "DIM". The key must contain a colon, otherwise
            ' Substring(0, -1) throws.
            Case lCommand = cCmdSortAttributeKeyAscending
                lCKey = lJkey.IndexOf(":")
                valueKey = lJkey.Substring(lCKey + 1)
                lDimAttr = lJkey.Substring(0, lCKey)
                lDim = DataProvider.Request.Dimensions.Item(valueKey)
                lDim.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.SortDirectionAscending, lDimAttr)
            Case lCommand = cCmdSortAttributeTextAscending
                lCKey = lJkey.IndexOf(":")
                valueKey = lJkey.Substring(lCKey + 1)
                lDimAttr = lJkey.Substring(0, lCKey)
                lDim = DataProvider.Request.Dimensions.Item(valueKey)
                lDim.Sort(BExDimension.BExSortType.SortByText, BExDimension.BExSortDirection.SortDirectionAscending, lDimAttr)

            Case lCommand = cCmdSortAttributeKeyDescending
                lCKey = lJkey.IndexOf(":")
                valueKey = lJkey.Substring(lCKey + 1)
                lDimAttr = lJkey.Substring(0, lCKey)
                lDim = DataProvider.Request.Dimensions.Item(valueKey)
                lDim.Sort(BExDimension.BExSortType.SortByKey, BExDimension.BExSortDirection.SortDirectionDescending, lDimAttr)
            Case lCommand = cCmdSortAttributeTextDescending
                lCKey = lJkey.IndexOf(":")
                valueKey = lJkey.Substring(lCKey + 1)
                lDimAttr = lJkey.Substring(0, lCKey)
                lDim = DataProvider.Request.Dimensions.Item(valueKey)
                lDim.Sort(BExDimension.BExSortType.SortByText, BExDimension.BExSortDirection.SortDirectionDescending, lDimAttr)
            ' Value sorts use only the text before the first colon of the key as the query cell
            ' key. The rest is ignored, and a key without a colon throws in Substring.
            Case lCommand = cCmdSortValueAscending
                lCommandLen = lJkey.IndexOf(":")
                dimKey = lJkey.Substring(0, lCommandLen)
                DataProvider.Request.Cells.QueryCell(dimKey).Sort(BExDimension.BExSortDirection.SortDirectionAscending)
            Case lCommand = cCmdSortValueDescending
                lCommandLen = lJkey.IndexOf(":")
                dimKey = lJkey.Substring(0, lCommandLen)
                DataProvider.Request.Cells.QueryCell(dimKey).Sort(BExDimension.BExSortDirection.SortDirectionDescending)

            ' Document icons are recognized by shape Id and handed to ExecuteDocumentURL together
            ' with the shape.
            Case lId = BExSharedImageList.FileName(BExSharedImageList.BExImage.DocumentURL)
                ' open a documentURL at runtime
                ExecuteDocumentURL(iShape)

            Case Else
                'do nothing
        End Select

        ' Runs after every branch, including an unmatched command, so the frontend is always
        ' updated and rendered once the guards pass.
        Application.FrontendUpdate()
        Application.Render()

    End Sub

#End Region

#Region " PrepareList "
    ''' <summary>
    ''' Keeps at most one entry per key in list, with the newest id at the end. For example,
    ''' [(A,1),(B,2)] with PrepareList("A",5) becomes [(B,2),(A,5)]. An empty list just receives the
    ''' entry.
    ''' </summary>
    Private Sub PrepareList(ByVal Key As String, ByVal lId As Integer)
        If list.Count = 0 Then
            list.Add(New KeyValuePair(Of String, Integer)(Key, lId))
            Exit Sub
        Else
            For Each lKey As KeyValuePair(Of String, Integer) In list
                If lKey.Key = Key Then
                    ' The loop ends right after Remove, so the enumerator is never advanced over
                    ' the changed collection.
                    list.Remove(lKey)
                    Exit For
                End If
            Next
            list.Add(New KeyValuePair(Of String, Integer)(Key, lId))
        End If
    End Sub
#End Region

#Region " OnDispose "

    ''' <summary>
    ''' Remove references to other objects  in BExItemGrid
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Sub OnDispose()
        ' The change log is released and the clip area disposed before the base class runs its own
        ' cleanup.
        pChangeLog = Nothing
        CType(pGridClipArea, BExGridClipArea).OnDispose()

        MyBase.OnDispose()
    End Sub

#End Region

#Region "SelectionChange"

    ''' <summary>
    ''' Shows the manual planning balloon hint when the selection touches an input-ready cell of
    ''' this grid.
    ''' </summary>
    Private Sub OnSelectionChange(ByVal iSheetName As String, ByVal iRangeAddress As String) Handles oBExApplication.SelectionChanged
        ' Balloon text is only generated for Excel versions before 2007 and input ready queries
        ' Avoid BalloonText for large ranges
        If Not (BExConnect.ExcelVersion < 12 _
        AndAlso DataProvider IsNot Nothing _
        AndAlso DataProvider.Request.Properties.AllowInput) _
        OrElse Range(iSheetName, iRangeAddress) Is Nothing _
        OrElse Range(iSheetName, iRangeAddress).Cells.Count > 1000 Then
            Exit Sub
        End If

        Dim lRow As Integer
        Dim lCol As Integer

        If Range(iSheetName, iRangeAddress) Is Nothing Then Exit Sub

        Dim lDataRange
        Dim lAreas
        ' A COMException while reading the data range's Areas is turned into DeleteMe. The outer
        ' Catch answers it by deleting this item from Application.Items and stopping.
        Try
            lDataRange = pGridClipArea.DataRange
            Try
                If lDataRange IsNot Nothing Then
                    lAreas = lDataRange.areas
                End If
            Catch lError As System.Runtime.InteropServices.COMException
                Throw New BExItem.DeleteMe()
            End Try
        Catch lEx As BExItem.DeleteMe
            Application.Items.Delete(Name)
            Exit Sub
        End Try

        ' Only selections lying inside the grid's data range are checked for input cells.
        If IsSubSet(lDataRange, Range(iSheetName, iRangeAddress)) Then
            ' **** CHECK IF A INPUTABLE CELL IS SELECTED
            Dim lCoord As Point

            Try
                For Each lCell As Object In Range(iSheetName, iRangeAddress).Cells
                    ' Sheet positions become 1-based item positions. With the item starting at
                    ' column 3, row 5, a cell at column 4, row 7 gives lCol 2 and lRow 3.
                    lCol = lCell.Column - Range(Worksheet.Name, RangeAddress).Column + 1 ' 2002-01-17
                    lRow = lCell.Row - Range(Worksheet.Name, RangeAddress).Row + 1 ' 2002-01-17
                    Dim lGrid As BExGrid = DataProvider.Result.Grid

                    ' Item positions are mapped to model coordinates, then reduced by one because
                    ' the grid's bounds and Inputable checks are zero-based.
                    lCoord = pGridClipArea.GetCoordinatesInModel(lCol, lRow) ' get model coordinates
                    lCoord.X -= 1                  ' correction
                    lCoord.Y -= 1                  ' correction

                    ' The first input-ready cell sets the balloon text and ends the scan, so the
                    ' rest of the selection is not visited.
                    If lGrid.isCellInBounds(lCoord) AndAlso lGrid.Inputable(lCoord.X, lCoord.Y) Then
                        BExConnect.SetBalloonText(BExAddInTexts.ToEnterAbssoulteValue, BExAddInTexts.ToChangeExistingValue, BExAddInTexts.YouCanChangeAllSelectedValues, BExAddInTexts.ManualPlanning)
                        Exit Sub
                    End If
                Next
            Catch lEx As NullReferenceException
                ' A null along the provider, result or grid chain is only traced, and no balloon
                ' is shown.
                Trace.WriteLine("BExItemGrid.OnSelectionChange01: " & lEx.Message)
            End Try
        End If

    End Sub
#End Region

#Region "New lines"
    ''' <summary>Hands the new lines typed into the grid's new-lines area to planning.</summary>
    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        ' The base class handles its parameters first. Entered new lines are then added to the
        ' same parameter and status.
        MyBase.OnNewLines(cOk, iParameter)
        If pGridClipArea.areNewLinesEntered Then pGridClipArea.getNewLinesAsParameter(cOk, iParameter)
    End Sub
#End Region

#Region "F4 - BExUnsupportedAction"

    ''' <summary>
    ''' F4 on a new-lines cell opens value help for the characteristic of that column and writes the
    ''' chosen keys into the sheet.
    ''' </summary>
    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)

        If Application.ServerStateExists = False Then Exit Sub
        If Me.DataProvider Is Nothing Then Exit Sub
        If Me.DataProvider.Online = False Then Exit Sub

        ' If the clip area's buffer cannot be recalculated, F4 is left unhandled.
        If Me.pGridClipArea.RecalcBuffer(False) = False Then Exit Sub

        If pGridClipArea.areNewLinesAllowed Then
            ' if newline characteristic:
            ' * determine, if one of the first characteristic column cells is hit
            '	(find behind the row header and 


            Dim lHitRange As Object
            lHitRange = GetFirstRange(iRange)
            Dim lXDim As Integer

            ' Externally requested new lines accept only hits from column X1 to X2 on or below row
            ' Y2.
            If pGridClipArea.areNewLinesExternRequested Then

                ' check if x - coordinate is a characteristic column
                If lHitRange.Column < X1 Then
                    Exit Sub
                End If
                If lHitRange.Column > X2 Then
                    Exit Sub
                End If

                ' check if y - coordinate is in 
                If lHitRange.Row < Y2 Then
                    Exit Sub
                End If

                Dim lNumCellsBlank As Integer

                ' Every cell from row Y2 down to the row just above the hit, in the column to the
                ' right of the hit, must be non-blank. Range(0,1) is the cell above, so lLoop 0 is
                ' the row above the hit. With Y2 = 10 and a hit on row 13, rows 12, 11 and 10 are
                ' checked. A hit on Y2 runs no check.
                lNumCellsBlank = lHitRange.Row - Y2 - 1
                Dim lLoop As Integer
                For lLoop = 0 To lNumCellsBlank
                    If Not (lHitRange(-1 * lLoop, 1) IsNot Nothing _
                        AndAlso lHitRange(-1 * lLoop, 1).value IsNot Nothing) _
                        OrElse lHitRange(-1 * lLoop, 1).value.ToString.Trim = "" Then
                        Exit Sub
                    End If
                Next
                ' Column offset of the hit from the item's first column, used as the column
                ' dimension index.
                lXDim = lHitRange.Column - Range.Column
            Else

                ' Otherwise the hit must fall in the data range but outside its existing part,
                ' meaning in the area reserved for new lines.
                If BExExcelItem.IntersectsWith(pGridClipArea.DataRange, lHitRange) Then
                    ' check if the hitrange is not in the data range 
                    If Not BExExcelItem.IntersectsWith(pGridClipArea.DataRangeExisting, lHitRange) Then
                        Dim lFirstRowAxisCoord As Point
                        Dim lPoint As Point

                        ' The hit column at the item's first row is mapped to model coordinates,
                        ' and the X value minus one is the zero-based dimension index.
                        lFirstRowAxisCoord = GetCoordinatesInItemRange(lHitRange.Column, Y1)
                        lPoint = pGridClipArea.GetCoordinatesInModel(lFirstRowAxisCoord.X + 1, lFirstRowAxisCoord.Y + 1)

                        lXDim = lPoint.X - 1
                    Else
                        Exit Sub
                    End If
                Else    ' check if the hitrange is in the formerly selected item range
                    Exit Sub
                End If
            End If

            ' lXDim must index ColumnDimensionIndices. Anything outside it leaves F4 unhandled.
            If lXDim < 0 Then
                Exit Sub
            End If

            If lXDim >= DataProvider.Result.Grid.ColumnDimensionIndices.Length Then
                Exit Sub
            End If

            Dim lAxisYDimension As BExDimension = DataProvider.Result.Grid.ColumnDimensionIndices(lXDim).Dimension
            If lAxisYDimension Is Nothing Then
                Exit Sub
            End If

            ' --- key input varpicker is started
            cHandled = True

            Dim lValue As String
            Dim lValues() As String

            ' For a single-row hit, each chosen value goes into its own row, starting at the hit
            ' cell itself because Range(1,1) is the cell.
            If lHitRange.Rows.count = 1 Then
                Dim lIsReadModePRequired As Boolean = False

                lIsReadModePRequired = BExUtil.IsReadModePRequired

                Dim lParameter As BExParameter = New BExParameter

                ' When read mode P is required and the dimension is accessed by value, the pending
                ' new line is processed before value help opens.
                If lIsReadModePRequired And lAxisYDimension.MemberAccessMode = BExDimension.BExMemberAccessMode.Value Then
                    ProcessNewLine()
                End If

                lValues = BExHelpWindows.ValueHelp(lAxisYDimension, False, False, DataProvider.Request.Handle)

                If lValues Is Nothing Then
                    Exit Sub
                End If
                If lValues.Length = 0 Then
                    Exit Sub
                End If

                Dim lValueNo As Integer
                lValueNo = 0
                For Each lValue In lValues
                    Try
                        lValueNo = lValueNo + 1
                        ' A value wrapped in braces has every brace removed, so "{X}" becomes "X".
                        If lValue.StartsWith("{") And lValue.EndsWith("}") Then
                            lValue = lValue.Replace("{", "").Replace("}", "")
                        End If
                        ' The leading apostrophe makes Excel keep the key as text. Write failures
                        ' on single cells are ignored and the next value is still tried.
                        lHitRange(lValueNo, 1) = "'" + lValue
                    Catch lex As System.NullReferenceException
                    Catch lCOMex As System.Runtime.InteropServices.COMException
                    End Try
                Next


            Else
                ' For a multi-row hit only the first chosen value is used. Assigning a scalar to
                ' iRange.value writes it into every cell of iRange.
                lValues = BExHelpWindows.ValueHelp(lAxisYDimension, True, False, DataProvider.Request.Handle)

                If lValues Is Nothing Then
                    Exit Sub
                End If
                If lValues.Length = 0 Then
                    Exit Sub
                End If
                lValue = lValues(0)
                iRange.value = "'" + lValue
            End If
        End If
    End Sub
#End Region

End Class
