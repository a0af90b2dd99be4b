''' <summary>
''' Shows a list of commands and lets the user add, edit and reorder them through the command
''' wizard. The constructor keeps the supplied commands collection and substitutes an empty one for
''' Nothing. The form's Load and each wizard run that ends with OK call LoadCommandList to refresh
''' the list view. The up and down handlers move the single selected row by one place.
''' </summary>
Public Class BExCWFormCommandOverview
    Inherits System.Windows.Forms.Form

    Dim pCommands As BExCWCommands

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend Sub New(ByVal iCommands As BExCWCommands)
        Me.New()
        pCommands = iCommands
        If pCommands Is Nothing Then
            pCommands = New BExCWCommands
        End If

    End Sub

    Private Sub btnNewCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ret As Windows.Forms.DialogResult
        Dim frmCommandWizard As BExCWFormCommandWizard

        frmCommandWizard = New BExCWFormCommandWizard(CWTEditMode.NewCommand, Nothing, Nothing)

        ' The wizard is shown modally and disposed right after, since ShowDialog does not dispose
        ' the form on close; the result is kept in ret first.
        ret = frmCommandWizard.ShowDialog()
        frmCommandWizard.Dispose()
        If ret = Windows.Forms.DialogResult.OK Then
            LoadCommandList()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub BExCWFormCommandOverview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadCommandList()
    End Sub

    Private Sub LoadCommandList()
        lsvListView.Items.Clear()
    End Sub

    Private Sub btnEditCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lviItem As ListViewItem
        Dim cmd As BExCWCommand
        Dim ret As Windows.Forms.DialogResult
        Dim frmCommandWizard As BExCWFormCommandWizard

        ' With no row selected there is nothing to edit; with several selected, only the first is
        ' used.
        If lsvListView.SelectedItems.Count <= 0 Then
            Exit Sub
        End If

        cmd = Nothing
        lviItem = lsvListView.SelectedItems(0)

        ' The row's Tag is handed to the wizard as a BExCWMetaItem.
        frmCommandWizard = New BExCWFormCommandWizard(CWTEditMode.EditCommand, cmd, CType(lviItem.Tag, BExCWMetaItem))
        ret = frmCommandWizard.ShowDialog()
        frmCommandWizard.Dispose()
        If ret = Windows.Forms.DialogResult.OK Then
            LoadCommandList()
        End If

    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Rows are read on the assumption that each Tag holds a BExCWMetaItem.
        If pCommands Is Nothing Then
            pCommands = New BExCWCommands
            For Each lviItem As ListViewItem In lsvListView.Items
                Dim CommandName As String = CType(lviItem.Tag, BExCWMetaItem).Name
            Next
        End If
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim idx As Integer
        Dim lviItem As ListViewItem

        If lsvListView.SelectedItems.Count = 1 Then
            idx = lsvListView.SelectedIndices(0)
            lviItem = lsvListView.SelectedItems(0)
            ' The index and item are captured first, and Remove comes before Insert because a
            ' ListViewItem cannot sit in the list twice. Example: selecting row 1 of three moves
            ' it to 0, while row 0 stays put.
            If idx > 0 Then
                lsvListView.Items(idx).Remove()
                lsvListView.Items.Insert(idx - 1, lviItem)
            End If
        End If
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim idx As Integer
        Dim lviItem As ListViewItem

        If lsvListView.SelectedItems.Count = 1 Then
            idx = lsvListView.SelectedIndices(0)
            lviItem = lsvListView.SelectedItems(0)
            ' The last row cannot move down: with three rows, index 2 fails 2 < 2.
            If idx < (lsvListView.Items.Count - 1) Then
                lsvListView.Items(idx).Remove()
                lsvListView.Items.Insert(idx + 1, lviItem)
            End If
        End If

    End Sub

End Class
