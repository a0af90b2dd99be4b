' Shows the request data of a serialized BEx application in a grid. Initialize serializes the
' application into a page object, then fills the data-provider and table-kind combo boxes. Any
' change to a combo box, or to the swap or light-display check box, runs SelectionChanged.
' SelectionChanged finds the matching serialized data provider and passes the chosen request
' collection to SetTableForType, which builds grid columns or rows from the public fields of the
' element type. Refresh saves the grid as strings, reruns Initialize, restores the selections and
' lets HighlightDiff mark the cells that changed. The raw serialized string can also be written to
' temporary XML files, which are deleted when the form closes.
Imports dramevel.bi.et.common

Public Class BEXHWindRequestBrowser
    ''' <summary>
    ''' Prefix for the window caption and title of the message boxes below.
    ''' </summary>
    Private Const cBExRequestBrowser As String = "BEx Request Browser"
    Private pBExApplication As BExExcelApplication
    ''' <summary>
    ''' Snapshot taken by Initialize; SelectionChanged reads only this page, so the grid shows the
    ''' state at the last Initialize or refresh, not live data.
    ''' </summary>
    Private pDeSerPage As dramevel.bi.et.analyzer.api.BExDeSer_Page
    ''' <summary>
    ''' Paths of the temporary XML files written by displayXMLButton_Click, removed again in the
    ''' FormClosed handler.
    ''' </summary>
    Private pFilelist As New ArrayList

#Region "Properties"

    ''' <summary>
    ''' Assigning the application runs Initialize, so setting this property is what loads the form.
    ''' </summary>
    Public Property BExApplication() As BExExcelApplication
        Get
            Return (pBExApplication)
        End Get
        Set(ByVal Value As BExExcelApplication)
            pBExApplication = Value
            Initialize()
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Clears and refills both combo boxes. Setting SelectedItem on the data-provider combo raises
    ''' SelectedValueChanged, which runs SelectionChanged, so the page must be serialized first.
    ''' </summary>
    Private Sub Initialize()
        Dim lDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider

        '--- combobox
        dataProviderComboBox.Items.Clear()
        If BExApplication IsNot Nothing Then
            Try
                ' Taken before any selection is made, so the SelectionChanged call triggered by
                ' the SelectedItem assignment below reads the new page.
                pDeSerPage = pBExApplication.Serialize(False, False, False, Nothing)
                For Each lDataProvider In pBExApplication.DataProviders
                    dataProviderComboBox.Items.Add(lDataProvider.Name)
                Next
                If Not BExApplication Is Nothing AndAlso Not BExApplication.ActiveDataProvider Is Nothing Then dataProviderComboBox.SelectedItem = BExApplication.ActiveDataProvider.Name
            Catch oException As Exception

            End Try
            ' Runs even when the Try block failed, because its exception is swallowed.
            Me.Text = cBExRequestBrowser & " - " & BExApplication.Description
        End If
        ' These fixed strings must match the Case labels in SelectionChanged; an item without a
        ' matching Case leaves the grid unchanged. Clearing the items also drops the current
        ' selection, which refreshButton_Click restores afterwards.
        tableComboBox.Items.Clear()
        tableComboBox.Items.Add("DIM")
        tableComboBox.Items.Add("MEM")
        tableComboBox.Items.Add("CON")
        tableComboBox.Items.Add("FAC")
        tableComboBox.Items.Add("CEL")
        tableComboBox.Items.Add("PRPTYS")
        tableComboBox.Items.Add("ATTR")
        tableComboBox.Items.Add("DRILL")
        tableComboBox.Items.Add("STATE")
        tableComboBox.Items.Add("VAR")
    End Sub

    ''' <summary>
    ''' Takes the first serialized data provider whose NAME equals the selected combo text and shows
    ''' its query id and cube. It then copies the request collection named by the table combo into a
    ''' typed list and renders that list. If no provider matches, for example before anything is
    ''' selected, only the buttons are updated and the grid keeps its old content.
    ''' </summary>
    Private Sub SelectionChanged()

        Dim lDataProviderDeser As dramevel.bi.et.analyzer.api.BExDeSer_DataProvider = Nothing
        Dim lDeSerFound As Boolean = False
        Dim lSwap As Boolean
        Dim lLightDisplay As Boolean

        ' Requires pDeSerPage to have been set by Initialize.
        For Each lDataProviderDeser In pDeSerPage.DataProviders
            If lDataProviderDeser.NAME = CStr(dataProviderComboBox.SelectedItem) Then
                queryTextBox.Text = lDataProviderDeser.QueryCompID & " [" & lDataProviderDeser.InfoCube & "]"
                lDeSerFound = True
                Exit For
            End If
        Next

        If Not lDeSerFound Then
            UpdateButtons()
            Return
        End If

        lSwap = swapCheckBox.Checked
        lLightDisplay = lightDisplayCheckBox.Checked

        ' When no table kind is selected, no Case matches, and the grid keeps its previous columns
        ' while still being locked below.
        Select Case CStr(tableComboBox.SelectedItem)
            Case "DIM"
                Dim lDims As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Dim)
                lDims.AddRange(lDataProviderDeser.Request.Dimensions)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Dim), lDims, lSwap, lLightDisplay)
            Case "MEM"
                Dim lMem As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Mem)
                lMem.AddRange(lDataProviderDeser.Request.Members)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Mem), lMem, lSwap, lLightDisplay)
            Case "CON"
                Dim lCon As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Con)
                lCon.AddRange(lDataProviderDeser.Request.Conditions)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Con), lCon, lSwap, lLightDisplay)
            Case "FAC"
                Dim lFac As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Fac)
                lFac.AddRange(lDataProviderDeser.Request.Factors)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Fac), lFac, lSwap, lLightDisplay)
            Case "CEL"
                Dim lCell As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Cel)
                lCell.AddRange(lDataProviderDeser.Request.Cells)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Cel), lCell, lSwap, lLightDisplay)
            Case "PRPTYS"
                Dim lProperties As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Properties)
                lProperties.AddRange(lDataProviderDeser.Request.Properties)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Properties), lProperties, lSwap, lLightDisplay)
            Case "ATTR"
                Dim lAtr As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Atr)
                lAtr.AddRange(lDataProviderDeser.Request.Attributes)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Atr), lAtr, lSwap, lLightDisplay)
            Case "DRILL"
                Dim lDrill As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Drill)
                lDrill.AddRange(lDataProviderDeser.Request.Drill)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Drill), lDrill, lSwap, lLightDisplay)
            Case "STATE"
                Dim lState As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_State)
                ' STATE is a single object rather than a collection, so it is wrapped in a
                ' one-element list to use the same renderer.
                lState.Add(lDataProviderDeser.Request.STATE)
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_State), lState, lSwap, lLightDisplay)
            Case "VAR"
                Dim lVar As New List(Of dramevel.bi.et.analyzer.api.BExDeSer_Var)
                ' AddRange throws on Nothing, so a missing Var list is shown as a grid with
                ' headers and no rows.
                If lDataProviderDeser.Request.Var IsNot Nothing Then
                    lVar.AddRange(lDataProviderDeser.Request.Var)
                End If
                SetTableForType(GetType(dramevel.bi.et.analyzer.api.BExDeSer_Var), lVar, lSwap, lLightDisplay)
        End Select
        ' Every table kind is shown read-only, because the grid only displays the snapshot.
        dataGridView.ReadOnly = True
        dataGridView.AllowUserToDeleteRows = False
        dataGridView.AllowUserToAddRows = False
        dataGridView.AutoResizeColumns()
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Compares each filled grid cell with the snapshot entry at the same row and column index.
    ''' Nested DataTable cells are compared through TableToString, the same conversion the snapshot
    ''' used. Changed cells get a yellow background and red text. For example, if the snapshot had 3
    ''' rows and the new grid has 4, reading row index 3 throws, so each filled cell of the fourth
    ''' row is painted yellow only, as new.
    ''' </summary>
    Private Sub HighlightDiff(ByVal iOldValues As String()())
        If dataGridView.ColumnCount = 0 Then
            Return
        End If
        For lRowIndex As Integer = 0 To dataGridView.Rows.Count - 1

            For lColIndex As Integer = 0 To dataGridView.ColumnCount - 1

                ' Empty cells are skipped, so a value that became empty is never marked.
                If dataGridView.Rows(lRowIndex).Cells(lColIndex).Value Is Nothing Then
                    Continue For
                End If

                Dim lHasDiff As Boolean
                Dim lOldValue As String = ""

                ' Any failure to read the old value, such as an index beyond the snapshot's rows
                ' or columns, marks the cell as new.
                Try
                    lOldValue = iOldValues(lRowIndex)(lColIndex)
                Catch ex As Exception
                    dataGridView.Rows(lRowIndex).Cells(lColIndex).Style.BackColor = Color.Yellow
                    Continue For
                End Try

                If TypeOf dataGridView.Rows(lRowIndex).Cells(lColIndex).Value Is DataTable Then
                    If lOldValue <> TableToString(CType(dataGridView.Rows(lRowIndex).Cells(lColIndex).Value, DataTable)) Then
                        lHasDiff = True
                    Else
                        lHasDiff = False
                    End If
                Else
                    ' VB string comparison treats a Nothing snapshot entry as equal to an empty
                    ' string.
                    If lOldValue <> dataGridView.Rows(lRowIndex).Cells(lColIndex).Value.ToString Then
                        lHasDiff = True
                    Else
                        lHasDiff = False
                    End If
                End If

                If lHasDiff Then
                    dataGridView.Rows(lRowIndex).Cells(lColIndex).Style.BackColor = Color.Yellow
                    dataGridView.Rows(lRowIndex).Cells(lColIndex).Style.ForeColor = Color.Red
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Refresh, copy and swap all work on the grid content, so they are enabled only while the grid
    ''' has columns.
    ''' </summary>
    Private Sub UpdateButtons()
        If dataGridView.ColumnCount > 0 Then
            refreshButton.Enabled = True
            copyTableButton.Enabled = True
            swapTableButton.Enabled = True
        Else
            refreshButton.Enabled = False
            copyTableButton.Enabled = False
            swapTableButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid from the public fields of iType by reflection. In the normal layout there is
    ''' one row per list element, an INDEX column, then one column per field; array fields get
    ''' nested columns holding a DataTable unless light display is on. In the swapped layout there
    ''' is one row per field, a HEADER column with the field names, then one "VALUE n" column per
    ''' element. Example: 2 elements of a type with 5 fields give 2 rows by 6 columns normally, or 5
    ''' rows by 3 columns swapped.
    ''' </summary>
    Private Sub SetTableForType(ByVal iType As Type, ByVal iList As IList, Optional ByVal iSwap As Boolean = False, Optional ByVal iLightDisplay As Boolean = False)
        Dim lIndex As Integer = 0

        ' Removing all columns also empties the rows, so the RowCount set below starts from a
        ' blank grid.
        dataGridView.Columns.Clear()

        If iSwap = False Then
            Dim lNewColumn As DataGridViewColumn = New DataGridViewTextBoxColumn()
            lNewColumn.Name = "INDEX"
            dataGridView.Columns.Add(lNewColumn)
            For lColumns As Integer = 0 To iType.GetFields().Length - 1
                Dim lField As Reflection.FieldInfo
                lField = iType.GetFields()(lColumns)
                ' Array fields get a NestedDgvColumn so the cell can hold a DataTable; in light
                ' display they use a plain text column that holds a count instead.
                If lField.FieldType.IsArray And iLightDisplay = False Then
                    lNewColumn = New NestedDgvColumn
                Else
                    lNewColumn = New DataGridViewTextBoxColumn()
                End If
                lNewColumn.Name = lField.Name
                dataGridView.Columns.Add(lNewColumn)
            Next
            ' Rows are created up front so they can be addressed by index; an empty list gives a
            ' grid with headers and no rows.
            dataGridView.RowCount = iList.Count
            For Each lRequest As Object In iList
                dataGridView.Rows(lIndex).Cells("INDEX").Value = lIndex
                For Each lField As Reflection.FieldInfo In iType.GetFields()
                    Try
                        If lField.FieldType.IsArray Then
                            Dim lList As New ArrayList
                            ' A Nothing array value makes AddRange throw, and the Catch below then
                            ' writes an empty string into the cell.
                            lList.AddRange(CType(lField.GetValue(lRequest), ICollection))

                            If iLightDisplay = False Then
                                ' The array's element type is passed on, so the nested table's
                                ' columns follow that element type's fields.
                                dataGridView.Rows(lIndex).Cells(lField.Name).Value = GetTableForType(lField.FieldType.GetElementType(), lList)
                            Else
                                ' Empty arrays leave the cell Nothing, which the copy, the
                                ' snapshot and HighlightDiff treat as empty.
                                If lList.Count > 0 Then
                                    dataGridView.Rows(lIndex).Cells(lField.Name).Value = lList.Count & " Rows in Array"
                                End If
                            End If
                        Else
                            dataGridView.Rows(lIndex).Cells(lField.Name).Value = lField.GetValue(lRequest)
                        End If
                    Catch ex As Exception
                        ' A failure on one field yields an empty cell instead of stopping the
                        ' whole grid.
                        dataGridView.Rows(lIndex).Cells(lField.Name).Value = ""
                    End Try
                Next

                lIndex += 1
            Next
        Else
            Dim lColIndex As Integer
            Dim lNewColumn As DataGridViewColumn
            lNewColumn = New DataGridViewTextBoxColumn()
            lNewColumn.Name = "HEADER"
            dataGridView.Columns.Add(lNewColumn)
            ' One column per list element, numbered from 0 in its name.
            For lColumns As Integer = 0 To iList.Count - 1
                lNewColumn = New DataGridViewTextBoxColumn()
                lNewColumn.Name = "VALUE " & lColumns
                dataGridView.Columns.Add(lNewColumn)
            Next

            lColIndex = 0
            ' One grid row per public field of the type.
            dataGridView.RowCount = iType.GetFields().GetLength(0)

            For Each lRow As Reflection.FieldInfo In iType.GetFields()
                lIndex = 0
                ' Column 0 holds the field name; lIndex then runs from 1 to the element count for
                ' the value columns.
                dataGridView.Rows(lColIndex).Cells(lIndex).Value = lRow.Name
                For Each lRequest As Object In iList
                    lIndex += 1
                    Try
                        If lRow.FieldType.IsArray Then
                            If iLightDisplay = False Then
                                ' Nested tables are built only in the normal layout; the swapped
                                ' layout shows this fixed text for array fields.
                                dataGridView.Rows(lColIndex).Cells(lIndex).Value = "arrays not yet supported in horizontal view"
                            Else
                                Dim lList As New ArrayList
                                lList.AddRange(CType(lRow.GetValue(lRequest), ICollection))
                                If lList.Count > 0 Then
                                    dataGridView.Rows(lColIndex).Cells(lIndex).Value = lList.Count & " Rows in Array"
                                End If
                            End If
                        Else
                            dataGridView.Rows(lColIndex).Cells(lIndex).Value = lRow.GetValue(lRequest)
                        End If
                    Catch ex As Exception
                        dataGridView.Rows(lColIndex).Cells(lIndex).Value = ""
                    End Try
                Next
                lColIndex += 1
            Next
        End If
    End Sub


    ''' <summary>
    ''' Flattens a list into a DataTable with an INDEX column plus one column per public field of
    ''' iType. Columns added by name only have DataType String. Any value that cannot be read or
    ''' stored becomes an empty string. Used for the nested cells of array fields.
    ''' </summary>
    Private Function GetTableForType(ByVal iType As Type, ByVal iList As IList) As DataTable
        Dim lDataTable As New DataTable
        Dim lIndex As Integer = 0

        lDataTable.Columns.Clear()
        lDataTable.Columns.Add("INDEX")
        For Each lField As Reflection.FieldInfo In iType.GetFields()
            lDataTable.Columns.Add(lField.Name)
        Next

        For Each lRequest As Object In iList
            Dim lRow As DataRow = lDataTable.NewRow
            lRow("INDEX") = lIndex
            For Each lField As Reflection.FieldInfo In iType.GetFields()
                Try
                    lRow(lField.Name) = lField.GetValue(lRequest)
                Catch ex As Exception
                    lRow(lField.Name) = ""
                End Try
            Next
            lIndex += 1
            lDataTable.Rows.Add(lRow)
        Next

        Return (lDataTable)

    End Function

#End Region


#Region "Eventhandler"

#Region "Event Handler ComboBoxes"

    ''' <summary>
    ''' A change in either combo box rebuilds the grid.
    ''' </summary>
    Private Sub dataProviderComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dataProviderComboBox.SelectedValueChanged
        SelectionChanged()
    End Sub


    Private Sub tableComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tableComboBox.SelectedValueChanged
        SelectionChanged()
    End Sub

#End Region


#Region "Event Handler Button"

    ''' <summary>
    ''' Keeps the current selections, optionally saves every grid cell as a string, reruns
    ''' Initialize and restores the selections, which rebuilds the grid, then compares the new grid
    ''' with the saved one.
    ''' </summary>
    Private Sub refreshButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles refreshButton.Click
        Dim lDataProviderName As Object = dataProviderComboBox.SelectedItem
        Dim lTableSelection As Object = tableComboBox.SelectedItem

        If pBExApplication Is Nothing Then
            ' If no application was ever assigned, one is obtained from BExConnect.BExWorkbook
            ' before Initialize runs.
            pBExApplication = BExConnect.BExWorkbook(Nothing, False)
        End If

        ' One inner array per grid row, sized only when highlighting is on; otherwise the entries
        ' stay Nothing and are never read.
        Dim lTable(dataGridView.Rows.Count - 1)() As String
        If highlightDiffCheckBox.Checked Then
            For lRowIndex As Integer = 0 To dataGridView.Rows.Count - 1
                ReDim lTable(lRowIndex)(dataGridView.ColumnCount - 1)
                For lColIndex As Integer = 0 To dataGridView.ColumnCount - 1
                    If dataGridView.Rows(lRowIndex).Cells(lColIndex).Value Is Nothing Then
                        Continue For
                    End If
                    If TypeOf dataGridView.Rows(lRowIndex).Cells(lColIndex).Value Is DataTable Then
                        lTable(lRowIndex)(lColIndex) = TableToString(CType(dataGridView.Rows(lRowIndex).Cells(lColIndex).Value, DataTable))
                    Else
                        lTable(lRowIndex)(lColIndex) = dataGridView.Rows(lRowIndex).Cells(lColIndex).Value.ToString
                    End If
                Next
            Next
        End If

        ' Initialize clears both combo boxes, which is why their selections were saved above.
        Initialize()

        If lDataProviderName IsNot Nothing Then dataProviderComboBox.SelectedItem = lDataProviderName
        ' The table kind is restored after the provider, so the last SelectionChanged call sees
        ' both selections; an item that no longer exists is not selected.
        If lTableSelection IsNot Nothing Then tableComboBox.SelectedItem = lTableSelection
        If highlightDiffCheckBox.Checked Then
            ' Must run after the restored selections have rebuilt the grid, so the comparison
            ' covers the new content.
            HighlightDiff(lTable)
        End If

    End Sub

    Private Sub exitButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles exitButton.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Deletes each recorded temporary file and ignores failures, so closing the form is never
    ''' stopped by a locked or missing file.
    ''' </summary>
    Private Sub BEXHWindRequestBrowser_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        'delete temporary xml files
        For Each lFile As String In pFilelist
            Try
                If System.IO.File.Exists(lFile) Then
                    System.IO.File.Delete(lFile)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    Private Sub BEXHWindRequestBrowser_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ResizeFreeTextArea()
    End Sub

    ''' <summary>
    ''' Stretches the free-text box to the right and bottom edges of its parent; called on form
    ''' resize and when the splitter moves.
    ''' </summary>
    Private Sub ResizeFreeTextArea()
        'resize area
        freeTextTextBox.Width = freeTextTextBox.Parent.Width - freeTextTextBox.Left
        freeTextTextBox.Height = freeTextTextBox.Parent.Height - freeTextTextBox.Top
    End Sub

    ''' <summary>
    ''' Builds tab-separated text: a line of column header values, then one line per grid row, each
    ''' ending in CR LF. Nested tables are flattened with TableToString so each stays inside one
    ''' cell. Cells with no value give empty fields, so every line has the same number of tabs.
    ''' </summary>
    Private Sub copyTableButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles copyTableButton.Click
        Dim lString As String
        Dim lEntry As String
        lString = ""
        For lCol As Integer = 0 To dataGridView.ColumnCount - 1
            lEntry = ""
            If dataGridView.Columns(lCol).HeaderCell.Value IsNot Nothing Then
                lEntry = dataGridView.Columns(lCol).HeaderCell.Value.ToString
            End If
            If lCol = (dataGridView.ColumnCount - 1) Then
                lString = lString & lEntry
            Else
                lString = lString & lEntry & Chr(9)
            End If
        Next
        lString = lString & Chr(13) & Chr(10)
        For lRow As Integer = 0 To dataGridView.Rows.Count - 1
            For lCol As Integer = 0 To dataGridView.ColumnCount - 1
                lEntry = ""
                If dataGridView.Rows(lRow).Cells(lCol).Value IsNot Nothing Then
                    If TypeOf dataGridView.Rows(lRow).Cells(lCol).Value Is DataTable Then
                        lEntry = lEntry & TableToString(CType(dataGridView.Rows(lRow).Cells(lCol).Value, DataTable))
                    Else
                        lEntry = dataGridView.Rows(lRow).Cells(lCol).Value.ToString
                    End If
                End If
                If lCol = (dataGridView.ColumnCount - 1) Then
                    lString = lString & lEntry
                Else
                    lString = lString & lEntry & Chr(9)
                End If
            Next
            lString = lString & Chr(13) & Chr(10)
        Next

        Clipboard.SetText(lString)

    End Sub

    ''' <summary>
    ''' Joins the column captions with commas and ends that line with LF. It then adds all values of
    ''' all rows as one comma list, with no break between rows. The trailing comma and final LF are
    ''' removed and the result is wrapped in double quotes. Example: columns INDEX and A with rows
    ''' (0, x) and (1, y) give a quoted "INDEX,A", LF, "0,x,1,y". With no rows, only the quoted
    ''' caption line remains.
    ''' </summary>
    Private Function TableToString(ByVal iTable As DataTable) As String

        Dim lString As String = ""
        'header
        For Each lColumn As DataColumn In iTable.Columns
            lString = lString & lColumn.Caption & ","
        Next
        lString = lString.Substring(0, lString.Length - 1) & vbLf
        For Each lRow As DataRow In iTable.Rows
            For Each lItem As Object In lRow.ItemArray
                lString = lString & Convert.ToString(lItem) & ","
            Next
        Next

        lString = lString.Substring(0, lString.Length - 1) & vbLf
        lString = """" & lString.Substring(0, lString.Length - 1) & """"
        Return (lString)
    End Function


    ''' <summary>
    ''' Moving the splitter changes the space left for the free-text box.
    ''' </summary>
    Private Sub Splitter1_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Splitter1.LocationChanged
        ResizeFreeTextArea()
    End Sub


    ''' <summary>
    ''' Only toggles the check box; its CheckedChanged handler rebuilds the grid, so the button and
    ''' the box stay in step.
    ''' </summary>
    Private Sub swapTableButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles swapTableButton.Click
        swapCheckBox.Checked = Not swapCheckBox.Checked
    End Sub


    ''' <summary>
    ''' Switching layout rebuilds the grid from the current selections.
    ''' </summary>
    Private Sub swapCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles swapCheckBox.CheckedChanged
        SelectionChanged()
    End Sub


    ''' <summary>
    ''' Light display changes how array fields are shown, so the grid is rebuilt.
    ''' </summary>
    Private Sub lightDisplayCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lightDisplayCheckBox.CheckedChanged
        SelectionChanged()
    End Sub

    ''' <summary>
    ''' Takes the application's serialized string and decompresses it unless it already starts with
    ''' an XML declaration or a page element. The text is written as UTF-16 to a temporary file,
    ''' which is then opened in an external editor. The path is recorded so the file is deleted when
    ''' the form closes.
    ''' </summary>
    Private Sub displayXMLButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles displayXMLButton.Click

        Dim lFilePath As String

        If pBExApplication Is Nothing Then
            MsgBox("BExApplication is Nothing", MsgBoxStyle.Exclamation, cBExRequestBrowser)
            Return
        End If
        Dim lSerString As String = pBExApplication.SerString
        If lSerString Is Nothing OrElse String.IsNullOrEmpty(lSerString) Then
            MsgBox("SerString is empty", MsgBoxStyle.Exclamation, cBExRequestBrowser)
            Return
        End If

        ' The first 20 characters are lowercased before the test, so the marker check ignores
        ' case.
        If Not lSerString.Substring(0, 20).ToLower.StartsWith("<?xml") AndAlso Not lSerString.Substring(0, 20).ToLower.StartsWith("<page") Then
            ' The "&#x0;" reference stands for a NUL character, which XML 1.0 does not allow, so
            ' it is replaced with a space.
            lSerString = BExCompression.DeCompress(lSerString, Nothing).Replace("&#x0;", " ")
        End If

        ' The file name comes from the Description; if that file already exists, or cannot be
        ' opened for writing, a GUID-based name is used instead.
        lFilePath = BExConnect.Temp & "\BExApplicationXML_" & pBExApplication.Description & ".xml"
        If System.IO.File.Exists(lFilePath) Then
            lFilePath = BExConnect.Temp & "\BExApplicationXML_" & BExGUID.GetGuid25() & ".xml"
        End If
        Dim lSwSerString As System.IO.StreamWriter

        Try
            lSwSerString = New System.IO.StreamWriter(lFilePath, False, System.Text.Encoding.Unicode)
        Catch ex As Exception
            lFilePath = BExConnect.Temp & "\BExApplicationXML_" & BExGUID.GetGuid25() & ".xml"
            lSwSerString = New System.IO.StreamWriter(lFilePath, False, System.Text.Encoding.Unicode)
        End Try
        ' Recorded before writing, so the file is deleted on close even if Write fails.
        pFilelist.Add(lFilePath)
        Try
            lSwSerString.Write(lSerString)
        Finally
            ' Closing in Finally releases the file before the editor opens it.
            lSwSerString.Close()
        End Try
        ' The path is quoted so spaces in the temp folder or the Description stay within one
        ' argument.
        Process.Start("notepad++.exe", """" & lFilePath & """")

    End Sub


#End Region

#End Region
End Class
