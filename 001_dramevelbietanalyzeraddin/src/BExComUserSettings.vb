' Holds a COM-visible wrapper for one user setting, a shared helper that moves rows between
' WinForms ListBoxes bound to DataTables, helpers that fill a dimension ComboBox and size its
' drop-down, temp-folder path and file-cleanup utilities, and Win32 declarations. Every ListBox
' move ends in the four-argument MoveItemSourceToTarget, whether it comes from the other overloads
' or from the single-list Move* helpers that pass the same list twice. On the combo side,
' FillDataTableWithDimensions builds and binds a Text/Dimension table, DoDropDown measures its
' longest text through GetComboboxWidth, and SetTechnicalNames flips a shared display flag and
' refills. BExFileUtilities keeps a shared list filled by AddFile, and Dispose deletes every file
' in it.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api

''' <summary>
''' <category>ToBeReviewedForMasterConnection</category>
''' </summary>
<ComClass(BExComUserSettings.ClassId, BExComUserSettings.InterfaceId, BExComUserSettings.EventsId)> _
Public Class BExComUserSettings

    ''' <summary>
    ''' These three GUID constants are passed to ComClass above and fix the COM identities of the
    ''' class, its interface and its event interface, so changing one changes what COM clients
    ''' registered against this class see.
    ''' </summary>
    Public Const ClassId As String = "1EB05BA1-3874-4C03-BB81-405133A36981"
        Public Const InterfaceId As String = "5EAAE02A-9C8B-43B8-9303-D4A0B61ECD9F"
        Public Const EventsId As String = "16066925-E752-4640-B40D-59F1066BB8C3"

    ''' <summary>
    ''' COM creation needs a public parameterless constructor, so this one must stay even though it
    ''' does nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reads BExUserSettings.LaunchLegacyVersion on every access; nothing is cached here.
    ''' </summary>
    Public ReadOnly Property LaunchLegacyVersion() As Boolean
        Get
            Return BExUserSettings.LaunchLegacyVersion
        End Get
    End Property
End Class

    ''' <summary>
    ''' <category>ToBeReviewed</category>
    ''' </summary>
    Public Class HelperListBox
        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Event DataSourceChanged()
        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Enum ListBoxPosition
            ''' <summary>
            ''' The numeric values are not in visual order; bottom is 0, which makes it the enum's
            ''' default value as well as the optional default of the two-list overload.
            ''' </summary>
            top = 2
            bottom = 0
            aboveIndex = 1
            belowIndex = 3
        End Enum

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        ''' <remarks>This variation is fully dependent on Index. If index is fixed, item isn't returned at exact place</remarks>
        Public Shared Sub MoveItemSourceToTarget(ByVal iListBoxSource As ListBox, ByVal iListBoxTarget As ListBox, ByVal iIndexSource As Integer, ByVal iIndexTarget As Integer)
            ' Both lists must be data-bound, and their DataSource is expected to be a DataTable,
            ' because it is assigned straight to DataTable variables below.
            If iListBoxSource Is Nothing OrElse iListBoxSource.DataSource Is Nothing OrElse iListBoxTarget Is Nothing OrElse iListBoxTarget.DataSource Is Nothing Then Exit Sub

            Dim lDataTableSource As DataTable = iListBoxSource.DataSource
            Dim lDataTableTarget As DataTable = iListBoxTarget.DataSource

            ' These hold the last valid row index, which is -1 for an empty table.
            Dim lNumberOfRowsSource As Integer = lDataTableSource.Rows.Count() - 1
            Dim lNumberOfRowsTarget As Integer = lDataTableTarget.Rows.Count() - 1

            ' An out-of-range source index makes the call do nothing, and that includes -1 when
            ' nothing is selected.
            If iIndexSource < 0 OrElse iIndexSource > lNumberOfRowsSource Then Exit Sub

            ' Example with a 5-row target, whose last index is 4: an iIndexTarget of 0 or -1 gives
            ' top, 1 to 4 gives aboveIndex, and 5 or more gives bottom.
            Dim lPosition As ListBoxPosition = ListBoxPosition.aboveIndex
            If iIndexTarget <= 0 Then
                lPosition = ListBoxPosition.top
            End If
            If iIndexTarget > lNumberOfRowsTarget Then
                lPosition = ListBoxPosition.bottom
            End If

            ' NewRow only creates a row with the target's schema; the row joins the target only
            ' after the source row has been removed.
            Dim lNewRow As DataRow = lDataTableTarget.NewRow()
            Dim lRow As DataRow
            ' When the source view is sorted, the display order differs from Rows order, so the
            ' row is taken from the selected DataRowView through late binding; iIndexSource then
            ' serves only for the range check and the reselection at the end.
            If lDataTableSource.DefaultView.Sort <> "" Then
                lRow = iListBoxSource.SelectedItem.Row
            Else
                lRow = lDataTableSource.Rows(iIndexSource)
            End If
            ' Only columns whose names exist in both tables are copied, and target columns absent
            ' from the source keep their default values.
            Dim lColumnCount As Integer = lDataTableSource.Columns.Count - 1
            Dim lIndex0 As Integer
            For lIndex0 = 0 To lColumnCount
                Dim lColumnName As String = lDataTableSource.Columns(lIndex0).ColumnName
                If lDataTableTarget.Columns(lColumnName) IsNot Nothing Then
                    lNewRow.Item(lColumnName) = lRow.Item(lColumnName)
                End If
            Next lIndex0

            ' The selected value is read before the removal, because removing the row changes the
            ' source list's selection.
            Dim lSelectedValue As Object
            lSelectedValue = iListBoxSource.SelectedValue
            ' Removing first matters when source and target are the same table, since the insert
            ' index then counts only the remaining rows; example: rows A,B,C, moving index 0 to 1
            ' leaves B,C after removal, and inserting at 1 gives B,A,C.
            lDataTableSource.Rows.Remove(lRow)
            Dim lIndexTarget As Integer = iIndexTarget
            Select Case lPosition
                Case ListBoxPosition.bottom
                    ' Rows.Count read before Add is the index the appended row will get, so the
                    ' selection set later lands on it.
                    lIndexTarget = lDataTableTarget.Rows.Count
                    lDataTableTarget.Rows.Add(lNewRow)
                Case ListBoxPosition.top
                    lIndexTarget = 0
                    lDataTableTarget.Rows.InsertAt(lNewRow, lIndexTarget)
                Case ListBoxPosition.aboveIndex
                    lDataTableTarget.Rows.InsertAt(lNewRow, lIndexTarget)
                Case ListBoxPosition.belowIndex
                    lIndexTarget = iIndexTarget + 1
                    lDataTableTarget.Rows.InsertAt(lNewRow, lIndexTarget)
            End Select

            ' Committing both tables leaves the added row in the Unchanged state, so no pending
            ' Added state remains after a move.
            lDataTableSource.AcceptChanges()
            lDataTableTarget.AcceptChanges()

            ' In a sorted target the insert index does not match the displayed position, so the
            ' moved item is found again by its value instead.
            If lDataTableTarget.DefaultView.Sort <> "" Then
                If lSelectedValue IsNot Nothing Then iListBoxTarget.SelectedValue = lSelectedValue
            Else
                iListBoxTarget.SelectedIndex = lIndexTarget
            End If
            ' The source may now be one row shorter, so the selection stays at the same index, or
            ' falls back to the last item when the removed row was last; in an emptied list
            ' Count-1 is -1, which clears the selection.
            If iIndexSource > iListBoxSource.Items.Count - 1 Then
                iListBoxSource.SelectedIndex = iListBoxSource.Items.Count - 1
            Else
                iListBoxSource.SelectedIndex = iIndexSource
            End If
            iListBoxSource.Update()
            iListBoxTarget.Update()

            ' The shared event fires once for each completed move on any list and carries no
            ' information about which lists changed.
            RaiseEvent DataSourceChanged()
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        ''' <remarks>Takes selected Item in source.</remarks>
        Public Shared Sub MoveItemSourceToTarget(ByVal iListBoxSource As ListBox, ByVal iListBoxTarget As ListBox, ByVal iIndexTarget As Integer)
            ' Uses the source's current selection; when nothing is selected, -1 reaches the
            ' four-argument overload, which then exits.
            If iListBoxSource Is Nothing OrElse iListBoxTarget Is Nothing Then Exit Sub
            Dim lIndexSource As Integer = iListBoxSource.SelectedIndex
            MoveItemSourceToTarget(iListBoxSource, iListBoxTarget, lIndexSource, iIndexTarget)
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Sub MoveItemSourceToTarget(ByVal iListBoxSource As ListBox, ByVal iListBoxTarget As ListBox, Optional ByVal iPosition As ListBoxPosition = ListBoxPosition.bottom)
            If iListBoxSource Is Nothing OrElse iListBoxTarget Is Nothing Then Exit Sub
            ' Example with 4 target items and index 1 selected: top gives 0, bottom gives 4 (past
            ' the last index, so the row is appended), belowIndex gives 2 and aboveIndex keeps 1;
            ' with no selection, aboveIndex passes -1 and belowIndex passes 0, and both are
            ' treated as top.
            Dim lIndexTarget As Int32 = iListBoxTarget.SelectedIndex
            Select Case iPosition
                Case ListBoxPosition.top
                    lIndexTarget = 0
                Case ListBoxPosition.bottom
                    lIndexTarget = iListBoxTarget.Items.Count
                Case ListBoxPosition.belowIndex
                    lIndexTarget += 1
                Case ListBoxPosition.aboveIndex
                    'do nothing done through above function call
            End Select
            MoveItemSourceToTarget(iListBoxSource, iListBoxTarget, lIndexTarget)
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Sub MoveSelectedEntryDown(ByVal iListBox As ListBox)
            ' The entry at the last index cannot move lower, so it is refused; example: with A,B,C
            ' and index 0 selected, A is removed and reinserted at 1, giving B,A,C, and the
            ' selection follows A to index 1.
            If iListBox Is Nothing OrElse iListBox.DataSource Is Nothing Then Exit Sub
            Dim lIndexTarget As Int32 = iListBox.SelectedIndex
            If lIndexTarget < 0 Then
                Exit Sub
            End If
            Dim lDataTable As DataTable = iListBox.DataSource
            If lIndexTarget >= lDataTable.Rows.Count - 1 Then
                Exit Sub
            End If
            MoveItemSourceToTarget(iListBox, iListBox, lIndexTarget, lIndexTarget + 1)
            iListBox.SelectedIndex = lIndexTarget + 1
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Sub MoveSelectedEntryToBottom(ByVal iListBox As ListBox)
            ' The old last index is passed instead of Count because the row is removed first;
            ' example: with 4 rows and index 1 selected, the target is 3, removal leaves 3 rows,
            ' and InsertAt 3 appends the row.
            If iListBox Is Nothing OrElse iListBox.DataSource Is Nothing Then Exit Sub
            Dim lIndexTarget As Int32 = iListBox.SelectedIndex
            If lIndexTarget < 0 Then
                Exit Sub
            End If
            Dim lDataTable As DataTable = iListBox.DataSource
            If lIndexTarget >= lDataTable.Rows.Count - 1 Then
                Exit Sub
            End If
            MoveItemSourceToTarget(iListBox, iListBox, lIndexTarget, lDataTable.Rows.Count - 1)
            iListBox.SelectedIndex = lDataTable.Rows.Count - 1
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Sub MoveSelectedEntryToTop(ByVal iListBox As ListBox)
            If iListBox Is Nothing OrElse iListBox.DataSource Is Nothing Then Exit Sub
            Dim lIndexTarget As Int32 = iListBox.SelectedIndex
            ' Index 0 is already at the top and -1 means nothing is selected, so both cases exit.
            If lIndexTarget <= 0 Then
                Exit Sub
            End If
            Dim lDataTable As DataTable = iListBox.DataSource
            MoveItemSourceToTarget(iListBox, iListBox, lIndexTarget, 0)
            iListBox.SelectedIndex = 0
        End Sub

        ''' <summary>
        ''' <category>ToBeReviewed</category>
        ''' </summary>
        Public Shared Sub MoveSelectedEntryUp(ByVal iListBox As ListBox)
            If iListBox Is Nothing OrElse iListBox.DataSource Is Nothing Then Exit Sub
            Dim lIndexTarget As Int32 = iListBox.SelectedIndex
            ' Example: with A,B,C and index 2 selected, C is removed to leave A,B, and inserting
            ' it at 1 gives A,C,B.
            If lIndexTarget <= 0 Then
                Exit Sub
            End If
            Dim lDataTable As DataTable = iListBox.DataSource
            MoveItemSourceToTarget(iListBox, iListBox, lIndexTarget, lIndexTarget - 1)
            iListBox.SelectedIndex = lIndexTarget - 1
        End Sub
    End Class

    ''' <summary>
    ''' <category>ToBeReviewed</category>
    ''' </summary>
    Friend Class BExFilterItemsPropHelper
        ''' <summary>
        ''' The combo tables built here use these column names: Dimension and Text for dimension
        ''' lists, Key and Text for key tables; ValueMember and DisplayMember are set from the same
        ''' constants, so the names stay in step.
        ''' </summary>
        Friend Const cColumnDimension As String = "Dimension"
        Friend Const cColumnKey As String = "Key"
        Friend Const cColumnText As String = "Text"
        Friend Const cOptionsButtoName As String = "OPTION_BUTTON"
        Friend Const cBex As String = "BEx"
        Friend Const cRemoveFilter As String = "!ALL"
        Friend Const cMultipleSelection As String = "!MUL_SEL"

        Friend pOldOptionsList As ArrayList
        Friend Delegate Sub BExSetVisibility(ByVal iVisible As Boolean)

        ''' <summary>
        ''' Widens the drop-down to fit the entry with the most characters, and on a tie the first
        ''' such entry is kept. The bound table must hold a BExDimension in its Dimension column,
        ''' because DirectCast fails otherwise. A measured width of 0 leaves DropDownWidth
        ''' unchanged.
        ''' </summary>
        Friend Shared Sub DoDropDown(ByVal iComboBox As ComboBox)
            Dim lWidth As Integer, lHeight As Integer, lMaxLen As Integer
            Dim lTextToMeasure As String = ""
            If iComboBox.DataSource Is Nothing Then Exit Sub
            For Each lRow As DataRow In DirectCast(iComboBox.DataSource, DataTable).Rows
                Dim lTextCol As String = BExFilterItemsPropHelper.GetDimensionText(DirectCast(lRow(cColumnDimension), BExDimension))
                If lMaxLen < lTextCol.Length Then
                    lMaxLen = lTextCol.Length
                    lTextToMeasure = lTextCol.ToString()
                End If
            Next
            BExFilterItemsPropHelper.GetComboboxWidth(lTextToMeasure, iComboBox.Font.Name, iComboBox.Font.Size, lWidth, lHeight)
            If lWidth = 0 Then Exit Sub
            iComboBox.DropDownWidth = lWidth
        End Sub

        ''' <summary>
        ''' The Text/Dimension table is built and bound on first use only; later calls reuse the
        ''' bound table. It is cleared before any check, so an early exit leaves the combo empty.
        ''' </summary>
        Friend Shared Sub FillDataTableWithDimensions(ByVal iItem As BExExcelItem, ByVal iDPDisp As BExDataProviderDisplay, ByVal iDimension As BExDimension, ByVal iComboBox As ComboBox, ByRef iInfo As String)
            Dim lTable As DataTable = Nothing

            If iComboBox.DataSource Is Nothing Then
                lTable = New DataTable
                lTable.Columns.Add(BExFilterItemsPropHelper.cColumnText).DataType = GetType(String)
                lTable.Columns.Add(BExFilterItemsPropHelper.cColumnDimension).DataType = GetType(BExDimension)

                iComboBox.ValueMember = BExFilterItemsPropHelper.cColumnDimension
                iComboBox.DisplayMember = BExFilterItemsPropHelper.cColumnText

                iComboBox.DataSource = lTable
            Else
                lTable = CType(iComboBox.DataSource, DataTable)
            End If
            lTable.Clear()
            ' iInfo is ByRef, so the caller receives the provider info text, and any non-empty
            ' info stops the filling.
            iInfo = iDPDisp.DataProviderInfo
            If iInfo <> "" Then Exit Sub
            Dim lDP As BExDataProvider
            lDP = iDPDisp.DataProvider
            If lDP Is Nothing Then Exit Sub

            Dim lIndex As Integer

            ' lSelectedIndex starts at 0, so when iDimension is Nothing or has no match the first
            ' row is selected; if several dimensions share the InfoObject, the last match wins;
            ' example: for X,Y,Z with Y matching, index 1 is selected.
            Dim lSelectedIndex As Integer
            For Each lDimension As BExDimension In lDP.Request.Dimensions
                Dim lNewRow As DataRow = lTable.NewRow
                lNewRow(BExFilterItemsPropHelper.cColumnText) = BExFilterItemsPropHelper.GetDimensionText(lDimension)
                lNewRow(BExFilterItemsPropHelper.cColumnDimension) = lDimension
                lTable.Rows.Add(lNewRow)
                If iDimension IsNot Nothing AndAlso lDimension.InfoObject = iDimension.InfoObject Then
                    lSelectedIndex = lIndex
                End If
                lIndex += 1
            Next
            If lTable.Rows.Count > 0 Then
                If lTable.Rows.Count >= lSelectedIndex Then
                    iComboBox.SelectedIndex = lSelectedIndex
                End If
            End If
        End Sub

        ''' <summary>
        ''' The InfoObject name is appended in brackets only while the shared
        ''' BExConnect.DisplayTechnicalNames flag is on, so a text Customer with InfoObject C1 shows
        ''' as "Customer [C1]"; both the list contents and the width from DoDropDown follow this
        ''' flag.
        ''' </summary>
        Friend Shared Function GetDimensionText(ByVal iDim As BExDimension) As String
            If BExConnect.DisplayTechnicalNames Then
                Return iDim.Text + " [" + iDim.InfoObject + "]"
            End If
            Return iDim.Text
        End Function

        ''' <summary>
        ''' MeasureString needs a Graphics, so one is taken from a 1x1 in-memory bitmap and no
        ''' control is required. CInt rounds the float sizes to the nearest integer, with ties going
        ''' to even.
        ''' </summary>
        Friend Shared Sub GetComboboxWidth(ByVal iText As String, ByVal iFontName As String, ByVal iFontSize As Single, ByRef eWidth As Integer, ByRef eHeight As Integer)
            Dim lFont As New System.Drawing.Font(iFontName, iFontSize)
            Dim lBmp As New System.Drawing.Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim lG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(lBmp)
            Dim lSize As System.Drawing.SizeF = lG.MeasureString(iText, lFont)
            eWidth = CInt(lSize.Width)
            eHeight = CInt(lSize.Height)
            lG.Dispose()
            lBmp.Dispose()
            lFont.Dispose()
        End Sub

        ''' <summary>
        ''' Advances one of two counts: a horizontal call adds 1 to cx and a vertical call adds 1 to
        ''' cy, and the other count is raised from 0 to 1 so neither stays 0; example: 0,0
        ''' horizontal gives 1,1, and calling it again gives 2,1.
        ''' </summary>
        Friend Shared Sub Increase(ByRef cx As Integer, ByRef cy As Integer, ByVal iDispHorizontal As Boolean)
            If iDispHorizontal Then
                cx = cx + 1
                If cy = 0 Then cy = 1
            Else
                cy = cy + 1
                If cx = 0 Then cx = 1
            End If
        End Sub

        ''' <summary>
        ''' If the selected dimension contains key figures, the item's own provider, matched by
        ''' name, is marked Selected, and each other target is shown only when its request has a
        ''' dimension with the same InfoObject. Otherwise all targets are made visible. This method
        ''' never clears Selected.
        ''' </summary>
        Friend Shared Sub SelectedDimensionChanged(ByVal iItem As BExExcelItem, ByVal iCombo As ComboBox, ByVal iTDPDisp As BExTargetDataProviderDisplay)
            If iCombo.SelectedValue IsNot Nothing AndAlso CType(iCombo.SelectedValue, BExDimension).ContainsKeyfigure Then
                For Each lTarget As BExTargetDataProviderDisplay.BExTargetDataProvider In iTDPDisp.TargetDataProviders
                    If iItem.DataProvider IsNot Nothing AndAlso lTarget.DataProvider.Name = iItem.DataProvider.Name Then
                        lTarget.Selected = True
                    Else
                        If lTarget.DataProvider.Request.Dimensions.Item(CType(iCombo.SelectedValue, BExDimension).InfoObject) Is Nothing Then
                            lTarget.Visible = False
                        Else
                            lTarget.Visible = True
                        End If
                    End If
                Next
            Else
                For Each lTarget As BExTargetDataProviderDisplay.BExTargetDataProvider In iTDPDisp.TargetDataProviders
                    lTarget.Visible = True
                Next
            End If
        End Sub

        ''' <summary>
        ''' Flipping the shared flag changes the text for every caller of GetDimensionText. The
        ''' refill keeps the previously selected dimension selected by matching its InfoObject.
        ''' Because iInfo is ByVal here, the info text set by the refill does not reach this
        ''' method's caller.
        ''' </summary>
        Friend Shared Sub SetTechnicalNames(ByVal iItem As BExExcelItem, ByVal iDPDisp As BExDataProviderDisplay, ByVal iComboBox As ComboBox, ByVal iInfo As String)
            BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
            Dim lDimension As BExDimension = Nothing
            If iComboBox.SelectedValue IsNot Nothing Then lDimension = DirectCast(iComboBox.SelectedValue, BExDimension)
            BExFilterItemsPropHelper.FillDataTableWithDimensions(iItem, iDPDisp, lDimension, iComboBox, iInfo)
        End Sub

        ''' <summary>
        ''' Returns an unbound, empty Key/Text table whose column types are chosen by the caller.
        ''' </summary>
        Friend Shared Function CreateKeyTextTable(ByVal iKeyType As Type, ByVal iTextType As Type) As DataTable
            Dim lKeyTable As New DataTable
            lKeyTable.Columns.Add(BExFilterItemsPropHelper.cColumnKey).DataType = iKeyType
            lKeyTable.Columns.Add(BExFilterItemsPropHelper.cColumnText).DataType = iTextType
            Return lKeyTable
        End Function

        ''' <summary>
        ''' The members are set before DataSource so that the binding picks them up; rows the caller
        ''' adds to the returned table later show up in the combo through this binding.
        ''' </summary>
        Friend Shared Function CreateKeyTextTable(ByVal iKeyType As Type, ByVal iTextType As Type, ByVal iComboBox As ComboBox) As DataTable
            Dim lKeyTable As DataTable = BExFilterItemsPropHelper.CreateKeyTextTable(iKeyType, iTextType)
            iComboBox.ValueMember = BExFilterItemsPropHelper.cColumnKey
            iComboBox.DisplayMember = BExFilterItemsPropHelper.cColumnText
            iComboBox.DataSource = lKeyTable
            Return lKeyTable
        End Function

    End Class

    ''' <summary>
    ''' Paths nest as Temp\BW\Analyzer followed by Traces, Images or Workbooks, and each property
    ''' recomputes its path from BExConnect.Temp on every read.
    ''' </summary>
    Friend Class BExFileUtilities
        Private Const cFolderBW As String = "BW"
        Private Const cFolderAnalyzer As String = "Analyzer"
        Private Const cFolderTraces As String = "Traces"
        Private Const cFolderImages As String = "Images"
        Private Const cFolderWorkbooks As String = "Workbooks"
        ''' <summary>
        ''' This shared list of files to delete accepts duplicates and is never cleared, so a
        ''' repeated Dispose tries the same deletions again; File.Delete raises no error for a file
        ''' that is already gone.
        ''' </summary>
        Private Shared psFileList As IList = New ArrayList

        Public Shared ReadOnly Property Analyzer() As String
            Get
                Return BW + "\" + cFolderAnalyzer
            End Get
        End Property

        Public Shared ReadOnly Property BW() As String
            Get
                Return BExConnect.Temp + "\" + cFolderBW
            End Get
        End Property

        Public Shared ReadOnly Property Traces() As String
            Get
                Return BExFileUtilities.Analyzer + "\" + cFolderTraces
            End Get
        End Property

        Public Shared ReadOnly Property Images() As String
            Get
                Return BExFileUtilities.Analyzer + "\" + cFolderImages
            End Get
        End Property

        Public Shared ReadOnly Property Workbooks() As String
            Get
                Return BExFileUtilities.Analyzer + "\" + cFolderWorkbooks
            End Get
        End Property

        Public Shared Sub AddFile(ByVal iFileName As String)
            psFileList.Add(iFileName)
        End Sub

        ''' <summary>
        ''' Folders are checked parent first; existing ones are skipped, and CreateDirectory would
        ''' create any missing parents anyway.
        ''' </summary>
        Public Shared Sub EnsureFolderStructure()
            If Not System.IO.Directory.Exists(BExFileUtilities.BW) Then
                System.IO.Directory.CreateDirectory(BExFileUtilities.BW)
            End If
            If Not System.IO.Directory.Exists(BExFileUtilities.Analyzer) Then
                System.IO.Directory.CreateDirectory(BExFileUtilities.Analyzer)
            End If
            If Not System.IO.Directory.Exists(BExFileUtilities.Traces) Then
                System.IO.Directory.CreateDirectory(BExFileUtilities.Traces)
            End If
            If Not System.IO.Directory.Exists(BExFileUtilities.Images) Then
                System.IO.Directory.CreateDirectory(BExFileUtilities.Images)
            End If
            If Not System.IO.Directory.Exists(BExFileUtilities.Workbooks) Then
                System.IO.Directory.CreateDirectory(BExFileUtilities.Workbooks)
            End If
        End Sub

        ''' <summary>
        ''' The private constructor keeps this all-shared class from being instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Failures go to the trace listeners and are swallowed, so Dispose keeps going through the
        ''' remaining files; a Nothing name raises ArgumentNullException, which the
        ''' ArgumentException branch catches.
        ''' </summary>
        Public Shared Sub Delete(ByVal iFileName As String)
            Try
                IO.File.Delete(iFileName)
            Catch lArgEx As System.ArgumentException
                Diagnostics.Trace.WriteLine("BExFileUtitilies.Dispose-01:" + "(" + iFileName + ")" + lArgEx.Message)
            Catch lDNFoundEx As System.IO.DirectoryNotFoundException
                Diagnostics.Trace.WriteLine("BExFileUtitilies.Dispose-01:" + "(" + iFileName + ")" + lDNFoundEx.Message)
            Catch lIOEx As System.IO.IOException
                Diagnostics.Trace.WriteLine("BExFileUtitilies.Dispose-01:" + "(" + iFileName + ")" + lIOEx.Message)
            Catch lNotSupEx As System.NotSupportedException
                Diagnostics.Trace.WriteLine("BExFileUtitilies.Dispose-01:" + "(" + iFileName + ")" + lNotSupEx.Message)
            Catch lUnauthEx As System.UnauthorizedAccessException
                Diagnostics.Trace.WriteLine("BExFileUtitilies.Dispose-01:" + "(" + iFileName + ")" + lUnauthEx.Message)
            End Try
        End Sub

        ''' <summary>
        ''' This shared method is not IDisposable.Dispose; it tries each registered file in the
        ''' order it was added.
        ''' </summary>
        Public Shared Sub Dispose()
            For Each lFile As String In psFileList
                BExFileUtilities.Delete(lFile)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Holds Win32 constants and user32 declarations; the class cannot be inherited, and its
    ''' private constructor keeps it from being created.
    ''' </summary>
    Friend NotInheritable Class BExWinAPI
        Public Structure Point
            Dim x As Integer
            Dim y As Integer
        End Structure

        ''' <summary>
        ''' WM_SETREDRAW is sent with wParam 0 to stop a window repainting and 1 to resume;
        ''' cGWL_WNDPROC is the SetWindowLong index that replaces a window procedure.
        ''' </summary>
        Public Const WM_SETREDRAW As Integer = &HB
        Public Const cGWL_WNDPROC As Integer = (-4)
        Public Const cWM_NCHITTEST As Integer = &H84
        ''' <summary>
        ''' These are hit-test results a window procedure can return for WM_NCHITTEST; returning
        ''' caption makes the client area drag the window.
        ''' </summary>
        Public Const cHTCLIENT As Integer = 1
        Public Const cHTCAPTION As Integer = 2
        Public Const cHTCAPTIONBTNS As Integer = 18
        Public Const cTME_LEAVE As Short = &H2S
        Public Const cTME_NONCLIENT As Short = &H10S
        Public Const cWM_NCMOUSELEAVE As Integer = &H2A2
        Public Const cMK_LBUTTON As Integer = &H1
        Public Const cWM_MOUSEACTIVATE As Integer = &H21
        Public Const WM_MOUSELEAVE As Integer = &H2A3
        Public Const WM_SETCURSOR As Integer = &H20

        Public Enum WndMessage As Integer
            WM_MOUSEMOVE = &H200
            WM_LBUTTONDOWN = &H201
            WM_LBUTTONUP = &H202
            WM_LBUTTONDBLCLK = &H203
        End Enum

        ''' <summary>
        ''' cbSize must be set to the structure's marshalled size before the call; dwFlags takes the
        ''' TME constants above, and a WM_MOUSELEAVE or WM_NCMOUSELEAVE message is posted once when
        ''' tracking ends.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="TrackMouseEvent")> _
        Public Shared Function TrackMouseEvent(<MarshalAs(UnmanagedType.Struct)> ByRef lpEventTrack As TRACKMOUSEEVENTs) As Integer
        End Function

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure TRACKMOUSEEVENTs
            <MarshalAs(UnmanagedType.U4)> Public cbSize As Integer
            <MarshalAs(UnmanagedType.U4)> Public dwFlags As Integer
            Public hwndTrack As IntPtr
            <MarshalAs(UnmanagedType.U4)> Public dwHoverTime As Integer
        End Structure

        ''' <summary>
        ''' This is a window procedure signature for SetWindowLong with cGWL_WNDPROC; the delegate
        ''' instance must stay referenced while installed, because the garbage collector does not
        ''' see the native reference.
        ''' </summary>
        Public Delegate Function SubClassProcDelegate(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

        ''' <summary>
        ''' These are wCmd values for GetWindow32, used to step to a child, the owner, or the first
        ''' or next sibling window.
        ''' </summary>
        Public Const cGW_CHILD As Integer = 5
        Public Const cGW_OWNER As Integer = 4
        Public Const cGW_HWNDFIRST As Integer = 0
        Public Const cGW_HWNDNEXT As Integer = 2

        Friend Declare Function GetWindow32 Lib "USER32" Alias "GetWindow" (ByVal hWnd As IntPtr, ByVal wCmd As Integer) As IntPtr
        ''' <summary>
        ''' A String passed through Declare is used as an output buffer, so the caller must pass a
        ''' preallocated string of at least nmaxCount characters; the return value is the number of
        ''' characters copied.
        ''' </summary>
        Friend Declare Function GetClassName32 Lib "USER32" Alias "GetClassNameA" (ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nmaxCount As Integer) As Integer
        ''' <summary>
        ''' Forwards a message to the previous window procedure address, which SetWindowLong
        ''' returned when the new one was installed.
        ''' </summary>
        Friend Declare Function CallWindowProc Lib "USER32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Friend Declare Function DragDetect Lib "user32.dll" (ByVal hWnd As Integer, ByVal pnt As Point) As Boolean

        <DllImport("user32.dll", EntryPoint:="FindWindow")> _
        Friend Shared Function FindWindow(ByVal strClassName As String, ByVal strWindowName As String) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="FindWindowEx")> _
        Friend Shared Function FindWindowEx(ByVal hwndParent As Integer, ByVal hwndChildAfter As Integer, ByVal lpszClass As String, ByVal lpszWindow As String) As Integer
        End Function

        ''' <summary>
        ''' Writes the cursor position in screen coordinates into a Point, whose two Int32 fields
        ''' match the native POINT layout.
        ''' </summary>
        Friend Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As System.Drawing.Point) As Integer

        ''' <summary>
        ''' Returns a cursor handle to pass to SetCursor, or 0 when the file cannot be loaded.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="LoadCursorFromFile")> _
        Friend Shared Function LoadCursorFromFile(ByVal iFileName As String) As Integer
        End Function

        Friend Declare Function SetCursor Lib "user32" (ByVal iCursor As Integer) As Integer
        Friend Declare Function SetWindowLong Lib "USER32.DLL" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal attr As Integer, ByVal lVal As BExWinAPI.SubClassProcDelegate) As Integer
        Friend Declare Function SetWindowLongW Lib "USER32.DLL" Alias "SetWindowLongW" (ByVal hwnd As Integer, ByVal attr As Integer, ByVal lVal As BExWinAPI.SubClassProcDelegate) As Integer
        ''' <summary>
        ''' These pointer variants take a raw address and are used to put back a procedure saved
        ''' earlier, where the delegate variants above install a managed callback; the A and W
        ''' aliases pick the ANSI or Unicode entry point.
        ''' </summary>
        Friend Declare Function SetWindowLongFromPointer Lib "USER32.DLL" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal attr As Integer, ByVal lVal As Integer) As Integer
        Friend Declare Function SetWindowLongFromPointerW Lib "USER32.DLL" Alias "SetWindowLongW" (ByVal hwnd As Integer, ByVal attr As Integer, ByVal lVal As Integer) As Integer
        Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Public Declare Function SetActiveWindow Lib "user32.dll" (ByVal hwnd As Int32) As Boolean

        ''' <summary>
        ''' Uses the same preallocated-buffer rule as GetClassName32, and the text is copied into
        ''' the passed string.
        ''' </summary>
        Friend Declare Function GetWindowText Lib "USER32" Alias "GetWindowTextA" (ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nmaxCount As Integer) As Integer
        Friend Declare Function GetParent Lib "USER32" (ByVal hWnd As IntPtr) As IntPtr

        Private Sub New()
        End Sub

    End Class
