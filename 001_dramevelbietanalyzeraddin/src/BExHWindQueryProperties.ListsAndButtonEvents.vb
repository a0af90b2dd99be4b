Imports dramevel.bi.et.analyzer.api

Imports System.Windows.Forms
Imports System.Data
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.common.exceptions


Partial Friend NotInheritable Class BExHWindQueryProperties
    Inherits System.Windows.Forms.Form

    ' String constants for column names in datatables


    ''' <summary>
    ''' Sets a list of currency translations that are avaiable
    ''' </summary>
    ''' <param name="iCurrencyTranslationName">Key of the current currency translation</param>
    ''' <param name="iCurrencyName">Optional parameter to narrow down the translations to be set.
    ''' If this parameter is not specified, all translations are set (cross-currency translations).
    ''' Limit the translations by specifying a currency Key (e.g. 0USD)</param>
    Private Sub SetTranslations(ByVal iCurrencyTranslationName As String, Optional ByVal iCurrencyName As String = "")

        ' The table is built and bound on the first call only. Later calls reach the same
        ' table through DataSource.
        Dim lTranslationsTable As DataTable = Nothing
        ' in case the drop down list source is null do initialization
        If drdnCurrConvTranslations.DataSource Is Nothing Then
            ' create new list of translations for the dropdown
            lTranslationsTable = New DataTable
            ' Key holds the BExTranslation object itself, so SelectedValue returns the
            ' translation rather than its name.
            lTranslationsTable.Columns.Add(cColumnKey).DataType = GetType(BExCurrencyTranslation.BExTranslation)
            lTranslationsTable.Columns.Add(cColumnText).DataType = GetType(String)
            ' set the related properties to dropdown list
            drdnCurrConvTranslations.ValueMember = cColumnKey
            ' DisplayMember and ValueMember are set before DataSource so the control binds
            ' with the right members in one pass.
            drdnCurrConvTranslations.DisplayMember = cColumnText
            drdnCurrConvTranslations.DataSource = lTranslationsTable
        Else
            ' dropdown list source is set already, 
            ' therefore use it and remove all items
            lTranslationsTable = CType(drdnCurrConvTranslations.DataSource, DataTable)
            ' Clearing the rows instead of replacing the table keeps the existing binding, and
            ' the ValueMember and DisplayMember set earlier stay in place.
            lTranslationsTable.Rows.Clear()
        End If

        ' no further action is required in case the dropdown list is not enabled
        If Not drdnCurrConvTranslations.Enabled Then Exit Sub
        ' retrieve a list of translations of the requested currency (none for all currencies)
        Dim lListTranslations As IEnumerable = BExCurrencyTranslation.Translations(iCurrencyName)
        Dim lSelectedTranslation As BExCurrencyTranslation.BExTranslation = Nothing
        Dim lIndexTranslantion As Integer
        Dim lIndex As Integer
        ' The typed For Each casts each element, so an element that is not a BExTranslation
        ' raises InvalidCastException.
        For Each lTranslation As BExCurrencyTranslation.BExTranslation In lListTranslations
            ' initialize default translations
            Dim lNewRow As DataRow = lTranslationsTable.NewRow
            lNewRow(cColumnKey) = lTranslation
            lNewRow(cColumnText) = TranslationText(lTranslation)
            lTranslationsTable.Rows.Add(lNewRow)
            ' check if the current translation matches the source translation
            If iCurrencyTranslationName = lTranslation.Name Then
                lSelectedTranslation = lTranslation
                ' lIndex counts rows in the order they are added, so it equals the row's
                ' position in the table. If several translations share the name, the last
                ' match wins.
                lIndexTranslantion = lIndex
            End If
            lIndex += 1
        Next

        ' set dropdown list to selected value
        If Not lSelectedTranslation Is Nothing Then
            drdnCurrConvTranslations.SelectedIndex = lIndexTranslantion
        End If

    End Sub

    ''' <summary>
    ''' <para>set the available columns of a hierarchy to the dropdown list</para>
    ''' </summary>
    ''' <param name="iColumns">collection of columns</param>
    Private Sub SetHierarchyColumns(ByVal iColumns As IEnumerable)

        Dim lColumnsTable As DataTable = Nothing
        ' in case the drop down list source is null do initialization
        If drdnDataFormattingUniversalHierarchyColumns.DataSource Is Nothing Then
            ' create new list of columns for the dropdown
            lColumnsTable = New DataTable
            lColumnsTable.Columns.Add(cColumnKey).DataType = GetType(Integer)
            lColumnsTable.Columns.Add(cColumnText).DataType = GetType(String)
            lColumnsTable.Columns.Add(cColumnDimension).DataType = GetType(BExDimension)
            ' set the related properties to dropdown list
            drdnDataFormattingUniversalHierarchyColumns.ValueMember = cColumnKey
            drdnDataFormattingUniversalHierarchyColumns.DisplayMember = cColumnText
            drdnDataFormattingUniversalHierarchyColumns.DataSource = lColumnsTable
        Else
            ' dropdown list source is set already, 
            ' therefore use it and remove all items
            lColumnsTable = CType(drdnDataFormattingUniversalHierarchyColumns.DataSource, DataTable)
            lColumnsTable.Rows.Clear()
        End If

        ' the universal display hierarchy only exists in one column
        Dim lKey As Integer = 0
        ' The typed For Each casts each element, so an element that is not a BExDimension
        ' raises InvalidCastException.
        For Each lColumn As BExDimension In iColumns
            ' Keys are 1-based and follow the order of iColumns, so no row ever carries key 0.
            ' The same dimension can get a different key after iColumns changes.
            lKey += 1
            Dim lNewRow As DataRow = lColumnsTable.NewRow
            lNewRow(cColumnKey) = lKey
            lNewRow(cColumnText) = Me.Text(lColumn)
            lNewRow(cColumnDimension) = lColumn
            lColumnsTable.Rows.Add(lNewRow)
        Next

        ' archive the selected key
        Dim lSelectedSet As Boolean = False
        ' Matching is by display text. Column 1 is Text and column 0 is Key, from the order
        ' the columns were added above. When several rows share a text the last one wins, and
        ' its key is written back so the stored selection follows the current numbering.
        For Each lDataRow As DataRow In lColumnsTable.Rows
            ' we can safely cast the text entry
            If CStr(lDataRow(1)) = pSelectedDataFormatingColumn.Value Then
                'key as the multiple column entries will be disambigious now
                pSelectedDataFormatingColumn.Key = CType(lDataRow(0), Integer)
                lSelectedSet = True
            End If
        Next
        ' set the selected value
        If lSelectedSet Then
            ' The Key column is typed Integer, so the boxed Integer assigned here compares
            ' equal to the stored key.
            drdnDataFormattingUniversalHierarchyColumns.SelectedValue = pSelectedDataFormatingColumn.Key
        Else
            ' select the first hierarchy column (key 1)
            drdnDataFormattingUniversalHierarchyColumns.SelectedValue = 1
        End If
    End Sub


    ''' <summary>
    ''' <para>set the available rows of a hierarchy to the dropdown list</para>
    ''' </summary>
    ''' <param name="iRows">collection of rows</param>
    Private Sub SetHierarchyRows(ByVal iRows As IEnumerable)

        Dim lRowsTable As DataTable = Nothing
        ' in case the drop down list source is null do initialization
        If drdnDataFormattingUniversalHierarchyRows.DataSource Is Nothing Then
            ' create new list of rows for the dropdown
            lRowsTable = New DataTable
            lRowsTable.Columns.Add(cColumnKey).DataType = GetType(Integer)
            lRowsTable.Columns.Add(cColumnText).DataType = GetType(String)
            lRowsTable.Columns.Add(cColumnDimension).DataType = GetType(BExDimension)
            ' set the related properties to dropdown list
            drdnDataFormattingUniversalHierarchyRows.ValueMember = cColumnKey
            drdnDataFormattingUniversalHierarchyRows.DisplayMember = cColumnText
            drdnDataFormattingUniversalHierarchyRows.DataSource = lRowsTable
        Else
            ' dropdown list source is set already, 
            ' therefore use it and remove all items
            lRowsTable = CType(drdnDataFormattingUniversalHierarchyRows.DataSource, DataTable)
            lRowsTable.Rows.Clear()
        End If

        ' the universal display hierarchy only exists in one row
        Dim lKey As Integer = 0
        ' The same numbering and matching rules apply as in SetHierarchyColumns: keys from 1
        ' in the order of iRows, matching by text, last match wins.
        For Each lRow As BExDimension In iRows
            lKey += 1
            Dim lNewRow As DataRow = lRowsTable.NewRow
            lNewRow(cColumnKey) = lKey
            lNewRow(cColumnText) = Me.Text(lRow)
            lNewRow(cColumnDimension) = lRow
            lRowsTable.Rows.Add(lNewRow)
        Next

        ' archive the selected key
        Dim lSelectedSet As Boolean = False
        For Each lDataRow As DataRow In lRowsTable.Rows
            ' we can safely cast the text entry
            If CStr(lDataRow(1)) = pSelectedDataFormatingRow.Value Then
                'key as the multiple row entries will be disambigious now
                pSelectedDataFormatingRow.Key = CType(lDataRow(0), Integer)
                lSelectedSet = True
            End If
        Next
        ' set the selected value
        If lSelectedSet Then
            drdnDataFormattingUniversalHierarchyRows.SelectedValue = pSelectedDataFormatingRow.Key
        Else
            ' select the first hierarchy row (key 1)
            drdnDataFormattingUniversalHierarchyRows.SelectedValue = 1
        End If

    End Sub

    ''' <summary>
    ''' <para>set the navigation state columns</para>
    ''' </summary>
    ''' <param name="iColumns">Column axis dimenions</param>
    Private Sub SetNavigationColumns(ByVal iColumns As IEnumerable)

        ' the retrieved table object under normal conditions already contains a table
        Dim lTable As System.Data.DataTable = Nothing

        ' if there is no source given to the list box yet create one and assign it to the list box 
        If IsNothing(lbxNavigationStateColumns.DataSource) Then
            lTable = New System.Data.DataTable()
            ' set basic properties - only possible in first pass as we need to set the DataType to a new column 
            lTable.DefaultView.AllowDelete = False
            lTable.DefaultView.AllowEdit = False
            lTable.DefaultView.AllowNew = False
            ' add columns
            lTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension)
            lTable.Columns.Add(cColumnText).DataType = GetType(String)
            ' set the value in the source object of the Listbox 
            ' after this step the items already should be visible in the Listbox
            lbxNavigationStateColumns.ValueMember = cColumnKey
            lbxNavigationStateColumns.DisplayMember = cColumnText
            ' The Key column holds the BExDimension itself, so SelectedValue yields the
            ' dimension object rather than a name.
            lbxNavigationStateColumns.DataSource = lTable
        Else
            ' the value of the source object in the DataSource property already was set so
            ' the current object can be taken and updated instead of creating 
            ' anew one
            lTable = CType(lbxNavigationStateColumns.DataSource, DataTable)
            lTable.Rows.Clear()
        End If

        ' Only dimensions currently on the column axis are listed and the others in iColumns
        ' are skipped. List order follows the enumeration order. An element that is not a
        ' BExDimension raises InvalidCastException.
        For Each lColumk As BExDimension In iColumns
            If lColumk.Axis = BExDimension.BExAxis.Columns Then
                Dim lNewRow As DataRow = lTable.NewRow
                lNewRow(cColumnKey) = lColumk
                lNewRow(cColumnText) = Me.Text(lColumk)
                lTable.Rows.Add(lNewRow)
            End If
        Next

    End Sub

    ''' <summary>
    ''' <para>set the navigation state rows</para>
    ''' </summary>
    ''' <param name="iRows">Row axis dimenions</param>
    Private Sub SetNavigationRows(ByVal iRows As IEnumerable)

        ' the retrieved table object under normal conditions already contains a table
        Dim lTable As System.Data.DataTable = Nothing

        ' if there is no source given to the list box yet create one and assign it to the list box 
        If IsNothing(lbxNavigationStateRows.DataSource) Then
            lTable = New System.Data.DataTable()
            ' set basic properties - only possible in first pass as we need to set the DataType to a new column 
            lTable.DefaultView.AllowDelete = False
            lTable.DefaultView.AllowEdit = False
            lTable.DefaultView.AllowNew = False
            ' add columns
            lTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension)
            lTable.Columns.Add(cColumnText).DataType = GetType(String)
            ' set the value in the source object of the Listbox 
            ' after this step the items already should be visible in the Listbox
            lbxNavigationStateRows.ValueMember = cColumnKey
            lbxNavigationStateRows.DisplayMember = cColumnText
            lbxNavigationStateRows.DataSource = lTable
        Else
            ' the value of the source object in the DataSource property already was set so
            ' the current object can be taken and updated instead of creating 
            ' anew one
            lTable = CType(lbxNavigationStateRows.DataSource, DataTable)
            lTable.Rows.Clear()
        End If

        For Each lRow As BExDimension In iRows
            ' Only dimensions on the rows axis are listed, in enumeration order.
            If lRow.Axis = BExDimension.BExAxis.Rows Then
                Dim lNewRow As DataRow = lTable.NewRow
                lNewRow(cColumnKey) = lRow
                lNewRow(cColumnText) = Me.Text(lRow)
                lTable.Rows.Add(lNewRow)
            End If
        Next

    End Sub

    ''' <summary>
    ''' <para>set navigation state slicer</para>
    ''' </summary>
    ''' <param name="iSlicers">Slicer axis dimensions</param>
    Private Sub SetNavigationSlicers(ByVal iSlicers As IEnumerable)

        ' the retrieved table object under normal conditions already contains a table
        Dim lTable As System.Data.DataTable = Nothing

        ' if there is no source given to the list box yet create one and assign it to the list box 
        If IsNothing(lbxNavigationStateSlicer.DataSource) Then
            lTable = New System.Data.DataTable()
            ' set basic properties - only possible in first pass as we need to set the DataType to a new column 
            lTable.DefaultView.AllowDelete = False
            lTable.DefaultView.AllowEdit = False
            lTable.DefaultView.AllowNew = False
            ' add columns
            lTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension)
            lTable.Columns.Add(cColumnText).DataType = GetType(String)
            ' set the value in the source object of the Listbox 
            ' after this step the items already should be visible in the Listbox
            lbxNavigationStateSlicer.ValueMember = cColumnKey
            lbxNavigationStateSlicer.DisplayMember = cColumnText
            lbxNavigationStateSlicer.DataSource = lTable
        Else
            ' the value of the source object in the DataSource property already was set so
            ' the current object can be taken and updated instead of creating 
            ' anew one
            lTable = CType(lbxNavigationStateSlicer.DataSource, DataTable)
            lTable.Rows.Clear()
        End If

        For Each lSlicer As BExDimension In iSlicers
            ' Only dimensions on the filters axis are listed, in enumeration order.
            If lSlicer.Axis = BExDimension.BExAxis.Filters Then
                Dim lNewRow As DataRow = lTable.NewRow
                lNewRow(cColumnKey) = lSlicer
                lNewRow(cColumnText) = Me.Text(lSlicer)
                lTable.Rows.Add(lNewRow)
            End If
        Next

    End Sub

    ''' <summary>
    ''' <para>remove the event handlers</para>
    ''' </summary>
    Private Sub BExHWindQueryProperties_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Expects pListOfMenuItems to be assigned and to hold MenuItem elements only. Nothing
        ' raises NullReferenceException and any other element type raises
        ' InvalidCastException. The click handler is attached without a Handles clause, so it
        ' has to be removed here explicitly.
        For Each lMenuItem As MenuItem In pListOfMenuItems
            RemoveHandler lMenuItem.Click, AddressOf ctmNavigationMenuItem_Click
        Next
        pListOfMenuItems = Nothing
    End Sub

    Private Sub btnNavigationStateMoveColToRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveColToRow.Click
        ' Any pending drag is cancelled before a list changes. Every navigation button does
        ' this first.
        lbx_DragDropCancel()
        ' The move happens only when the check returns True. Moved items are appended at the
        ' bottom of the target list.
        If lbx_MoveToTargetAllowed(lbxNavigationStateColumns, lbxNavigationStateRows) = False Then
            Exit Sub
        End If

        HelperListBox.MoveItemSourceToTarget(lbxNavigationStateColumns, lbxNavigationStateRows, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnNavigationStateMoveDownColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownColumns.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryDown(lbxNavigationStateColumns)
    End Sub

    Private Sub btnNavigationStateMoveDownRows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownRows.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryDown(lbxNavigationStateRows)
    End Sub

    Private Sub btnNavigationStateMoveDownSlicer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownSlicer.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryDown(lbxNavigationStateSlicer)
    End Sub

    Private Sub btnNavigationStateMoveDownTotalColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownTotalColumns.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToBottom(lbxNavigationStateColumns)
    End Sub

    Private Sub btnNavigationStateMoveDownTotalRows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownTotalRows.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToBottom(lbxNavigationStateRows)
    End Sub

    Private Sub btnNavigationStateMoveDownTotalSlicer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveDownTotalSlicer.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToBottom(lbxNavigationStateSlicer)
    End Sub

    Private Sub btnNavigationStateMoveRowToCol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveRowToCol.Click
        lbx_DragDropCancel()

        If lbx_MoveToTargetAllowed(lbxNavigationStateRows, lbxNavigationStateColumns) = False Then
            Exit Sub
        End If

        HelperListBox.MoveItemSourceToTarget(lbxNavigationStateRows, lbxNavigationStateColumns, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnNavigationStateMoveRowToSlicer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveRowToSlicer.Click
        lbx_DragDropCancel()

        If lbx_MoveToTargetAllowed(lbxNavigationStateRows, lbxNavigationStateSlicer) = False Then
            Exit Sub
        End If

        HelperListBox.MoveItemSourceToTarget(lbxNavigationStateRows, lbxNavigationStateSlicer, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnNavigationStateMoveSlicerToRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveSlicerToRow.Click
        lbx_DragDropCancel()

        If lbx_MoveToTargetAllowed(lbxNavigationStateSlicer, lbxNavigationStateRows) = False Then
            Exit Sub
        End If

        HelperListBox.MoveItemSourceToTarget(lbxNavigationStateSlicer, lbxNavigationStateRows, HelperListBox.ListBoxPosition.bottom)
    End Sub

    Private Sub btnNavigationStateMoveUpColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpColumns.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryUp(lbxNavigationStateColumns)
    End Sub

    Private Sub btnNavigationStateMoveUpRows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpRows.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryUp(lbxNavigationStateRows)
    End Sub

    Private Sub btnNavigationStateMoveUpSlicer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpSlicer.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryUp(lbxNavigationStateSlicer)
    End Sub

    Private Sub btnNavigationStateMoveUpTotalColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpTotalColumns.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToTop(lbxNavigationStateColumns)
    End Sub

    Private Sub btnNavigationStateMoveUpTotalRows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpTotalRows.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToTop(lbxNavigationStateRows)
    End Sub

    Private Sub btnNavigationStateMoveUpTotalSlicer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNavigationStateMoveUpTotalSlicer.Click
        lbx_DragDropCancel()
        HelperListBox.MoveSelectedEntryToTop(lbxNavigationStateSlicer)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkay.Click

        ' set cursor to wait cursor
        Me.Cursor = Cursors.WaitCursor

        ' determine what was the last thing a user clicked:
        ' process or no process    
        If pNoNewThread Then
            ' Synchronous path: the properties are applied first, then FrontendUpdate runs,
            ' then the cursor is reset.
            ApplyProperties()
            pDataProvider.Application.FrontendUpdate(False, True, Nothing)
            ' set cursor to default cursor
            Me.Cursor = Cursors.Default
        Else
            ' The wait cursor set above is reset only in the synchronous branch. Nothing after
            ' Process resets it in this method.
            BExThreads.Process(AddressOf ApplyProperties, pDataProvider.Application)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' restore the old settings
        If pUpdate Then
            ' set cursor to wait cursor
            Me.Cursor = Cursors.WaitCursor
            ' pUpdate is set by every condition and exception menu command, Display included,
            ' because those act on pDataProvider while this dialog is open. When it is False,
            ' Cancel only closes.
            pDataProvider.Application.FrontendUpdate(False, False, Nothing)
            pDataProvider.Application.Render(Nothing, BExApplication.BExRenderMode.Normal, Nothing)
            ' set cursor to default cursor
            Me.Cursor = Cursors.Default
        End If
        Close()
    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    Private Sub drdnZeroSuppression_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnZeroSuppression.MouseHover
        ' When Text is empty, the tooltip set earlier is left in place.
        If Me.drdnZeroSuppression.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnZeroSuppression, drdnZeroSuppression.Text)
        End If
    End Sub

    Private Sub drdnZeroSuppressionApplyTo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnZeroSuppressionApplyTo.MouseHover
        If Me.drdnZeroSuppressionApplyTo.Text <> "" Then
            ttpLocalQueryProp.SetToolTip(drdnZeroSuppressionApplyTo, drdnZeroSuppressionApplyTo.Text)
        End If
    End Sub

    Private Sub drdnZeroSuppression_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnZeroSuppression.SelectedIndexChanged
        Dim lZeroSuppression As BExProperties.BExZeroSuppression
        Try
            Try
                ' A SelectedValue of Nothing converts to the enum's zero value without error.
                ' A failed cast is swallowed and also leaves lZeroSuppression at its zero
                ' value, which then drives the Select Case.
                lZeroSuppression = CType(Me.drdnZeroSuppression.SelectedValue, BExProperties.BExZeroSuppression)
            Catch ex As InvalidCastException
                'do nothing
            End Try
            'the value has changed to the type BExZeroSuppression, now a Extent can be applied to the aptly type or not
            Select Case lZeroSuppression
                ' Only ApplyOnAllColumns and ApplyOnDemand enable the apply-to dropdown. Every
                ' other value disables it.
                Case BExProperties.BExZeroSuppression.ApplyOnAllColumns
                    Me.drdnZeroSuppressionApplyTo.Enabled = True
                Case BExProperties.BExZeroSuppression.ApplyOnDemand
                    Me.drdnZeroSuppressionApplyTo.Enabled = True
                Case Else
                    Me.drdnZeroSuppressionApplyTo.Enabled = False
            End Select

        Catch ex As Exception
            ' Any other failure is rethrown wrapped, with the original kept as InnerException.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' <para>if display of zeros is of type "show as" then user has to enable a textbox</para>
    ''' </summary>
    Private Sub drdnPresentationDisplayOfZeros_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentationDisplayOfZeros.SelectedIndexChanged

        ' Nothing converts to 0 here. The textbox is enabled only for DisplayAs.
        If CInt(drdnPresentationDisplayOfZeros.SelectedValue) = BExProperties.BExDisplayZeros.DisplayAs Then
            tbxPresentationShowZeroAs.Enabled = True
        Else
            tbxPresentationShowZeroAs.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' <para>need clicking on menu item do something</para>
    ''' </summary>
    Private Sub ctmNavigationMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' set cursor to wait cursor
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Dispatch is by the sender's type. A sender of any other type changes nothing but
            ' the cursor.
            If TypeOf (sender) Is DimensionMenuItem Then
                Dim lMenuItem As DimensionMenuItem = CType(sender, DimensionMenuItem)
                Select Case lMenuItem.pCommand
                    Case DimensionMenuItem.BExCommand.Properties
                        Dim lDimensionProperties As Form = New BExHWindCharacteristicProperties(lMenuItem.pDimension, True)
                        lDimensionProperties.ShowDialog()
                    Case DimensionMenuItem.BExCommand.SelectFilter
                        lMenuItem.pDimension.Filters.InvokeSelector()
                End Select
            ElseIf TypeOf (sender) Is ConditionMenuItem Then
                Dim lMenuItem As ConditionMenuItem = CType(sender, ConditionMenuItem)
                Select Case lMenuItem.pCommand
                    Case ConditionMenuItem.BExCommand.ChangeStatus
                        ' Any state other than ConditionActive is treated as inactive and
                        ' switched to active.
                        If lMenuItem.pCondition.Active = BExCondition.BExConditionState.ConditionActive Then
                            lMenuItem.pCondition.SetActive(False)
                        Else
                            lMenuItem.pCondition.SetActive(True)
                        End If
                        ' update conditions in properties GUI
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabConditions(pDataProvider)
                        pUpdate = True
                    Case ConditionMenuItem.BExCommand.Change
                        ' create new condition dialogue
                        Dim lConditionForm As Form = New BExHWINDCondition(pDataProvider, lMenuItem.pCondition, BExHWINDCondition.BExConditionDisplayMode.Change, True)
                        lConditionForm.ShowDialog()
                        ' updated conditions get visible
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabConditions(pDataProvider)
                        pUpdate = True
                    Case ConditionMenuItem.BExCommand.Display
                        ' create new condition view
                        Dim lConditionForm As Form = New BExHWINDCondition(pDataProvider, lMenuItem.pCondition, BExHWINDCondition.BExConditionDisplayMode.Display, True)
                        ' Display mode skips FrontendUpdate but still sets pUpdate, so Cancel
                        ' will update and render.
                        lConditionForm.ShowDialog()
                        ' properties window should display the same values
                        SetPropertiesTabConditions(pDataProvider)
                        pUpdate = True
                    Case ConditionMenuItem.BExCommand.NewCondition
                        ' AddNew runs before the dialog opens, and the menu item is repointed
                        ' to the new condition.
                        lMenuItem.pCondition = pDataProvider.Request.Conditions.AddNew()
                        Dim lForm As Form = New BExHWINDCondition(pDataProvider, lMenuItem.pCondition, BExHWINDCondition.BExConditionDisplayMode.Create, True)
                        lForm.ShowDialog()
                        ' display created condition in properties window
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        pUpdate = True
                        SetPropertiesTabConditions(pDataProvider)
                    Case ConditionMenuItem.BExCommand.Delete
                        ' The removal acts on the request immediately, before OK or Cancel is
                        ' pressed.
                        pDataProvider.Request.Conditions.Remove(lMenuItem.pCondition)
                        ' remove the condition in properties window
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabConditions(pDataProvider)
                        pUpdate = True
                End Select
            ElseIf TypeOf (sender) Is ExceptionMenuItem Then
                Dim lMenuItem As ExceptionMenuItem = CType(sender, ExceptionMenuItem)
                Select Case lMenuItem.pCommand
                    Case ExceptionMenuItem.BExCommand.ChangeStatus
                        ' Active is a Boolean here, so the status simply flips.
                        If lMenuItem.pException.Active = True Then
                            lMenuItem.pException.SetActive(False)
                        Else
                            lMenuItem.pException.SetActive(True)
                        End If
                        ' update exceptions in properties window
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabExceptions(pDataProvider)
                        pUpdate = True
                    Case ExceptionMenuItem.BExCommand.Change
                        ' create new exception dialogue
                        Dim lExceptionForm As Form = New BExHWINDException(pDataProvider, lMenuItem.pException, BExHWINDException.BExExceptionDisplayMode.Change, True)
                        lExceptionForm.ShowDialog()
                        ' updated exceptions get visible
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabExceptions(pDataProvider)
                        pUpdate = True
                    Case ExceptionMenuItem.BExCommand.Display
                        Dim lExceptionForm As Form = New BExHWINDException(pDataProvider, lMenuItem.pException, BExHWINDException.BExExceptionDisplayMode.Display, True)
                        ' Display mode skips FrontendUpdate but still sets pUpdate, so Cancel
                        ' will update and render.
                        lExceptionForm.ShowDialog()
                        ' properties window should display the same values
                        SetPropertiesTabExceptions(pDataProvider)
                        pUpdate = True
                    Case ExceptionMenuItem.BExCommand.NewException
                        ' AddNew runs before the dialog opens, and the menu item is repointed
                        ' to the new exception.
                        lMenuItem.pException = pDataProvider.Request.Exceptions.AddNew()
                        Dim lForm As Form = New BExHWINDException(pDataProvider, lMenuItem.pException, BExHWINDException.BExExceptionDisplayMode.Create, True)
                        lForm.ShowDialog()
                        ' display created exception in properties window
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        pUpdate = True
                        SetPropertiesTabExceptions(pDataProvider)
                    Case ExceptionMenuItem.BExCommand.Delete
                        ' The removal acts on the request immediately, before OK or Cancel is
                        ' pressed.
                        pDataProvider.Request.Exceptions.Remove(lMenuItem.pException)
                        ' remove the exception in properties form
                        pDataProvider.Application.FrontendUpdate(False, False, Nothing)
                        SetPropertiesTabExceptions(pDataProvider)
                        pUpdate = True
                End Select
            End If
        Catch ex As Exception
            ' The original exception is kept as InnerException. The Finally block still resets
            ' the cursor when this is thrown.
            Throw New Exception("CriticalProgramError", ex)
        Finally
            ' set cursor to default cursor
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
