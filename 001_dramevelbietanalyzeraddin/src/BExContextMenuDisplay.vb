' Lets the user set, for each context-menu entry of an Excel item, whether it is always or never
' shown, using a grid. SetProperties copies the item's possible entries into a DataTable holding
' each entry's text, its numeric value and its visibility text. It then binds that table to the
' grid, with a drop-down column for visibility. GetProperties later writes the edited visibilities
' back into the item, and does nothing until SetProperties has built the table.
Imports System.ComponentModel
Imports Microsoft.Win32


Public Class BExContextMenuDisplay
    ''' <summary>
    ''' Pairs a visibility value with its display text; ToString returns the text, so the drop-down
    ''' shows words rather than the enum value.
    ''' </summary>
    Private Class ComboBoxEntry
        Private pKey As Object
        Private pText As String
        ReadOnly Property Key() As Object
            Get
                Return pKey
            End Get
        End Property
        Sub New(ByVal iKey As Object, ByVal iText As String)
            pKey = iKey
            pText = iText
        End Sub
        Overrides Function ToString() As String
            Return pText
        End Function
    End Class

    Private Const cColumnEntry As String = "Entry"
    Private Const cColumnText As String = "Text"
    Private Const cColumnVisibility As String = "Visibility"
    Private pData As DataTable
    Private pItem As BExExcelItem

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        Init()
    End Sub
    Friend Sub New(ByVal iItem As BExExcelItem)
        Me.New
        pItem = iItem
    End Sub

    ''' <summary>
    ''' Maps each row's visibility text back to the enum and assigns it to pItem for that row's
    ''' entry. pItem must already be set, either by the constructor or by SetProperties.
    ''' </summary>
    Friend Sub GetProperties(ByVal iParameter As api.BExParameter)
        If (pData Is Nothing) Then Exit Sub
        For Each lRow As DataRow In pData.Rows
            Dim lVisibility As BExItemContextMenu.BExVisibility
            Select Case CStr(lRow(cColumnVisibility))
                Case BExAddInTexts.Always
                    lVisibility = BExItemContextMenu.BExVisibility.Always
                Case BExAddInTexts.Never
                    lVisibility = BExItemContextMenu.BExVisibility.Never
            End Select
            ' The Entry column holds the enum as an integer, as written by SetProperties, so it is
            ' cast back here.
            Dim lEntry As BExItemContextMenu.BExEntries = CType(CInt(lRow(cColumnEntry)), BExItemContextMenu.BExEntries)
            pItem.Item(lEntry) = lVisibility
        Next lRow
    End Sub

    Friend Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As api.BExParameter = Nothing)
        If (iItem Is Nothing) Then Exit Sub
        pItem = iItem
        ' With no possible entries, pData is not rebuilt and the grid binding is left unchanged.
        If (pItem.PossibleContextMenuEntries.Length = 0) Then Exit Sub

        pData = New DataTable
        pData.Columns.Add(cColumnText)
        pData.Columns.Add(cColumnEntry)
        pData.Columns.Add(cColumnVisibility)
        pData.DefaultView.AllowDelete = False
        pData.DefaultView.AllowEdit = True
        pData.DefaultView.AllowNew = False
        For Each lMenuEntry As BExItemContextMenu.BExEntries In pItem.PossibleContextMenuEntries
            Dim lRow As DataRow = pData.NewRow
            lRow(cColumnText) = BExItemContextMenu.Text(lMenuEntry)
            lRow(cColumnEntry) = CInt(lMenuEntry)
            ' The visibility is stored as the drop-down's text, which GetProperties maps back.
            lRow(cColumnVisibility) = If(pItem.Item(lMenuEntry) = BExItemContextMenu.BExVisibility.Never, BExAddInTexts.Never, BExAddInTexts.Always)
            pData.Rows.Add(lRow)
        Next lMenuEntry

        Dim lText As New DataGridTextBoxColumn
        lText.MappingName = cColumnText
        lText.HeaderText = cColumnText
        Dim lEntry As New DataGridTextBoxColumn
        lEntry.MappingName = cColumnEntry
        lEntry.HeaderText = BExAddInTexts.Name
        ' A width of zero hides the entry column while its value stays in each row for
        ' GetProperties.
        lEntry.Width = 0
        Dim lDataTable As New DataTable
        lDataTable.Columns.Add(cColumnVisibility)
        lDataTable.Columns.Add(cColumnText)
        ' Lookup rows for the drop-down, one per visibility, each holding a ComboBoxEntry and the
        ' matching text that the grid cell stores.
        lDataTable.Rows.Add(New Object() {New ComboBoxEntry( _
                BExItemContextMenu.BExVisibility.Always, BExAddInTexts.Always), _
                BExAddInTexts.Always})
        lDataTable.Rows.Add(New Object() {New ComboBoxEntry( _
                BExItemContextMenu.BExVisibility.Never, BExAddInTexts.Never), _
                BExAddInTexts.Never})
        Dim lVisibility As DataGridComboBoxColumnStyle = _
            New DataGridComboBoxColumnStyle(lDataTable, cColumnText, cColumnVisibility, True)
        lVisibility.MappingName = cColumnVisibility
        lVisibility.HeaderText = cColumnVisibility

        Dim lTableStyle As New DataGridTableStyle
        lTableStyle.GridColumnStyles.Add(lText)
        lTableStyle.GridColumnStyles.Add(lEntry)
        lTableStyle.GridColumnStyles.Add(lVisibility)
        ' Sorting is disabled, so rows stay in the order of PossibleContextMenuEntries.
        lTableStyle.AllowSorting = False
        DataGrid.DataSource = pData
        DataGrid.TableStyles.Add(lTableStyle)

    End Sub

    Private Sub Init()
        InitAccessibility()
    End Sub

    Private Sub InitAccessibility()
    End Sub

End Class
