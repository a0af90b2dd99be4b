' Hosts a BExDataGridComboButton inside a DataGrid column so that a cell can be edited by picking
' or typing a value. Edit lays the combo over the cell and loads the cell's text. Commit or Abort
' hides it again, and Commit turns the combo text into the cell value, using BExHelpWindows for
' value help and adding any new text to the combo's DataTable. Picking a planning function or
' sequence marker commits at once, then fetches that object's variables through RSR_NET_INTERFACE
' and adds them to the same list. pInEdit, set by Edit and cleared by EndEdit, decides whether
' Commit writes anything, and Paint stores the CurrencyManager that the selection handler later
' commits through.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Drawing
Imports dramevel.bi.et.analyzer.api.variables
Imports System.Xml.Serialization
Imports System.Xml
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.BExOpenSaveServices

Friend NotInheritable Class BExDataGridComboButtonStyle
    Inherits DataGridColumnStyle

    ''' <summary>
    ''' Horizontal inset in pixels. Edit shrinks the combo by this much on each side, and
    ''' GetPreferredSize adds it on each side.
    ''' </summary>
    Private pXMargin As Integer = 2
    ''' <summary>
    ''' Vertical inset. Edit moves the combo down by this and takes it off the height, PaintText
    ''' shifts text down by the same amount, and both height methods add it.
    ''' </summary>
    Private pYMargin As Integer = 1
    Private WithEvents pCombo As BExDataGridComboButton
    Private pDisplayMember As String
    Private pValueMember As String
    ''' <summary>
    ''' Text that RollBack puts back. Edit sets it right after clearing the combo.
    ''' </summary>
    Private pOldVal As String = String.Empty
    ''' <summary>
    ''' True from the end of Edit until EndEdit. While it is False, Commit only hides the combo and
    ''' returns True without writing.
    ''' </summary>
    Private pInEdit As Boolean = False
    ''' <summary>
    ''' Last source seen by Paint. The selection handler commits through it, so a cell must have
    ''' been painted before a selection arrives.
    ''' </summary>
    Private pCurrencyManager As CurrencyManager
    Private pDataGrid As DataGrid
    ''' <summary>
    ''' Set by the selection handler just before it calls Commit, whose marker branch reads ObjKey
    ''' from it.
    ''' </summary>
    Private pSelectedObject As OSObjectInformation

    ''' <summary>
    ''' Restores the combo text, hides the combo and clears pInEdit, so no value reaches the data
    ''' source.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal iRowNum As Integer)
        RollBack()
        HideComboBox()
        EndEdit()
    End Sub

    Protected Overrides Function Commit(ByVal iDataSource As System.Windows.Forms.CurrencyManager, ByVal iRowNum As Integer) As Boolean
        Dim lInstantText As String
        Dim lValue As Object = Nothing
        ' The combo is hidden before the pInEdit check, so it disappears even when nothing was
        ' being edited.
        HideComboBox()
        If Not pInEdit Then Return True
        Try

            lInstantText = pCombo.text


            ' A marker text stands for the object chosen in the selection handler, so its key is
            ' written instead of the marker. If pSelectedObject is Nothing, the exception is
            ' swallowed and lValue stays Nothing. The write below then raises
            ' NullReferenceException, which the outer Catch traces.
            If (lInstantText = "<PLANNING_FUNCTION>") Or _
                (lInstantText = "<PLANNING_SEQUENCE>") Then
                Try
                    lValue = pSelectedObject.ObjKey
                    ' Text equal to the column's NullText is stored as DBNull rather than as that
                    ' text.
                    If NullText.Equals(lValue) Then
                        lValue = Convert.DBNull
                    End If
                    SetColumnValueAtRow(iDataSource, iRowNum, lValue)
                Catch nre As NullReferenceException
                End Try
            ElseIf lInstantText.StartsWith("<VALUE_HELP>") Then
                ' Value help opens only when the row's IOBJNM is non-empty. Otherwise the marker
                ' text itself becomes the value. The cast assumes the grid is bound through a
                ' DataView, and any other list throws into the outer Catch.
                If (CType(iDataSource.List, Data.DataView)(iRowNum).Item("IOBJNM").ToString) <> "" Then
                    Try
                        ' Element 0 of the returned array, the chosen key, is taken as the value.
                        ' An empty array gives an empty value instead.
                        lInstantText = (BExHelpWindows.ValueHelp(CType(iDataSource.List, Data.DataView)(iRowNum).Item("IOBJNM").ToString, True, False)(0))
                    Catch ex As IndexOutOfRangeException
                        lInstantText = ""
                    End Try
                End If
                lValue = lInstantText
                If NullText.Equals(lValue) Then
                    lValue = Convert.DBNull
                End If
                ' New texts are appended to the combo's own table so they can be picked again, and
                ' ContainsName keeps each Name to a single row.
                Dim lmydt As DataTable = CType(Me.pCombo.DataSource, DataTable)
                If Not ContainsName(lmydt, lInstantText) Then
                    Dim newRow As DataRow = lmydt.NewRow
                    newRow("Name") = lInstantText
                    newRow("Text") = lInstantText
                    lmydt.Rows.Add(newRow)
                End If
            Else
                ' Typed or picked text other than a marker is taken as it stands.
                lValue = lInstantText
                If NullText.Equals(lValue) Then
                    lValue = Convert.DBNull
                End If
                Dim lmydt As DataTable = CType(Me.pCombo.DataSource, DataTable)

                If Not ContainsName(lmydt, lInstantText) Then
                    Dim newRow As DataRow = lmydt.NewRow
                    newRow("Name") = lInstantText
                    newRow("Text") = lInstantText
                    lmydt.Rows.Add(newRow)
                End If
            End If

            ' Every branch writes the value here as a string, except a DBNull, which is
            ' written as is.
            If lValue Is Convert.DBNull Then
                SetColumnValueAtRow(iDataSource, iRowNum, lValue)
            Else
                SetColumnValueAtRow(iDataSource, iRowNum, lValue.ToString)
            End If

        Catch ex As Exception
            ' A failure is only traced. EndEdit still runs and Commit still reports success, so
            ' the grid leaves edit mode either way.
            Trace.WriteLine("DataGridComboBox.Commit: " + ex.Message)
        End Try
        EndEdit()
        Return True

    End Function

    ''' <summary>
    ''' The table needs Name and Text columns, because Commit and the variable loader fill those.
    ''' The combo stays hidden until Edit places it, and pDataGrid is kept for its CurrentRowIndex
    ''' in the selection handler.
    ''' </summary>
    Public Sub New(ByRef iDataSource As DataTable, ByVal iDisplayMember As String, _
        ByVal iValueMember As String, ByVal iDataGrid As DataGrid)
        MyBase.New()

        pCombo = New BExDataGridComboButton
        pDisplayMember = iDisplayMember
        pValueMember = iValueMember
        pCombo.Visible = False
        pCombo.DataSource = iDataSource
        pCombo.DisplayMember = pDisplayMember
        pDataGrid = iDataGrid
        pCombo.ValueMember = pValueMember
    End Sub

    ''' <summary>
    ''' Hides the combo without committing and without clearing pInEdit.
    ''' </summary>
    Protected Overrides Sub ConcedeFocus()
        pCombo.Visible = False
    End Sub

    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' A solid grid line takes one pixel, which GetPreferredSize adds to the width.
            If DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    Protected Overrides Sub Edit(ByVal iSource As CurrencyManager, ByVal iRownum As Integer, ByVal iBounds As Rectangle, ByVal iReadOnly As Boolean, ByVal iInstantText As String, ByVal iCellIsVisible As Boolean)
        ' Example: a visible cell at (10,20) sized 100x18 gives a combo at (12,21) sized 96x17,
        ' using the 2 and 1 pixel margins.
        Dim lOriginalBounds As Rectangle = iBounds
        pCombo.text = String.Empty
        pOldVal = pCombo.text
        If iCellIsVisible Then
            iBounds.Offset(pXMargin, pYMargin)
            iBounds.Width = iBounds.Width - pXMargin * 2
            iBounds.Height = iBounds.Height - pYMargin
            pCombo.Bounds = iBounds
            pCombo.Visible = True
        Else
            ' A cell that is not visible still gets the combo moved onto it, but the combo stays
            ' hidden.
            pCombo.Bounds = lOriginalBounds
            pCombo.Visible = False
        End If
        pCombo.text = GetText(GetColumnValueAtRow(iSource, iRownum))
        Try
            ' Selecting by the same text lets the list mark the matching value. A
            ' NullReferenceException here is only traced.
            pCombo.SelectedValue = GetText(GetColumnValueAtRow(iSource, iRownum))
        Catch nre As NullReferenceException
            Trace.WriteLine("BExDataGridComboButton.Edit: " + nre.Message + vbLf + nre.StackTrace)
        End Try

        ' Non-null instant text means editing began with a keystroke. That text replaces the
        ' combo text, and the caret goes to the end instead of selecting everything.
        If iInstantText IsNot Nothing Then
            pCombo.text = iInstantText
        End If

        pCombo.RightToLeft = DataGridTableStyle.DataGrid.RightToLeft
        pCombo.Focus()
        If iInstantText Is Nothing Then
            pCombo.SelectAll()
        Else
            Dim lPosition As Integer = pCombo.text.Length
            pCombo.Select(lPosition, 0)
        End If

        If pCombo.Visible Then
            ' Repaints the grid area under the combo.
            DataGridTableStyle.DataGrid.Invalidate(lOriginalBounds)
        End If
        ' Set last, so Commit writes only after the combo has been placed and filled.
        pInEdit = True

    End Sub

    ''' <summary>
    ''' Clears the edit flag and asks for the column to be redrawn, so the committed or restored
    ''' value gets painted.
    ''' </summary>
    Private Sub EndEdit()

        pInEdit = False
        Invalidate()

    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        ' The smallest row height is the combo's preferred height plus the top margin.
        Return pCombo.PreferredHeight + pYMargin
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal iG As Graphics, ByVal iValue As Object) As Integer
        Dim lPos As Integer = 0
        Dim lCount As Integer = 0
        Dim lText As String = GetText(iValue)
        ' Counts the literal four-character sequence r, two backslashes, n, searching from index
        ' 1, so a match at index 0 is not counted. The final miss also increments the count, so no
        ' match gives one font line and one match gives two, each plus pYMargin.
        Do
            Do Until lPos = -1
                lPos = lText.IndexOf("r\\n", lPos + 1)
                lCount += 1
            Loop
            Exit Do
        Loop
        Return lCount * DataGridTableStyle.DataGrid.Font.Height + pYMargin

    End Function

    Protected Overrides Function GetPreferredSize(ByVal iG As Graphics, ByVal iValue As Object) As Size
        ' Example: a string measuring 40.3 by 13.2 rounds up to 41 by 14, and with solid grid
        ' lines it becomes 46 by 15.
        Dim lSize As Size = Size.Ceiling(iG.MeasureString(GetText(iValue), DataGridTableStyle.DataGrid.Font))
        lSize.Width += pXMargin * 2 + DataGridTableGridLineWidth
        lSize.Height += pYMargin
        Return lSize
    End Function

    Private Function GetText(ByVal iValue As Object) As String
        ' DBNull shows as the column's NullText and Nothing as an empty string. Commit reverses
        ' the first case by turning NullText back into DBNull.
        If iValue Is DBNull.Value Then
            Return NullText
        ElseIf iValue IsNot Nothing Then
            Return iValue.ToString
        End If
        Return String.Empty
    End Function

    Private Sub HideComboBox()

        ' Focus goes back to the grid before the combo is hidden, so keystrokes keep reaching the
        ' grid.
        If pCombo.Focused Then
            DataGridTableStyle.DataGrid.Focus()
        End If
        pCombo.Visible = False

    End Sub

    Protected Overrides Sub Paint(ByVal iG As Graphics, ByVal iBounds As Rectangle, ByVal iSource As CurrencyManager, ByVal iRowNum As Integer)
        ' Each Paint overload records the source for the selection handler. This one draws left to
        ' right.
        pCurrencyManager = iSource
        Paint(iG, iBounds, iSource, iRowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal iG As Graphics, ByVal iBounds As Rectangle, ByVal iSource As CurrencyManager, ByVal iRowNum As Integer, ByVal iAlignToRight As Boolean)

        Dim lText As String = GetText(GetColumnValueAtRow(iSource, iRowNum))
        pCurrencyManager = iSource
        PaintText(iG, iBounds, lText, iAlignToRight)

    End Sub

    ''' <summary>
    ''' Draws with the caller's brushes instead of brushes built from the table style.
    ''' </summary>
    Protected Overloads Sub Paint(ByVal ig As Graphics, ByVal iBounds As Rectangle, ByVal iSource As CurrencyManager, ByVal iRowNum As Integer, ByVal iBackBrush As Brush, ByVal iForeBrush As Brush, ByVal iAlignToRight As Boolean)

        Dim lLineText As String = GetText(GetColumnValueAtRow(iSource, iRowNum))
        pCurrencyManager = iSource
        PaintText(ig, iBounds, lLineText, iBackBrush, iForeBrush, iAlignToRight)

    End Sub

    Private Overloads Sub PaintText(ByVal iG As Graphics, ByVal iBounds As Rectangle, _
       ByVal iText As String, ByVal iAlignToRight As Boolean)
        ' These brushes are built from the table style colors, are owned here and are disposed
        ' after drawing.
        Dim lDefaultBackBrush As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim lDefaultForeBrush As Brush = New SolidBrush(DataGridTableStyle.ForeColor)

        PaintText(iG, iBounds, iText, lDefaultBackBrush, lDefaultForeBrush, iAlignToRight)

        If lDefaultBackBrush IsNot Nothing Then
            lDefaultBackBrush.Dispose()
        End If

        If lDefaultForeBrush IsNot Nothing Then
            lDefaultForeBrush.Dispose()
        End If


    End Sub

    Private Overloads Sub PaintText(ByVal iG As Graphics, ByVal iTextBounds As Rectangle, _
    ByVal iText As String, ByVal iBackBrush As Brush, ByVal iForeBrush As Brush, _
    ByVal iAlignToRight As Boolean)

        Dim lTextBounds As Rectangle = iTextBounds
        Dim lLayout As RectangleF = lTextBounds
        Dim lFormat As New StringFormat


        If iAlignToRight Then
            lFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        ' The column's Alignment maps onto the StringFormat. The right-to-left flag is set first
        ' and survives the Or below.
        Select Case Alignment
            Case HorizontalAlignment.Left
                lFormat.Alignment = StringAlignment.Near
                Exit Select
            Case HorizontalAlignment.Right
                lFormat.Alignment = StringAlignment.Far
                Exit Select
            Case HorizontalAlignment.Center
                lFormat.Alignment = StringAlignment.Center
                Exit Select
        End Select

        ' NoWrap keeps each cell's text on a single line.
        lFormat.FormatFlags = lFormat.FormatFlags Or StringFormatFlags.NoWrap

        ' The whole cell is filled before the text box moves down by pYMargin, so the background
        ' also covers the margin.
        iG.FillRectangle(iBackBrush, lTextBounds)
        lTextBounds.Offset(0, pYMargin)
        lTextBounds.Height = lTextBounds.Height - pYMargin
        lLayout = lTextBounds
        iG.DrawString(iText, DataGridTableStyle.DataGrid.Font, iForeBrush, lLayout, lFormat)
        lFormat.Dispose()

    End Sub

    Private Sub RollBack()

        pCombo.text = pOldVal

    End Sub

    Private Function ContainsName(ByVal iTable As DataTable, ByVal iName As String) As Boolean
        ' A linear scan that compares the Name column as text, exact and case-sensitive. An empty
        ' table returns False.
        For Each lRow As DataRow In iTable.Rows
            If lRow("Name").ToString = iName Then Return True
        Next
        Return False
    End Function

    Protected Overrides Sub SetDataGridInColumn(ByVal iValue As DataGrid)
        MyBase.SetDataGridInColumn(iValue)
        ' The combo is a child control of the grid it overlays. When the grid changes, the combo
        ' is removed from its old parent, and it is added to any non-null new grid.
        If pCombo.Parent IsNot iValue Then
            If pCombo.Parent IsNot Nothing Then
                pCombo.Parent.Controls.Remove(pCombo)
            End If
        End If
        If iValue IsNot Nothing Then
            iValue.Controls.Add(pCombo)
        End If

    End Sub

    Protected Overrides Sub UpdateUI(ByVal iSource As CurrencyManager, ByVal iRowNum As Integer, ByVal iInstantText As String)
        ' No UI update happens here. The call is only traced.
        Trace.WriteLine("DataGridComobBoxColumn.UpdateUI")

    End Sub

    Private Sub pCombo_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pCombo.SelectionChangeCommitted

        ' Only the two marker entries act here, and other selections wait for the normal Commit.
        ' The chosen object is stored before Commit because Commit's marker branch reads it, and
        ' the row written is the grid's current row. Variables are fetched only for a non-empty
        ' key, and a missing selection ends in a swallowed NullReferenceException.
        If pCombo.Text = "<PLANNING_FUNCTION>" Then
            Try
                pSelectedObject = BExHelpWindows.OpenPlanningFunction.SelectedObjectInfo
                Commit(pCurrencyManager, pDataGrid.CurrentRowIndex)
                If (pSelectedObject.ObjKey <> "") Then
                    UpdateVariablesForPlanningFunction(pSelectedObject.ObjKey)
                End If
            Catch nre As NullReferenceException
            End Try
        ElseIf pCombo.Text = "<PLANNING_SEQUENCE>" Then
            Try
                pSelectedObject = BExHelpWindows.OpenPlanningSequence.SelectedObjectInfo
                Commit(pCurrencyManager, pDataGrid.CurrentRowIndex)
                If (pSelectedObject.ObjKey <> "") Then
                    UpdateVariablesForPlanningFunction(pSelectedObject.ObjKey)
                End If
            Catch nre As NullReferenceException
            End Try
        End If
    End Sub


    Private Sub UpdateVariablesForPlanningFunction(ByVal iPlanningFunctionName As String)
        ' Asks the backend for the variables of the named planning function and adds each variable
        ' name to the combo list.
        Dim mParameter As BExParameter = New BExParameter
        Dim mResult As String = ""
        Dim mByteResultStruct(0) As Byte
        Dim mBicsResultStruct As BICS_PROV_T_MESSAGE = New BICS_PROV_T_MESSAGE
        Dim mDoc As XmlDocument = New XmlDocument
        Dim mXmlNodeList As XmlNodeList
        Dim mPageXml As String
        Dim mReader As XmlTextReader
        Dim mSerializer As XmlSerializer
        Dim mVarContainer As BExDeSer_Page = New BExDeSer_Page
        ' The command, the application and the object name travel as BExParameter entries, sent as
        ' a single string.
        mParameter.Add("CMD", "GET_PF_VARIABLES")
        mParameter.Add("APPLICATION", "SERVICES")
        mParameter.Add("PLANNING_FUNCTION_NAME", iPlanningFunctionName)
        ' Call NetInterface of RSR through RSR_XLS_Addin
        Try
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(mParameter.ToString, mResult, mByteResultStruct, mBicsResultStruct, BExApplication.StatisticInfo)
            ' An empty reply leaves the list unchanged.
            If mResult = "" Then Exit Sub
            mDoc.LoadXml(mResult)
            ' Only the first PAGE element is deserialized. Without one, mVarContainer stays the
            ' new instance made above.
            mXmlNodeList = mDoc.GetElementsByTagName("PAGE")
            If mXmlNodeList.Count > 0 Then
                mPageXml = mXmlNodeList.Item(0).OuterXml
                mReader = New XmlTextReader(mPageXml, XmlNodeType.Element, Nothing)
                mSerializer = New XmlSerializer(mVarContainer.GetType)
                mVarContainer = CType(mSerializer.Deserialize(mReader), BExDeSer_Page)
            End If
            ' do we have variables
            For Each iVar As BExDeSer_VariableDefinition In mVarContainer.VariableContainer.Definitions
                ' Acts on values that have been retrieved and deserialized
                'add in combo
                ' A variable already in the list is skipped, and the next one is checked.
                ' The array fills the columns in table order, which assumes Name and Text are
                ' the first two columns.
                If Not ContainsName(CType(Me.pCombo.DataSource, DataTable), iVar.VNAM) Then
                    CType(Me.pCombo.DataSource, DataTable).Rows.Add(New Object() {iVar.VNAM, iVar.VNAM})
                End If

            Next
        Catch ex As Exception
            ' Any failure, including XML parsing and deserialization errors, is rethrown wrapped,
            ' with the original as the inner exception. The selection handler catches only
            ' NullReferenceException, so this exception passes on to its caller.
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

End Class
