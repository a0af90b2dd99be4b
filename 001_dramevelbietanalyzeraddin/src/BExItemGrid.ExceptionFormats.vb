' Computes, for each exception rule of the data provider's request, which Excel cells of the
' result grid get which style, and appends those style zones to the caller's format list. Each
' active rule's factor list supplies LOW and HIGH element IDs: LOW picks the source data cells by
' their element IDs, and HIGH, through the grid's position helpers, picks one target cell or, with
' "ALL", a set of target cells. The style comes from GetAlertStyle, falling back to GetDataStyle,
' and FillTables records it in four per-rule hashtables that AddFormats then appends to iFormats.
' The point strings, loc and tempPoint are declared once outside the rule loop, so their values
' carry over from one grid cell, and from one rule, to the next.
Imports System.Drawing

Imports dramevel.bi.et.analyzer.api.BExGrid
Imports dramevel.bi.et.analyzer.api.BExDeSer

Imports dramevel.bi.et.analyzer.api

Partial Public Class BExItemGrid : Inherits BExExcelItem

#Region "Protected Functions"

    ''' <summary>
    ''' Makes one pass over every grid entry per rule. The layout branch depends on the key-figure
    ''' axis, the structure count and, for two structures, how many structures sit on rows or on
    ''' columns. Nothing is removed from iFormats; each qualifying rule only appends to it.
    ''' </summary>
    Private Sub ChangeFormats(ByRef iFormats As ArrayList)

        ' ------------------------------------------------------------------------
        ' Purpose: Given the Alert Container decide which cells to highlight
        ' revised for applying cell level exceptions
        ' ------------------------------------------------------------------------
        ' Arguments: iFormats   		: Overall formats collection. THis will contain
        '								  the select zone for one or many conditions
        ' ------------------------------------------------------------------------
        ' Return   : nothing. The selected zones are strored in iFormats
        ' ----------------------------------------------------------------------

        Dim ExceptionList As ArrayList = DataProvider.Request.Exceptions.ExceptionList
        ' LOW and HIGH of the first factor, and for two structures of the third factor. TwoPoint1
        ' and TwoPoint2 are assigned only in the two-structure case.
        Dim OnePoint1 As String
        Dim OnePoint2 As String
        Dim TwoPoint1 As String
        Dim TwoPoint2 As String
        Dim oBExFormatsHor As Hashtable
        Dim oBExFormatsVer As Hashtable
        Dim oBExFormatsDataCellHor As Hashtable
        Dim oBExFormatsDataCellVer As Hashtable
        Dim myFacList As New ArrayList
        ' Target position of the single-target path. It is a structure and is not reset between
        ' cells, so a branch that does not set it leaves the previous value in place.
        Dim loc As Point
        ' Targets collected for the "ALL" cases. It is cleared at each qualifying data cell and
        ' read only by the multi-target path of the style step.
        Dim cells As ArrayList
        Dim zone As String
        Dim excelcoords As Object
        Dim tempPoint As Point
        Dim dcAxis As BExDimension.BExAxis
        Dim dcCount As Integer
        ' Counts of structures on rows and on columns. They tell the two-structure layouts apart:
        ' kfcount when the key figures are on rows, colstcount when they are on columns.
        Dim kfcount As Integer = DataProvider.Request.State.NumberOfStructOnRows
        Dim colstcount As Integer = DataProvider.Request.State.NumberOfStuctOnColumns

        ' Create new collections
        pNewFormats = New ArrayList()

        ' When ResolveParameter yields False, the method ends before any rule is read, so iFormats
        ' stays as passed in. pNewFormats has already been replaced by an empty list at this
        ' point.
        If Not (BExUtil.ResolveParameter("ANA_EXCEPTION_RENDER", True, False)) Then
            Return
        End If
        ' Rules are handled in list order, and each rule gets its own tables, so one rule's zones
        ' are appended to iFormats before the next rule is examined.
        For Each alert As BExException In ExceptionList
            myFacList = alert.Factors.FacList
            ' An inactive rule is skipped, and the rules after it in ExceptionList are still
            ' processed.
            If (Not alert.Active) Then
                Continue For
            End If
            ' A rule not flagged for after-list calculation is skipped the same way.
            If (Not alert.ExceptionAfterListCalc) Then
                Continue For
            End If

            ' When the rule names no distinct target, the Return ends the whole method, not just
            ' this rule. Unlike the Continue For skips above, later rules in ExceptionList are
            ' then neither examined nor added. Structure counts other than 1 and 2 skip this
            ' check, and none of the layout branches below matches them.
            Select Case DataProvider.Request.Dimensions.StructureCount
                Case 1
                    OnePoint1 = CType(myFacList(0), Object).LOW
                    OnePoint2 = CType(myFacList(0), Object).HIGH
                    'Logic to handle the conditions applied on the key figures
                    If OnePoint2 Is String.Empty Then
                        ' A HIGH with no value means the target is the source itself. For example,
                        ' LOW "K1" with no HIGH becomes K1 = K1, and the check below returns.
                        OnePoint2 = OnePoint1
                    End If
                    If (OnePoint1 = OnePoint2) Then
                        Return
                    End If
                Case 2
                    OnePoint1 = CType(myFacList(0), Object).LOW
                    ' The two structures' element IDs come from factors 0 and 2, so the factor
                    ' list must hold at least three entries here. Factor 1 is not read.
                    TwoPoint1 = CType(myFacList(2), Object).LOW

                    OnePoint2 = CType(myFacList(0), Object).HIGH
                    TwoPoint2 = CType(myFacList(2), Object).HIGH

                    'Logic to handle the conditions applied on the key figures
                    If OnePoint2 Is String.Empty Then
                        OnePoint2 = OnePoint1
                    End If
                    If TwoPoint2 Is String.Empty Then
                        TwoPoint2 = TwoPoint1
                    End If

                    ' The method ends only when both pairs collapse to one element; a range on
                    ' either structure is enough to continue.
                    If ((OnePoint1 = OnePoint2) AndAlso (TwoPoint1 = TwoPoint2)) Then
                        Return
                    End If
            End Select

            'Create collection of unique styles & cells
            oBExFormatsHor = New Hashtable()
            ' Fresh tables for each rule. Alert-style zones go to the Hor/Ver pair, and the source
            ' data cells' own styles go to the DataCell pair.
            oBExFormatsVer = New Hashtable()
            oBExFormatsDataCellHor = New Hashtable()
            oBExFormatsDataCellVer = New Hashtable()
            cells = New ArrayList()
            ' The key-figure structure's axis decides whether LOW and HIGH move a cell along
            ' columns or along rows.
            dcAxis = DataProvider.Request.Dimensions.GetKeyfigureDimension.Axis
            dcCount = DataProvider.Request.Dimensions.StructureCount
            'Get the grid interface from the dataprovider
            For Each gridS As BExDeSer_GridS In DataProvider.Result.Grid
                Dim myCell As BExCell
                myCell = gridS.Cell
                If ((Not (myCell Is Nothing)) AndAlso (gridS.DATACELLTYPE = BExCellType.DATA)) Then
                    ' When NotAppliesToDataCells is set, no target is filled for this cell, yet
                    ' the check on loc further down still runs with whatever loc holds.
                    If (Not alert.NotAppliesToDataCells) Then   'Fill as per the settings of NOTAPPLIESTODATACELLS
                        cells.Clear()
                        'Added for Key figure specific exceptions
                        If dcAxis = BExDimension.BExAxis.COL AndAlso dcCount = 1 Then
                            If OnePoint1 <> myCell.Eltuid1 Then
                                Continue For
                            Else
                                If OnePoint2 <> "ALL" Then
                                    loc.X = DataProvider.Result.Grid.SetXxColumnPosition(OnePoint1, OnePoint2, gridS.X - 1)
                                    loc.Y = gridS.Y
                                ElseIf OnePoint2 = "ALL" Then
                                    ' With HIGH "ALL", one target per key-figure member is
                                    ' collected, each column found by passing that member's
                                    ' ElementUID as HIGH. loc is left unchanged here.
                                    For Each _member As BExMember In DataProvider.Request.Dimensions.GetKeyfigureDimension.Members
                                        tempPoint = New Point()
                                        tempPoint.X = DataProvider.Result.Grid.SetXxColumnPosition(OnePoint1, _member.ElementUID, gridS.X - 1)
                                        tempPoint.Y = gridS.Y
                                        cells.Add(tempPoint)
                                    Next
                                End If

                            End If

                        ElseIf dcAxis = BExDimension.BExAxis.ROW AndAlso dcCount = 1 Then
                            If OnePoint1 <> myCell.Eltuid1 Then
                                Continue For
                            Else
                                If OnePoint2 <> "ALL" Then
                                    loc.X = gridS.X
                                    loc.Y = DataProvider.Result.Grid.SetXxRowPosition(OnePoint1, OnePoint2, gridS.Y - 1)
                                ElseIf OnePoint2 = "ALL" Then
                                    For Each _member As BExMember In DataProvider.Request.Dimensions.GetKeyfigureDimension.Members
                                        tempPoint = New Point()
                                        tempPoint.X = gridS.X
                                        tempPoint.Y = DataProvider.Result.Grid.SetXxRowPosition(OnePoint1, _member.ElementUID, gridS.Y - 1)
                                        cells.Add(tempPoint)
                                    Next
                                End If

                            End If

                        ElseIf dcAxis = BExDimension.BExAxis.COL AndAlso dcCount = 2 AndAlso colstcount = 1 Then

                            If (OnePoint1 <> "ALL" And TwoPoint1 <> "ALL") Then
                                If (OnePoint2 <> "ALL" And TwoPoint2 <> "ALL") Then
                                    'Both the dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnPosition(OnePoint1, OnePoint2, gridS.X - 1)
                                        loc.Y = DataProvider.Result.Grid.SetXxRowPosition(TwoPoint1, TwoPoint2, gridS.Y - 1)
                                    End If
                                ElseIf (OnePoint2 = "ALL") And (TwoPoint2 <> "ALL") Then
                                    'Rows dimension has a selection
                                    If TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = gridS.X
                                        loc.Y = DataProvider.Result.Grid.SetXxRowPosition(TwoPoint1, TwoPoint2, gridS.Y - 1)
                                    End If
                                ElseIf (OnePoint2 <> "ALL") And (TwoPoint2 = "ALL") Then
                                    'Column dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnPosition(OnePoint1, OnePoint2, gridS.X - 1)
                                        loc.Y = gridS.Y
                                    End If
                                Else
                                    ' Both HIGH values are "ALL": once the cell matches both LOW
                                    ' values, every DATA cell of the grid becomes a target.
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        'create an array with all the cell locations in it.
                                        For i As Integer = 0 To (DataProvider.Result.Grid.Columns - 1)
                                            For j As Integer = 0 To (DataProvider.Result.Grid.Rows - 1)
                                                ' CellType is queried with zero-based indices, and
                                                ' the stored point adds 1. A DATA cell at (0, 0) is
                                                ' recorded as (1, 1), the same numbering as gridS,
                                                ' from which 1 is subtracted before calling the
                                                ' position helpers.
                                                If DataProvider.Result.Grid.CellType(New Point(i, j)) = BExCellType.DATA Then
                                                    tempPoint = New Point()
                                                    tempPoint.X = i + 1
                                                    tempPoint.Y = j + 1
                                                    cells.Add(tempPoint)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If


                        ElseIf dcAxis = BExDimension.BExAxis.ROW AndAlso dcCount = 2 AndAlso kfcount = 1 Then

                            If (OnePoint1 <> "ALL" And TwoPoint1 <> "ALL") Then
                                If (OnePoint2 <> "ALL" And TwoPoint2 <> "ALL") Then
                                    'Both the dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnPosition(TwoPoint1, TwoPoint2, gridS.X - 1)
                                        loc.Y = DataProvider.Result.Grid.SetXxRowPosition(OnePoint1, OnePoint2, gridS.Y - 1)
                                    End If
                                ElseIf (OnePoint2 = "ALL") And (TwoPoint2 <> "ALL") Then
                                    'Rows dimension has a selection
                                    If TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnPosition(TwoPoint1, TwoPoint2, gridS.X - 1)
                                        loc.Y = gridS.Y
                                    End If
                                ElseIf (OnePoint2 <> "ALL") And (TwoPoint2 = "ALL") Then
                                    'Column dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 Then
                                        Continue For
                                    Else
                                        loc.X = gridS.X
                                        loc.Y = DataProvider.Result.Grid.SetXxRowPosition(OnePoint1, OnePoint2, gridS.Y - 1)
                                    End If
                                Else
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        'create an array with all the cell locations in it.
                                        For i As Integer = 0 To (DataProvider.Result.Grid.Columns - 1)
                                            For j As Integer = 0 To (DataProvider.Result.Grid.Rows - 1)
                                                If DataProvider.Result.Grid.CellType(New Point(i, j)) = BExCellType.DATA Then
                                                    tempPoint = New Point
                                                    tempPoint.X = i + 1
                                                    tempPoint.Y = j + 1
                                                    cells.Add(tempPoint)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If

                        ElseIf dcAxis = BExDimension.BExAxis.COL AndAlso dcCount = 2 AndAlso colstcount = 2 Then

                            If (OnePoint1 <> "ALL" And TwoPoint1 <> "ALL") Then
                                If (OnePoint2 <> "ALL" And TwoPoint2 <> "ALL") Then
                                    'Both the dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnStructPosition(OnePoint1, TwoPoint1, OnePoint2, TwoPoint2, gridS.X - 1)
                                        loc.Y = gridS.Y
                                    End If
                                ElseIf (OnePoint2 = "ALL") And (TwoPoint2 <> "ALL") Then
                                    'Rows dimension has a selection
                                    If TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnStructPosition(OnePoint1, TwoPoint1, myCell.Eltuid1, TwoPoint2, gridS.X - 1)
                                        loc.Y = gridS.Y
                                    End If
                                ElseIf (OnePoint2 <> "ALL") And (TwoPoint2 = "ALL") Then
                                    'Column dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 Then
                                        Continue For
                                    Else
                                        loc.X = DataProvider.Result.Grid.SetXxColumnStructPosition(OnePoint1, TwoPoint1, OnePoint2, myCell.Eltuid2, gridS.X - 1)
                                        loc.Y = gridS.Y
                                    End If
                                Else
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        'create an array with all the cell locations in it.
                                        For i As Integer = 0 To (DataProvider.Result.Grid.Columns - 1)
                                            For j As Integer = 0 To (DataProvider.Result.Grid.Rows - 1)
                                                If DataProvider.Result.Grid.CellType(New Point(i, j)) = BExCellType.DATA Then
                                                    tempPoint = New Point
                                                    tempPoint.X = i + 1
                                                    tempPoint.Y = j + 1
                                                    cells.Add(tempPoint)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If

                        ElseIf dcAxis = BExDimension.BExAxis.ROW AndAlso dcCount = 2 AndAlso kfcount = 2 Then

                            If (OnePoint1 <> "ALL" And TwoPoint1 <> "ALL") Then
                                If (OnePoint2 <> "ALL" And TwoPoint2 <> "ALL") Then

                                    'Both the dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else

                                        loc.X = gridS.X
                                        loc.Y = DataProvider.Result.Grid.SetXxRowStructPosition(OnePoint1, TwoPoint1, OnePoint2, TwoPoint2, gridS.Y - 1)
                                    End If

                                ElseIf (OnePoint2 = "ALL") And (TwoPoint2 <> "ALL") Then
                                    'Rows dimension has a selection
                                    If TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        loc.X = gridS.X
                                        loc.Y = DataProvider.Result.Grid.SetXxRowStructPosition(OnePoint1, TwoPoint1, myCell.Eltuid1, TwoPoint2, gridS.Y - 1)
                                    End If

                                ElseIf (OnePoint2 <> "ALL") And (TwoPoint2 = "ALL") Then
                                    'Column dimension has a selection
                                    If OnePoint1 <> myCell.Eltuid1 Then
                                        Continue For
                                    Else
                                        loc.X = gridS.X
                                        loc.Y = DataProvider.Result.Grid.SetXxRowStructPosition(OnePoint1, TwoPoint1, OnePoint2, myCell.Eltuid2, gridS.Y - 1)
                                    End If
                                Else


                                    If OnePoint1 <> myCell.Eltuid1 OrElse TwoPoint1 <> myCell.Eltuid2 Then
                                        Continue For
                                    Else
                                        'create an array with all the cell locations in it.
                                        For i As Integer = 0 To (DataProvider.Result.Grid.Columns - 1)
                                            For j As Integer = 0 To (DataProvider.Result.Grid.Rows - 1)
                                                If DataProvider.Result.Grid.CellType(New Point(i, j)) = BExCellType.DATA Then
                                                    tempPoint = New Point
                                                    tempPoint.X = i + 1
                                                    tempPoint.Y = j + 1
                                                    cells.Add(tempPoint)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If

                            End If

                        End If

                        ' This binds as A OrElse ((Not B) AndAlso C). The single-target path runs
                        ' when OnePoint2 is not "ALL", or when TwoPoint2 holds a value other than
                        ' "ALL"; otherwise the collected points are styled. With one structure,
                        ' TwoPoint2 is never assigned, so OnePoint2 alone decides.
                        If OnePoint2 <> "ALL" OrElse Not (TwoPoint2 Is String.Empty Or TwoPoint2 Is Nothing) AndAlso TwoPoint2 <> "ALL" Then
                            excelcoords = GenerateExcelCoOrdinates(loc.X, loc.Y)
                            ' GetAlertStyle also receives iFormats. An empty or Nothing result
                            ' falls back to the target's own data style, and a zone is recorded
                            ' only when the result is not String.Empty.
                            zone = GetAlertStyle(gridS, myFacList, loc.X, loc.Y, iFormats)
                            If zone Is String.Empty Or zone Is Nothing Then
                                zone = GetDataStyle(loc.X, loc.Y)
                            End If
                            If zone IsNot String.Empty Then FillTables(oBExFormatsHor, oBExFormatsVer, zone, excelcoords)
                        Else
                            ' The alert style is looked up once at loc and used for every
                            ' collected point. When it is empty, each point falls back to its
                            ' own data style.
                            Dim alertZone As String = GetAlertStyle(gridS, myFacList, loc.X, loc.Y, iFormats)
                            For Each cellloc As Point In cells
                                excelcoords = GenerateExcelCoOrdinates(cellloc.X, cellloc.Y)
                                zone = alertZone
                                If zone Is String.Empty Or zone Is Nothing Then
                                    zone = GetDataStyle(cellloc.X, cellloc.Y)
                                End If
                                ' Each collected point is recorded on its own, so "ALL" on one
                                ' structure yields one zone entry per key-figure member, and
                                ' full-grid "ALL" yields one per DATA cell.
                                If zone IsNot String.Empty Then FillTables(oBExFormatsHor, oBExFormatsVer, zone, excelcoords)
                            Next
                        End If

                    End If
                    ' This check sits outside the NotAppliesToDataCells test. When the resolved
                    ' target is the source cell itself, the source gets no extra entry in the
                    ' DataCell tables.
                    If (loc.X = gridS.X AndAlso loc.Y = gridS.Y) Then
                        Continue For
                    End If
                    ' The source cell gets its own data style, kept in the DataCell tables apart
                    ' from the alert zones. This happens only on the single-target path, never for
                    ' "ALL" collections.
                    If (OnePoint2 <> "ALL" OrElse Not (TwoPoint2 Is String.Empty Or TwoPoint2 Is Nothing) AndAlso TwoPoint2 <> "ALL") Then 'we color datacells only in cell exception case
                        excelcoords = GenerateExcelCoOrdinates(gridS.X, gridS.Y)
                        zone = GetDataStyle(gridS.X, gridS.Y)
                        If zone IsNot String.Empty Then FillTables(oBExFormatsDataCellHor, oBExFormatsDataCellVer, zone, excelcoords)
                    End If
                End If
            Next
            'Add all the formats
            AddFormats(iFormats, True, oBExFormatsHor)
            AddFormats(iFormats, False, oBExFormatsVer)
            AddFormats(iFormats, True, oBExFormatsDataCellHor)
            AddFormats(iFormats, False, oBExFormatsDataCellVer)
        Next

    End Sub

#End Region

End Class
