' Presents one BEx workbook's object model in a form with two tree views. The BEx view groups data
' providers (request, result, grid cells), items by kind and single variables, while the Excel
' view groups items under the worksheets they sit on. Selecting a node resolves it to an object,
' from its Tag or by searching the model by node names, for the matching property grid;
' double-clicking or Show Range selects the related cells in Excel. InitializeObjectBrowser clears
' and rebuilds everything, and must build the BEx tree before the Excel tree, because the BEx pass
' creates JumpTo records in pList keyed "APP_", "DP_" or "I_" plus a name and the Excel pass fills
' in their Excel nodes. The JumpTo combo box uses those records to switch tabs and select the
' paired node, and a button deletes every worksheet, except the repository sheet, that holds no
' BEx item.
Imports System.Windows.Forms
Imports System.Drawing
Imports dramevel.bi.et.analyzer.api

Partial Public Class BEXHWindObjectBrowser

    Const cBExObjectBrowser As String = "BEx Object Browser"

    ''' <summary>
    ''' Application whose workbook is displayed; set through the BExApplication property, which
    ''' rebuilds the form, or directly by GetSelectedWorkbook, which rebuilds only when pInit is
    ''' False.
    ''' </summary>
    Private pBExApplication As BExExcelApplication
    ''' <summary>
    ''' Taken from pBExApplication.VariableContainer during every BEx tree build, after
    ''' ShowVariableScreen, so a value set through the VariableContainer property is replaced on the
    ''' next rebuild.
    ''' </summary>
    Private pVariableContainer As variables.BExVariables
    Private pDeSerPage As BExDeSer_Page
    Private pRequest As BExRequest
    Private pDataProvider As BExDataProvider
    Private pFac() As BExDeSer_Fac
    ''' <summary>
    ''' Re-entry guard: True only while InitializeObjectBrowser sets the combo boxes, so the
    ''' SelectedValueChanged handler can swap the application without starting a second rebuild from
    ''' inside the first.
    ''' </summary>
    Private pInit As Boolean

    ''' <summary>
    ''' Maps each BExDataProvider object to its "BExGrid" tree node, so toggling
    ''' OptimizeViewHideCells can refill those nodes; cleared before each rebuild, since
    ''' Hashtable.Add rejects a key that is already present.
    ''' </summary>
    Dim pEmptyCellNodes As New Hashtable
    ''' <summary>
    ''' Pairs a node in the BEx tree with the node for the same object in the Excel tree; Key is
    ''' "APP_", "DP_" or "I_" followed by the workbook, provider or item name. ExcelTreeNode stays
    ''' Nothing until the Excel pass finds the matching node.
    ''' </summary>
    Public Structure JumpTo
        Public Key As String
        Public BExTreeNode As TreeNode
        Public ExcelTreeNode As TreeNode
    End Structure
    ''' <summary>
    ''' Holds the boxed JumpTo records in creation order: the application first, then providers,
    ''' then one per item; lookups scan from the start, so the first record with a matching key or
    ''' text wins.
    ''' </summary>
    Dim pList As New ArrayList
    ''' <summary>
    ''' Scratch record reused while building the BEx tree; because JumpTo is a structure, each
    ''' pList.Add stores a copy, so later changes to this field leave stored records untouched. Its
    ''' ExcelTreeNode is never assigned, so every stored record starts with Nothing there.
    ''' </summary>
    Dim pJumpTo As JumpTo

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Assigning an application immediately rebuilds the combo boxes and both trees for it.
    ''' </summary>
    Public Property BExApplication() As BExExcelApplication
        Get
            BExApplication = pBExApplication
        End Get
        Set(ByVal aValue As BExExcelApplication)
            pBExApplication = aValue
            Me.InitializeObjectBrowser()
        End Set
    End Property
    Friend Property VariableContainer() As variables.BExVariables
        Get
            VariableContainer = pVariableContainer
        End Get
        Set(ByVal aValue As variables.BExVariables)
            pVariableContainer = aValue
        End Set
    End Property

    Public ReadOnly Property DataProvider() As BExDataProvider
        Get
            DataProvider = pDataProvider
        End Get
    End Property
    Public ReadOnly Property Request() As BExRequest
        Get
            Request = pRequest
        End Get
    End Property
    ''' <summary>
    ''' Does nothing when no application is set. Otherwise serializes the application, lists every
    ''' open BEx workbook in the combo box, clears both trees and the shared lists, then rebuilds
    ''' the BEx tree and the Excel tree in that order. Any exception ends the rebuild silently,
    ''' leaving whatever nodes were already added.
    ''' </summary>
    Private Sub InitializeObjectBrowser()
        If Not (Me.BExApplication Is Nothing) Then
            ' Serialize runs on every rebuild, before the combo boxes and trees are touched; its
            ' result is held in pDeSerPage.
            pDeSerPage = pBExApplication.Serialize(False, False, False, Nothing)

            Try
                ' The list is rebuilt from the shared Applications collection each time, so
                ' workbooks opened or closed since the last rebuild appear as they are now.
                Me.workbookComboBox.Items.Clear()
                For Each lApplication As BExExcelApplication In BExExcelApplication.Applications
                    Me.workbookComboBox.Items.Add(lApplication.WorkbookName)
                Next
                ' Setting SelectedItem below raises SelectedValueChanged, which calls
                ' GetSelectedWorkbook; with pInit True that call only reassigns pBExApplication to
                ' the same application instead of recursing into this method.
                pInit = True
                Me.workbookComboBox.SelectedItem = pBExApplication.WorkbookName
                ' The JumpTo combo box is kept equal to the visible tab's text, which
                ' JumpToComboBox_SelectedIndexChanged reads as no jump requested.
                Me.JumpToComboBox.SelectedItem = Me.ObjectBrowserTabControl.SelectedTab.Text
                pInit = False
                Me.BexTreeView.Nodes.Clear()
                Me.ExcelTreeView.Nodes.Clear()
                ' pList and pEmptyCellNodes refer to nodes of the old trees, so they are emptied
                ' together with the trees; stale records would otherwise be matched, and
                ' pEmptyCellNodes.Add would fail for providers seen before.
                Me.pList.Clear()
                Me.pEmptyCellNodes.Clear()
                ' The BEx pass must run first: it creates the JumpTo records, and the Excel pass
                ' only fills ExcelTreeNode in records that already exist.
                Call Initialize_BexTreeView()
                Call Initialize_ExcelTreeView()
                ' Both builders select their root node, so these checks decide what the property
                ' grids show before the user selects anything.
                If Me.BexTreeView.SelectedNode.Name = "BexApplication" Then
                    Me.PropertyGrid1.SelectedObject = Me.BExApplication.Properties
                End If
                If Me.ExcelTreeView.SelectedNode.Name = "Workbook" Then
                    Me.PropertyGrid2.SelectedObject = Me.BExApplication.Properties
                End If

                Me.ttpDeleteUnusedRanges.SetToolTip(Me.btnDeleteUnusedRanges, "Delete the Sheets and Ranges without BEx Items")
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub workbookComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles workbookComboBox.SelectedValueChanged
        Dim lWorkbook As String
        ' The combo box holds workbook names, so the selected item is a String name that
        ' GetSelectedWorkbook matches against each application.
        lWorkbook = Me.workbookComboBox.SelectedItem
        Me.GetSelectedWorkbook(lWorkbook)
    End Sub
    ''' <summary>
    ''' Refresh re-resolves the currently chosen workbook name; since pInit is False here, a
    ''' matching workbook triggers a full rebuild that picks up changes made in Excel.
    ''' </summary>
    Private Sub RefreshButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Dim lWorkbook As String
        lWorkbook = Me.workbookComboBox.SelectedItem
        Me.GetSelectedWorkbook(lWorkbook)
    End Sub
    ''' <summary>
    ''' Linear search over the open applications by WorkbookName; the first match becomes the
    ''' current application and, unless a rebuild is already running, the trees are rebuilt. A name
    ''' with no match, including Nothing, leaves the current application and trees as they are.
    ''' </summary>
    Private Sub GetSelectedWorkbook(ByVal iWorkbookName As String)
        Dim lApplication As BExExcelApplication
        For Each lApplication In BExExcelApplication.Applications
            If iWorkbookName = lApplication.WorkbookName Then
                pBExApplication = lApplication
                If Not pInit Then
                    Me.InitializeObjectBrowser()
                End If
                Exit For
            End If
        Next
    End Sub
    Private Sub ShowRange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowRange.Click
        ' The action depends on the tab's Name, not its Text; with any other tab selected nothing
        ' happens.
        Select Case Me.ObjectBrowserTabControl.SelectedTab.Name
            Case "BExViewTab"
                Dim lSelectedNode As TreeNode
                lSelectedNode = Me.BexTreeView.SelectedNode
                Call BexTreeView_SelectObjectRange(lSelectedNode)
            Case "ExcelViewTab"
                Dim lSelectedNode As TreeNode
                lSelectedNode = Me.ExcelTreeView.SelectedNode
                Call ExcelTreeView_SelectObjectRange(lSelectedNode)
        End Select
    End Sub
    Private Sub ObjectBrowserTabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjectBrowserTabControl.SelectedIndexChanged

        ' Keeps the JumpTo combo box in step with the visible tab; because the item then equals
        ' the tab text, its change handler returns without jumping.
        Me.JumpToComboBox.SelectedItem = Me.ObjectBrowserTabControl.SelectedTab.Text
    End Sub
#Region "PropertisDialog"
    ''' <summary>
    ''' Resolves the selected node of the visible tab to an object and opens the editor that fits
    ''' it: the item's own properties dialog for a BExItem, or the workbook properties form for a
    ''' BExExcelApplication. Any other object, including Nothing from group nodes, only produces a
    ''' message; exceptions from either dialog are swallowed.
    ''' </summary>
    Private Sub PropertiesDialogButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesDialogButton.Click
        Dim lSelectedNode As TreeNode = Nothing
        Dim lSelectedObject As Object = Nothing
        Select Case Me.ObjectBrowserTabControl.SelectedTab.Name
            Case "BExViewTab"
                lSelectedNode = Me.BexTreeView.SelectedNode
                lSelectedObject = Me.BExTreeView_GetSelectedObject(lSelectedNode)

            Case "ExcelViewTab"
                lSelectedNode = Me.ExcelTreeView.SelectedNode
                lSelectedObject = Me.ExcelTreeView_GetSelectedObject(lSelectedNode)
        End Select
        ' The BExItem test comes first, so an object matching both types gets the item dialog.
        If TypeOf lSelectedObject Is BExItem Then
            Try
                ' lSelectedObject is typed Object, so PropertiesDialog is bound at run time.
                lSelectedObject.PropertiesDialog(True)
            Catch ex As Exception
            End Try
        ElseIf TypeOf lSelectedObject Is BExExcelApplication Then
            Try
                ' The BEx tree's root carries the application as its Tag and so reaches this
                ' branch; the Excel tree's root is tagged with the workbook name string instead.
                Dim lFrm As New BExWBProperties(lSelectedObject)
                lFrm.ShowDialog()
            Catch ex As Exception
            End Try
        Else
            Windows.Forms.MessageBox.Show("Not possible to show properties dialog, Object is not of type BExItem or BExExcelApplication!")
        End If
    End Sub
#End Region
#Region "OptimizeView"
    ''' <summary>
    ''' Reapplies the chosen display to every provider's grid node recorded in pEmptyCellNodes:
    ''' checked shows only the Rows, Columns and Cells summary, unchecked lists the cells
    ''' themselves. Both paths first remove the node's existing children, so toggling repeatedly
    ''' never accumulates nodes.
    ''' </summary>
    Private Sub OptimizeViewHideCells_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptimizeViewHideCells.CheckedChanged
        Dim lOptimizeView As Boolean
        lOptimizeView = Me.OptimizeViewHideCells.Checked
        If lOptimizeView = False Then
            For Each lDataProvider As BExDataProvider In Me.pEmptyCellNodes.Keys
                Call ShowDataCells(True, CType(Me.pEmptyCellNodes(lDataProvider), TreeNode), lDataProvider)
            Next
        Else
            For Each lDataProvider As BExDataProvider In Me.pEmptyCellNodes.Keys
                Call OptimizeView(True, CType(Me.pEmptyCellNodes(lDataProvider), TreeNode), lDataProvider)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces the children of a grid node with one node per cell of the provider's result grid,
    ''' walking columns in the outer loop and rows in the inner loop. Each node's Text is "(x,y)
    ''' value" and its Name is the value, formats that BexTreeView_SelectObjectRange and
    ''' BExTreeView_GetSelectedObject read back. Any exception, for example from ToString on a
    ''' Nothing cell, stops the listing silently and keeps the nodes added so far.
    ''' </summary>
    Private Sub ShowDataCells(ByVal iOptimizeView As Boolean, ByVal iGridNode As TreeNode, ByVal iDataProvider As BExDataProvider)
        Try
            If iGridNode.Nodes.Count <> 0 Then
                ' Removing FirstNode until none remains empties the collection one child at a
                ' time; FirstNode returns Nothing once no children are left.
                Do Until iGridNode.FirstNode Is Nothing
                    iGridNode.FirstNode.Remove()
                Loop
            End If
            Dim x As Integer
            Dim y As Integer
            ' When the grid holds no data array the node stays empty after its old children are
            ' removed.
            If Not CType(iDataProvider.Result.Grid.Data, Object(,)) Is Nothing Then
                For x = 0 To iDataProvider.Result.Grid.Columns - 1
                    ' Data is indexed (x, y) with the column first, and the loop bounds come from
                    ' Columns and Rows rather than from the array's own dimensions.
                    For y = 0 To iDataProvider.Result.Grid.Rows - 1

                        ' A string cell that is empty or a single apostrophe ends the current
                        ' column: Exit For leaves only the row loop, so later rows of that column
                        ' are skipped and the next column starts. For a column holding "A", "B",
                        ' "", "C" only (x,0) and (x,1) are listed. AndAlso keeps non-string cells
                        ' from being compared.
                        If TypeOf (iDataProvider.Result.Grid.Data(x, y)) Is String AndAlso (iDataProvider.Result.Grid.Data(x, y) = "'" Or iDataProvider.Result.Grid.Data(x, y) = "") Then
                            Exit For
                        End If
                        Dim lNode As New TreeNode
                        lNode.Name = iDataProvider.Result.Grid.Data(x, y).ToString
                        ' For column 2, row 5 holding 1234 the Text is "(2,5)   1234"; the text up
                        ' to the first ")" is parsed back into coordinates when the node is
                        ' double-clicked.
                        lNode.Text = "(" & x & "," & y & ")" & "   " & iDataProvider.Result.Grid.Data(x, y).ToString
                        iGridNode.Nodes.Add(lNode)
                    Next
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Replaces the children of a grid node with three summary nodes instead of individual cells,
    ''' which keeps large results cheap to display. An exception, for example from a provider
    ''' without a result, leaves the node with whatever was added before it.
    ''' </summary>
    Private Sub OptimizeView(ByVal iOptimizeView As Boolean, ByVal iGridNode As TreeNode, ByVal iDataProvider As BExDataProvider)
        Try
            If iGridNode.Nodes.Count <> 0 Then
                Do Until iGridNode.FirstNode Is Nothing
                    iGridNode.FirstNode.Remove()
                Loop
            End If
            Dim lRowsNode As New TreeNode
            Dim lColumnsNode As New TreeNode
            Dim lCellsNode As New TreeNode

            lRowsNode.Text = "Rows: " & iDataProvider.Result.Grid.Rows
            lColumnsNode.Text = "Columns: " & iDataProvider.Result.Grid.Columns

            If CType(iDataProvider.Result.Grid.Data, Object(,)) Is Nothing Then
                lCellsNode.Text = "Cells: 0"
            Else
                ' Length counts every element of the two-dimensional array, so a 4 by 10 array
                ' gives "Cells: 40", including empty cells that ShowDataCells would skip.
                lCellsNode.Text = "Cells: " & CType(iDataProvider.Result.Grid.Data, Object(,)).Length
            End If

            iGridNode.Nodes.Add(lRowsNode)
            iGridNode.Nodes.Add(lColumnsNode)
            iGridNode.Nodes.Add(lCellsNode)

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "JumpTo ComboBox"
    ''' <summary>
    ''' A jump is requested only when the chosen item differs from the visible tab's text: on "BEx
    ''' View" it jumps to the Excel tree, on "Excel View" to the BEx tree. Tabs with any other text
    ''' ignore the combo box.
    ''' </summary>
    Private Sub JumpToComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles JumpToComboBox.SelectedIndexChanged
        Dim iSelectedView As String
        iSelectedView = Me.JumpToComboBox.SelectedItem
        If Me.ObjectBrowserTabControl.SelectedTab.Text = "BEx View" Then
            If iSelectedView = Me.ObjectBrowserTabControl.SelectedTab.Text Then
                Exit Sub
            Else
                Me.JumpToExcelView()
            End If
        ElseIf Me.ObjectBrowserTabControl.SelectedTab.Text = "Excel View" Then
            If iSelectedView = Me.ObjectBrowserTabControl.SelectedTab.Text Then
                Exit Sub
            Else
                Me.JumpToBExView()

            End If
        End If
    End Sub
#End Region

    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click

        Me.Close()
    End Sub

#Region "BEx Tree"
    ''' <summary>
    ''' Builds the BEx tree: a root tagged with the application, then groups for data providers,
    ''' items and single variables, each added only when non-empty. Every provider and item also
    ''' gets a JumpTo record, and the root gets one keyed by workbook name. Assumes BExApplication
    ''' is set; InitializeObjectBrowser checks that first.
    ''' </summary>
    Private Sub Initialize_BexTreeView()
        Dim lNode As New TreeNode
        lNode.Name = "BExApplication"
        lNode.Text = "BExApplication (" & Me.BExApplication.WorkbookName & ")"
        lNode.Tag = Me.BExApplication
        Me.BexTreeView.Nodes.Add(lNode)
        ' Selecting the root here lets InitializeObjectBrowser read SelectedNode right after the
        ' build.
        Me.BexTreeView.SelectedNode = lNode
        Dim lKey As String
        ' Must equal the key built in Initialize_ExcelTreeView, which fills in this record's Excel
        ' node.
        lKey = "APP_" & Me.BExApplication.WorkbookName
        Me.pJumpTo.Key = lKey
        Me.pJumpTo.BExTreeNode = lNode
        Me.pList.Add(pJumpTo)
        ' Index 0 holds the data provider group, 1 the item group and 2 the variable group;
        ' entries stay Nothing when their group is skipped.
        Dim lNodeArray(2) As TreeNode
        If Me.BExApplication.DataProviders.Count > 0 Then
            lNodeArray(0) = New TreeNode("BExDataProviders")

            lNodeArray(0).Name = "BExDataProviders"
            lNode.Nodes.Add(lNodeArray(0))
            For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                Dim lDataProviderNode As New TreeNode("DataProvider")
                ' The provider node's Name is the provider name, and GetSelectedObject finds the
                ' provider behind Request and Result subgroups by comparing ancestor Names with
                ' it.
                lDataProviderNode.Name = lDataProvider.Name
                lDataProviderNode.Text = "DataProvider (" & lDataProvider.Name & ")"
                lDataProviderNode.Tag = lDataProvider
                ' Records are keyed by name only, so two providers with the same name produce two
                ' records with the same key, and the Excel pass fills the first unfilled one.
                Dim lDP_Key As String = "DP_" & lDataProvider.Name
                Me.pJumpTo.Key = lDP_Key
                Me.pJumpTo.BExTreeNode = lDataProviderNode
                Me.pList.Add(pJumpTo)
                lNodeArray(0).Nodes.Add(lDataProviderNode)
                ' Adds the Request and Result subtrees and the list of items bound to this
                ' provider beneath its node.
                Me.AddDataProviderMembersToBexApplication(lDataProviderNode, lDataProvider)
            Next
            If Not Me.BExApplication.ActiveDataProvider Is Nothing Then
                Dim lActiveDataProvider As BExDataProvider
                lActiveDataProvider = Me.pBExApplication.ActiveDataProvider
            End If
        End If
        If Me.BExApplication.Items.Count > 0 Then

            lNodeArray(1) = New TreeNode("BExItems")
            lNodeArray(1).Name = "BExItems"
            lNode.Nodes.Add(lNodeArray(1))
            Call Me.AddItemsToBexApplication(lNodeArray(1))
        End If
        ' Called before VariableContainer is read, since the container's contents are what the
        ' variable group lists.
        Me.pBExApplication.ShowVariableScreen(True, True, Nothing)
        Me.pVariableContainer = Me.pBExApplication.VariableContainer
        If Me.pVariableContainer.SingleVariables.Count > 0 Then
            lNodeArray(2) = New TreeNode("BExVariables")
            lNodeArray(2).Name = "BExVariables"
            lNode.Nodes.Add(lNodeArray(2))
            ' SingleVariables is enumerated as a dictionary, and each Value's Name is bound at run
            ' time.
            For Each lEntry As DictionaryEntry In Me.pVariableContainer.SingleVariables
                ' Variable nodes carry no Tag; GetSelectedObject finds the variable again by
                ' matching Name under the "BExVariables" parent.
                Dim lSingleVarNode As New TreeNode(lEntry.Value.Name)
                lSingleVarNode.Name = lEntry.Value.Name
                lNodeArray(2).Nodes.Add(lSingleVarNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts the application's items into eleven category nodes by run-time type, tagging each item
    ''' node with its item and adding one "I_" JumpTo record per item whatever its type. The first
    ''' TypeOf test that matches decides the category. Counts go into each category's Text
    ''' afterwards, and categories left without children are removed, so only populated categories
    ''' appear.
    ''' </summary>
    Private Sub AddItemsToBexApplication(ByVal iNode As TreeNode)
        Dim lTextElements As New TreeNode
        Dim lButtons As New TreeNode
        Dim lExceptions As New TreeNode
        Dim lConditions As New TreeNode
        Dim lFilters As New TreeNode
        Dim lCheckBoxes As New TreeNode
        Dim lRadios As New TreeNode
        Dim lGrids As New TreeNode
        Dim lDropDowns As New TreeNode
        Dim lMessageLists As New TreeNode
        Dim lNavigationBlocks As New TreeNode

        Dim lTextElementsCount As Integer = 0
        Dim lButtonsCount As Integer = 0
        Dim lExceptionsCount As Integer = 0
        Dim lConditionsCount As Integer = 0
        Dim lFiltersCount As Integer = 0
        Dim lCheckBoxesCount As Integer = 0
        Dim lRadiosCount As Integer = 0
        Dim lGridsCount As Integer = 0
        Dim lDropDownsCount As Integer = 0
        Dim lMessageListsCount As Integer = 0
        Dim lNavigationBlocksCount As Integer = 0

        ' These Names are the Select Case keys in BExTreeView_GetSelectedObject that make a
        ' category node resolve to Nothing in the property grid.
        lTextElements.Name = "TextElements"
        lButtons.Name = "Buttons"
        lExceptions.Name = "ExceptionListItems"
        lConditions.Name = "ConditionListItems"
        lFilters.Name = "FilterItems"
        lCheckBoxes.Name = "CheckBoxItems"
        lRadios.Name = "RadioItems"
        lGrids.Name = "GridItems"
        lDropDowns.Name = "DropDownBoxItems"
        lMessageLists.Name = "MessageListItems"
        lNavigationBlocks.Name = "NavigationBlockItems"

        ' All categories are attached up front in a fixed order; removing empty ones later keeps
        ' that order for the rest.
        iNode.Nodes.Add(lTextElements)
        iNode.Nodes.Add(lButtons)
        iNode.Nodes.Add(lExceptions)
        iNode.Nodes.Add(lConditions)
        iNode.Nodes.Add(lFilters)
        iNode.Nodes.Add(lCheckBoxes)
        iNode.Nodes.Add(lRadios)
        iNode.Nodes.Add(lGrids)
        iNode.Nodes.Add(lDropDowns)
        iNode.Nodes.Add(lMessageLists)
        iNode.Nodes.Add(lNavigationBlocks)


        For Each lItem As BExItem In Me.pBExApplication.Items
            Dim lItemKey As String = "I_" & lItem.Name
            ' The key is set before the type tests; the matching branch then sets the node, and
            ' the record is added after the tests.
            Me.pJumpTo.Key = lItemKey

            If TypeOf (lItem) Is BExItemTextElement Then

                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                ' The displayed Text is "Item (name)", while the JumpTo key holds only the bare
                ' name.
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lTextElements.Nodes.Add(lItemNode)
                lTextElementsCount = lTextElementsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemButton Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lButtons.Nodes.Add(lItemNode)
                lButtonsCount = lButtonsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemExceptionList Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lExceptions.Nodes.Add(lItemNode)
                lExceptionsCount = lExceptionsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemConditionList Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lConditions.Nodes.Add(lItemNode)
                lConditionsCount = lConditionsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemFilter Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lFilters.Nodes.Add(lItemNode)
                lFiltersCount = lFiltersCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemCheckbox Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lCheckBoxes.Nodes.Add(lItemNode)
                lCheckBoxesCount = lCheckBoxesCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemDropDownBox Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lDropDowns.Nodes.Add(lItemNode)
                lDropDownsCount = lDropDownsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemRadio Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lRadios.Nodes.Add(lItemNode)
                lRadiosCount = lRadiosCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemGrid Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lGrids.Nodes.Add(lItemNode)
                lGridsCount = lGridsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemMessageList Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lMessageLists.Nodes.Add(lItemNode)
                lMessageListsCount = lMessageListsCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            ElseIf TypeOf (lItem) Is BExItemNavBlock Then
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                lItemNode.Text = "Item (" & lItem.Name & ")"

                lItemNode.Tag = lItem

                lNavigationBlocks.Nodes.Add(lItemNode)
                lNavigationBlocksCount = lNavigationBlocksCount + 1
                Me.pJumpTo.BExTreeNode = lItemNode
            End If
            Me.pList.Add(pJumpTo)
        Next
        ' For example, three button items give "Buttons (3)"; a count of zero is never seen
        ' because that category is removed below.
        lTextElements.Text = "TextElements (" & lTextElementsCount & ")"
        lButtons.Text = "Buttons (" & lButtonsCount & ")"
        lExceptions.Text = "ExceptionList Items (" & lExceptionsCount & ")"
        lConditions.Text = "ConditionList Items (" & lConditionsCount & ")"
        lFilters.Text = "Filter Items (" & lFiltersCount & ")"
        lCheckBoxes.Text = "CheckBox Items (" & lCheckBoxesCount & ")"
        lRadios.Text = "Radio Items (" & lRadiosCount & ")"
        lGrids.Text = "Grid Items (" & lGridsCount & ")"
        lDropDowns.Text = "DropDownBox Items (" & lDropDownsCount & ")"
        lMessageLists.Text = "MessageList Items (" & lMessageListsCount & ")"
        lNavigationBlocks.Text = "NavigationBlock Items (" & lNavigationBlocksCount & ")"

        ' FirstNode is Nothing only for a category that received no item.
        If lTextElements.FirstNode Is Nothing Then
            lTextElements.Remove()
        End If

        If lButtons.FirstNode Is Nothing Then
            lButtons.Remove()
        End If

        If lExceptions.FirstNode Is Nothing Then
            lExceptions.Remove()
        End If
        If lFilters.FirstNode Is Nothing Then
            lFilters.Remove()
        End If
        If lCheckBoxes.FirstNode Is Nothing Then
            lCheckBoxes.Remove()
        End If
        If lRadios.FirstNode Is Nothing Then
            lRadios.Remove()
        End If
        If lGrids.FirstNode Is Nothing Then
            lGrids.Remove()
        End If
        If lConditions.FirstNode Is Nothing Then
            lConditions.Remove()
        End If
        If lDropDowns.FirstNode Is Nothing Then
            lDropDowns.Remove()
        End If
        If lMessageLists.FirstNode Is Nothing Then
            lMessageLists.Remove()
        End If
        If lNavigationBlocks.FirstNode Is Nothing Then
            lNavigationBlocks.Remove()
        End If
    End Sub

    ''' <summary>
    ''' Adds the Request and Result subtrees under a provider node, then an "Items" group listing
    ''' every application item whose provider has the same Name. Matching is by name, not by object,
    ''' so items bound to a different provider with an equal name are listed too.
    ''' </summary>
    Private Sub AddDataProviderMembersToBexApplication(ByVal iNode As TreeNode, ByVal iDataProvider As BExDataProvider)

        Dim lRequestNode As New TreeNode("BExRequest")
        Dim lResultNode As New TreeNode("BExResult")

        lRequestNode.Name = "BExRequest"
        lResultNode.Name = "BExResult"

        ' The two subgroups are direct children of the provider node, which is why
        ' GetSelectedObject resolves "BExRequest" through Parent and the request and result
        ' subgroups through Parent.Parent.
        iNode.Nodes.Add(lRequestNode)
        iNode.Nodes.Add(lResultNode)

        Call Me.AddRequestMembersToBexApplication(lRequestNode, iDataProvider)
        Call Me.AddResultMembersToBexApplication(lResultNode, iDataProvider)

        Dim lItems As New TreeNode("Items")
        lItems.Name = "ItemsAssignedTo"
        iNode.Nodes.Add(lItems)
        Dim lItemsCount As Integer = 0
        For Each lItem As BExItem In Me.pBExApplication.Items

            ' AndAlso keeps items without a provider from being dereferenced.
            If Not lItem.DataProvider Is Nothing AndAlso lItem.DataProvider.Name = iDataProvider.Name Then
                lItemsCount = lItemsCount + 1
                Dim lItemNode As New TreeNode
                lItemNode.Name = lItem.Name
                ' These nodes show the bare item name, so "I_" plus their Text equals the item's
                ' JumpTo key; jumping to the Excel view from an item works from here rather than
                ' from the "Item (name)" nodes of the item categories.
                lItemNode.Text = lItem.Name
                lItemNode.Tag = lItem
                lItems.Nodes.Add(lItemNode)
            End If
        Next
        lItems.Text = "Items (" & lItemsCount & ")"

    End Sub
    ''' <summary>
    ''' Fills a provider's Request node with dimensions, conditions, exceptions, a cell count and
    ''' the receiver list. Each group is attached and then removed again when its collection is
    ''' empty; the fill loops below run only for non-empty collections, so removed nodes never
    ''' receive children. Structures and characteristics are labeled differently and get different
    ''' subtrees.
    ''' </summary>
    Private Sub AddRequestMembersToBexApplication(ByVal iNode As TreeNode, ByVal iDataProvider As BExDataProvider)

        Dim lDimensionsNode As New TreeNode("BExDimensions")
        Dim lConditionsNode As New TreeNode("BExConditions")
        Dim lExceptionsNode As New TreeNode("BExExceptions")
        Dim lCellsNode As New TreeNode("BExCells")
        Dim lRecieverListNode As New TreeNode("BExRecieverList")

        lDimensionsNode.Name = "BExDimensions"
        lConditionsNode.Name = "BExConditions"
        lExceptionsNode.Name = "BExExceptions"
        lCellsNode.Name = "BExCells"
        lRecieverListNode.Name = "BExRecieverList"

        iNode.Nodes.Add(lDimensionsNode)
        iNode.Nodes.Add(lConditionsNode)
        iNode.Nodes.Add(lExceptionsNode)
        iNode.Nodes.Add(lCellsNode)
        iNode.Nodes.Add(lRecieverListNode)

        If Not iDataProvider.Request.Dimensions.Count > 0 Then
            lDimensionsNode.Remove()
        End If
        If Not iDataProvider.Request.Conditions.Count > 0 Then
            lConditionsNode.Remove()
        End If

        If Not iDataProvider.Request.Exceptions.Count > 0 Then
            lExceptionsNode.Remove()
        End If
        If Not iDataProvider.Request.Cells.Count > 0 Then
            lCellsNode.Remove()
        End If
        If Not iDataProvider.Request.RecieverList.Count > 0 Then
            lRecieverListNode.Remove()
        End If

        For Each lDimension As BExDimension In iDataProvider.Request.Dimensions

            ' Structure nodes are named by the dimension's Text and characteristic nodes by its
            ' InfoObject; GetSelectedObject matches Attributes, Filters, Hierarchies and Members
            ' groups to their dimension through these same fields.
            If lDimension.IsStructure Then
                Dim lStructureNode As New TreeNode 'BExDimensions
                Dim lName As String = ""
                lStructureNode.Name = lDimension.Text
                lStructureNode.Text = lDimension.Text & " (Structure)"
                lStructureNode.Tag = lDimension
                lDimensionsNode.Nodes.Add(lStructureNode)
                Call Me.AddStructureMembersToBexApplication(lStructureNode, lDimension)
            Else
                Dim lDimensionNode As New TreeNode(lDimension.InfoObject)
                lDimensionNode.Name = lDimension.InfoObject
                lDimensionNode.Tag = lDimension
                lDimensionsNode.Nodes.Add(lDimensionNode)
                Call Me.AddDimensionMembersToBexApplication(lDimensionNode, lDimension)
            End If
        Next
        If iDataProvider.Request.Conditions.Count > 0 Then
            For Each lCondition As BExCondition In iDataProvider.Request.Conditions
                Dim lNode As New TreeNode
                lNode.Name = lCondition.Text
                lNode.Text = lCondition.Text
                lNode.Tag = lCondition
                lConditionsNode.Nodes.Add(lNode)
                Dim lName As String = ""
                For Each lFactor As BExFactor In lCondition.Factors
                    Dim lFactorNode As New TreeNode
                    ' When the request has two structures, the factor's label shows both members.
                    ' With Member1 "Sales", Low 10 and High 20 the single-structure label is
                    ' "Sales", three spaces, the operator name, then "10" and "20" separated by
                    ' three spaces. Both Nothing tests run, since And does not short-circuit.
                    If Not iDataProvider.Request.Dimensions.Structure1 Is Nothing And Not iDataProvider.Request.Dimensions.Structure2 Is Nothing Then
                        lName = lFactor.Member1.Text & "   " & lFactor.Member2.Text & "   " & lFactor.Operator.ToString & "   " & lFactor.Low & "   " & lFactor.High
                    Else
                        lName = lFactor.Member1.Text & "   " & lFactor.Operator.ToString & "   " & lFactor.Low & "   " & lFactor.High
                    End If
                    ' Name repeats the label, so two identical factors get equal Names; lookups
                    ' use the Tag first, so this does not affect property display.
                    lFactorNode.Name = lName
                    lFactorNode.Text = lName
                    lFactorNode.Tag = lFactor
                    lNode.Nodes.Add(lFactorNode)
                Next
            Next
        End If

        If iDataProvider.Request.Exceptions.Count > 0 Then
            For Each lException As BExException In iDataProvider.Request.Exceptions
                Dim lNode As New TreeNode
                lNode.Name = lException.Text
                lNode.Text = lException.Text
                lNode.Tag = lException
                lExceptionsNode.Nodes.Add(lNode)
                Dim lName As String = ""
                For Each lFactor As BExFactor In lException.Factors
                    Dim lFactorNode As New TreeNode
                    ' The label starts with the alert level's text followed by the level in
                    ' parentheses, then operator, low and high values.
                    lName = lFactor.AlertLevelText & " (" & lFactor.AlertLevel & ")" & "   " & lFactor.Operator.ToString & "   " & lFactor.Low & "   " & lFactor.High

                    lFactorNode.Name = lName
                    lFactorNode.Text = lName
                    lFactorNode.Tag = lFactor
                    lNode.Nodes.Add(lFactorNode)
                Next
            Next
        End If

        ' Only the number of cells is shown, as an untagged child whose Name includes the provider
        ' name; selecting it resolves to no object.
        If iDataProvider.Request.Cells.Count > 0 Then
            Dim lNode As New TreeNode
            lNode.Name = "CellsNumber(" & iDataProvider.Name & ")"
            ' The count is an Integer converted to text on assignment.
            lNode.Text = iDataProvider.Request.Cells.Count
            lCellsNode.Nodes.Add(lNode)
        End If

        If iDataProvider.Request.RecieverList.Count > 0 Then

            For Each lReciever As BExReciever In iDataProvider.Request.RecieverList
                Dim lNode As New TreeNode(lReciever.Name)
                lNode.Name = lReciever.Name
                lNode.Text = lReciever.Name
                lNode.Tag = lReciever

                lRecieverListNode.Nodes.Add(lNode)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Fills a provider's Result node. Unlike the Request groups, these four groups stay attached
    ''' even when empty. The grid node is registered in pEmptyCellNodes and filled according to the
    ''' current OptimizeViewHideCells state; formats, symbols and text elements get one tagged node
    ''' each.
    ''' </summary>
    Private Sub AddResultMembersToBexApplication(ByVal iNode As TreeNode, ByVal iDataProvider As BExDataProvider)
        Dim lFormatsNode As New TreeNode("BExFormats")
        Dim lGridNode As New TreeNode("BExGrid")
        Dim lSymbolsNode As New TreeNode("BExSymbols")
        Dim lTextElementsNode As New TreeNode("BExTextElements")
        lFormatsNode.Name = "BExFormats"
        lGridNode.Name = "BExGrid"
        lSymbolsNode.Name = "BExSymbols"
        lTextElementsNode.Name = "BExTextElements"
        iNode.Nodes.Add(lFormatsNode)
        iNode.Nodes.Add(lGridNode)
        iNode.Nodes.Add(lSymbolsNode)
        iNode.Nodes.Add(lTextElementsNode)
        If iDataProvider.Result.Formats.Count > 0 Then
            For Each lFormat As BExFormat In iDataProvider.Result.Formats
                ' Format nodes are labeled by Style and tagged with the format, whose X1, Y1, X2
                ' and Y2 BexTreeView_SelectObjectRange uses to select the formatted block.
                Dim lNode As New TreeNode(lFormat.Style)
                lNode.Name = lFormat.Style
                lNode.Tag = lFormat

                lFormatsNode.Nodes.Add(lNode)
            Next
        End If
        ' Registering the grid node lets the checkbox handler refill it later; the same provider
        ' object added twice without a clear makes Hashtable.Add throw, which
        ' InitializeObjectBrowser's Catch swallows, ending the rebuild.
        pEmptyCellNodes.Add(iDataProvider, lGridNode)
        If Me.OptimizeViewHideCells.Checked Then
            'OptimizeView
            Call Me.OptimizeView(True, lGridNode, iDataProvider)
        Else
            Call Me.ShowDataCells(True, lGridNode, iDataProvider)
        End If


        If iDataProvider.Result.Symbols.Count > 0 Then
            For Each lSymbol As BExSymbol In iDataProvider.Result.Symbols
                Dim lNode As New TreeNode(lSymbol.Text)
                lNode.Name = lSymbol.Text
                lNode.Tag = lSymbol
                lSymbolsNode.Nodes.Add(lNode)
            Next
        End If
        If iDataProvider.Result.TextElements.Count > 0 Then
            For Each lTextElement As BExTextElement In iDataProvider.Result.TextElements
                Dim lNode As New TreeNode(lTextElement.DisplayString)
                lNode.Name = lTextElement.DisplayString
                lNode.Tag = lTextElement
                lTextElementsNode.Nodes.Add(lNode)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds Attributes, Filters and Hierarchies groups under a characteristic node, removing each
    ''' group whose collection is empty and otherwise adding one tagged node per entry.
    ''' </summary>
    Private Sub AddDimensionMembersToBexApplication(ByVal iNode As TreeNode, ByVal iDimension As BExDimension)
        Dim lAttributesNode As New TreeNode("Attributes")
        Dim lFiltersNode As New TreeNode("Filters")
        Dim lHierarchiesNode As New TreeNode("Hierarchies")
        lAttributesNode.Name = "Attributes"
        lFiltersNode.Name = "Filters"
        lHierarchiesNode.Name = "Hierarchies"
        iNode.Nodes.Add(lAttributesNode)
        iNode.Nodes.Add(lFiltersNode)
        iNode.Nodes.Add(lHierarchiesNode)
        If Not iDimension.Attributes.Count > 0 Then
            lAttributesNode.Remove()
        Else
            For Each lAttribute As BExAttribute In iDimension.Attributes
                Dim lNode As New TreeNode(lAttribute.AttributeName)
                lNode.Name = lAttribute.AttributeName
                lNode.Tag = lAttribute
                lAttributesNode.Nodes.Add(lNode)
            Next
        End If
        If Not iDimension.Filters.Count > 0 Then
            lFiltersNode.Remove()
        Else
            For Each lFilter As BExFilter In iDimension.Filters
                Dim lNode As New TreeNode
                ' For example, low "A" and high "B" give the operator name, three spaces, "A",
                ' three spaces, "B"; Name copies the Text.
                lNode.Text = lFilter.Operator.ToString & "   " & lFilter.Low & "   " & lFilter.High
                lNode.Name = lNode.Text
                lNode.Tag = lFilter
                lFiltersNode.Nodes.Add(lNode)
            Next
        End If
        If Not iDimension.Hierarchies.Count > 0 Then
            lHierarchiesNode.Remove()
        Else
            For Each lHierarchy As BExHierarchy In iDimension.Hierarchies
                ' The hierarchy whose text is "(No Hierarchy)" is shown as "Current Hierarchy (No
                ' Hierarchy)" while keeping its plain text as Name.
                If lHierarchy.Text = "(No Hierarchy)" Then
                    Dim lNode As New TreeNode
                    lNode.Name = lHierarchy.Text
                    lNode.Text = "Current Hierarchy " & lHierarchy.Text
                    lNode.Tag = lHierarchy
                    lHierarchiesNode.Nodes.Add(lNode)
                Else
                    Dim lNode As New TreeNode
                    lNode.Name = lHierarchy.Text
                    lNode.Text = lHierarchy.Text
                    lNode.Tag = lHierarchy
                    lHierarchiesNode.Nodes.Add(lNode)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds a Members group under a structure node. The group is kept when CharacteristicMembers is
    ''' non-empty, and is then filled from Members, one tagged node per member.
    ''' </summary>
    Private Sub AddStructureMembersToBexApplication(ByVal iNode As TreeNode, ByVal iDimension As BExDimension)
        Dim lMembersNode As New TreeNode("Members")
        lMembersNode.Name = "Members"
        iNode.Nodes.Add(lMembersNode)
        If Not iDimension.CharacteristicMembers.Count > 0 Then
            lMembersNode.Remove()
        Else
            For Each lMember As BExMember In iDimension.Members
                Dim lNode As New TreeNode(lMember.Text)
                lNode.Name = lMember.Text
                lNode.Tag = lMember
                lMembersNode.Nodes.Add(lNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the object behind a BEx tree node in the first property grid; a group node that
    ''' resolves to Nothing clears the grid.
    ''' </summary>
    Private Sub BexTreeView_ShowPropertiesForSelectedNode(ByVal iNode As TreeNode)
        Dim lSelectedObject As Object
        lSelectedObject = Me.BExTreeView_GetSelectedObject(iNode)
        Me.PropertyGrid1.SelectedObject = lSelectedObject
        Me.PropertyGrid1.AllowDrop = False
        Me.PropertyGrid1.IsAccessible = False
    End Sub

    ''' <summary>
    ''' Resolves a BEx tree node to the object it represents. A Tag wins outright; otherwise the
    ''' node's Name is matched against the fixed group names built by the tree builders, with
    ''' provider-specific groups found by comparing an ancestor's Name with each provider name. Case
    ''' Else searches dimension groups, grid cells and variables by name. When nothing matches, the
    ''' function returns Nothing, its default.
    ''' </summary>
    Private Function BExTreeView_GetSelectedObject(ByVal iNode As TreeNode) As Object
        If Not iNode.Tag Is Nothing Then
            BExTreeView_GetSelectedObject = iNode.Tag
            Exit Function
        End If
        Select Case iNode.Name
            Case "BExApplication"
                BExTreeView_GetSelectedObject = Me.pBExApplication
            Case "BExDataProviders"
                BExTreeView_GetSelectedObject = Me.pBExApplication.DataProviders
            Case "BExItems"
                BExTreeView_GetSelectedObject = Me.pBExApplication.Items
            Case "BExVariables"
                BExTreeView_GetSelectedObject = pVariableContainer.SingleVariables

                'HERE ARE LEAF SUBNODES Request/Results
            Case "BExRequest"
                ' The Request node sits directly under the provider node, so one Parent step
                ' reaches the provider's Name; the first provider with that name supplies the
                ' result.
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.Properties
                        Exit Function
                    End If
                Next
            Case "BExResult"

                ' The Result group has no single object to show, so the grid is cleared.
                BExTreeView_GetSelectedObject = Nothing
            Case "BExDimensions"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    ' Request and Result subgroups sit two levels below the provider node, so
                    ' Parent.Parent gives the provider name.
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.Dimensions
                        Exit Function
                    End If
                Next
            Case "BExConditions"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.Conditions
                        Exit Function
                    End If
                Next
            Case "BExExceptions"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.Exceptions
                        Exit Function
                    End If
                Next
            Case "BExCells"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.Cells
                        Exit Function
                    End If
                Next
            Case "BExRecieverList"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Request.RecieverList
                        Exit Function
                    End If
                Next
            Case "BExFormats"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Result.Formats
                        Exit Function
                    End If
                Next
            Case "BExGrid"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Result.Grid
                        Exit Function
                    End If
                Next
            Case "BExSymbols"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Result.Symbols
                        Exit Function
                    End If
                Next
            Case "BExTextElements"
                For Each lDataProvider As BExDataProvider In Me.pBExApplication.DataProviders
                    If iNode.Parent.Parent.Name = lDataProvider.Name Then
                        BExTreeView_GetSelectedObject = lDataProvider.Result.TextElements
                        Exit Function
                    End If
                Next
            ' Category and "Items" group nodes represent no single object; returning Nothing
            ' clears the property grid.
            Case "ItemsAssignedTo"
                BExTreeView_GetSelectedObject = Nothing
            Case "TextElements"
                BExTreeView_GetSelectedObject = Nothing
            Case "Buttons"
                BExTreeView_GetSelectedObject = Nothing
            Case "ExceptionListItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "ConditionListItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "FilterItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "CheckBoxItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "RadioItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "GridItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "DropDownBoxItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "MessageListItems"
                BExTreeView_GetSelectedObject = Nothing
            Case "NavigationBlockItems"
                BExTreeView_GetSelectedObject = Nothing
            ' Reached by untagged nodes not named above: dimension subgroups, grid cell nodes, the
            ' cell count node, grid summary nodes and variables. Each provider's dimensions are
            ' checked first, then its grid data, and variables last.
            Case Else
                Dim lResult As BExDataProvider
                Dim lDimension As BExDimension
                For Each lResult In Me.pBExApplication.DataProviders
                    For Each lDimension In lResult.Request.Dimensions
                        If lDimension.IsStructure Then
                            ' And evaluates both comparisons; a match needs the parent to be the
                            ' structure's node and this node to be its Members group. The first
                            ' provider holding a dimension with that text wins.
                            If iNode.Parent.Name = lDimension.Text And iNode.Name = "Members" Then
                                BExTreeView_GetSelectedObject = lDimension.Members
                                Exit Function
                            End If
                        Else
                            If iNode.Parent.Name = lDimension.InfoObject And iNode.Name = "Attributes" Then
                                BExTreeView_GetSelectedObject = lDimension.Attributes
                                Exit Function
                            ElseIf iNode.Parent.Name = lDimension.InfoObject And iNode.Name = "Filters" Then
                                BExTreeView_GetSelectedObject = lDimension.Filters
                                Exit Function
                            ElseIf iNode.Parent.Name = lDimension.InfoObject And iNode.Name = "Hierarchies" Then
                                BExTreeView_GetSelectedObject = lDimension.Hierarchies
                                Exit Function
                            End If
                        End If
                    Next
                    Try
                        ' Grid cell nodes carry no Tag but are named by the cell value, so the
                        ' first cell in any provider whose ToString equals the Name is returned.
                        ' With two providers both holding "100", the cell of the earlier provider
                        ' is returned. A provider without data, or a Nothing cell, throws and is
                        ' skipped by the Catch.
                        For Each lData As Object In CType(lResult.Result.Grid.Data, Object(,))
                            If iNode.Parent.Name = "BExGrid" And iNode.Name = lData.ToString Then
                                BExTreeView_GetSelectedObject = lData
                                Exit Function
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                Next
                ' Variable nodes carry only their name, so the variable is found again by matching
                ' it under the "BExVariables" parent.
                For Each lVar As DictionaryEntry In pVariableContainer.SingleVariables
                    If iNode.Parent.Name = "BExVariables" And iNode.Name = lVar.Value.Name Then
                        BExTreeView_GetSelectedObject = lVar.Value
                        Exit Function
                    End If
                Next
        End Select
    End Function
    ''' <summary>
    ''' Selection drives the first property grid through BexTreeView_ShowPropertiesForSelectedNode.
    ''' </summary>
    Private Sub BexTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles BexTreeView.AfterSelect
        Dim lSelectedNode As TreeNode
        lSelectedNode = Me.BexTreeView.SelectedNode
        Call Me.BexTreeView_ShowPropertiesForSelectedNode(lSelectedNode)
    End Sub
    ''' <summary>
    ''' Double-clicking a node runs the same range selection as the Show Range button on this tab.
    ''' </summary>
    Private Sub BexTreeView_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles BexTreeView.NodeMouseDoubleClick
        Dim lSelectedNode As TreeNode
        lSelectedNode = Me.BexTreeView.SelectedNode
        Call Me.BexTreeView_SelectObjectRange(lSelectedNode)

    End Sub
    ''' <summary>
    ''' Selects in Excel the cells behind a BEx tree node. Items select their own range; formats
    ''' select the block of the first grid item bound to the format's provider; cell nodes parse
    ''' their "(x,y)" label and select that cell of the first bound grid item. Anything else only
    ''' produces a message.
    ''' </summary>
    Private Sub BexTreeView_SelectObjectRange(ByVal iNode As TreeNode)
        Dim lSelectedObject As Object
        lSelectedObject = Me.BExTreeView_GetSelectedObject(iNode)
        If TypeOf lSelectedObject Is BExItem Then
            Dim lRange As Object
            lRange = lSelectedObject.Range
            ' -1 is Excel's value for a visible sheet, so items on hidden sheets are resolved but
            ' not selected. Visible and Select are bound at run time.
            If lSelectedObject.Worksheet.visible = -1 Then
                lRange.Select()
            End If

        ElseIf TypeOf lSelectedObject Is BExFormat Then
            Dim lDataProvider As BExDataProvider = Nothing
            Try
                ' A format node sits under BExFormats, which sits under BExResult, which sits
                ' under the provider node; three Parent steps reach the provider node, whose Tag
                ' is the provider.
                lDataProvider = Me.BExTreeView_GetSelectedObject(iNode.Parent.Parent.Parent)
            Catch ex As Exception
            End Try
            For Each lItem As BExItem In Me.pBExApplication.Items
                If TypeOf lItem Is BExItemGrid AndAlso Not lItem.DataProvider Is Nothing AndAlso lItem.DataProvider.Name = lDataProvider.Name Then
                    Try

                        ' The format's X1, Y1 and X2, Y2 are translated to cells through the
                        ' grid's clip area, and the range spanning both corners is selected on the
                        ' grid's worksheet. A failure here moves on to the next grid item of that
                        ' provider.
                        Dim lActiveCell As Object = CType(lItem, BExItemGrid).ClipArea.GetRangeFromModelCoordinates(lSelectedObject.X1, lSelectedObject.Y1)
                        Dim lMostBottomRightCell As Object = CType(lItem, BExItemGrid).ClipArea.GetRangeFromModelCoordinates(lSelectedObject.X2, lSelectedObject.Y2)

                        CType(CType(lItem, BExItemGrid).Worksheet, Object).Range(lActiveCell, lMostBottomRightCell).select()


                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        ElseIf Not iNode.Parent Is Nothing AndAlso iNode.Parent.Text = "BExGrid" AndAlso iNode.Text.StartsWith("(") AndAlso iNode.Text.IndexOf(")") > 0 Then
            Dim lDataProvider As BExDataProvider = Nothing
            Try
                lDataProvider = Me.BExTreeView_GetSelectedObject(iNode.Parent.Parent.Parent)
            Catch ex As Exception
            End Try
            Dim lColumn As Integer
            Dim lRow As Integer
            ' For the Text "(2,5)   1234" the first ")" is at index 4, so Substring(1, 3) gives
            ' "2,5"; the text before the comma becomes column 2 and the text after it row 5,
            ' converted from String to Integer on assignment.
            Dim lArray As String = iNode.Text.Substring(1, (iNode.Text.IndexOf(")") - 1))
            lColumn = lArray.Substring(0, lArray.IndexOf(","))
            lRow = lArray.Substring(lArray.IndexOf(",") + 1)
            For Each lItem As BExItem In Me.pBExApplication.Items
                If TypeOf lItem Is BExItemGrid AndAlso Not lItem.DataProvider Is Nothing AndAlso lItem.DataProvider.Name = lDataProvider.Name Then
                    Try
                        ' The indices from ShowDataCells start at 0; they are passed on increased
                        ' by one, so "(2,5)" asks for model coordinates 3 and 6.
                        Dim lActive As Object = CType(lItem, BExItemGrid).ClipArea.GetRangeFromModelCoordinates(lColumn + 1, lRow + 1)
                        lActive.Select()
                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        Else
            Windows.Forms.MessageBox.Show("Not possible to evaluate the range, Object is not of type BExItem!")
        End If
    End Sub

#End Region
#Region "Excel Tree"
    ''' <summary>
    ''' Switches to the Excel tab and selects the Excel node paired with the selected BEx node.
    ''' Application and provider records match when the stored BEx node's Text equals the selected
    ''' node's Text; item records match when "I_" plus the selected Text equals the key. The
    ''' selected Excel node may be Nothing when the Excel pass filled no node for that record. Nodes
    ''' without an Excel counterpart get a message and the combo box is set back.
    ''' </summary>
    Private Sub JumpToExcelView()

        Dim lBExNode As TreeNode
        lBExNode = Me.BexTreeView.SelectedNode
        ' The scan runs in pList order and stops at the first matching record.
        For Each lj As JumpTo In pList
            If lj.Key.StartsWith("DP_") Or lj.Key.StartsWith("APP_") Then
                ' Comparison is by Text, so any BEx node showing the same "DataProvider (name)" or
                ' root text matches, not only the node stored in the record.
                If lBExNode.Text = lj.BExTreeNode.Text Then
                    ' Index 1 is the second tab; this also raises the tab control's
                    ' SelectedIndexChanged, which sets the combo box to that tab's text.
                    Me.ObjectBrowserTabControl.SelectedIndex = 1
                    Me.ExcelTreeView.SelectedNode = lj.ExcelTreeNode
                    Exit For
                End If
            ElseIf lj.Key.StartsWith("I_") Then


                If "I_" & lBExNode.Text = lj.Key Then
                    Me.ObjectBrowserTabControl.SelectedIndex = 1

                    Me.ExcelTreeView.SelectedNode = lj.ExcelTreeNode
                    Exit For
                End If

            End If
        Next
        ' A node with neither parent nor next sibling is the single root, which the loop above
        ' already handled. Returning here also keeps the next test from reading Parent.Parent on
        ' the root, because Or evaluates every operand.
        If lBExNode.Parent Is Nothing And lBExNode.NextNode Is Nothing Then
            Exit Sub
        End If
        ' Group nodes without a Tag, dimension nodes, and entries two levels below a dimension
        ' node (attributes, filters, hierarchies, structure members) have no node in the Excel
        ' tree. This test runs whether or not the loop found a record.
        If lBExNode.Tag Is Nothing Or TypeOf lBExNode.Tag Is BExDimension Or (Not lBExNode.Parent.Parent Is Nothing AndAlso TypeOf lBExNode.Parent.Parent.Tag Is BExDimension) Then
            Windows.Forms.MessageBox.Show("The Object does not exist in the selected view!")
            Me.JumpToComboBox.SelectedItem = "BEx View"
        End If
    End Sub
    ''' <summary>
    ''' Builds the Excel tree: a workbook root, tagged with the workbook name string, and one node
    ''' per worksheet except the repository sheet, each filled with the items placed on it. Also
    ''' fills the Excel node of the "APP_" record. A failure while reading worksheets ends the loop
    ''' silently after the sheets already added.
    ''' </summary>
    Private Sub Initialize_ExcelTreeView()
        Dim lWorkbookNode As New TreeNode

        lWorkbookNode.Name = "Workbook"
        lWorkbookNode.Text = "Workbook (" & Me.pBExApplication.WorkbookName & ")"
        lWorkbookNode.Tag = Me.pBExApplication.WorkbookName
        Me.ExcelTreeView.Nodes.Add(lWorkbookNode)
        ExcelTreeView.SelectedNode = lWorkbookNode
        ' Same key as built in Initialize_BexTreeView, so the application record created there is
        ' found.
        Dim lKey As String = "APP_" & Me.pBExApplication.WorkbookName


        Dim i As Integer = 0
        If Not Me.pList Is Nothing Then
            ' Each j is a boxed JumpTo whose fields are read and written at run time; i tracks its
            ' position because the changed record has to be stored back into the list by index.
            For Each j As Object In pList
                If j.ExcelTreeNode Is Nothing And lKey = j.Key Then
                    j.ExcelTreeNode = lWorkbookNode
                    ' Exit For follows at once: writing through ArrayList's indexer changes its
                    ' version, so advancing the enumerator afterwards would throw.
                    pList.Item(i) = j
                    Exit For
                End If
                i = i + 1
            Next
        End If
        Dim lWorkbook As Object
        lWorkbook = Me.pBExApplication.Workbook

        Try
            For Each lWorksheet As Object In lWorkbook.Worksheets
                ' The repository sheet holds no displayable items and is never listed.
                If Not lWorksheet.Name = "BExRepositorySheet" Then
                    Dim lWorksheetNode As New TreeNode
                    lWorksheetNode.Name = lWorksheet.Name
                    lWorksheetNode.Text = "Worksheet (" & lWorksheet.Name & ")"
                    lWorksheetNode.Tag = lWorksheet
                    lWorkbookNode.Nodes.Add(lWorksheetNode)
                    Call Me.AddItemsToWorksheet(lWorksheetNode, lWorksheet.Name)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sorts the items placed on one worksheet into eleven "E_" category nodes, in the same shape
    ''' as AddItemsToBexApplication, adding provider and range children to items bound to a provider
    ''' and a command range child to buttons. Each item also fills the Excel node of the first
    ''' still-empty "I_" record with its key. Categories with no children are removed at the end.
    ''' </summary>
    Private Sub AddItemsToWorksheet(ByVal iNode As TreeNode, ByVal iWorksheetName As String)
        Dim lTextElements As New TreeNode
        Dim lButtons As New TreeNode
        Dim lExceptions As New TreeNode
        Dim lConditions As New TreeNode
        Dim lFilters As New TreeNode
        Dim lCheckBoxes As New TreeNode
        Dim lRadios As New TreeNode
        Dim lGrids As New TreeNode
        Dim lDropDowns As New TreeNode
        Dim lMessageLists As New TreeNode
        Dim lNavigationBlocks As New TreeNode

        lTextElements.Name = "E_TextElements"
        lButtons.Name = "E_Buttons"
        lExceptions.Name = "E_ExceptionListItems"
        lConditions.Name = "E_ConditionListItems"
        lFilters.Name = "E_FilterItems"
        lCheckBoxes.Name = "E_CheckBoxItems"
        lRadios.Name = "E_RadioItems"
        lGrids.Name = "E_GridItems"
        lDropDowns.Name = "E_DropDownBoxItems"
        lMessageLists.Name = "E_MessageListItems"
        lNavigationBlocks.Name = "E_NavigationBlockItems"
        Dim lTextElementsCount As Integer = 0
        Dim lButtonsCount As Integer = 0
        Dim lExceptionsCount As Integer = 0
        Dim lConditionsCount As Integer = 0
        Dim lFiltersCount As Integer = 0
        Dim lCheckBoxesCount As Integer = 0
        Dim lRadiosCount As Integer = 0
        Dim lGridsCount As Integer = 0
        Dim lDropDownsCount As Integer = 0
        Dim lMessageListsCount As Integer = 0
        Dim lNavigationBlocksCount As Integer = 0

        iNode.Nodes.Add(lTextElements)
        iNode.Nodes.Add(lButtons)
        iNode.Nodes.Add(lExceptions)
        iNode.Nodes.Add(lConditions)
        iNode.Nodes.Add(lFilters)
        iNode.Nodes.Add(lCheckBoxes)
        iNode.Nodes.Add(lRadios)
        iNode.Nodes.Add(lGrids)
        iNode.Nodes.Add(lDropDowns)
        iNode.Nodes.Add(lMessageLists)
        iNode.Nodes.Add(lNavigationBlocks)


        ' The loop variable is BExExcelItem, so every item in the application's collection must
        ' convert to that type; a failed conversion ends the Excel tree build in its caller's
        ' Catch.
        For Each lItem As BExExcelItem In Me.pBExApplication.Items
            Dim lItemNodeKey As String = "I_" & lItem.Name
            Dim lIndex As Integer = 0
            Dim lItemNode As TreeNode = Nothing
            ' And evaluates both sides, so lItem.Worksheet.Name is read for every item and type
            ' test, not only for matching types.
            If TypeOf (lItem) Is BExItemTextElement And iWorksheetName = lItem.Worksheet.Name Then

                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lTextElements.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If

                lTextElementsCount = lTextElementsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemButton And iWorksheetName = lItem.Worksheet.Name Then

                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lButtons.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                Dim lCommandRangeNode As New TreeNode
                ' Name and Text both hold the address in double quotes; the Tag holds the button's
                ' command attributes, which the property grid shows when they are set.
                lCommandRangeNode.Name = "Command Range Address: """ & (CType(lItem, BExItemButton).CommandRangeAddress) & """"
                lCommandRangeNode.Text = "Command Range Address: """ & (CType(lItem, BExItemButton).CommandRangeAddress) & """"
                lCommandRangeNode.Tag = CType(lItem, BExItemButton).CommandAttributes
                lNode.Nodes.Add(lCommandRangeNode)
                lButtonsCount = lButtonsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemExceptionList And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lExceptions.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lExceptionsCount = lExceptionsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemConditionList And iWorksheetName = lItem.Worksheet.Name Then

                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lConditions.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lConditionsCount = lConditionsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemFilter And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lFilters.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lFiltersCount = lFiltersCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemCheckbox And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lCheckBoxes.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lCheckBoxesCount = lCheckBoxesCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemDropDownBox And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lDropDowns.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lDropDownsCount = lDropDownsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemRadio And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lRadios.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lRadiosCount = lRadiosCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemGrid And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lGrids.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lGridsCount = lGridsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemMessageList And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lMessageLists.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lMessageListsCount = lMessageListsCount + 1
                lItemNode = lNode
            ElseIf TypeOf (lItem) Is BExItemNavBlock And iWorksheetName = lItem.Worksheet.Name Then
                Dim lNode As New TreeNode
                lNode.Name = lItem.Name
                lNode.Text = "Item (" & lItem.Name & ")"

                lNode.Tag = lItem

                lNavigationBlocks.Nodes.Add(lNode)
                If Not lItem.DataProvider Is Nothing Then
                    Call Me.AddMembersToItem(lNode, lItem)
                End If
                lNavigationBlocksCount = lNavigationBlocksCount + 1
                lItemNode = lNode
            End If
            ' For an item not on this sheet lItemNode is Nothing, so the first unfilled record
            ' with its key gets Nothing again and stays unfilled until the sheet holding the item
            ' is processed. The write back by index followed by Exit For mirrors
            ' Initialize_ExcelTreeView.
            If Not pList Is Nothing Then
                For Each j As Object In pList
                    If j.ExcelTreeNode Is Nothing And lItemNodeKey = j.Key Then
                        j.ExcelTreeNode = lItemNode
                        pList.Item(lIndex) = j
                        Exit For
                    End If
                    lIndex = lIndex + 1
                Next
            End If
        Next
        ' Same "name (count)" labels as in the BEx tree, counting only the items on this sheet.
        lTextElements.Text = "TextElements (" & lTextElementsCount & ")"
        lButtons.Text = "Buttons (" & lButtonsCount & ")"
        lExceptions.Text = "ExceptionList Items (" & lExceptionsCount & ")"
        lConditions.Text = "ConditionList Items (" & lConditionsCount & ")"
        lFilters.Text = "Filter Items (" & lFiltersCount & ")"
        lCheckBoxes.Text = "CheckBox Items (" & lCheckBoxesCount & ")"
        lRadios.Text = "RadioItems (" & lRadiosCount & ")"
        lGrids.Text = "GridItems (" & lGridsCount & ")"
        lDropDowns.Text = "DropDownBox Items (" & lDropDownsCount & ")"
        lMessageLists.Text = "MessageList Items (" & lMessageListsCount & ")"
        lNavigationBlocks.Text = "NavigationBlock Items (" & lNavigationBlocksCount & ")"
        If lTextElements.FirstNode Is Nothing Then
            lTextElements.Remove()
        End If

        If lButtons.FirstNode Is Nothing Then
            lButtons.Remove()
        End If

        If lExceptions.FirstNode Is Nothing Then
            lExceptions.Remove()
        End If
        If lFilters.FirstNode Is Nothing Then
            lFilters.Remove()
        End If
        If lCheckBoxes.FirstNode Is Nothing Then
            lCheckBoxes.Remove()
        End If
        If lRadios.FirstNode Is Nothing Then
            lRadios.Remove()
        End If
        If lGrids.FirstNode Is Nothing Then
            lGrids.Remove()
        End If
        If lConditions.FirstNode Is Nothing Then
            lConditions.Remove()
        End If
        If lDropDowns.FirstNode Is Nothing Then
            lDropDowns.Remove()
        End If
        If lMessageLists.FirstNode Is Nothing Then
            lMessageLists.Remove()
        End If
        If lNavigationBlocks.FirstNode Is Nothing Then
            lNavigationBlocks.Remove()
        End If

    End Sub
    ''' <summary>
    ''' Adds beneath an item node a node for its data provider and, when the item has a range
    ''' address, a range node. The provider node's Name is item name, "_", provider name, which
    ''' ExcelTreeView_GetSelectedObject rebuilds for its search. The first item reached, in
    ''' worksheet order and then item order, fills the "DP_" record, so jumps for that provider lead
    ''' to that item's child node.
    ''' </summary>
    Private Sub AddMembersToItem(ByVal iNode As TreeNode, ByVal iItem As BExExcelItem)
        'DataProvider
        Dim lDataProviderNode As New TreeNode
        ' Callers invoke this only for items whose DataProvider is set, since its Name is read
        ' without a check.
        lDataProviderNode.Name = iItem.Name & "_" & iItem.DataProvider.Name
        lDataProviderNode.Text = "DataProvider (" & iItem.DataProvider.Name & ")"
        lDataProviderNode.Tag = iItem.DataProvider
        Dim lDP_Key As String = "DP_" & iItem.DataProvider.Name
        Dim lIndex As Integer = 0
        If Not pList Is Nothing Then
            For Each j As Object In pList
                If j.ExcelTreeNode Is Nothing And lDP_Key = j.Key Then
                    j.ExcelTreeNode = lDataProviderNode
                    pList.Item(lIndex) = j
                    Exit For
                End If
                lIndex = lIndex + 1
            Next
        End If

        iNode.Nodes.Add(lDataProviderNode)
        If Not iItem.RangeAddress Is Nothing Then
            Dim lRangeNode As New TreeNode
            ' The range node has no Tag; its Name, item name and "_" and address, lets
            ' ExcelTreeView_GetSelectedObject find the item again and return its range's address.
            lRangeNode.Name = iItem.Name & "_" & iItem.RangeAddress
            lRangeNode.Text = "Range (" & iItem.RangeAddress & ")"
            iNode.Nodes.Add(lRangeNode)
        End If

    End Sub
#Region "PropertyGrid"
    ''' <summary>
    ''' Shows the object behind an Excel tree node in the second property grid; the workbook root
    ''' shows its name string, since that is its Tag.
    ''' </summary>
    Private Sub ExcelTreeView_ShowPropertiesForSelectedNode(ByVal iNode As TreeNode)
        Dim lSelectedObject As Object

        lSelectedObject = Me.ExcelTreeView_GetSelectedObject(iNode)
        Me.PropertyGrid2.SelectedObject = lSelectedObject
        Me.PropertyGrid2.AllowDrop = False
        Me.PropertyGrid2.IsAccessible = False
    End Sub
    ''' <summary>
    ''' Resolves an Excel tree node to an object: a Tag wins, the "E_" category nodes give Nothing,
    ''' and other untagged nodes are matched against names built in AddMembersToItem. Returns
    ''' Nothing when no item matches.
    ''' </summary>
    Private Function ExcelTreeView_GetSelectedObject(ByVal iNode As TreeNode) As Object
        If Not iNode.Tag Is Nothing Then
            ExcelTreeView_GetSelectedObject = iNode.Tag
            Exit Function
        End If
        Select Case iNode.Name
            Case "Workbook"
                ExcelTreeView_GetSelectedObject = Me.pBExApplication.Workbook
            Case "E_TextElements"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_Buttons"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_ExceptionListItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_ConditionListItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_FilterItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_CheckBoxItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_RadioItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_GridItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_DropDownBoxItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_MessageListItems"
                ExcelTreeView_GetSelectedObject = Nothing
            Case "E_NavigationBlockItems"
                ExcelTreeView_GetSelectedObject = Nothing

            Case Else
                'Die Items immer als Suche zurückgeben
                Dim lResult As BExExcelItem
                For Each lResult In Me.pBExApplication.Items
                    If Not lResult.DataProvider Is Nothing Then
                        If iNode.Name = lResult.Name & "_" & lResult.DataProvider.Name Then
                            ExcelTreeView_GetSelectedObject = lResult.DataProvider

                            Exit Function
                        ElseIf iNode.Name = lResult.Name & "_" & lResult.DataProvider.Query Then
                            ExcelTreeView_GetSelectedObject = Nothing

                            Exit Function

                        End If
                    End If
                    If Not lResult.Range Is Nothing Then
                        ' A range node matches the item whose Name and RangeAddress build its
                        ' Name, and resolves to the address read at run time from the item's
                        ' Range.
                        If iNode.Name = lResult.Name & "_" & lResult.RangeAddress Then
                            ExcelTreeView_GetSelectedObject = lResult.Range.address

                            Exit Function
                        End If
                    End If


                Next


        End Select
    End Function
    ''' <summary>
    ''' Selection drives the second property grid through
    ''' ExcelTreeView_ShowPropertiesForSelectedNode.
    ''' </summary>
    Private Sub ExcelTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ExcelTreeView.AfterSelect
        Dim lSelectedNode As TreeNode
        lSelectedNode = Me.ExcelTreeView.SelectedNode
        Call Me.ExcelTreeView_ShowPropertiesForSelectedNode(lSelectedNode)
    End Sub
    Private Sub ExcelTreeView_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ExcelTreeView.NodeMouseDoubleClick
        Dim lSelectedNode As TreeNode
        lSelectedNode = Me.ExcelTreeView.SelectedNode
        Call Me.ExcelTreeView_SelectObjectRange(lSelectedNode)

    End Sub
    ''' <summary>
    ''' Only item nodes, whose Tag is the item, select anything; the range is selected when the
    ''' sheet's visibility is -1, Excel's value for a visible sheet, as in the BEx tree.
    ''' </summary>
    Private Sub ExcelTreeView_SelectObjectRange(ByVal iNode As TreeNode)
        Dim lSelectedObject As Object
        lSelectedObject = Me.ExcelTreeView_GetSelectedObject(iNode)
        If TypeOf lSelectedObject Is BExItem Then

            Dim lRange As Object
            lRange = lSelectedObject.Range
            If lSelectedObject.Worksheet.visible = -1 Then
                lRange.Select()
            End If
        Else
            Windows.Forms.MessageBox.Show("Not possible to evaluate the range, Object is not of type BExItem!")
        End If
    End Sub
#End Region
    'add delete unused sheets button and ranges

    Private Sub btnDeleteUnusedRanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteUnusedRanges.Click
        ' Deletes every worksheet, other than the repository sheet, whose name is not a key in the
        ' table from GetUsedWorksheets. That call also removes items whose worksheet no longer
        ' exists before the sheets are checked.
        Dim lWorkbook As Object
        lWorkbook = pBExApplication.Workbook
        Const cBExRepositorySheet As String = "BExRepositorySheet"

        Dim lWorksheets As Hashtable = Me.GetUsedWorksheets()

        Dim lUnusedSheets As Hashtable = New Hashtable()

        Dim allSheets As Integer = 0
        For Each lWorksheet As Object In lWorkbook.Worksheets
            ' Contains uses the default case-sensitive string comparison, so a sheet survives only
            ' when its name equals some item's WorksheetName exactly.
            If (Not lWorksheet.Name = cBExRepositorySheet) AndAlso (Not lWorksheets.Contains(lWorksheet.Name)) Then
                lWorksheet.Delete()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Gets a HashTable with only the used worksheets in the workbook
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetUsedWorksheets() As Hashtable
        ' The table is sized initially for the number of worksheets and maps each worksheet name
        ' to the worksheet of the first item found on it.
        Dim lWorksheets As Hashtable = New Hashtable(CInt(CObj(pBExApplication.Workbook).Worksheets.Count))
        Dim sheetsToRemove As Hashtable = New Hashtable()

        Dim lExcelItem As BExExcelItem
        For Each lExcelItem In pBExApplication.Items
            Try
                ' Items with an empty WorksheetName are left out; And evaluates both sides, so
                ' Contains runs for them too.
                If lExcelItem.WorksheetName <> "" And Not lWorksheets.Contains(lExcelItem.WorksheetName) Then
                    lWorksheets.Add(lExcelItem.WorksheetName, lExcelItem.Worksheet)
                End If
            Catch ex As BExItem.DeleteMe
                ' An item that raises DeleteMe while its sheet is read is remembered by Name;
                ' other exceptions leave this method. Two such items with the same Name make Add
                ' throw.
                sheetsToRemove.Add(lExcelItem.Name, lExcelItem)

            End Try

        Next
        ' Removing all BEx Items which worksheet are deleted
        Dim removeItem As BExExcelItem
        ' Items are deleted only after the loop over Items has finished, so the collection is not
        ' changed while it is being enumerated.
        For Each removeItem In sheetsToRemove.Values
            pBExApplication.Items.Delete(removeItem.Name)
        Next
        Return (lWorksheets)
    End Function
#End Region

    ''' <summary>
    ''' Switches to the BEx tab and selects the BEx node paired with the selected Excel node,
    ''' matching by Text against each record's stored Excel node. Because text is compared, every
    ''' "DataProvider (name)" child of items bound to the same provider leads to that provider's
    ''' node in the BEx tree. Untagged nodes and worksheet nodes get a message and the combo box is
    ''' set back to "Excel View".
    ''' </summary>
    Private Sub JumpToBExView()

        Dim lExcelNode As TreeNode
        lExcelNode = Me.ExcelTreeView.SelectedNode
        For Each lj As JumpTo In pList

            ' Records whose Excel node was never filled are skipped by the Nothing test; the first
            ' match in pList order wins.
            If Not lj.ExcelTreeNode Is Nothing AndAlso lExcelNode.Text = lj.ExcelTreeNode.Text Then
                ' Index 0 is the first tab; changing it raises the tab control's
                ' SelectedIndexChanged, which updates the combo box.
                Me.ObjectBrowserTabControl.SelectedIndex = 0
                Me.BexTreeView.SelectedNode = lj.BExTreeNode
                Exit For

            End If
        Next
        ' Or evaluates both sides; worksheet nodes are tagged with their sheet but have no BEx
        ' counterpart, so they are caught by their Text prefix.
        If lExcelNode.Tag Is Nothing Or lExcelNode.Text.StartsWith("Worksheet") Then
            Windows.Forms.MessageBox.Show("The Object does not exist in the selected view!")
            Me.JumpToComboBox.SelectedItem = "Excel View"
        End If

    End Sub

End Class
