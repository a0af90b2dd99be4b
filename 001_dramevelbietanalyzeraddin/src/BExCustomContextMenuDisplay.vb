' A user control that lists custom context menu entries in a DataGrid and converts them to and
' from BExParameter entries. SetProperties builds a DataTable from the stored entries, translating
' enum names into display texts from BExAddInTexts, and binds it to the grid. The Add, Delete, Up
' and Down buttons edit that same table in place. GetProperties walks the table in its current row
' order and writes enum names back under the CCONTEXT_MENU_* keys. The buttons and GetProperties
' all read the table from DataGrid.DataSource, which SetProperties assigns.
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api

Partial Public Class BExCustomContextMenuDisplay
    Inherits System.Windows.Forms.UserControl

#Region "Constants"
    ''' <summary>
    ''' Column names of the entry table, reused as the grid header texts; Combo is the only column
    ''' of the small tables that feed the drop-down choices.
    ''' </summary>
    Private Const cColumnCombo As String = "Combo"
    Private Const cColumnLabel As String = "Label"
    Private Const cColumnFunction As String = "Function"
    Private Const cColumnVisibility As String = "Visibility"
    Private Const cColumnPosition As String = "Position"
    Private Const cColumnCellType As String = "CellType"
#End Region


#Region " Windows Form Designer generated code "
	Friend Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

        ' Init runs after InitializeComponent because InitTexts writes to buttons that only exist
        ' once the designer code has created them.
        Init()

    End Sub

    ''' <summary>
    ''' Writes one group of parameter entries per grid row, in the row order the user left after
    ''' moving rows with Up and Down.
    ''' </summary>
    Friend Sub GetProperties(ByVal iParameter As BExParameter)
        Dim aDataTable As DataTable = CType(Me.DataGrid.DataSource, System.Data.DataTable)
        Dim iRowCount As Integer = 0
        Dim aKey As Integer
        Dim aItem As String
        Dim aColumn As String
        For Each aRow As System.Data.DataRow In aDataTable.Rows
            ' The key entry is written under the zero-based row counter, and all other entries use
            ' the counter after it is incremented. For example, the first row writes key "0" at
            ' index 0 and its item, visibility, function, position and cell type at index 1.
            aKey = iRowCount
            iParameter.Add("CCONTEXT_MENU_KEY", iRowCount, CStr(aKey))
            iRowCount = iRowCount + 1

            aItem = CType(aRow.Item(cColumnLabel), System.String)
            iParameter.Add("CCONTEXT_MENU_ITEM", iRowCount, aItem)

            ' Convert.ToString turns an empty (DBNull) cell into an empty string, so an unset cell
            ' matches no case and writes no visibility entry; the position and cell-type switches
            ' below behave the same way.
            aColumn = Convert.ToString(aRow.Item(cColumnVisibility))
            ' Display texts are mapped back to enum names, so the stored value does not depend on
            ' the language of BExAddInTexts.
            Select Case (aColumn)
                Case BExAddInTexts.Always
                    iParameter.Add("CCONTEXT_MENU_VISIBILITY", iRowCount, BExMenuItem.BExVisibility.Always.ToString())
                Case BExAddInTexts.Never
                    iParameter.Add("CCONTEXT_MENU_VISIBILITY", iRowCount, BExMenuItem.BExVisibility.Never.ToString())
            End Select

            aColumn = CType(aRow.Item(cColumnFunction), System.String)
            iParameter.Add("CCONTEXT_MENU_FUNCTION", iRowCount, aColumn)

            aColumn = Convert.ToString(aRow.Item(cColumnPosition))
            Select Case (aColumn)
                Case BExAddInTexts.Top
                    iParameter.Add("CCONTEXT_MENU_POSITION", iRowCount, BExItemContextMenu.Position.Top.ToString())
                Case BExAddInTexts.Bottom
                    iParameter.Add("CCONTEXT_MENU_POSITION", iRowCount, BExItemContextMenu.Position.Bottom.ToString())
            End Select

            aColumn = Convert.ToString(aRow.Item(cColumnCellType))
            Select Case (aColumn)
                Case BExAddInTexts.CellType_All
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.All.ToString())
                Case BExAddInTexts.CellType_Attribute
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Attribute.ToString())
                Case BExAddInTexts.CellType_Caption
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Caption.ToString())
                Case BExAddInTexts.CellType_Characteristic
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Characteristic.ToString())
                Case BExAddInTexts.CellType_Data
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Data.ToString())
                Case BExAddInTexts.CellType_Error
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Error.ToString())
                Case BExAddInTexts.CellType_Form
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Form.ToString())
                Case BExAddInTexts.CellType_Structure
                    iParameter.Add("CCONTEXT_MENU_CELLTYPE", iRowCount, BExItemContextMenu.CellType.Structure.ToString())
            End Select
        Next
    End Sub


    ''' <summary>
    ''' When no parameter is passed, it is built from the item's own serialized state, so callers
    ''' can reload the grid from either a live item or an edited parameter set.
    ''' </summary>
    Friend Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As BExParameter = Nothing)
        If iParameter Is Nothing Then
            iParameter = BExExcelItem.CopyTo(iItem.Serialize())
        End If

        Dim aDataTable As DataTable = New DataTable()
        aDataTable.Columns.Add(cColumnLabel)
        aDataTable.Columns.Add(cColumnVisibility)
        aDataTable.Columns.Add(cColumnFunction)
        aDataTable.Columns.Add(cColumnPosition)
        aDataTable.Columns.Add(cColumnCellType)
        ' New and delete are blocked on the view, so rows can only be added, removed or reordered
        ' through the buttons, which keep each row's defaults and column order consistent.
        aDataTable.DefaultView.AllowNew = False
        aDataTable.DefaultView.AllowDelete = False

        Dim aIDictionary As System.Collections.IDictionary = iParameter.ItemList("CCONTEXT_MENU_ITEM")
        Dim aRow As DataRow
        ' Rows are driven by the keys of the CCONTEXT_MENU_ITEM entries, which are read as
        ' integers. Every other field is looked up under the same key.
        For Each aKey As Integer In aIDictionary.Keys
            aRow = aDataTable.NewRow()

            aRow.Item(cColumnLabel) = iParameter.Item("CCONTEXT_MENU_ITEM", aKey)

            ' A stored value that matches neither enum name leaves the cell empty. This applies to
            ' position and cell type as well.
            Dim aColumn As String = iParameter.Item("CCONTEXT_MENU_VISIBILITY", aKey)
            If aColumn = BExMenuItem.BExVisibility.Always.ToString() Then
                aRow.Item(cColumnVisibility) = BExAddInTexts.Always
            ElseIf aColumn = BExMenuItem.BExVisibility.Never.ToString() Then
                aRow.Item(cColumnVisibility) = BExAddInTexts.Never
            End If

            aRow.Item(cColumnFunction) = iParameter.Item("CCONTEXT_MENU_FUNCTION", aKey)

            aColumn = iParameter.Item("CCONTEXT_MENU_POSITION", aKey)
            If aColumn = BExItemContextMenu.Position.Bottom.ToString Then
                aRow.Item(cColumnPosition) = BExAddInTexts.Bottom
            ElseIf aColumn = BExItemContextMenu.Position.Top.ToString Then
                aRow.Item(cColumnPosition) = BExAddInTexts.Top
            End If

            aColumn = iParameter.Item("CCONTEXT_MENU_CELLTYPE", aKey)
            If aColumn = BExItemContextMenu.CellType.All.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_All
            ElseIf aColumn = BExItemContextMenu.CellType.Attribute.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Attribute
            ElseIf aColumn = BExItemContextMenu.CellType.Caption.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Caption
            ElseIf aColumn = BExItemContextMenu.CellType.Characteristic.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Characteristic
            ElseIf aColumn = BExItemContextMenu.CellType.Data.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Data
            ElseIf aColumn = BExItemContextMenu.CellType.Error.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Error
            ElseIf aColumn = BExItemContextMenu.CellType.Form.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Form
            ElseIf aColumn = BExItemContextMenu.CellType.Structure.ToString() Then
                aRow.Item(cColumnCellType) = BExAddInTexts.CellType_Structure
            End If

            aDataTable.Rows.Add(aRow)
        Next

        Dim aTextBoxColumnLabel As DataGridTextBoxColumn = New DataGridTextBoxColumn
        aTextBoxColumnLabel.MappingName = cColumnLabel
        aTextBoxColumnLabel.HeaderText = cColumnLabel

        ' Each drop-down gets its own one-column table of display texts, so only those texts can
        ' be picked and GetProperties can map every picked value back to an enum name.
        Dim aDataTableVisibility As DataTable = New DataTable()
        aDataTableVisibility.Columns.Add(cColumnCombo)
        aDataTableVisibility.Rows.Add(New Object() {BExAddInTexts.Always})
        aDataTableVisibility.Rows.Add(New Object() {BExAddInTexts.Never})
        Dim aComboBoxColumnVisibility As DataGridComboBoxColumnStyle = New DataGridComboBoxColumnStyle(aDataTableVisibility, 0, 0, True)
        aComboBoxColumnVisibility.MappingName = cColumnVisibility
        aComboBoxColumnVisibility.HeaderText = cColumnVisibility

        Dim aTextBoxColumnFunction As DataGridTextBoxColumn = New DataGridTextBoxColumn
        aTextBoxColumnFunction.MappingName = cColumnFunction
        aTextBoxColumnFunction.HeaderText = cColumnFunction

        Dim aDataTablePosition As DataTable = New DataTable()
        aDataTablePosition.Columns.Add(cColumnCombo)
        aDataTablePosition.Rows.Add(New Object() {BExAddInTexts.Top})
        aDataTablePosition.Rows.Add(New Object() {BExAddInTexts.Bottom})
        Dim aComboBoxColumnPosition As DataGridComboBoxColumnStyle = New DataGridComboBoxColumnStyle(aDataTablePosition, 0, 0, True)
        aComboBoxColumnPosition.MappingName = cColumnPosition
        aComboBoxColumnPosition.HeaderText = cColumnPosition

        Dim aDataTableCellType As DataTable = New DataTable()
        aDataTableCellType.Columns.Add(cColumnCombo)
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Attribute})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Caption})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Characteristic})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Data})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Error})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Form})
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_Structure})
        ' All is offered last in the list, although btnAdd uses it as the default for new rows.
        aDataTableCellType.Rows.Add(New Object() {BExAddInTexts.CellType_All})
        Dim aComboBoxColumnCellType As DataGridComboBoxColumnStyle = New DataGridComboBoxColumnStyle(aDataTableCellType, 0, 0, True)
        aComboBoxColumnCellType.MappingName = cColumnCellType
        aComboBoxColumnCellType.HeaderText = cColumnCellType

        Dim aTableStyle As DataGridTableStyle = New DataGridTableStyle()
        aTableStyle.GridColumnStyles.Add(aTextBoxColumnLabel)
        aTableStyle.GridColumnStyles.Add(aComboBoxColumnVisibility)
        aTableStyle.GridColumnStyles.Add(aTextBoxColumnFunction)
        aTableStyle.GridColumnStyles.Add(aComboBoxColumnPosition)
        aTableStyle.GridColumnStyles.Add(aComboBoxColumnCellType)
        aTableStyle.AllowSorting = False

        ' The test matches the exact type, so a subclass of BExItemGrid takes the else branch.
        ' There the cell type column gets width 0, which hides it, while its values still
        ' round-trip through the table.
        If iItem.GetType Is GetType(BExItemGrid) Then
            aTextBoxColumnLabel.Width = 90
            aComboBoxColumnVisibility.Width = 60
            aTextBoxColumnFunction.Width = 90
            aComboBoxColumnPosition.Width = 60
            aComboBoxColumnCellType.Width = 60
        Else
            aTextBoxColumnLabel.Width = 100
            aComboBoxColumnVisibility.Width = 80
            aTextBoxColumnFunction.Width = 100
            aComboBoxColumnPosition.Width = 80
            aComboBoxColumnCellType.Width = 0
        End If

        ' The table style is added before the DataSource is assigned, so the grid binds with the
        ' custom widths and drop-down columns already in place.
        DataGrid.TableStyles.Add(aTableStyle)
        DataGrid.PreferredRowHeight = 10
        DataGrid.RowHeaderWidth = 10

        DataGrid.DataSource = aDataTable
        DataGrid.CaptionVisible = False
    End Sub

#End Region

#Region "Init"

    Private Sub Init()
        InitAccessibility()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
    End Sub

    ''' <summary>
    ''' Button captions come from BExAddInTexts, so they follow the add-in's text resources instead
    ''' of the designer defaults.
    ''' </summary>
    Private Sub InitTexts()
        Me.btnAdd.Text = BExAddInTexts.Add
        Me.btnDelete.Text = BExAddInTexts.Delete
        Me.btnDown.Text = BExAddInTexts.Down
        Me.btnUp.Text = BExAddInTexts.Up
    End Sub

#End Region


#Region " Event Handler "

	''' <summary>
	''' Counter for default labels of added rows. It starts at 0 for each control instance and is
	''' not compared with labels already in the table.
	''' </summary>
	Dim k As Integer
	Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim aPosition As String = BExAddInTexts.Bottom
        Dim aVisibleString As String = BExAddInTexts.Always
		Dim aName As String = "Item" + k.ToString
		k += 1
        Dim aDataTable As DataTable = CType(DataGrid.DataSource, DataTable)
        Dim aDataRow As DataRow = aDataTable.NewRow()
        ' The values follow the column order created in SetProperties: label, visibility, empty
        ' function, position Bottom and cell type All.
        aDataRow.ItemArray = New Object() {aName, aVisibleString, "", aPosition, BExAddInTexts.CellType_All}
        aDataTable.Rows.Add(aDataRow)
        ' AcceptChanges commits the edit, and reassigning the DataSource makes the grid redraw
        ' with the new row.
        aDataTable.AcceptChanges()
        Me.DataGrid.DataSource = aDataTable
	End Sub

	Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
		Dim aDataTable As DataTable = CType(DataGrid.DataSource, DataTable)
		Dim iCurrentRowIndex As Integer = DataGrid.CurrentRowIndex
		' CurrentRowIndex is -1 when the grid has no current row, so the range check also covers
		' an empty table.
		If (iCurrentRowIndex < 0) OrElse (iCurrentRowIndex >= aDataTable.Rows.Count) Then
			Exit Sub
		End If
		aDataTable.Rows.RemoveAt(iCurrentRowIndex)
		aDataTable.AcceptChanges()
        DataGrid.DataSource = aDataTable
	End Sub

	Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
		Dim aDataTable As DataTable = CType(DataGrid.DataSource, DataTable)
		Dim iCurrentRowIndex As Integer = DataGrid.CurrentRowIndex
		' The last row cannot move further down.
		If (iCurrentRowIndex >= (aDataTable.Rows.Count - 1)) Then
			Exit Sub
		End If
		Dim aNewDataRow As DataRow = aDataTable.NewRow()
		' The row's values are copied before it is removed, and the copy is inserted one position
		' lower. Because removal shifts the later rows up, rows A,B,C with A current become B,C
		' after the removal and B,A,C after inserting at index 1.
		aNewDataRow.ItemArray = aDataTable.Rows(iCurrentRowIndex).ItemArray
		aDataTable.Rows.RemoveAt(iCurrentRowIndex)
		aDataTable.Rows.InsertAt(aNewDataRow, (iCurrentRowIndex + 1))
		aDataTable.AcceptChanges()
        DataGrid.DataSource = aDataTable
    End Sub

	Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
		Dim aDataTable As DataTable = CType(DataGrid.DataSource, DataTable)
		Dim iCurrentRowIndex As Integer = DataGrid.CurrentRowIndex
		' An index below 1 covers both the top row and the no-current-row value -1.
		If (iCurrentRowIndex < 1) Then
			Exit Sub
		End If
		Dim aNewDataRow As DataRow = aDataTable.NewRow()
		' Same copy, remove and insert step as Down, inserted one position higher. With rows A,B,C
		' and C current, removal leaves A,B and inserting at index 1 gives A,C,B.
		aNewDataRow.ItemArray = aDataTable.Rows(iCurrentRowIndex).ItemArray
		aDataTable.Rows.RemoveAt(iCurrentRowIndex)
		aDataTable.Rows.InsertAt(aNewDataRow, (iCurrentRowIndex - 1))
		aDataTable.AcceptChanges()
        DataGrid.DataSource = aDataTable
    End Sub

#End Region

End Class
