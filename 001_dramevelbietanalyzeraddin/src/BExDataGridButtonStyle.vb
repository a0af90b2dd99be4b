Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.BExOpenSaveServices

''' <summary>
''' The value help column of a variable table: its cell holds the variable's InfoObject and shows a
''' button (BExDataGridButton); the button opens the value help, and the value picked goes into
''' the row's Value column (a cancelled help changes nothing).
''' </summary>
Friend Class BExDataGridButtonStyle
    Inherits DataGridTextBoxColumn

    Private WithEvents pButton As New BExDataGridButton
    Private pSource As CurrencyManager
    Private pRow As Integer

    Public Sub New(ByVal iTable As DataTable, ByVal iDataGrid As DataGrid)
        pButton.Visible = False
        iDataGrid.Controls.Add(pButton)
    End Sub

    ''' <summary>The cell is not typed into: a cell naming an InfoObject shows the button.</summary>
    Protected Overrides Sub Edit(ByVal iSource As CurrencyManager, ByVal iRow As Integer, ByVal iBounds As Rectangle, ByVal iReadOnly As Boolean, ByVal iInstantText As String, ByVal iCellIsVisible As Boolean)
        pSource = iSource
        pRow = iRow
        pButton.Bounds = iBounds
        pButton.Visible = iCellIsVisible AndAlso CStr(GetColumnValueAtRow(iSource, iRow)) <> ""
        pButton.BringToFront()
    End Sub

    Private Sub pButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pButton.Click
        Dim lRow As DataRow = CType(pSource.List, DataView)(pRow).Row
        Dim lValues As String() = BExHelpWindows.ValueHelp(CStr(lRow(MappingName)), True, False)
        If lValues IsNot Nothing AndAlso lValues.Length > 0 Then lRow(BExPFuncCommand.cColumnVariableValue) = lValues(0)
    End Sub

End Class
