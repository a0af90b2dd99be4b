' A wizard dialog that walks the user from top-level item groups down to a single item and then to
' that item's parameters, ending with a command whose key/value pairs hold the chosen parameter
' values. Each screen is a BExCWStep, which PaintScreenForItems shows as a tree, a list or one tab
' per parameter, depending on the step's ItemCategory. Next records the current selection on the
' step, pushes the step onto BExCWHistory and builds the following step. Back takes a step from
' BExCWHistory and repaints it, and closes the form when nothing comes back. Finish writes the tab
' selections into the command, which the caller reads through Command.
Partial Public Class BExCWFormCommandWizard
    ''' <summary>
    ''' Only NewCommand starts at the top-level groups; any other mode opens directly on the
    ''' parameters of pMetaItem.
    ''' </summary>
    Private pEditMode As CWTEditMode
    ''' <summary>
    ''' May be Nothing when the wizard is entered; ConvertToKeyValue then creates one named after
    ''' pMetaItem.
    ''' </summary>
    Private pCommand As BExCWCommand
    ''' <summary>
    ''' Overwritten when the user picks an item, so a command created on Finish takes the name of
    ''' the last item picked.
    ''' </summary>
    Private pMetaItem As BExCWMetaItem
    ''' <summary>
    ''' Its ItemCategory decides which control is visible and what OnNextButtonClicked does next.
    ''' </summary>
    Private pCurrentStep As BExCWStep
    Private Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Chains to the private constructor so the designer controls exist before the fields are set
    ''' and before Load runs.
    ''' </summary>
    Friend Sub New(ByVal iEditMode As CWTEditMode, ByVal iCommand As BExCWCommand, ByVal iMetaItem As BExCWMetaItem)
        Me.New()
        pEditMode = iEditMode
        pCommand = iCommand
        pMetaItem = iMetaItem
    End Sub
    Private Sub BExCWCreateCmdCategory_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Me.pEditMode = CWTEditMode.NewCommand Then
            Dim pTopLevelGroups As BExCWMetaItems = BExCWMetaDataHelper.GetTopLevelItemGroups
            Me.pCurrentStep = New BExCWStep(0, Nothing, pTopLevelGroups)
        Else
            ' In edit mode pMetaItem must not be Nothing, because its Parameters become the first
            ' and only step.
            Me.pCurrentStep = New BExCWStep(0, Nothing, Me.pMetaItem.Parameters)
        End If
        Me.PaintScreenForItems(Me.pCurrentStep)
    End Sub
    Private Sub treTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles treTreeView.AfterSelect
        Dim aMetaItem As BExCWMetaItem = CType(Me.treTreeView.SelectedNode.Tag, BExCWMetaItem)
        Me.lblHelpPanel.Text = aMetaItem.HelpText
        ' Any node selection is enough to go on, since every node carries a meta item in its Tag.
        Me.btnNext.Enabled = True
    End Sub
    Private Sub btnNext_Click(ByVal iSender As System.Object, ByVal iEvents As System.EventArgs) Handles btnNext.Click
        Me.OnNextButtonClicked()
    End Sub
    Private Sub btnCancel_Click(ByVal iSender As System.Object, ByVal iEvents As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnBack_Click(ByVal iSender As System.Object, ByVal iEvents As System.EventArgs) Handles btnBack.Click
        ' The history is kept outside this form; a returned step still holds its SelectedMetaItem,
        ' so repainting it restores the earlier choice.
        Me.pCurrentStep = BExCWHistory.Back
        If Me.pCurrentStep Is Nothing Then
            Me.Close()
        Else
            Me.PaintScreenForItems(Me.pCurrentStep)
        End If
    End Sub
    Private Sub lsvListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvListView.SelectedIndexChanged
        If lsvListView.SelectedItems.Count > 0 Then
            Dim aMetaItem As BExCWMetaItem = CType(Me.lsvListView.SelectedItems.Item(0).Tag, BExCWMetaItem)
            Me.lblHelpPanel.Text = aMetaItem.HelpText
            Me.btnNext.Enabled = True
        Else
            ' An empty selection disables Next, which also stops a double-click on blank space
            ' from advancing.
            Me.btnNext.Enabled = False
        End If
    End Sub
    Private Sub tbcParameters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbcParameters.SelectedIndexChanged
        If Me.tbcParameters.SelectedTab Is Nothing Then
            Return
        End If
        ' The Tag was set to the parameter in ShowInTabControl; tabs without one leave the panels
        ' unchanged.
        Dim anItem As BExCWItemParam = CType(Me.tbcParameters.SelectedTab.Tag, BExCWItemParam)
        If Not anItem Is Nothing Then
            Me.lblDescriptionPanel.Text = anItem.Description
            Me.lblHelpPanel.Text = anItem.HelpText
        End If
    End Sub
    Private Sub lsvListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvListView.DoubleClick
        ' Double-click behaves like Next; OnNextButtonClicked itself ignores the call while Next
        ' is disabled.
        Me.OnNextButtonClicked()
    End Sub
    Private Sub treTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treTreeView.DoubleClick
        Me.OnNextButtonClicked()
    End Sub
    Private Sub ShowInTree(ByVal iItems As BExCWMetaItems)
        Me.treTreeView.Nodes.Clear()
        Dim aNode As TreeNode
        ' Nodes are added flat at the root, with no children, so SelectNodeByMetaItem only needs
        ' to scan the root level.
        For Each aItem As BExCWMetaItem In iItems
            aNode = New TreeNode(aItem.Description)
            aNode.Tag = aItem
            Me.treTreeView.Nodes.Add(aNode)
        Next
    End Sub
    Private Sub ShowInListView(ByVal iItems As BExCWMetaItems)
        Me.lsvListView.Items.Clear()
        Dim anItem As ListViewItem
        For Each aItem As BExCWMetaItem In iItems
            anItem = New ListViewItem(aItem.Description)
            anItem.Tag = aItem
            Me.lsvListView.Items.Add(anItem)
        Next
    End Sub
    Private Sub ShowInTabControl(ByVal iParams As BExCWItemParams)
        Me.tbcParameters.TabPages.Clear()
        Dim aTabPage As TabPage
        For Each aParam As BExCWItemParam In iParams
            aTabPage = New TabPage(aParam.Name)
            ' Each tab holds exactly one control, and ConvertToKeyValue relies on this when it
            ' reads Controls.Item(0).
            aTabPage.Controls.Add(Me.CreateParamItem(aParam))
            aTabPage.Location = New System.Drawing.Point(4, 22)
            aTabPage.Name = aParam.Name
            aTabPage.Size = New System.Drawing.Size(552, 142)
            aTabPage.Tag = aParam
            Me.tbcParameters.TabPages.Add(aTabPage)
        Next
    End Sub
    Private Function CreateParamItem(ByVal iParam As BExCWItemParam) As BExCWCtrlParamSelection
        Dim aParamCtrl As BExCWCtrlParamSelection = New BExCWCtrlParamSelection(iParam)
        aParamCtrl.Location = New System.Drawing.Point(6, 25)
        aParamCtrl.Name = "p" & iParam.Name
        aParamCtrl.Size = New System.Drawing.Size(540, 130)
        CreateParamItem = aParamCtrl
    End Function
    Private Sub PaintScreenForItems(ByVal iStep As BExCWStep)
        ' Next stays disabled until something is selected; only the parameter step enables it at
        ' once, as Finish.
        Me.btnNext.Enabled = False

        Select Case (iStep.ItemCategory)
            Case CWTItemCategory.ItemGroup
                Me.treTreeView.Visible = True
                Me.lsvListView.Visible = False
                Me.tbcParameters.Visible = False
                Me.btnNext.Text = "Next >>"
                Me.ShowInTree(iStep.MetaItems)
                ' A SelectedMetaItem is present only when the step came back from the history, so
                ' the earlier choice is shown again.
                If iStep.SelectedMetaItem Is Nothing = False Then
                    Me.SelectNodeByMetaItem(iStep.SelectedMetaItem)
                    Me.btnNext.Enabled = True
                End If

            Case CWTItemCategory.Item
                Me.treTreeView.Visible = False
                Me.lsvListView.Visible = True
                Me.tbcParameters.Visible = False
                Me.btnNext.Text = "Next >>"
                Me.ShowInListView(iStep.MetaItems)
                If iStep.SelectedMetaItem Is Nothing = False Then
                    Me.SelectListItemByMetaItem(iStep.SelectedMetaItem) 'selected item should be there anyways.
                    Me.btnNext.Enabled = True
                End If
            Case CWTItemCategory.ItemParams
                Me.treTreeView.Visible = False
                Me.lsvListView.Visible = False
                Me.tbcParameters.Visible = True
                Me.btnNext.Text = "Finish"
                ' Finish is allowed with parameters left unset; ConvertToKeyValue skips any tab
                ' that has no key or no value.
                Me.btnNext.Enabled = True
                Me.ShowInTabControl(iStep.ItemParams)
        End Select
    End Sub

    Private Sub SelectNodeByMetaItem(ByVal iItem As BExCWMetaItem)
        For Each aNode As TreeNode In Me.treTreeView.Nodes
            ' Matching uses object identity, and the loop does not stop at the first match.
            If CType(aNode.Tag, BExCWMetaItem) Is iItem Then
                Me.treTreeView.SelectedNode = aNode
                Me.treTreeView.Select()
            End If
        Next
    End Sub

    Private Sub SelectListItemByMetaItem(ByVal iItem As BExCWMetaItem)
        For Each anItem As ListViewItem In Me.lsvListView.Items
            If CType(anItem.Tag, BExCWMetaItem) Is iItem Then
                ' Clearing first leaves exactly one row selected, which OnNextButtonClicked reads
                ' as SelectedItems.Item(0).
                Me.lsvListView.SelectedItems.Clear()
                anItem.Selected = True
            End If
        Next
    End Sub

    Private Sub ConvertToKeyValue()
        If Me.pCommand Is Nothing Then
            Me.pCommand = New BExCWCommand(Me.pMetaItem.Name)
        End If
        For Each aTabPage As TabPage In Me.tbcParameters.TabPages
            Dim aParamCtrl As BExCWCtrlParamSelection = CType(aTabPage.Controls.Item(0), BExCWCtrlParamSelection)
            ' A parameter is written only when both its key and its value are set.
            If aParamCtrl.SelectedKey Is Nothing = False _
                AndAlso aParamCtrl.SelectedValue Is Nothing = False Then
                ' Removing first means a key already in the command, for example from an edited
                ' command, ends up holding the new value.
                If Me.pCommand.KeyValueNotation.Contains(aParamCtrl.SelectedKey) Then
                    Me.pCommand.KeyValueNotation.Remove(aParamCtrl.SelectedKey)
                End If
                Me.pCommand.KeyValueNotation.Add(aParamCtrl.SelectedKey, aParamCtrl.SelectedValue)
            End If
        Next
    End Sub

    Private Sub OnNextButtonClicked()
        Dim aMetaItem As BExCWMetaItem
        Dim newItems As BExCWMetaItems = Nothing
        ' If the button is not enabled, don't proceed.
        If Not Me.btnNext.Enabled Then
            Return
        End If
        'Update the current step
        If Me.pCurrentStep.ItemCategory = CWTItemCategory.ItemGroup Then
            'Get the selected item and then its children!
            aMetaItem = CType(Me.treTreeView.SelectedNode.Tag, BExCWMetaItem)
            ' The children become the items of the next step.
            newItems = BExCWMetaDataHelper.GetChildrenForItem(aMetaItem)
        ElseIf Me.pCurrentStep.ItemCategory = CWTItemCategory.Item Then
            aMetaItem = CType(Me.lsvListView.SelectedItems.Item(0).Tag, BExCWMetaItem)
            'Update the pMetaItem so the Command Name is shown appropriately.
            Me.pMetaItem = aMetaItem
        Else
            ' The parameter step is the last one, so Finish stores the values and closes without
            ' touching the history.
            Me.ConvertToKeyValue()
            Me.Close()
            Return
        End If
        ' The selection is stored before the step is pushed, so Back can restore it.
        Me.pCurrentStep.SelectedMetaItem = aMetaItem

        'Store the history
        BExCWHistory.Add(Me.pCurrentStep)

        If Me.pCurrentStep.ItemCategory = CWTItemCategory.Item Then
            ' Step numbers go up by one, e.g. a group step numbered 1 leads to an item step
            ' numbered 2 and then a parameter step numbered 3.
            Me.pCurrentStep = New BExCWStep(Me.pCurrentStep.StepCount + 1, Nothing, aMetaItem.Parameters)
        ElseIf Me.pCurrentStep.ItemCategory = CWTItemCategory.ItemGroup Then
            Me.pCurrentStep = New BExCWStep(Me.pCurrentStep.StepCount + 1, Nothing, newItems)
        End If
        ' The new step's ItemCategory is decided inside BExCWStep, which selects the screen drawn
        ' here.
        Me.PaintScreenForItems(Me.pCurrentStep)
    End Sub

    ''' <summary>
    ''' After Cancel this is the command passed in, or Nothing if none was given and Finish was
    ''' never pressed.
    ''' </summary>
    Friend ReadOnly Property Command() As BExCWCommand
        Get
            Return pCommand
        End Get
    End Property

End Class
