Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.addin.BExConnect

Partial Public Class BExItemGrid
    Inherits BExExcelItem
#Region " Global parameter "

    ' rendering flag

    ' comments

#End Region

#Region "Events"


#End Region


#Region "private Render Function"

    Private Function GenerateExcelCoOrdinates(ByVal iX As Integer, ByVal iY As Integer) As Object
        Dim lPosition As Point
        lPosition = pGridClipArea.GetCoordinatesInSheet(iX, iY)
        ' Cells takes the row first, so Y comes before X. The result is a single-cell range.
        Return Worksheet.Range(Worksheet.Cells(lPosition.Y, lPosition.X), Worksheet.Cells(lPosition.Y, lPosition.X))
    End Function

    Private Function GetMaxAlertStyle(ByVal iX As Integer, ByVal iY As Integer) As String

        ' Bounds are inclusive. The first matching format in list order wins, and Nothing is
        ' returned when none matches.
        For Each lFormat As api.BExFormat In pNewFormats
            If iX >= lFormat.X1 AndAlso iY >= lFormat.Y1 AndAlso iX <= lFormat.X2 AndAlso iY <= lFormat.Y2 Then
                Return lFormat.Style
            End If
        Next

    End Function
    Private Sub RenderComments(Optional ByVal iNoNewBackendCall As Boolean = False)
        Dim lRange As Object
        Dim lComment As String
        Dim xX As Integer
        Dim yY As Integer

        ' With this option off, nothing is rendered and the cached comments are not refreshed.
        If Me.ShowCommentsAsExcelComments = False Then
            Exit Sub
        End If

        '*** save comments for reference
        If iNoNewBackendCall = False Then
            ' When iNoNewBackendCall is True, the comments cached by an earlier call are rendered
            ' again without a new fetch.
            pComments = DataProvider.GetCellComments
        End If

        Dim xmlDoc As Xml.XmlDocument
        xmlDoc = New Xml.XmlDocument
        Try
            ' If the XML does not parse, no comments are rendered at all.
            xmlDoc.LoadXml(pComments)
        Catch ex As Exception
            Exit Sub
        End Try

        Dim xmlNode As Xml.XmlElement
        Dim xTitle As String
        Dim lLen As Integer

        ' Each entry under the first child of the first child of the root carries X, Y, COMMENT
        ' and HEADER.
        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes(0).ChildNodes(0).ChildNodes
            ' lNewLen is 2 for the two separating line feeds. It is raised to 3 when a header is
            ' present.
            Dim lNewLen As Integer = 2

            xX = CInt(xmlNode.SelectSingleNode("X").InnerText)
            yY = CInt(xmlNode.SelectSingleNode("Y").InnerText)
            lComment = xmlNode.SelectSingleNode("COMMENT").InnerText
            xTitle = xmlNode.SelectSingleNode("HEADER").InnerText

            ' An HTML break in the header becomes an Excel line feed.
            xTitle = xTitle.Replace("<BR>", Chr(10))

            If Not xTitle Is Nothing AndAlso xTitle <> "" Then
                ' The trailing line feed puts the body on its own line below the header.
                xTitle &= Chr(10)
                lNewLen += 1
            End If
            lComment = xTitle & BExFileServices.StripBOM(lComment.Replace("<BR>", Chr(10)))

            ' ---------------------------------------------------
            ' comments rendering in web needed only for adhoc
            ' ---------------------------------------------------
            If pGridClipArea.isGridModelCellVisible(xX, yY) Then
                lRange = pGridClipArea.GetRangeFromModelCoordinates(xX, yY)
                ' Any failure on a cell is ignored. That cell may keep a comment that was added
                ' only in part.
                Try
                    If lRange.Comment Is Nothing Then
                        lRange.AddComment()
                        lRange.Comment.Shape.TextFrame.AutoSize = True
                        lLen = 1
                    Else
                        ' An existing comment gets two line feeds before the new text, so several
                        ' comments on one cell stay separate. The start position is the old text
                        ' length plus lNewLen. For example, 10 existing characters with a header
                        ' give lLen 13.
                        lComment = Chr(10) & Chr(10) & lComment
                        lLen = Len(lRange.Comment.Text) + lNewLen
                    End If

                    lRange.Comment.Text(lComment, lLen)

                    If Not xTitle Is Nothing AndAlso xTitle <> "" Then
                        ' Bolds the header without its trailing line feed, starting at lLen.
                        lRange.Comment.Shape.TextFrame.Characters(lLen, Len(xTitle) - 1).Font.Bold = True
                    End If
                    ' Everything after the header is reset to non-bold, so the body does not
                    ' inherit bold from the header.
                    lRange.Comment.Shape.TextFrame.Characters(lLen + Len(xTitle)).Font.Bold = False
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub


#End Region

#Region "Formating"

    Private Function HasNonEmptyIntersectionsBelow(ByVal iIndex As Integer, ByRef itFormats() As Rectangle) As Boolean
        ' Part of the scary preparing mechanism.

        ' Check if the given element in the array has any non-empty intersections with
        ' any elements below the given one.

        For ii As Integer = iIndex + 1 To itFormats.Length - 1
            ' Only elements after iIndex are compared, so the last index always returns False.
            ' Rectangles that only touch at an edge do not count as intersecting.
            If itFormats(iIndex).IntersectsWith(itFormats(ii)) Then
                Return True
            End If
        Next
        Return False

    End Function

#End Region

#Region " Hierarchy Shapes "

    Private Function RenderHierarchyShapesCalculateFlip() As Boolean
        ' Has to be done for every cell because us a shape attached to a range: flip causes layer to flip shapes of
        ' neighboring columns otherwise.

        For Each lDim As Api.BExDimension In DataProvider.Request.Dimensions
            ' One flip value is used for all symbols. It is true as soon as any non-structure
            ' column dimension shows its nodes on the left.
            If lDim.Axis = Api.BExDimension.BExAxis.COLUMNS And Not lDim.IsStructure And _
                lDim.HierarchyNodePosition = Api.BExDimension.BExHierarchyNodePosition.LEFT Then

                Return True
            End If
        Next

        Return False

    End Function

    Private Sub RenderHierarchyShapes()
        ' Create hyperlinks and arrows for hierarchies, attributes, documents and sorts only if
        ' the following conditions are met:
        '   - Not in Formula

        Dim lPrefix As String = ""
        Dim lKeyPrefix As String = ""
        Dim lTextPrefix As String = ""
        Dim lRangeObject As Object
        Dim lFlip As Boolean

        ' skip rendering of Hierarchy Icons in Formula functions
        If Formula Then Exit Sub

        lFlip = RenderHierarchyShapesCalculateFlip()

        For Each lSymbol As Api.BExSymbol In DataProvider.Result.Symbols

            ' Symbols outside the visible clip area get no shape.
            If pGridClipArea.isGridModelCellVisible(lSymbol.X, lSymbol.Y) Then

                lRangeObject = pGridClipArea.GetRangeFromModelCoordinates(lSymbol.X, lSymbol.Y)

                Try

                    ' A COMException on one symbol only skips that symbol; the loop goes on with
                    ' the rest. Other exception types propagate.
                    Select Case lSymbol.Type
                        Case Api.BExSymbol.SymbolType.HIERARCHY_POSITIVE_NODE, _
                            Api.BExSymbol.SymbolType.HIERARCHY_NEGATIVE_NODE, Api.BExSymbol.SymbolType.EXPAND_ALL

                            RenderHierarchyShapeHierarchyHierarchy(lSymbol, lFlip, lRangeObject)

                        Case Api.BExSymbol.SymbolType.NAV_ATTRIBUTE_DOC
                            RenderHierarchyShapeDocument(lSymbol, lFlip, lRangeObject)

                        Case Api.BExSymbol.SymbolType.HIE_SORT_KEY
                            RenderHierarchyShapeSort(lSymbol, lFlip, lRangeObject, BExShape.SortIcon.SortKey.ToString)

                        Case Api.BExSymbol.SymbolType.HIE_SORT_TXT
                            RenderHierarchyShapeSort(lSymbol, lFlip, lRangeObject, BExShape.SortIcon.SortText.ToString)

                        Case Api.BExSymbol.SymbolType.NAV_ATTR_SORT_DESCR
                            RenderHierarchyShapeSort(lSymbol, lFlip, lRangeObject, BExShape.SortIcon.SortAttributeText.ToString)

                        Case Api.BExSymbol.SymbolType.NAV_ATTR_SORT_KEY
                            RenderHierarchyShapeSort(lSymbol, lFlip, lRangeObject, BExShape.SortIcon.SortAttributeKey.ToString)

                        Case Api.BExSymbol.SymbolType.KEY_FIGURE_SORT
                            RenderHierarchyShapeSort(lSymbol, lFlip, lRangeObject, BExShape.SortIcon.SortValue.ToString)

                    End Select

                Catch ex As Runtime.InteropServices.COMException

                End Try

            End If
        Next
    End Sub

    Private Sub RenderHierarchyShapeHierarchyHierarchy(ByVal iSymbol As Api.BExSymbol, ByVal iFlip As Boolean, ByVal iRangeObject As Object)
        Dim lLeft As Double
        Dim lTop As Double
        Dim lIconFilename As String = ""
        Dim lShape As BExShape
        Dim lAxisRows As Boolean = False 'indicates the Axis for a hierarchy member
        Dim lCellContainsSortIcon As Boolean

        'don't show hierarchy icon if this member is an aggregation!
        If Not DataProvider.Result.Grid.CellDimension(iSymbol.Coordinate).CurrentHierarchy Is Nothing Then
            Try
                ' Formats are addressed one lower than the symbol's X and Y. If the lookup fails,
                ' the icon is still drawn.
                For Each lMember As Api.BExFormat In DataProvider.Result.Formats.SubSet(iSymbol.X - 1, iSymbol.Y - 1, iSymbol.X - 1, iSymbol.Y - 1)
                    If lMember.Style = "SAPBEXaggItem" Then
                        Exit Sub
                    End If
                Next
            Catch ex As Exception
                'nothing to do anyway
            End Try
        End If

        If DataProvider.Result.Grid.CellDimension(iSymbol.Coordinate).Axis = Api.BExDimension.BExAxis.ROWS Then
            lAxisRows = True
        End If

        ' Place shape 
        ' position relative to node text 
        ' vertical: center 
        ' horizontal: see further below 

        ' Remark: there is no good solution on how to place the arrow horizontally
        ' in web, columns have a width in characters, whereas here the position is relative to node text 
        ' rel position can differ depending on zoom factor 
        ' if column char width is set to a constant number, e.g. node numbers are not alway visible 
        ' -> we define the shape to be placed relative to the "-" sign or node number 
        ' making the assumption, that this is the maximum 3 char in length (relative to scaling to 200%) 
        If DisplayHierarchyIcons Then
            ' only display the icon if the user wants to
            If iSymbol.Type = Api.BExSymbol.SymbolType.HIERARCHY_POSITIVE_NODE Or iSymbol.Type = Api.BExSymbol.SymbolType.EXPAND_ALL Then
                lIconFilename = BExSharedImageList.FileName(BExSharedImageList.BExImage.ExpandHierarchy)
            ElseIf iSymbol.Type = Api.BExSymbol.SymbolType.HIERARCHY_NEGATIVE_NODE Then
                lIconFilename = BExSharedImageList.FileName(BExSharedImageList.BExImage.CollapseHierarchy)
            End If

            ' The shape name is the InfoObject and the symbol position joined by ":".
            lShape = BExShape.CreateShapeFromFile( _
            DataProvider.Result.Grid.CellDimension(iSymbol.Coordinate).InfoObject _
            & ":" & CStr(iSymbol.Position), _
            Worksheet, _
            lIconFilename, _
            Me, _
            "", _
            "", _
            True, _
            BExShape.BExShapePlacement.MoveAndSize, _
            iFlip)

            oShapeList.Add(lShape)

            lShape.Visible = True
            AddHandler lShape.Clicked, AddressOf OnIconClick

            ' The shape starts at the cell's top-left corner. Column-axis nodes are then shifted
            ' right by level below.
            lLeft = Worksheet.Cells(iRangeObject.Row, iRangeObject.Column).Left
            lTop = Worksheet.Cells(iRangeObject.Row, iRangeObject.Column).Top 'changed due to smartview in xl2000

            lShape.Left = lLeft 'changed because of smartview in xl2000
            lShape.Top = lTop 'changed due to smartview in xl2000

            'set placement to 'move and size'
            lShape.Control.Placement = BExShape.BExShapePlacement.MoveAndSize

            'only force sort icon on formatted parent member if hierarchy icon (trivial?) is activated, else flip will not work
            If DataProvider.Result.Grid.CellDimension(iSymbol.Coordinate).Axis = Api.BExDimension.BExAxis.COLUMNS Then
                'Added new position calculation for Rows and Columns if both exist (no double shapes)
                pPartialFormula = 1 * IIf(CInt(iSymbol.TLevel) <> 0, CInt(iSymbol.TLevel) - 1, 0) + 2 * iSymbol.IconShift
                If ExcelVersion < 12L Then
                    'Left = 1 (left border) + PartialFormula * Distance per Level + PartialFormula * width('-' or '+')
                    lShape.Left = CType(lLeft + IIf(pPartialFormula > 14, 14, pPartialFormula) * cIndentSizeExcel2003 + 1, Single)
                Else
                    ' From version 12 on it is 6.75 points per unit with no cap. So 4 units give
                    ' 28 points.
                    lShape.Left = CType(lLeft + pPartialFormula * 6.75 + 1, Single)
                End If

            ElseIf DataProvider.Result.Grid.CellDimension(iSymbol.Coordinate).Axis = Api.BExDimension.BExAxis.ROWS Then
                'is the cell containing a sort icon moved?
                'pCellContainsSortIconArray stores all 2-dim positions which contain a sort icon.
                '# is the element accessible? -> error if the cell is hidden (otherwise a crash)
                lCellContainsSortIcon = False
                If Not pCellContainsSortIconArray Is Nothing Then
                    Try
                        ' Indexed by the symbol's grid coordinate. A hidden cell or an index
                        ' outside the array is treated as having no sort icon.
                        If pCellContainsSortIconArray(iSymbol.Coordinate.X, iSymbol.Coordinate.Y) Then
                            lCellContainsSortIcon = True
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If DisplaySortIcons AndAlso lCellContainsSortIcon Then
                    ' The hierarchy icon moves 7 points right only when sort icons are shown and this cell holds one.
                    lShape.Left = lLeft + 7
                    'only move icontype if sort icon is displayed
                End If
            End If


        ElseIf pDisplayHierarchyTextPrefixes Then
            'this part is obsolete, because prefixes are always activated in sap theme, but shows how to render it
            Dim lNumberFormat As String = ""

            ' we need to render the prefixes;
            ' and only do this if the "Sign for Hierarchy Nodes" framework option is OFF (indicated by pDisplayHierarchyTextPrefixes kept TRUE)
            ' should be OFF, else "-" appears twice in the cell
            If iSymbol.Type = Api.BExSymbol.SymbolType.HIERARCHY_POSITIVE_NODE Or iSymbol.Type = Api.BExSymbol.SymbolType.EXPAND_ALL Then
                ' The quoted literal comes before the @ text placeholder, so the sign is displayed
                ' while the cell value stays unchanged.
                lNumberFormat = Chr(34) & "- " & Chr(34) & "@"
                Worksheet.Cells(iRangeObject.Row, iRangeObject.Column).NumberFormat = lNumberFormat
            ElseIf iSymbol.Type = Api.BExSymbol.SymbolType.HIERARCHY_NEGATIVE_NODE Then
                lNumberFormat = Chr(34) & "+ " & Chr(34) & "@"
                Worksheet.Cells(iRangeObject.Row, iRangeObject.Column).NumberFormat = lNumberFormat
            End If

        End If
    End Sub

    Private Sub RenderHierarchyShapeSort(ByVal iSymbol As Api.BExSymbol, ByVal iFlip As Boolean, ByVal iRangeObject As Object, ByVal iCMDPrefix As String)
        Dim lLeft As Long
        Dim lTop As Long
        Dim lLength As Integer
        Dim lIconFilename As String = ""
        Dim lShape As BExShape
        Dim lSortCMD As String

        'create up icon
        'Attention: the up icon refers to a descending shape and vice versa!!!
        If DisplaySortIcons Then

            If iSymbol.SubText = "" Then
                ' The command is the prefix, the direction and ":", then SubText and ":" when
                ' SubText is set, then Text.
                lSortCMD = iCMDPrefix & BExShape.SortIcon.Ascending.ToString & ":" & iSymbol.Text
            Else
                lSortCMD = iCMDPrefix & BExShape.SortIcon.Ascending.ToString & ":" & iSymbol.SubText & ":" & iSymbol.Text
            End If

            lShape = BExShape.CreateShapeFromFile( _
                lSortCMD, _
            Worksheet, _
            BExSharedImageList.FileName(BExSharedImageList.BExImage.GridSortDESC), _
            Me, _
            "", _
            "", _
            False, _
            BExShape.BExShapePlacement.Move, _
            False)

            oShapeList.Add(lShape)

            'make the shape visible for the user
            lShape.Visible = True

            'add a handler which fires as soon as the shape is clicked on
            AddHandler lShape.Clicked, AddressOf OnIconClick

            'move icon right a bit
            lLeft = CLng(iRangeObject.Left) + 2
            ' The up and down icons share the same left offset and are 4 points high. At top +1
            ' and top +7 they stack inside one cell.
            lTop = CLng(iRangeObject.Top) + 1

            lShape.Left = lLeft
            lShape.Top = lTop

            ' If resizing fails, the shape keeps its file size but is still positioned.
            Try
                lShape.Control.Width = 4
                lShape.Control.height = 4
            Catch ex As UnauthorizedAccessException
            Catch ex As Runtime.InteropServices.COMException
            End Try

            '*** Create down icon
            If iSymbol.SubText = "" Then
                lSortCMD = iCMDPrefix & BExShape.SortIcon.Descending.ToString & ":" & iSymbol.Text
            Else
                lSortCMD = iCMDPrefix & BExShape.SortIcon.Descending.ToString & ":" & iSymbol.SubText & ":" & iSymbol.Text
            End If

            lShape = BExShape.CreateShapeFromFile( _
                lSortCMD, _
            Worksheet, _
            BExSharedImageList.FileName(BExSharedImageList.BExImage.GridSortASC), _
            Me, _
            "", _
            "", _
            True, _
            BExShape.BExShapePlacement.Move, _
            False)

            oShapeList.Add(lShape)

            'make the shape visible for the user
            lShape.Visible = True

            'add a handler which fires as soon as the shape is clicked on
            AddHandler lShape.Clicked, AddressOf OnIconClick

            'move icon right a bit
            Try
                lShape.Control.Width = 4
                lShape.Control.height = 4
            Catch ex As UnauthorizedAccessException
            Catch ex As Exception
            End Try

            ' CLng rounds the cell position to whole points.
            lLeft = CLng(iRangeObject.Left) + 2
            lTop = CLng(iRangeObject.Top) + 7

            lShape.Left = lLeft
            lShape.Top = lTop

        End If

    End Sub

    Private Sub RenderHierarchyShapeDocument(ByVal iSymbol As Api.BExSymbol, ByVal iFlip As Boolean, ByVal iRangeObject As Object)
        Dim lLeft As Long
        Dim lTop As Long
        Dim lLength As Integer
        Dim lIconFilename As String = ""
        Dim lShape As BExShape

        lIconFilename = cIconDocumentIcon

        'only create a document icon if a hyperlink exists
        If Not iSymbol.URL = "" Then
            lShape = BExShape.CreateShapeFromFile( _
                "", _
            Worksheet, _
            BExSharedImageList.FileName(BExSharedImageList.BExImage.GridDocument), _
            Me, _
            iSymbol.URL, _
            BExAddInTexts.StartBrowserToViewDocuments, _
            False, _
            BExShape.BExShapePlacement.MoveAndSize, _
            False)

            oShapeList.Add(lShape)

            'make the shape visible for the user
            lShape.Visible = True

            'add a handler which fires as soon as the shape is clicked on
            AddHandler lShape.Clicked, AddressOf OnIconClick

            'move icon right a bit
            lLeft = CLng(iRangeObject.Left) + 1
            lTop = CLng(iRangeObject.Top) + 2

            lShape.Left = lLeft
            lShape.Top = lTop
            ' The symbol is kept on the shape so the click handler can use it.
            lShape.Symbol = iSymbol

        End If

    End Sub

#End Region
End Class
