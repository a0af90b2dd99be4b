' A checkable list of every chart in the item's workbook, which round-trips the chart selection.
' SetProperties fills the list from BExChart.Charts, attaches each ChartDescription to its row and
' checks the rows already found in the grid item's Charts. GetProperties writes the checked rows
' back into a BExParameter as numbered CHART and CHART_SHEET pairs, so it relies on the Tags that
' SetProperties sets.
Imports dramevel.bi.et.analyzer.api

Public Class BExAssociatedChartsDisplay

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Init()
    End Sub

    Private Sub Init()
        InitAccessibility()
        InitTexts()
    End Sub

    Private Sub InitAccessibility()
        Me.listAssCharts.AccessibleRole = AccessibleRole.List
        Me.listAssCharts.AccessibleName = BExAddInTexts.AssociatedCharts
    End Sub

    Private Sub InitTexts()
        Me.colCharts.Text = BExAddInTexts.AssociatedCharts
    End Sub

    Friend Sub GetProperties(ByVal iParameter As BExParameter)
        ' The index only advances on checked rows, so the numbering has no gaps: if rows one and
        ' three are checked, they are written as 1 and 2.
        Dim index As Integer = 1
        Dim iter As IEnumerator
        iter = Me.listAssCharts.Items.GetEnumerator()
        While iter.MoveNext()
            Dim Item As ListViewItem = CType(iter.Current, ListViewItem)
            If Item.Checked Then
                iParameter.Add("CHART", index, CType(Item.Tag, BExChart.ChartDescription).ChartName)
                iParameter.Add("CHART_SHEET", index, CType(Item.Tag, BExChart.ChartDescription).SheetName)
                index += 1
            End If
        End While
    End Sub

    Friend Sub SetProperties(ByVal iItem As BExExcelItem, Optional ByVal iParameter As BExParameter = Nothing)
        Dim iter As IEnumerator
        ' Clearing first keeps repeated calls from stacking duplicate rows.
        Me.listAssCharts.Items.Clear()
        iter = BExChart.Charts(iItem).GetEnumerator()
        While iter.MoveNext()
            Dim oChart As BExChart.ChartDescription = CType(iter.Current, BExChart.ChartDescription)
            Dim newItem As ListViewItem = listAssCharts.Items.Add(oChart.SheetName + "/" + oChart.ChartName)
            newItem.Tag = oChart
            ' This replaces the slash-joined text passed to Add with a space-joined label.
            newItem.Text = oChart.SheetName + " " + oChart.ChartName
            newItem.Checked = CType(iItem, BExItemGrid).Charts.Contains(oChart)
        End While
    End Sub
End Class
