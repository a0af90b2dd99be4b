Imports System.Windows.Forms

''' <summary>
''' A DataGrid column whose cells are picked from a drop-down (DataGridComboBoxColumn) filled from
''' a table: the list shows the display column; the text picked is written into the cell.
''' Display and value member are column names or column indexes.
''' </summary>
Friend Class DataGridComboBoxColumnStyle
    Inherits DataGridTextBoxColumn

    Private WithEvents pCombo As New DataGridComboBoxColumn
    Private pSource As CurrencyManager
    Private pRow As Integer

    Public Sub New(ByVal iDataSource As DataTable, ByVal iDisplayMember As Object, ByVal iValueMember As Object, ByVal iDropDownList As Boolean)
        pCombo.Visible = False
        If iDropDownList Then pCombo.DropDownStyle = ComboBoxStyle.DropDownList
        pCombo.DataSource = iDataSource
        pCombo.DisplayMember = ColumnName(iDataSource, iDisplayMember)
        pCombo.ValueMember = ColumnName(iDataSource, iValueMember)
    End Sub

    Private Shared Function ColumnName(ByVal iTable As DataTable, ByVal iMember As Object) As String
        If TypeOf iMember Is String Then Return CStr(iMember)
        Return iTable.Columns(CInt(iMember)).ColumnName
    End Function

    ''' <summary>The drop-down takes the text box's place over the cell, showing the cell's value.</summary>
    Protected Overrides Sub Edit(ByVal iSource As CurrencyManager, ByVal iRow As Integer, ByVal iBounds As Rectangle, ByVal iReadOnly As Boolean, ByVal iInstantText As String, ByVal iCellIsVisible As Boolean)
        MyBase.Edit(iSource, iRow, iBounds, iReadOnly, iInstantText, iCellIsVisible)
        If iReadOnly OrElse Not iCellIsVisible Then Return
        pSource = iSource
        pRow = iRow
        pCombo.Parent = DataGridTableStyle.DataGrid
        pCombo.Bounds = iBounds
        pCombo.Text = TextBox.Text
        TextBox.Visible = False
        pCombo.Visible = True
        pCombo.BringToFront()
        pCombo.Focus()
    End Sub

    Private Sub pCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles pCombo.SelectionChangeCommitted
        TextBox.Text = pCombo.Text
        SetColumnValueAtRow(pSource, pRow, pCombo.Text)
    End Sub

    Private Sub pCombo_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles pCombo.Leave
        pCombo.Visible = False
    End Sub

End Class
