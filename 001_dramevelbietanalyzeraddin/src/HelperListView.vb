''' <summary>
''' Moves ListView items within one list or between two. The index-based overload does the work: it
''' copies text, tag and subitems into a new item, removes the source item, selects a neighbour,
''' inserts the copy and selects it. The selection-based overload repeats this for each selected
''' item. The position overload turns an enum value into a target index. The up, down, top and
''' bottom helpers call the core with the same list as source and target.
''' </summary>
Public Class HelperListView

    ''' <summary>
    ''' The numbers are not used as indexes. The core chooses only top, bottom or aboveIndex, based
    ''' on the target index.
    ''' </summary>
    Public Enum ListViewPosition
        top = 2
        bottom = 0
        aboveIndex = 1
        belowIndex = 3
    End Enum

    Public Shared Sub MoveItemSourceToTarget(ByVal iListViewSource As ListView, ByVal iListViewTarget As ListView, ByVal iIndexSource As Integer, ByVal iIndexTarget As Integer)
        If iListViewSource Is Nothing OrElse iListViewTarget Is Nothing Then
            Return
        End If

        Dim indexMaxsource As Integer = iListViewSource.Items.Count - 1
        ' Computed before the removal, so when source and target are the same list the insert
        ' happens into a list one shorter.
        Dim indexMaxtarget As Integer = iListViewTarget.Items.Count - 1

        If iIndexSource < 0 OrElse iIndexSource > indexMaxsource Then
            Return
        End If

        Dim pos As ListViewPosition = ListViewPosition.aboveIndex

        If iIndexTarget <= 0 Then
            pos = ListViewPosition.top
        End If


        ' With three items, target 0 or less means top and target 3 or more means bottom. Anything
        ' between inserts before the item at that index.
        If iIndexTarget > indexMaxtarget Then
            pos = ListViewPosition.bottom
        End If

        Dim targetItem As New ListViewItem
        targetItem.Tag = iListViewSource.Items(iIndexSource).Tag
        targetItem.Text = iListViewSource.Items(iIndexSource).Text

        ' SubItems(0) is the item's own text, already copied above, so copying starts at 1.
        For i = 1 To iListViewSource.Items(iIndexSource).SubItems.Count - 1
            targetItem.SubItems.Add(iListViewSource.Items(iIndexSource).SubItems(i).Text)
        Next

        iListViewSource.Items.RemoveAt(iIndexSource)

        ' select item
        If iListViewSource.Items.Count > 0 Then
            ' Selects the item that moved into the removed slot, or the new last item; removing
            ' index 2 of 3 selects index 1.
            If Not iIndexSource < iListViewSource.Items.Count Then
                iIndexSource = iListViewSource.Items.Count - 1
            End If

            iListViewSource.Items(iIndexSource).Selected = True
        End If

        Dim indexTargettmp As Integer = iIndexTarget

        Select Case pos
            Case ListViewPosition.bottom
                ' Count is taken before Add, so it is the index of the added item when selecting
                ' it below.
                indexTargettmp = iListViewTarget.Items.Count
                iListViewTarget.Items.Add(targetItem)

            Case ListViewPosition.top
                indexTargettmp = 0
                iListViewTarget.Items.Insert(indexTargettmp, targetItem)

            Case ListViewPosition.aboveIndex
                ' Same-list example: moving A from index 0 to 1 in [A,B,C] removes A, then inserts
                ' at 1, giving [B,A,C].
                iListViewTarget.Items.Insert(indexTargettmp, targetItem)

            Case ListViewPosition.belowIndex
                indexTargettmp = iIndexTarget + 1

                iListViewTarget.Items.Insert(indexTargettmp, targetItem)
        End Select

        ' The moved item ends selected in the target.
        iListViewTarget.Items(indexTargettmp).Selected = True
        iListViewTarget.Update()
        iListViewSource.Update()

        iListViewTarget.Focus()
        ' The source takes focus last, so it keeps focus.
        iListViewSource.Focus()
    End Sub

    Public Shared Sub MoveItemSourceToTarget(ByVal iListViewSource As ListView, ByVal iListViewTarget As ListView, ByVal iIndexTarget As Integer)
        If iListViewSource Is Nothing OrElse iListViewTarget Is Nothing Then
            Return
        End If

        Dim tmpIndexTarget As Integer = iIndexTarget

        ' NOTE:
        ' the indizes may shift when moving items from one list to another
        For i = 0 To iListViewSource.SelectedItems.Count - 1
            ' The loop count is read once at the start. SelectedItems(0) is used each time because
            ' each move removes that item. Raising the target index by one keeps moved items in
            ' order, for example inserting at 2, 3 and 4.
            Dim tmpIndexSource As Integer = iListViewSource.SelectedItems(0).Index

            MoveItemSourceToTarget(iListViewSource, iListViewTarget, tmpIndexSource, tmpIndexTarget)
            tmpIndexTarget += 1

        Next

    End Sub

    Public Shared Sub MoveItemSourceToTarget(ByVal iListViewSource As ListView, ByVal iListViewTarget As ListView, Optional ByVal iPosition As ListViewPosition = ListViewPosition.bottom)
        If iListViewSource Is Nothing OrElse iListViewTarget Is Nothing Then
            Return
        End If

        ' hint: items index starts with 0
        Dim indexTarget As Integer = 0

        ' top maps to 0, bottom and aboveIndex to Count (which the core treats as bottom), and
        ' belowIndex to 1.
        Select Case iPosition
            Case ListViewPosition.top
                indexTarget = 0
            Case ListViewPosition.bottom
                indexTarget = iListViewTarget.Items.Count
            Case ListViewPosition.belowIndex
                indexTarget += 1
            Case ListViewPosition.aboveIndex
                indexTarget = iListViewTarget.Items.Count
        End Select

        MoveItemSourceToTarget(iListViewSource, iListViewTarget, indexTarget)

    End Sub

    Public Shared Sub MoveSelectedEntryDown(ByVal iListView As ListView)
        If iListView Is Nothing Then
            Return
        End If

        For i = 0 To iListView.SelectedItems.Count - 1
            Dim index As Integer = iListView.SelectedItems(i).Index
            ' Removing first and then inserting at index + 1 moves the item one step down. The
            ' last item gets a target past the end, so it stays at the bottom.
            MoveItemSourceToTarget(iListView, iListView, index, index + 1)
        Next

    End Sub

    Public Shared Sub MoveSelectedEntryToBottom(ByVal iListView As ListView)
        If iListView Is Nothing Then
            Return
        End If

        For i = 0 To iListView.SelectedItems.Count - 1
            Dim index As Integer = iListView.SelectedItems(i).Index
            ' With [A,B,C], moving A to 2 removes it and then inserts at 2, giving [B,C,A].
            MoveItemSourceToTarget(iListView, iListView, index, iListView.Items.Count - 1)
        Next

    End Sub

    Public Shared Sub MoveSelectedEntryToTop(ByVal iListView As ListView)
        If iListView Is Nothing Then
            Return
        End If

        For i = 0 To iListView.SelectedItems.Count - 1
            Dim index As Integer = iListView.SelectedItems(i).Index
            ' A target of 0 always selects the top case.
            MoveItemSourceToTarget(iListView, iListView, index, 0)
        Next
    End Sub

    Public Shared Sub MoveSelectedEntryUp(ByVal iListView As ListView)
        If iListView Is Nothing Then
            Return
        End If

        For i = 0 To iListView.SelectedItems.Count - 1
            Dim index As Integer = iListView.SelectedItems(i).Index
            ' The first item gets target -1, which the core treats as top, so it stays in place.
            MoveItemSourceToTarget(iListView, iListView, index, index - 1)
        Next
    End Sub
End Class
