''' <summary>
''' Lists and resolves the workbook's charts through late-bound COM calls. Charts builds one
''' ChartDescription for each chart sheet, with an empty SheetName, and then one for each embedded
''' chart object, tagged with its sheet's name. Chart turns such a description back into the live
''' chart object, taking the sheet-name path or the workbook-charts path depending on SheetName.
''' Lookup failures are written to Trace and give Nothing instead of raising, and Charts skips a
''' sheet whose ChartObjects member is missing.
''' </summary>
Friend MustInherit Class BExChart

    Friend Structure ChartDescription
        Dim ChartName As String
        Dim SheetName As String
    End Structure

    ''' <summary>
    ''' Yields Nothing after a COM, argument or out-of-memory failure, so callers must allow for a
    ''' Nothing result.
    ''' </summary>
    Shared ReadOnly Property Chart(ByVal iChart As ChartDescription, ByVal iItem As BExExcelItem) As Object
        Get
            Try
                ' An empty SheetName is the marker Charts gives to chart sheets.
                If iChart.SheetName <> "" Then
                    Try
                        ' Finds the sheet by name, then its chart object by name, and returns the
                        ' chart inside that container.
                        Return iItem.Application.Workbook.Sheets(iChart.SheetName).ChartObjects(iChart.ChartName).chart
                    Catch ex1 As Runtime.InteropServices.COMException
                        Trace.WriteLine("BExChart.getChart1: " + ex1.Message)
                    Catch ex2 As ArgumentException
                        Trace.WriteLine("BExChart.getChart1: " + ex2.Message)
                    Catch ex3 As OutOfMemoryException
                        Trace.WriteLine("BExChart.getChart1: " + ex3.Message)
                    End Try
                Else
                    Try
                        Return iItem.Application.Workbook.Charts(iChart.ChartName)
                    Catch ex1 As Runtime.InteropServices.COMException
                        Trace.WriteLine("BExChart.getChart2: " + ex1.Message)
                    Catch ex2 As ArgumentException
                        Trace.WriteLine("BExChart.getChart2: " + ex2.Message)
                    Catch ex3 As OutOfMemoryException
                        Trace.WriteLine("BExChart.getChart2: " + ex3.Message)
                    End Try
                End If
            Catch exception As OutOfMemoryException
                Trace.WriteLine("BExChart.getChart3: " + exception.Message + "Chart: " + iChart.ChartName)
            End Try
            Return Nothing
        End Get
    End Property
    Shared ReadOnly Property Charts(ByVal iItem As BExExcelItem) As IEnumerable
        Get
            Dim ItemList As New ArrayList
            Dim Workbook_Chart As Object
            ' ChartDescription is a structure, so each Add stores a boxed copy, and reusing this
            ' one variable across both loops does not alias earlier entries.
            Dim Chart As ChartDescription
            For Each Workbook_Chart In CType(iItem.Application.Workbook, Object).Charts
                Chart.ChartName = CType(Workbook_Chart, Object).Name
                ' Resetting the sheet name keeps chart sheets marked as such for the Chart
                ' property.
                Chart.SheetName = ""
                ItemList.Add(Chart)
            Next
            Dim Workbook_Sheet As Object
            Dim Sheet_Chart As Object
            For Each Workbook_Sheet In CType(iItem.Application.Workbook, Object).Sheets
                ' If a sheet has no ChartObjects member, it is traced and skipped, and the scan
                ' goes on with the remaining sheets.
                Try
                    For Each Sheet_Chart In CType(Workbook_Sheet, Object).ChartObjects
                        Chart.ChartName = CType(Sheet_Chart, Object).Name
                        Chart.SheetName = CType(Workbook_Sheet, Object).Name
                        ItemList.Add(Chart)
                    Next
                Catch ex As MissingMemberException
                    Trace.WriteLine("BExChart.Charts: " + ex.Message)
                End Try
            Next
            ' Chart sheets come first, then embedded charts grouped by sheet, in workbook
            ' enumeration order.
            Return ItemList
        End Get
    End Property
End Class
