' Handles the context-menu, mouse, drag-and-drop and option-control events of the query properties
' form. A right-click first selects the item under the cursor, and the navigation context menu
' then rebuilds itself from that selection. Each menu item carries its target object and a
' command, so one shared click handler can act on it. Dragging a dimension between the slicer, row
' and column list boxes runs in three steps: MouseDown arms pDragStart, the next MouseMove
' consumes the flag and starts DoDragDrop with a DragContext, and DragDrop checks
' lbx_MoveToTargetAllowed before moving the item. Other handlers keep drop-down enabled states,
' tooltips, the accept button and the pUpdate flag in step with the user's choices.
Imports dramevel.bi.et.analyzer.api

Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form


#Region "Const"

#End Region

#Region "Delegates"

#End Region

#Region "Members"

#End Region

#Region "Properties"


#End Region

#Region "MenuItemClass"

    '! Base class to extend MenuItem to store additional information.
    Private Class ConditionMenuItem
        Inherits MenuItem
        ''' <summary>
        ''' Commands a condition item can trigger; the click handler reads pCommand to choose the
        ''' action and pCondition to know which condition it applies to.
        ''' </summary>
        Public Enum BExCommand
            ChangeStatus
            Display
            Change
            NewCondition
            Delete
        End Enum
        ''' <summary>
        ''' May be Nothing for a NewCondition item, because the Create entry is built even when the
        ''' condition list has no selection.
        ''' </summary>
        Public pCondition As BExCondition
        Public pCommand As BExCommand
        Public Sub New(ByVal iCondition As BExCondition, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pCondition = iCondition
            pCommand = iCommand
        End Sub
    End Class

    '! Base class to extend MenuItem to store additional information.
    Private Class ExceptionMenuItem
        Inherits MenuItem
        ''' <summary>
        ''' Mirrors the condition commands for exceptions, with NewException in place of
        ''' NewCondition.
        ''' </summary>
        Public Enum BExCommand
            ChangeStatus
            Display
            Change
            NewException
            Delete
        End Enum
        ''' <summary>
        ''' May be Nothing for a NewException item when no exception is selected.
        ''' </summary>
        Public pException As BExException
        Public pCommand As BExCommand
        Public Sub New(ByVal iException As BExException, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pException = iException
            pCommand = iCommand
        End Sub
    End Class

    '! Base class to extend MenuItem to store additional information.
    Private Class DimensionMenuItem
        Inherits MenuItem
        ''' <summary>
        ''' Only two commands exist for dimensions on the navigation tab: opening properties and
        ''' picking a filter value.
        ''' </summary>
        Public Enum BExCommand
            Properties
            SelectFilter
        End Enum
        Public pDimension As BExDimension
        Public pCommand As BExCommand
        Public Sub New(ByVal iDimension As BExDimension, ByVal iCommand As BExCommand, ByVal iText As String)
            MyBase.New(iText)
            pDimension = iDimension
            pCommand = iCommand
        End Sub
    End Class

#End Region

#Region "SelectedDataFormatingStructures"

    ''' <summary>
    ''' Remembers the universal-hierarchy row choice: Key is the drop-down's SelectedValue taken as
    ''' an Integer, and Value is the text shown for it.
    ''' </summary>
    Private Structure SelectedDataFormatingRow
        Dim Key As Integer
        Dim Value As String
    End Structure

    ''' <summary>
    ''' Same shape as the row structure, filled from the column drop-down instead.
    ''' </summary>
    Private Structure SelectedDataFormatingColumn
        Dim Key As Integer
        Dim Value As String
    End Structure

#End Region

    ''' <summary>
    ''' Rebuilds the shared context menu every time it opens, choosing the entries by which tab page
    ''' is the parent of the list box that opened it. For example, an active, non-static condition
    ''' gives Create, Deactivate, Change and Delete, while a static one gives Create, Activate or
    ''' Deactivate, and Display.
    ''' </summary>
    Private Sub ctmNavigation_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmNavigation.Popup
        If TypeOf (sender) Is System.Windows.Forms.ContextMenu Then
            Dim lListBox As ListBox = ctmNavigation.SourceControl
            ' Old items are detached from the click handler and dropped from pListOfMenuItems
            ' before new ones are built, so repeated openings don't pile up handlers or stale
            ' items.
            ctmNavigation.MenuItems.Clear()
            For Each lOldItem As MenuItem In pListOfMenuItems
                RemoveHandler lOldItem.Click, AddressOf ctmNavigationMenuItem_Click
            Next
            pListOfMenuItems.Clear()

            ' determine item that a context menu should be shown for
            Dim lIndex As Integer = lListBox.SelectedIndex
            ' Only NullReferenceException is caught; it is traced, and the menu stays empty or
            ' holds whatever items were added before the failure.
            Try
                If lListBox.Parent Is tabNavigationState Then
                    ' Right-clicking empty space in a navigation list leaves the index at -1, so
                    ' the menu stays empty.
                    If lIndex = -1 Then
                        Exit Sub
                    Else
                        lListBox.SelectedIndex = lIndex
                    End If

                    ' Navigation list items are DataRowViews whose cColumnKey column holds the
                    ' BExDimension object itself.
                    Dim lDataRow As DataRow = CType(lListBox.Items(lIndex), DataRowView).Row
                    Dim lDimension As BExDimension = CType(lDataRow(cColumnKey), BExDimension)

                    Dim lMenuItem As DimensionMenuItem = New DimensionMenuItem(lDimension, DimensionMenuItem.BExCommand.Properties, BExAddInTexts.Properties)
                    ' Structures keep the Properties entry but show it disabled; Select Filter
                    ' Value stays enabled for them.
                    If lDimension.IsStructure Then
                        lMenuItem.Enabled = False
                    End If
                    pListOfMenuItems.Add(lMenuItem)
                    ctmNavigation.MenuItems.Add(lMenuItem)
                    AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                    lMenuItem = New DimensionMenuItem(lDimension, DimensionMenuItem.BExCommand.SelectFilter, BExAddInTexts.SelectFilterValue)
                    ctmNavigation.MenuItems.Add(lMenuItem)
                    pListOfMenuItems.Add(lMenuItem)
                    AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                ElseIf lListBox.Parent Is tabConditions Then
                    ' SelectedValue is Nothing when the list is empty or has no selection; only
                    ' the Create entry is then offered.
                    Dim lCondition As BExCondition = CType(lListBox.SelectedValue, BExCondition)

                    Dim lMenuItem As ConditionMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.NewCondition, BExAddInTexts.Create)
                    pListOfMenuItems.Add(lMenuItem)
                    ctmNavigation.MenuItems.Add(lMenuItem)
                    AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                    ' The Create entry is always listed but is only clickable when the data
                    ' provider reports that conditions are possible.
                    lMenuItem.Enabled = pDataProvider.ConditionsPossible

                    If (Not lCondition Is Nothing) Then
                        'Currently no support of Context menu to copy the condition
                        If lCondition.Active = BExCondition.BExConditionState.ACTIVE Then
                            lMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Deactivate)
                        Else
                            lMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Activate)
                        End If
                        pListOfMenuItems.Add(lMenuItem)
                        ctmNavigation.MenuItems.Add(lMenuItem)
                        AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click

                        ' Static conditions can only be displayed; the others get Change plus,
                        ' just below, Delete.
                        If lCondition.Static Then
                            lMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.Display, BExAddInTexts.Display)
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        Else
                            lMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.Change, BExAddInTexts.Change(""))
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        End If

                        If Not lCondition.Static Then
                            lMenuItem = New ConditionMenuItem(lCondition, ConditionMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        End If
                    End If
                ElseIf lListBox.Parent Is tabExceptions Then
                    Dim lException As BExException = CType(lListBox.SelectedValue, BExException)

                    Dim lMenuItem As ExceptionMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.NewException, BExAddInTexts.Create)
                    pListOfMenuItems.Add(lMenuItem)
                    ctmNavigation.MenuItems.Add(lMenuItem)
                    AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                    ' Create for exceptions follows the same rule, gated by ExceptionsPossible.
                    lMenuItem.Enabled = pDataProvider.ExceptionsPossible

                    If (Not lException Is Nothing) Then
                        If lException.Active Then
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Deactivate)
                        Else
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Activate)
                        End If
                        pListOfMenuItems.Add(lMenuItem)
                        ctmNavigation.MenuItems.Add(lMenuItem)
                        AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        If lException.Active Then
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Deactivate)
                        Else
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.ChangeStatus, BExAddInTexts.Activate)
                        End If
                        ' Static exceptions get Display only; the others get Change and Delete.
                        If lException.Static Then
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.Display, BExAddInTexts.Display)
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        Else
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.Change, BExAddInTexts.Change(""))
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        End If
                        If Not lException.Static Then
                            lMenuItem = New ExceptionMenuItem(lException, ExceptionMenuItem.BExCommand.Delete, BExAddInTexts.Delete)
                            pListOfMenuItems.Add(lMenuItem)
                            ctmNavigation.MenuItems.Add(lMenuItem)
                            AddHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
                        End If
                    End If

                End If
            Catch exception As NullReferenceException
                Trace.WriteLine("BExHWINDQueryProperties.ctmNaviagionPopup: " & exception.Message)
                Trace.Flush()
            End Try


        End If
    End Sub

#Region "GuiEventcallbacks"

#Region "Drop Down Control Events"


    ''' <summary>
    ''' An empty selection text leaves whatever tooltip was set before in place.
    ''' </summary>
    Private Sub drdnCurrConvCurrencies_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCurrConvCurrencies.MouseHover
        If drdnCurrConvCurrencies.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnCurrConvCurrencies, drdnCurrConvCurrencies.Text)
        End If
    End Sub

    Private Sub drdnCurrConvCurrencies_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCurrConvCurrencies.SelectedIndexChanged
        ' Nothing is recalculated until the translations drop-down has a data source bound to it.
        If drdnCurrConvTranslations.DataSource Is Nothing Then
            Exit Sub
        End If

        ' With no currency selected, an empty name is passed on to SetTranslations.
        Dim lCurrencyName As String = ""

        If Not drdnCurrConvCurrencies.SelectedValue Is Nothing Then
            lCurrencyName = CType(drdnCurrConvCurrencies.SelectedValue, BExCurrencyTranslation.BExCurrency).Name
        End If

        ' Refreshes the translation list for the request's current translation name and the chosen
        ' currency, then updates the tooltips and accessibility to match.
        SetTranslations(pDataProvider.Request.Properties.CurrencyTranslationName, lCurrencyName)
        SetToolTips()
        SetAccessibility()
    End Sub

    Private Sub drdnCurrConvTranslations_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCurrConvTranslations.MouseHover
        If drdnCurrConvTranslations.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnCurrConvTranslations, drdnCurrConvTranslations.Text)
        End If
    End Sub
    ''' <summary>
    ''' Changing the translation only refreshes tooltips and accessibility; no request data is
    ''' touched here.
    ''' </summary>
    Private Sub drdnCurrConvTranslations_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnCurrConvTranslations.SelectedIndexChanged
        SetToolTips()
        SetAccessibility()
    End Sub
    Private Sub drdnDataFormattingUniversalHierarchyColumns_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataFormattingUniversalHierarchyColumns.MouseHover
        If drdnDataFormattingUniversalHierarchyColumns.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnDataFormattingUniversalHierarchyColumns, drdnDataFormattingUniversalHierarchyColumns.Text)
        End If
    End Sub


    ''' <summary>
    ''' Tooltips and accessibility are refreshed before the selection is stored; a Nothing
    ''' SelectedValue keeps the previously stored column choice.
    ''' </summary>
    Private Sub drdnDataFormattingUniversalHierarchyColumns_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataFormattingUniversalHierarchyColumns.SelectedIndexChanged
        SetToolTips()
        SetAccessibility()

        If Not drdnDataFormattingUniversalHierarchyColumns.SelectedValue Is Nothing Then
            pSelectedDataFormatingColumn.Key = CType(drdnDataFormattingUniversalHierarchyColumns.SelectedValue, Integer)
            pSelectedDataFormatingColumn.Value = drdnDataFormattingUniversalHierarchyColumns.Text
        End If

    End Sub

    Private Sub drdnDataFormattingUniversalHierarchyRows_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataFormattingUniversalHierarchyRows.MouseHover
        If drdnDataFormattingUniversalHierarchyRows.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnDataFormattingUniversalHierarchyRows, drdnDataFormattingUniversalHierarchyRows.Text)
        End If
    End Sub

    ''' <summary>
    ''' Row counterpart of the column handler; a Nothing SelectedValue keeps the previously stored
    ''' row choice.
    ''' </summary>
    Private Sub drdnDataFormattingUniversalHierarchyRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDataFormattingUniversalHierarchyRows.SelectedIndexChanged
        SetToolTips()
        SetAccessibility()

        If Not drdnDataFormattingUniversalHierarchyRows.SelectedValue Is Nothing Then
            pSelectedDataFormatingRow.Key = CType(drdnDataFormattingUniversalHierarchyRows.SelectedValue, Integer)
            pSelectedDataFormatingRow.Value = drdnDataFormattingUniversalHierarchyRows.Text
        End If

    End Sub


    ''' <summary>
    ''' The remaining presentation drop-downs only mirror their current text into a tooltip,
    ''' skipping empty text.
    ''' </summary>
    Private Sub drdnPresentationDisplayOfSigns_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentationDisplayOfSigns.MouseHover
        If drdnPresentationDisplayOfSigns.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnPresentationDisplayOfSigns, drdnPresentationDisplayOfSigns.Text)
        End If
    End Sub

    Private Sub drdnPresentationDisplayOfZeros_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentationDisplayOfZeros.MouseHover
        If drdnPresentationDisplayOfZeros.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnPresentationDisplayOfZeros, drdnPresentationDisplayOfZeros.Text)
        End If
    End Sub

    Private Sub drdnPresentationResultPositionColumns_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentationResultPositionColumns.MouseHover
        If drdnPresentationResultPositionColumns.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnPresentationResultPositionColumns, drdnPresentationResultPositionColumns.Text)
        End If
    End Sub

    Private Sub drdnPresentationResultPositionRows_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentationResultPositionRows.MouseHover
        If drdnPresentationResultPositionRows.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnPresentationResultPositionRows, drdnPresentationResultPositionRows.Text)
        End If
    End Sub

#End Region

#Region "NavigationState-MarkCharactic/Structure-CTRL ALT Tab-Index-Tabstop"

#Region "DoubleClick"
    ''' <summary>
    ''' No Handles clause; it is reached from lbx_MouseDown when the click count is not 1.
    ''' </summary>
    Private Sub lbx_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf (sender) Is System.Windows.Forms.ListBox Then
            Dim lListBox As ListBox = CType(sender, ListBox)
            If lListBox Is Nothing Then
                Exit Sub
            End If

            If lListBox.SelectedValue Is Nothing Then
                Exit Sub
            Else
                ' Looks the dimension up again in the request's Dimensions collection by its
                ' InfoObject, so the dialog works on the request's own instance rather than on the
                ' list item.
                Dim lDimension As BExDimension = pDataProvider.Request.Dimensions.Item(CType(lListBox.SelectedValue, BExDimension).InfoObject)
                If lDimension.IsStructure Then
                    ' change structure handling only via context menu.
                    Exit Sub
                Else
                    Dim lCharacteristicProperties As BExHWindCharacteristicProperties = New BExHWindCharacteristicProperties(lDimension, True)

                    ' Shown modally, so the form waits here until the characteristic dialog is
                    ' closed.
                    lCharacteristicProperties.ShowDialog()
                End If
            End If
        End If
    End Sub
#End Region
#Region "Drag Drop"

    ' defines drag drop context for draging and moving items within a listbox
    Private Class DragContext
        ''' <summary>
        ''' List box the drag started from; DragDrop uses it as the move source.
        ''' </summary>
        Public ListBox As ListBox
        ''' <summary>
        ''' Dimension selected at drag start; the permission check reads the source list's current
        ''' selection instead.
        ''' </summary>
        Public Dimension As BExDimension
        ''' <summary>
        ''' Item index under the mouse when the drag started; -1 prevents the drag from starting.
        ''' </summary>
        Public Index As Integer
    End Class


    ''' <summary>
    ''' Shared by all three navigation list boxes, so one handler covers moves within a list and
    ''' between lists.
    ''' </summary>
    Private Sub lbx_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lbxNavigationStateSlicer.DragDrop, lbxNavigationStateRows.DragDrop, lbxNavigationStateColumns.DragDrop
        If TypeOf (sender) Is System.Windows.Forms.ListBox Then
            Dim lListBoxTarget As ListBox = CType(sender, ListBox)
            If lListBoxTarget Is Nothing Then
                Exit Sub
            End If

            ' Only payloads carrying a DragContext are accepted; any other dragged data is
            ' ignored.
            If e.Data.GetDataPresent(GetType(DragContext)) Then
                Dim lContext As DragContext = CType(e.Data.GetData(GetType(DragContext)), DragContext)
                If lContext Is Nothing Then
                    Exit Sub
                End If
                Dim lListBoxSource As ListBox = lContext.ListBox
                If Not lbx_MoveToTargetAllowed(lListBoxSource, lListBoxTarget) Then
                    Exit Sub
                End If
                Dim lSourceIndex As Integer = lContext.Index
                ' e.X and e.Y are screen coordinates, so they are converted to the target's client
                ' area first; dropping below the last item gives -1 from IndexFromPoint.
                Dim lTargetIndex As Integer = lListBoxTarget.IndexFromPoint(lListBoxTarget.PointToClient(New Point(e.X, e.Y)))
                HelperListBox.MoveItemSourceToTarget(lListBoxSource, lListBoxTarget, lSourceIndex, lTargetIndex)

                ' List boxes are compared by Name; on a reorder within the same list, the moved
                ' item is selected again at its new index.
                If lListBoxSource.Name = lListBoxTarget.Name Then
                    lListBoxTarget.SelectedIndex = lTargetIndex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the armed drag, so the next MouseMove does not start one.
    ''' </summary>
    Private Sub lbx_DragDropCancel()
        pDragStart = False
    End Sub

    Private Sub lbx_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lbxNavigationStateSlicer.DragOver, lbxNavigationStateRows.DragOver, lbxNavigationStateColumns.DragOver

        ' The Move effect is always offered, so the cursor shows a move over any navigation list;
        ' whether the drop is allowed is decided only in DragDrop.
        e.Effect = DragDropEffects.Move
    End Sub


    Private Sub lbx_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbxNavigationStateSlicer.MouseDown, lbxNavigationStateRows.MouseDown, lbxNavigationStateColumns.MouseDown

        ' A single click either arms a drag (left button) or selects the item under the cursor
        ' (right button); a click count other than 1 is passed on as a double-click.
        If e.Clicks() = 1 Then
            If e.Button() = MouseButtons.Left Then
                ' Arming only sets the flag; the drag itself starts on the next MouseMove.
                pDragStart = True
            ElseIf e.Button() = MouseButtons.Right Then
                ' get index of item right clicked
                If TypeOf (sender) Is System.Windows.Forms.ListBox Then
                    Dim lListBox As ListBox = CType(sender, ListBox)
                    Dim mousePosition As Point
                    ' Uses the current cursor position converted to client coordinates, not the
                    ' event's coordinates.
                    mousePosition = lListBox.PointToClient(Cursor.Position)
                    Dim lIndex As Integer = lListBox.IndexFromPoint(mousePosition)
                    ' A right-click on empty space gives -1 and clears the selection, which later
                    ' makes the navigation popup exit without entries.
                    lListBox.SelectedIndex = lIndex

                    ' Focusing the list also fires its GotFocus handler, which switches the form's
                    ' accept button.
                    lListBox.Focus()
                End If
            End If
        Else
            lbx_DoubleClick(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Conditions and exceptions support no dragging, so only a right-click is handled, to select
    ''' the item the context menu will act on.
    ''' </summary>
    Private Sub lbxConditions_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbxExceptions.MouseDown, lbxConditions.MouseDown
        If e.Clicks() = 1 AndAlso e.Button() = MouseButtons.Right Then
            ' get index of item right clicked
            If TypeOf (sender) Is System.Windows.Forms.ListBox Then
                Dim lListBox As ListBox = CType(sender, ListBox)
                Dim mousePosition As Point
                mousePosition = lListBox.PointToClient(Cursor.Position)
                Dim lIndex As Integer = lListBox.IndexFromPoint(mousePosition)
                lListBox.SelectedIndex = lIndex

                lListBox.Focus()
            End If
        End If

    End Sub

    Private Sub lbx_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbxNavigationStateSlicer.MouseMove, lbxNavigationStateRows.MouseMove, lbxNavigationStateColumns.MouseMove
        ' The flag is cleared at once, so only the first move after a left press can start a drag,
        ' and only while the left button is still held.
        If pDragStart Then
            pDragStart = False
            If (e.Button() And MouseButtons.Left) = MouseButtons.Left Then
                If TypeOf (sender) Is System.Windows.Forms.ListBox Then
                    Dim lContext As DragContext = New DragContext
                    lContext.ListBox = CType(sender, ListBox)
                    If lContext.ListBox.SelectedValue Is Nothing Then
                        Exit Sub
                    Else
                        ' For MouseMove, e.X and e.Y are already client coordinates, so the index
                        ' is taken from them directly.
                        lContext.Index = lContext.ListBox.IndexFromPoint(e.X, e.Y)
                        lContext.Dimension = CType(lContext.ListBox.SelectedValue, BExDimension)
                        lContext.ListBox.PointToClient(New Point(e.X, e.Y))
                        If lContext.Index = -1 Then
                            Exit Sub
                        Else
                            ' DoDragDrop blocks until the drop completes or is cancelled; the
                            ' returned effect is not used.
                            Dim lResult As DragDropEffects = lContext.ListBox.DoDragDrop(lContext, DragDropEffects.Move)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False through the default Boolean value when the source has no selection. The checks
    ''' run in a fixed order. Tabular list format forbids every move, even a reorder within one
    ''' list. Any target other than the slicer is then allowed. The slicer accepts only dimensions
    ''' with AggregationAllowed; for example, such a dimension is refused for the slicer but
    ''' accepted for rows.
    ''' </summary>
    Private Function lbx_MoveToTargetAllowed(ByVal iListBoxSource As ListBox, ByVal iListBoxTarget As ListBox) As Boolean
        If iListBoxSource.SelectedValue Is Nothing Then
            Exit Function
        Else
            Dim lDimension As BExDimension = CType(iListBoxSource.SelectedValue, BExDimension)

            If lDimension Is Nothing Then
                Exit Function
            End If

            ' The tabular check reads the list format from the dimension's own request, and it
            ' runs before the target is looked at.
            If lDimension.Request.Properties.ListFormat = BExProperties.BExListFormat.TABULAR Then
                MsgBox(BExAddInTexts.AggregationForDimensionNotAllowedForTabularDisplay(lDimension.Text), MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                lbx_MoveToTargetAllowed = False
            ElseIf iListBoxTarget.Name <> lbxNavigationStateSlicer.Name Then
                lbx_MoveToTargetAllowed = True
            ElseIf Not lDimension.AggregationAllowed Then
                MsgBox(BExAddInTexts.AggregationForDimensionNotAllowed(lDimension.Text), MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
                lbx_MoveToTargetAllowed = False
            Else
                lbx_MoveToTargetAllowed = True
            End If
        End If
    End Function

#End Region
#Region "Tab-Index-Tabstop"

#End Region

#End Region

#Region "CurrencyTranslations"

    ''' <summary>
    ''' Converting as the query defines disables both currency drop-downs; CheckedChanged fires on
    ''' both check and uncheck.
    ''' </summary>
    Private Sub rdbCurrConvConvertAsDefinedInQD_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbCurrConvConvertAsDefinedInQD.CheckedChanged
        drdnCurrConvTranslations.Enabled = False
        drdnCurrConvCurrencies.Enabled = False
    End Sub

    ''' <summary>
    ''' Enables the drop-downs on either transition; the currency refresh below runs only when this
    ''' option is now the checked one.
    ''' </summary>
    Private Sub rdbCurrConvConvertToCurrency_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbCurrConvConvertToCurrency.CheckedChanged
        drdnCurrConvTranslations.Enabled = True
        drdnCurrConvCurrencies.Enabled = True

        ' The consider-query-definition checkbox is only enabled here, when the request state
        ' reports CONVERSION availability; nothing here disables it.
        If pDataProvider.Request.State.CurrencyAvailability = BExState.BExCurrencyAvailability.CONVERSION Then
            cbxCurrConvConsiderQueryDefintion.Enabled = True
        End If

        If rdbCurrConvConvertToCurrency.Checked Then
            ' Calls the selection handler directly with Nothing arguments, which it never reads,
            ' so the translations are rebuilt for the currently shown currency.
            drdnCurrConvCurrencies_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Showing the original currency also disables both drop-downs.
    ''' </summary>
    Private Sub rdbCurrConvShowOriginalCurrency_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbCurrConvShowOriginalCurrency.CheckedChanged
        drdnCurrConvTranslations.Enabled = False
        drdnCurrConvCurrencies.Enabled = False
    End Sub

#End Region

#Region "DataFormatting"

    Private Sub cbxDataFormattingUniversalHierarchyColumns_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDataFormattingUniversalHierarchyColumns.CheckedChanged
        ' A hierarchy drop-down is usable only when its checkbox is ticked and the OLAP view is
        ' selected; ticking it under the tabular view leaves it disabled.
        drdnDataFormattingUniversalHierarchyColumns.Enabled = cbxDataFormattingUniversalHierarchyColumns.Checked And rdbDataFormattingOlapView.Checked
    End Sub
    Private Sub cbxDataFormattingUniversalHierarchyRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDataFormattingUniversalHierarchyRows.CheckedChanged
        drdnDataFormattingUniversalHierarchyRows.Enabled = cbxDataFormattingUniversalHierarchyRows.Checked And rdbDataFormattingOlapView.Checked
    End Sub
    ''' <summary>
    ''' Tabular view disables both checkboxes and both drop-downs. Otherwise each drop-down follows
    ''' its checkbox: for example, with only the rows box ticked, the row drop-down is enabled and
    ''' the column drop-down is not.
    ''' </summary>
    Private Sub rdbDataFormattingTabularView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbDataFormattingTabularView.CheckedChanged
        If rdbDataFormattingTabularView.Checked Then
            cbxDataFormattingUniversalHierarchyColumns.Enabled = False
            drdnDataFormattingUniversalHierarchyColumns.Enabled = False
            cbxDataFormattingUniversalHierarchyRows.Enabled = False
            drdnDataFormattingUniversalHierarchyRows.Enabled = False
        Else
            cbxDataFormattingUniversalHierarchyColumns.Enabled = True
            drdnDataFormattingUniversalHierarchyColumns.Enabled = cbxDataFormattingUniversalHierarchyColumns.Checked
            cbxDataFormattingUniversalHierarchyRows.Enabled = True
            drdnDataFormattingUniversalHierarchyRows.Enabled = cbxDataFormattingUniversalHierarchyRows.Checked
        End If
    End Sub

#End Region
#Region "NavigationState Accept Button"

    ''' <summary>
    ''' While a navigation list has focus, Enter presses its move button instead of OK; each
    ''' LostFocus handler switches the default back to btnOkay.
    ''' </summary>
    Private Sub lbxNavigationStateColumns_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateColumns.GotFocus
        Me.AcceptButton = btnNavigationStateMoveColToRow
    End Sub

    Private Sub lbxNavigationStateColumns_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateColumns.LostFocus
        Me.AcceptButton = btnOkay
    End Sub

    Private Sub lbxNavigationStateRows_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateRows.GotFocus
        Me.AcceptButton = btnNavigationStateMoveRowToCol
    End Sub

    Private Sub lbxNavigationStateRows_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateRows.LostFocus
        Me.AcceptButton = btnOkay
    End Sub

    Private Sub lbxNavigationStateSlicer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateSlicer.GotFocus
        Me.AcceptButton = btnNavigationStateMoveSlicerToRow
    End Sub

    Private Sub lbxNavigationStateSlicer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxNavigationStateSlicer.LostFocus
        Me.AcceptButton = btnOkay
    End Sub

#End Region

#Region "EventCallbacks"

    ''' <summary>
    ''' Marks the form for update and unsubscribes itself, so only the first DataChanged
    ''' notification reaches this handler until it is added again.
    ''' </summary>
    Private Sub pDataProvider_DataChanged()
        pUpdate = True
        RemoveHandler pDataProvider.DataChanged, AddressOf pDataProvider_DataChanged
    End Sub
#End Region
#End Region

#Region "XP Prep"

#End Region

End Class
