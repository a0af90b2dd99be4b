' Turns the named ranges of an old workbook query into upgraded item descriptions: a result grid,
' text elements, navigation panes, and exception and condition lists. CreateItemsForDataProvider
' walks the defined names of the old repository sheet that contain the query prefix, picks the
' item type from the name and, for filters, from rows of the old filter sheet. Text elements and
' navigation panes can be gathered while walking and merged into one item each after the loop,
' depending on shared flags. Every item is finally built by CreateItem, which writes the common
' attributes and then the item's own name and value pairs.
Option Explicit On

Imports dramevel.excel

Imports dramevel.bi.error
Imports dramevel.bi.environment
Imports dramevel.bi.environment.infrastructure
Imports dramevel.bi.et.visualizer
Imports dramevel.bi.et.analyzer.api

Partial Public Class BExUpgradeService

    ''' <summary>
    ''' Returns the items in the order they were built, and each item's id is its 1-based position
    ''' in that list. An item that fails is reported as a render message and left out, so the other
    ''' items of the query are still returned.
    ''' </summary>
    Private Shared Function CreateItemsForDataProvider(ByVal iWorkbook As Object, _
                                                       ByVal iPrefix As String, _
                                                       ByVal iDPName As String) As BExDeSer_Item()


        Dim vReturnList As ArrayList = New ArrayList
        ' Names are read as this sheet-qualified text followed by iPrefix, a one-letter type and
        ' the element name, so the offsets below all start from the length of this string plus the
        ' prefix.
        Dim vNameToFind As String = "SAPBEXqueries!"
        Dim vFoundFlag As Boolean = False
        Dim vCurrentFilters As Object
        Dim vCurrentRefersToRange As Object = Nothing
        Dim vItem As BExDeSer_Item
        Dim vNamePos As String
        ' Row index into the old filter sheet, shared by every "c" name of the query and never
        ' reset, so each scan starts at the row where the previous match stopped.
        Dim vCount As Integer = 0
        Dim vIsReference As Boolean = False
        ' The old pair spans the exception area and the new pair spans the condition area; each
        ' holds the lowest start address and the highest end address seen.
        Dim vOldAreaNavRangeStart As String = String.Empty
        Dim vOldAreaNavRangeEnd As String = String.Empty
        Dim vNewAreaNavRangeStart As String = String.Empty
        Dim vNewAreaNavRangeEnd As String = String.Empty
        ' Unique text element names gathered for the merged text item, with the topmost of their
        ' ranges kept in the next field.
        Dim vAreaNavTextElementList As ArrayList = New ArrayList
        Dim vAreaNavTextElementLastRange As Object = Nothing
        ' The unique pane list is filled directly when panes are not ordered; otherwise
        ' vNavigationTree keeps "row-column" keys with names, and its sorted values are appended
        ' to the list after the loop.
        Dim vNavigationPaneList As ArrayList = New ArrayList
        Dim vNavigationPaneLastRange As Object = Nothing
        Dim vNavigationTree As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))

        Trace.WriteLine("")
        Trace.WriteLine("Create items for Query : " & iPrefix & " : Begin...")

        ' This lookup is outside every Try, so a workbook without this sheet sends the exception
        ' to the caller instead of producing a render message.
        Dim vOldReportSheet As Object = iWorkbook.Sheets(psOldRepositorySheet)
        Dim vOldFilterSheet As Object = Nothing

        ' A missing filter sheet leaves vOldFilterSheet as Nothing; then "c" names are skipped and
        ' no exception or condition list can be built.
        Try
            vOldFilterSheet = iWorkbook.Sheets(psOldFilterSheet)
        Catch comex As System.Runtime.InteropServices.COMException

        End Try

        Try
            For Each oName In vOldReportSheet.names

                ' InStr with CompareMethod.Text matches the prefix anywhere in the name and
                ' ignores case; the exact checks below decide what the name is.
                If InStr(1, oName.name, iPrefix, CompareMethod.Text) Then

                    ' A name whose reference cannot be resolved throws a COMException here, leaves
                    ' vIsReference False and is skipped, while vCurrentRefersToRange keeps its
                    ' last valid range.
                    Try
                        ' Catch COMException for reference not valid 
                        vCurrentRefersToRange = oName.RefersToRange

                        vIsReference = True
                    Catch comex As System.Runtime.InteropServices.COMException
                        vIsReference = False
                    End Try

                    If vIsReference Then
                        ' The part after "SAPBEXqueries!" equals the prefix only for the result
                        ' area itself, e.g. "SAPBEXqueries!SAPBEXq0001" for prefix "SAPBEXq0001";
                        ' every longer name carries a type letter.
                        If CStr(oName.name).Substring(vNameToFind.Length) = iPrefix Then

                            Try
                                ' The grid item's id is the next free position, so items built
                                ' before it keep their ids.
                                vItem = CreateGridItem(vOldReportSheet, iPrefix, iDPName, vReturnList.Count + 1, vCurrentRefersToRange)
                                vReturnList.Add(vItem)

                            Catch ex As Exception
                                Trace.WriteLine("============================ ERRORS!! ===========================")
                                Trace.WriteLine("Errors Occurred when creating the Grid Item")
                                Trace.WriteLine(ex.Message)
                                Trace.WriteLine(ex.StackTrace)
                                Trace.WriteLine("=================================================================")
                                ' Message numbers 106 to 111 tell apart which kind of item failed;
                                ' the trailing arguments pass the prefix as the message's
                                ' parameter.
                                pExcelApplication.Messages.AddRenderMessage("Problems while upgrading the result area for Query : " & iPrefix, _
                                                                            BExMessage.MessageType.Error, _
                                                                            "BExUpgradeService : CreateItemsForDataProvider", _
                                                                            "106", _
                                                                            "RSR_EXCEL_RUNTIME", _
                                                                            True, _
                                                                            iPrefix, _
                                                                            String.Empty, _
                                                                            String.Empty, _
                                                                            String.Empty)
                            End Try
                        Else
                            ' Takes the single character after the prefix, e.g. "t" in
                            ' "SAPBEXqueries!SAPBEXq0001tREPTXTLG"; a character not handled by a
                            ' case below ignores the name.
                            vNamePos = CStr(oName.name).Substring((vNameToFind & iPrefix).Length, 1)

                            Select Case vNamePos
                                Case "t"

                                    Try
                                        ' When merging, each text element except REPTXTLG is only
                                        ' recorded here, and the single merged item is built after
                                        ' the loop.
                                        If pMergeTextElementsOnUpgrade Then

                                            '*** merge text elements
                                            Dim vMsgNameToSearch As String = oName.name.Substring((vNameToFind & iPrefix).Length + 1)

                                            If vMsgNameToSearch = "REPTXTLG" Then

                                                ' call RoText Element creation even if merging the text items, because all this code can be deleted 
                                                ' when the other default Text Elements are no bother regarding the place 
                                                ' where they are placed on the sheet
                                                vItem = CreateTextElementItem(vOldReportSheet, oName.Name, iDPName, vReturnList.Count + 1, vCurrentRefersToRange)

                                                ' The item is added only if it came back with
                                                ' properties.
                                                If vItem.Properties IsNot Nothing Then
                                                    vReturnList.Add(vItem)
                                                End If

                                            Else

                                                ' The merged text item is placed at the range with
                                                ' the smallest row among the gathered elements; on
                                                ' equal rows the first one seen stays.
                                                If vAreaNavTextElementLastRange Is Nothing Then
                                                    vAreaNavTextElementLastRange = vCurrentRefersToRange
                                                Else
                                                    If vCurrentRefersToRange.Row < vAreaNavTextElementLastRange.Row Then
                                                        vAreaNavTextElementLastRange = vCurrentRefersToRange
                                                    End If
                                                End If

                                                ' A text element named by several names is listed
                                                ' once.
                                                If vAreaNavTextElementList.Contains(vMsgNameToSearch) = False Then
                                                    vAreaNavTextElementList.Add(vMsgNameToSearch)
                                                End If

                                            End If

                                        Else
                                            ' Without merging, every text element name becomes its
                                            ' own item, positioned at its own range.
                                            vItem = CreateTextElementItem(vOldReportSheet, oName.Name, iDPName, vReturnList.Count + 1, vCurrentRefersToRange)

                                            If vItem.Properties IsNot Nothing Then
                                                vReturnList.Add(vItem)
                                            End If
                                        End If
                                    Catch ex As Exception

                                        Trace.WriteLine("============================ ERRORS!! ===========================")
                                        Trace.WriteLine("Errors Occurred when creating the Text Element Item")
                                        Trace.WriteLine(ex.Message)
                                        Trace.WriteLine(ex.StackTrace)
                                        Trace.WriteLine("=================================================================")

                                        pExcelApplication.Messages.AddRenderMessage("Problems while upgarding the text elements for Query : " & iPrefix, _
                                                                                        BExMessage.MessageType.Error, _
                                                                                        "BExUpgradeService : CreateItemsForDataProvider", _
                                                                                        "107", _
                                                                                        "RSR_EXCEL_RUNTIME", _
                                                                                        True, _
                                                                                        iPrefix, _
                                                                                        String.Empty, _
                                                                                        String.Empty, _
                                                                                        String.Empty)

                                    End Try

                                Case "f"

                                    Try

                                        If pMergeNavPanesOnUpgrade Then
                                            ' A "?" in the name becomes "/" before the
                                            ' characteristic's name is cut out after the type
                                            ' letter.
                                            Dim vNavNameToSearch As String = CStr(oName.name).Replace("?", "/")
                                            vNavNameToSearch = vNavNameToSearch.Substring((vNameToFind & iPrefix).Length + 1)

                                            ' The first pane name sets the position of the merged
                                            ' pane; later names can only replace it as the code
                                            ' below allows.
                                            If vNavigationPaneLastRange Is Nothing Then
                                                vNavigationPaneLastRange = vCurrentRefersToRange
                                            Else

                                                ' With ordering the position moves to the topmost
                                                ' range and, on the same row, to the leftmost one,
                                                ' e.g. row 5 column 2 replaces row 5 column 4.
                                                If pOrderNavPaneItemsOnUpgrade Then
                                                    ' the vCurrentRefers Range is below the actual last range -> it is below or on the left
                                                    ' the actual last range is the actual location
                                                    ' the vCurrentRefers Range becomes the actual location:
                                                    '       - on the same row and smaller column then use it as the actual location
                                                    If (vCurrentRefersToRange.Row < vNavigationPaneLastRange.Row) OrElse _
                                                    ((vCurrentRefersToRange.Row = vNavigationPaneLastRange.Row) AndAlso (vCurrentRefersToRange.Column < vNavigationPaneLastRange.Column)) Then
                                                        vNavigationPaneLastRange = vCurrentRefersToRange
                                                    End If
                                                Else
                                                    ' Without ordering only a smaller row moves the
                                                    ' position; on equal rows the first range seen is
                                                    ' kept.
                                                    If vCurrentRefersToRange.Row < vNavigationPaneLastRange.Row Then
                                                        vNavigationPaneLastRange = vCurrentRefersToRange
                                                    End If
                                                End If
                                            End If
                                            If pOrderNavPaneItemsOnUpgrade Then
                                                ' The key is the row, a dash and the column, e.g.
                                                ' "5-2", and is what the comparer sorts on after the
                                                ' loop; duplicates are kept.
                                                Dim vNavPaneLocation As String = vCurrentRefersToRange.Row & "-" & vCurrentRefersToRange.Column
                                                vNavigationTree.Add(New KeyValuePair(Of String, String)(vNavPaneLocation, vNavNameToSearch))
                                            Else
                                                ' Without ordering, panes keep the order of the
                                                ' names and each characteristic appears once.
                                                If vNavigationPaneList.Contains(vNavNameToSearch) = False Then
                                                    vNavigationPaneList.Add(vNavNameToSearch)
                                                End If
                                            End If
                                        Else

                                            Dim vRefName As String = CStr(oName.name).Replace("?", "/")
                                            ' Without merging, each pane name becomes a navigation
                                            ' block of its one characteristic, named after it.
                                            vItem = CreateNavblockItem(vOldReportSheet, iPrefix, iDPName, vReturnList.Count + 1, vCurrentRefersToRange, vRefName.Substring((vNameToFind & iPrefix).Length + 1))
                                            vReturnList.Add(vItem)

                                        End If
                                    Catch ex As Exception

                                        Trace.WriteLine("============================ ERRORS!! ===========================")
                                        Trace.WriteLine("Errors Occurred when creating the Navigation Block Item")
                                        Trace.WriteLine(ex.Message)
                                        Trace.WriteLine(ex.StackTrace)
                                        Trace.WriteLine("=================================================================")

                                        pExcelApplication.Messages.AddRenderMessage("Problems while upgrading the navigation block for Query : " & iPrefix, _
                                                                                    BExMessage.MessageType.Error, _
                                                                                    "BExUpgradeService : CreateItemsForDataProvider", _
                                                                                    "108", _
                                                                                    "RSR_EXCEL_RUNTIME", _
                                                                                    True, _
                                                                                    iPrefix, _
                                                                                    String.Empty, _
                                                                                    String.Empty, _
                                                                                    String.Empty)

                                    End Try
                                Case "c"
                                    ' The condition name is the text after the type letter and is
                                    ' looked up in the condition column of the old filter sheet.
                                    Dim vConditionNameToSearch As String = CStr(oName.name).Substring((vNameToFind & iPrefix).Length + 1)
                                    If Not vOldFilterSheet Is Nothing Then
                                        ' The scan ends at the first empty cell of the condition
                                        ' column, so a name not found before that row adds
                                        ' nothing.
                                        While CStr(vOldFilterSheet.cells(psRowOffset + vCount, psConOffset).value) <> String.Empty
                                            If CStr(vOldFilterSheet.cells(psRowOffset + vCount, psConOffset).value) = vConditionNameToSearch Then
                                                ' Column 160 of the matching row decides the area:
                                                ' "2" widens the exception area, "1" widens the
                                                ' condition area, and any other value only ends the
                                                ' scan.
                                                If CStr(vOldFilterSheet.cells(psRowOffset + vCount, 160).value) = "2" Then
                                                    ' The start keeps the top-left address that compares
                                                    ' lowest as a string, and an empty start always
                                                    ' takes the first one.
                                                    If vCurrentRefersToRange.Cells(1, 1).Address < vOldAreaNavRangeStart OrElse _
                                                        vOldAreaNavRangeStart = System.String.Empty Then
                                                        vOldAreaNavRangeStart = vCurrentRefersToRange.Cells(1, 1).Address
                                                    End If

                                                    ' The range's bottom-right cell, e.g. the cell at
                                                    ' row 3 and column 4 of a 3 by 4 range, supplies the
                                                    ' end address.
                                                    vCurrentFilters = vCurrentRefersToRange.Cells(vCurrentRefersToRange.Rows.Count, vCurrentRefersToRange.Columns.Count)

                                                    If vCurrentFilters.Address > vOldAreaNavRangeEnd Then
                                                        vOldAreaNavRangeEnd = vCurrentRefersToRange.Cells(vCurrentRefersToRange.Rows.Count, vCurrentRefersToRange.Columns.Count).Address
                                                    End If
                                                ElseIf CStr(vOldFilterSheet.cells(psRowOffset + vCount, 160).value) = "1" And Not vFoundFlag Then
                                                    ' This branch is taken only while vFoundFlag is
                                                    ' False, and it widens the condition area the same
                                                    ' way as the exception area above.
                                                    If vCurrentRefersToRange.Cells(1, 1).Address < vNewAreaNavRangeStart OrElse _
                                                        vNewAreaNavRangeStart = System.String.Empty Then
                                                        vNewAreaNavRangeStart = vCurrentRefersToRange.Cells(1, 1).Address
                                                    End If

                                                    vCurrentFilters = vCurrentRefersToRange.Cells(vCurrentRefersToRange.Rows.Count, vCurrentRefersToRange.Columns.Count)

                                                    If vCurrentFilters.Address > vNewAreaNavRangeEnd Then
                                                        vNewAreaNavRangeEnd = vCurrentRefersToRange.Cells(vCurrentRefersToRange.Rows.Count, vCurrentRefersToRange.Columns.Count).Address
                                                    End If
                                                End If
                                                ' Stops at the first matching row, so vCount stays
                                                ' on that row for the next "c" name.
                                                Exit While
                                            End If
                                            vCount = vCount + 1
                                        End While
                                    End If
                            End Select
                        End If
                    End If
                End If
            Next

            ' Both ends are needed to build the area; the range is taken on the sheet of
            ' vCurrentRefersToRange, the last valid reference seen in the loop.
            If vOldAreaNavRangeStart <> String.Empty AndAlso vOldAreaNavRangeEnd <> String.Empty Then
                Try
                    ' The exception list only holds the common attributes, so its content is the
                    ' sheet, the range and the data provider.
                    vItem = CreateExceptionListItem(vOldFilterSheet, iPrefix, iDPName, vReturnList.Count + 1, vCurrentRefersToRange.Parent.Range(vOldAreaNavRangeStart, vOldAreaNavRangeEnd))
                    vReturnList.Add(vItem)
                Catch ex As Exception

                    Trace.WriteLine("============================ ERRORS!! ===========================")
                    Trace.WriteLine("Errors Occurred when creating the Exception List Item")
                    Trace.WriteLine(ex.Message)
                    Trace.WriteLine(ex.StackTrace)
                    Trace.WriteLine("=================================================================")

                    pExcelApplication.Messages.AddRenderMessage("Problems while upgrading query exceptions area for Query : " & iPrefix, _
                                                                BExMessage.MessageType.Error, _
                                                                "BExUpgradeService : CreateItemsForDataProvider", _
                                                                "109", _
                                                                "RSR_EXCEL_RUNTIME", _
                                                                True, _
                                                                iPrefix, _
                                                                String.Empty, _
                                                                String.Empty, _
                                                                String.Empty)
                End Try
            End If

            ' The condition list is built in the same way from the addresses of rows flagged "1".
            If vNewAreaNavRangeStart <> String.Empty AndAlso vNewAreaNavRangeEnd <> String.Empty Then
                Try
                    vItem = CreateConditionListItem(vOldFilterSheet, iPrefix, iDPName, vReturnList.Count + 1, vCurrentRefersToRange.Parent.Range(vNewAreaNavRangeStart, vNewAreaNavRangeEnd))
                    vReturnList.Add(vItem)
                    vFoundFlag = True
                Catch ex As Exception

                    Trace.WriteLine("============================ ERRORS!! ===========================")
                    Trace.WriteLine("Errors Occurred when creating the Condition List Item")
                    Trace.WriteLine(ex.Message)
                    Trace.WriteLine(ex.StackTrace)
                    Trace.WriteLine("=================================================================")

                    pExcelApplication.Messages.AddRenderMessage("Problems while upgrading query conditions area for Query : " & iPrefix, _
                                                                BExMessage.MessageType.Error, _
                                                                "BExUpgradeService : CreateItemsForDataProvider", _
                                                                "110", _
                                                                "RSR_EXCEL_RUNTIME", _
                                                                True, _
                                                                iPrefix, _
                                                                String.Empty, _
                                                                String.Empty, _
                                                                String.Empty)
                End Try
            End If

        Catch ex As Exception

            Trace.WriteLine("============================ ERRORS!! ===========================")
            Trace.WriteLine("Errors Occurred while upgrading Query : " & iPrefix)
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            Trace.WriteLine("=================================================================")

            ' An error outside the per-item handlers stops the walk of names; the items built so
            ' far and the merged items below are still returned.
            pExcelApplication.Messages.AddRenderMessage("Problems while upgrading the Query : " & iPrefix, _
                                                        BExMessage.MessageType.Error, _
                                                        String.Empty, _
                                                        "111", _
                                                        "RSR_EXCEL_RUNTIME", _
                                                        True, _
                                                        iPrefix, _
                                                        String.Empty, _
                                                        String.Empty, _
                                                        String.Empty)
        End Try

        ' The merged text item is built after every name was read, so it gets the last id among
        ' the text items and the topmost range found.
        If pMergeTextElementsOnUpgrade AndAlso vAreaNavTextElementList.Count > 0 Then

            ' The prefix passed here is iPrefix, so the item is named like ITEM_TEXT_SAPBEXq0001_5
            ' for a fifth item.
            vItem = CreateTextElementItem(vOldReportSheet, iPrefix, CType(vAreaNavTextElementList.ToArray(GetType(String)), String()), iDPName, vReturnList.Count + 1, vAreaNavTextElementLastRange)
            vReturnList.Add(vItem)

        End If

        ' Or evaluates both counts; either a unique list or an ordered tree with entries leads to
        ' one merged pane.
        If pMergeNavPanesOnUpgrade AndAlso (vNavigationPaneList.Count > 0 Or vNavigationTree.Count > 0) Then
            If pOrderNavPaneItemsOnUpgrade Then
                ' Sorting runs on the "row-column" keys, and the names are then appended in sorted
                ' order, duplicates included.
                vNavigationTree.Sort(New BExExcelRangeComparer)
                For Each vNavPaneIter In vNavigationTree
                    vNavigationPaneList.Add(vNavPaneIter.Value)
                Next
            End If
            ' With several characteristics the pane is named by its id; with one it is named by
            ' that characteristic.
            vItem = CreateNavblockItem(vOldReportSheet, iPrefix, iDPName, vReturnList.Count + 1, vNavigationPaneLastRange, CType(vNavigationPaneList.ToArray(GetType(String)), String()))
            vReturnList.Add(vItem)
        End If

        Trace.WriteLine("Create items for Query : " & iPrefix & " : Finished")

        ' An empty list gives an empty array, not Nothing.
        Return CType(vReturnList.ToArray(GetType(BExDeSer_Item)), BExDeSer_Item())

    End Function

    ''' <summary>
    ''' Builds an upgraded item: the attributes every item has, then iAttributes as name and value
    ''' pairs. A name given more than once gets the indexes 0, 1, 2...
    ''' </summary>
    Private Shared Function CreateItem(ByVal iName As String, ByVal iClass As String, ByVal iDPName As String, ByVal iRange As Object, ByVal iAttributes As String()) As BExDeSer_Item
        ' The item is filled field by field and returned by value, with Properties set to the
        ' collected pairs.
        Dim lItem As BExDeSer_Item
        Dim lItemProps As New ArrayList
        ' SHEET and RANGE come from iRange, so the range passed in decides where the upgraded item
        ' is placed.
        Dim lCommon As String() = {"ITEM_NAME", iName, "RENDER_ASSEMBLY", "BExAddin, Version=7000.0.0.0, Culture=neutral, PublicKeyToken=null", _
                                   "RENDER_CLASS", "dramevel.bi.et.analyzer.addin." & iClass, "DATA_PROVIDER", iDPName, _
                                   "SHEET", CStr(iRange.Parent.Name), "RANGE", CStr(iRange.Address)}
        ' Common pairs are written first, so an attribute in iAttributes that repeats a common
        ' name gets index 1.
        For Each lPairs As String() In New String()() {lCommon, iAttributes}
            ' Pairs are read two at a time; an odd trailing element is ignored and an empty array
            ' adds nothing.
            For i As Integer = 0 To lPairs.Length - 2 Step 2
                Dim lItemProp As New BExDeSer_ItemProp
                lItemProp.Name = lPairs(i)
                ' The index counts earlier properties of the same name, e.g. the third
                ' DISPLAY_DIMENSIONS gets 2.
                For Each lOther As BExDeSer_ItemProp In lItemProps
                    If lOther.Name = lItemProp.Name Then lItemProp.Index += 1
                Next
                lItemProp.Value = lPairs(i + 1)
                lItemProps.Add(lItemProp)
            Next
        Next
        ' The item's Name matches its ITEM_NAME property.
        lItem.Name = iName
        lItem.Properties = DirectCast(lItemProps.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
        Return lItem
    End Function

    ''' <summary>
    ''' iName is the sheet's name, "!", the query prefix ("SAPBEXq" and the query's number), the
    ''' type letter "t" and the name of the text element.
    ''' </summary>
    Private Shared Function CreateTextElementItem(ByVal iRepositorySheet As Object, ByVal iName As String, ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object) As BExDeSer_Item
        ' Drops the sheet part, e.g. "SAPBEXqueries!SAPBEXq0003tREPTXTLG" gives
        ' "SAPBEXq0003tREPTXTLG".
        Dim lName As String = iName.Substring(iName.IndexOf("!"c) + 1)
        ' Counts the 7 characters of "SAPBEXq" plus the digits after them: the name above has 20
        ' characters, its rest "0003tREPTXTLG" loses "0003" to leave 9, and 20 - 9 gives a prefix
        ' length of 11.
        Dim lPrefixLength As Integer = lName.Length - lName.Substring(7).TrimStart("0123456789".ToCharArray()).Length
        ' The character after the prefix is the type letter, so the element name starts one
        ' further, giving "REPTXTLG" here; the prefix comes from the name, not from the caller.
        Return CreateTextElementItem(iRepositorySheet, lName.Substring(0, lPrefixLength), New String() {lName.Substring(lPrefixLength + 1)}, iDPName, iId, iRange)
    End Function

    ''' <summary>
    ''' Each text element is flagged "X" under its name, the form BExItemTextElement reads as the
    ''' old storage of its selection.
    ''' </summary>
    Private Shared Function CreateTextElementItem(ByVal iRepositorySheet As Object, ByVal iPrefix As String, ByVal iTextElements As String(), ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object) As BExDeSer_Item
        ' Elements keep the given order; a name given twice would get indexes 0 and 1 from
        ' CreateItem.
        Dim lAttributes As New ArrayList
        For Each lTextElement As String In iTextElements
            lAttributes.AddRange(New String() {lTextElement, "X"})
        Next
        ' The id makes names unique per query, e.g. ITEM_TEXT_SAPBEXq0001_2 for the second item
        ' built.
        Return CreateItem("ITEM_TEXT_" & iPrefix & "_" & iId, "BExItemTextElement", iDPName, iRange, CType(lAttributes.ToArray(GetType(String)), String()))
    End Function

    ''' <summary>
    ''' Wraps a single characteristic in an array, so the pane is named after it.
    ''' </summary>
    Private Shared Function CreateNavblockItem(ByVal iRepositorySheet As Object, ByVal iPrefix As String, ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object, ByVal iDimension As String) As BExDeSer_Item
        Return CreateNavblockItem(iRepositorySheet, iPrefix, iDPName, iId, iRange, New String() {iDimension})
    End Function

    ''' <summary>
    ''' The navigation pane shows the given characteristics, in this order. A pane of one characteristic
    ''' ends its name with it, where the 3.x API (SAPBEXgetDrillState, SAPBEXgetResultRangeByID) reads it.
    ''' </summary>
    Private Shared Function CreateNavblockItem(ByVal iRepositorySheet As Object, ByVal iPrefix As String, ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object, ByVal iDimensions As String()) As BExDeSer_Item
        ' Attributes are DISPLAY_FORMATS once, then one DISPLAY_DIMENSIONS pair per
        ' characteristic, which CreateItem numbers 0, 1, 2 in order.
        Dim lAttributes As New ArrayList
        ' The flag is written as "X" when the pane format is to be applied and as an empty value
        ' otherwise.
        lAttributes.AddRange(New String() {"DISPLAY_FORMATS", CStr(IIf(pApplyNavPaneFormatOnUpgrade, "X", ""))})
        For Each lDimension As String In iDimensions
            lAttributes.AddRange(New String() {"DISPLAY_DIMENSIONS", lDimension})
        Next
        ' One characteristic gives a name like ITEM_NAVBLOCK_SAPBEXq0001_0CALMONTH; two or more,
        ' or none, give the id instead, e.g. ITEM_NAVBLOCK_SAPBEXq0001_4.
        Return CreateItem("ITEM_NAVBLOCK_" & iPrefix & "_" & If(iDimensions.Length = 1, iDimensions(0), CStr(iId)), "BExItemNavBlock", iDPName, iRange, CType(lAttributes.ToArray(GetType(String)), String()))
    End Function

    ''' <summary>
    ''' The item carries only the common attributes; the range passed in is the exception area.
    ''' </summary>
    Private Shared Function CreateExceptionListItem(ByVal iFilterSheet As Object, ByVal iPrefix As String, ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object) As BExDeSer_Item
        Return CreateItem("ITEM_EXCEPTIONLIST_" & iPrefix & "_" & iId, "BExItemExceptionList", iDPName, iRange, New String() {})
    End Function

    ''' <summary>
    ''' Built like the exception list, with the condition area as its range and its own render
    ''' class.
    ''' </summary>
    Private Shared Function CreateConditionListItem(ByVal iFilterSheet As Object, ByVal iPrefix As String, ByVal iDPName As String, ByVal iId As Integer, ByVal iRange As Object) As BExDeSer_Item
        Return CreateItem("ITEM_CONDITIONLIST_" & iPrefix & "_" & iId, "BExItemConditionList", iDPName, iRange, New String() {})
    End Function


End Class
