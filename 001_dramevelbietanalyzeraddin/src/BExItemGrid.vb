' Grid item on an Excel worksheet: it keeps its display options and handles its rendering,
' coordinate and refresh tasks. Most properties expose private flags. GetItemCoordinates turns
' sheet-relative positions into model positions through the clip area once the server state exists
' and the variables are submitted. AfterAutoFit runs on the application's AfterAutofit event. It
' sets the first window's zoom to 100, rebuilds the clip area buffer, draws the scroll arrows and
' hierarchy shapes, then puts the zoom back. pGridClipArea is the shared state behind coordinates,
' item range, print area and drawing, and these methods use it without a null check.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

<CLSCompliant(False)>
Partial Public Class BExItemGrid
    Inherits BExExcelItem

#Region " Constants "
    ''' <summary>
    ''' Command identifiers for the sort actions. Key, text and attribute variants each come in
    ''' ascending and descending form, and value sorting has both directions too.
    ''' </summary>
    Private Const cCmdSortAttributeKeyAscending As String = "SortAttributeKeyAscending"
    Private Const cCmdSortAttributeTextAscending As String = "SortAttributeTextAscending"
    Private Const cCmdSortAttributeKeyDescending As String = "SortAttributeKeyDescending"
    Private Const cCmdSortAttributeTextDescending As String = "SortAttributeTextDescending"
    Private Const cCmdSortKeyAscending As String = "SortKeyAscending"
    Private Const cCmdSortTextAscending As String = "SortTextAscending"
    Private Const cCmdSortKeyDescending As String = "SortKeyDescending"
    Private Const cCmdSortTextDescending As String = "SortTextDescending"
    Private Const cCmdSortValueAscending As String = "SortValueAscending"
    Private Const cCmdSortValueDescending As String = "SortValueDescending"
    Private Const cIconDocumentIcon As String = "Document.bmp"
    Private Const cShiftNumber As Integer = 1
    ''' <summary>
    ''' Each function prefix includes the opening parenthesis, so it stands for the start of a call
    ''' rather than the bare function name.
    ''' </summary>
    Private Const cGetData As String = "BExGetData("
    Private Const cSetData As String = "BExSetData("
    Private Const cHierTextPrefixExpanded As String = "-"
    Private Const cHierTextPrefixCollapsed As String = "+"
    Private Const cIndentSizeExcel2003 As Integer = 9
    Private Const cMaxSelectionRows As Integer = 50000
#End Region

#Region " Member Variables "
    Private pAutoFit As Boolean
    Private pCharts As System.Collections.IList
    Private WithEvents pDragAndDropProcessor As BExDragAndDropProcessor
    Private pFormat As Boolean
    Private pFormula As Boolean
    Private pReferenceKeys As Boolean
    Private pDisplaySortIcons As Boolean
    Private pDisplayHierarchyIcons As Boolean
    Private pDisplayHierarchyTextPrefixes As Boolean
    Private pDoNotDeleteNumberFormat As Boolean
    Private pHighlightStructureMembers As Boolean
    Private pNavigation As Boolean
    Private pProtection As Boolean
    ''' <summary>
    ''' The address of the range in previous step
    ''' </summary>
    ''' <remarks></remarks>
    Private pOldRangeAddress As String

    Private pAdjustPrintArea As Boolean
    Private pInputRanges As ArrayList
    Private pIsToBeDeleted As Boolean

    '
    ' requires change log feature : 
    ' used to track change log feature
    Private WithEvents pChangeLog As BExChangeLog
    Private pSuppressNewLines As Boolean
    Private pShowCommentsAsExcelComments As Boolean
    Private pNewLinesDrawn As Boolean
    Private pNewLinesReported As Boolean
    Private pCompleteDrillOnConvertToFormula As Boolean
    Private pCurrentlyConvertingToFormula As Boolean

    ''' <summary>
    ''' Clip area that links the visible sheet range to the result model; coordinate mapping, item
    ''' range, print area and scroll arrow drawing all read from it.
    ''' </summary>
    Private pGridClipArea As IBExGridClipArea

    ''' <summary>
    ''' List of comments
    ''' </summary>
    ''' <remarks></remarks>
    Private pComments As String

    ''' <summary>
    ''' Similar to BarPivotInteractive tag. This tag decides whetehr sort icon cells should have the grid formats or not
    ''' </summary>
    ''' <remarks></remarks>
    Private pCellContainsSortIconArray As Array
    Private pCellContainsHierIconArray As Array
    Private pCellContainsIconYSize As Integer

    ''' <summary>
    ''' checks if a formula contains only names or also cells/ranges/offset/match index..etc
    ''' </summary>
    ''' <remarks></remarks>
    Private pPartialFormula As Integer

    Private pNewFormats As ArrayList
#End Region


    ''' <summary>
    ''' Hidden first column or first row forces False whatever pAutoFit holds; a
    ''' NullReferenceException while reading the range, as when Range is Nothing, also yields False.
    ''' </summary>
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Try
                ' check if first column and/or first row is hidden
                If Me.Range.Columns(1).hidden = True Then Return False
                If Me.Range.Rows(1).hidden = True Then Return False
                ' if not - return the value of pAutoFit 
                Return Me.pAutoFit
            Catch nre As NullReferenceException
                Return False
            End Try
        End Get
    End Property

    Friend ReadOnly Property Charts() As System.Collections.IList
        Get
            Return pCharts
        End Get
    End Property

    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            ' The template name comes from the shared image list's entry for the item image, not
            ' from cIconDocumentIcon.
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.skItem)
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayFormats() As Boolean
        Get
            Return Me.pFormat
        End Get
    End Property

    Friend ReadOnly Property DisplayHierarchyIcons() As Boolean
        Get
            Return pDisplayHierarchyIcons
        End Get
    End Property

    Friend ReadOnly Property DisplayHierarchyTextPrefixes() As Boolean
        Get
            Return pDisplayHierarchyTextPrefixes
        End Get
    End Property

    Friend ReadOnly Property DisplaySortIcons() As Boolean
        Get
            Return pDisplaySortIcons
        End Get
    End Property

    Public Property DoNotDeleteNumberFormat() As Boolean
        Get
            Return Me.pDoNotDeleteNumberFormat
        End Get
        Set(ByVal Value As Boolean)
            Me.pDoNotDeleteNumberFormat = Value
        End Set
    End Property

    Public Property HighlightStructureMembers() As Boolean
        Get
            Return Me.pHighlightStructureMembers
        End Get
        Set(ByVal Value As Boolean)
            Me.pHighlightStructureMembers = Value
        End Set
    End Property

    Public ReadOnly Property Format() As Boolean
        Get
            Return pFormat
        End Get
    End Property

    Friend ReadOnly Property Formula() As Boolean
        Get
            Return pFormula
        End Get
    End Property

    Friend ReadOnly Property ReferenceKeys() As Boolean
        Get
            Return Me.pReferenceKeys
        End Get
    End Property

    ''' <summary>
    ''' Returns zero-based coordinates inside the item. These are the plain range coordinates unless
    ''' every precondition for a model lookup holds.
    ''' </summary>
    Public Overrides Function GetItemCoordinates(ByVal iRangeX As Integer, ByVal iRangeY As Integer) As Point
        'DOCU :coordinates ranging from 0
        Dim iResult As Point
        Dim iResultDotNet As Drawing.Point
        Dim iResultDotNet2 As Drawing.Point


        ' The local result is computed first so that every early exit below can return it
        ' unchanged.
        iResultDotNet2 = GetCoordinatesInItemRange(iRangeX, iRangeY, False)

        ' Exits happen in this order: no server state, no data provider, variables not yet
        ' submitted, or a failed buffer recalculation. In each case no model mapping is attempted.
        If Not Application.ServerStateExists Then
            Return iResultDotNet2
        End If

        If (Not DataProvider Is Nothing) Then
            If Not DataProvider.VariableContainer.Submitted Then
                Return iResultDotNet2
            End If
        Else
            Return iResultDotNet2
        End If



        If Not pGridClipArea.RecalcBuffer(False) Then
            Return iResultDotNet2
        End If

        ' The clip area works one-based, so the value is shifted up before the lookup and down
        ' after it. For example, local (0,0) is passed as (1,1), and a model answer of (5,3) comes
        ' back as (4,2).
        iResultDotNet = pGridClipArea.GetCoordinatesInModel(iResultDotNet2.X + 1, iResultDotNet2.Y + 1)
        iResult.X = iResultDotNet.X - 1
        iResult.Y = iResultDotNet.Y - 1

        Return iResult
    End Function

    Friend ReadOnly Property Navigation() As Boolean
        Get
            Return pNavigation
        End Get
    End Property

    Private Property NewLinesReported() As Boolean
        Get
            Return Me.pNewLinesReported
        End Get
        Set(ByVal Value As Boolean)
            Me.pNewLinesReported = Value
        End Set
    End Property

    Protected ReadOnly Property OldRange() As Object
        Get
            Try
                ' The previous address is resolved on this item's own worksheet by name; any
                ' COMException from the lookup makes the property return Nothing.
                Return Me.Range(CType(Me.Worksheet.Name, String), Me.pOldRangeAddress)
            Catch ex As COMException
                Return Nothing
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            ' Entries are gathered in an untyped list, and order of insertion is the order
            ' returned.
            Dim iResult As New ArrayList

            iResult.Add(BExItemContextMenu.BExEntries.Back)

            iResult.Add(BExItemContextMenu.BExEntries.BackToStart)

            iResult.Add(BExItemContextMenu.BExEntries.Properties)
            iResult.Add(BExItemContextMenu.BExEntries.Properties)
            iResult.Add(BExItemContextMenu.BExEntries.CheckValue)
            iResult.Add(BExItemContextMenu.BExEntries.CurrencyConversion)
            iResult.Add(BExItemContextMenu.BExEntries.DrillDown)
            iResult.Add(BExItemContextMenu.BExEntries.Exchange)
            iResult.Add(BExItemContextMenu.BExEntries.FilterAndDrillDown)
            iResult.Add(BExItemContextMenu.BExEntries.KeepFilter)
            iResult.Add(BExItemContextMenu.BExEntries.KeepFilterOnAxis)
            iResult.Add(BExItemContextMenu.BExEntries.QueryProperties)
            iResult.Add(BExItemContextMenu.BExEntries.RemoveDrillDown)
            iResult.Add(BExItemContextMenu.BExEntries.RemoveFilter)
            iResult.Add(BExItemContextMenu.BExEntries.SelectFilterValue)
            iResult.Add(BExItemContextMenu.BExEntries.SortEnhanced)
            iResult.Add(BExItemContextMenu.BExEntries.SortSimple)
            iResult.Add(BExItemContextMenu.BExEntries.SubmitValues)
            iResult.Add(BExItemContextMenu.BExEntries.SwapAxes)

            ' ToArray with an element type is needed because ArrayList holds Objects and the
            ' property must return a typed enum array.
            Return CType(iResult.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
        End Get
    End Property

    ''' <summary>
    ''' Address of the header block, from the item's top-left cell to the grid's first data cell. It
    ''' is an empty string when Range is Nothing, when there is no result, or when the COM call
    ''' fails.
    ''' </summary>
    Private ReadOnly Property PrintTitle() As String
        Get
            Dim iResult As String = ""
            Dim iTempRangeObject As Object
            Dim iTopLeftCell As Point

            If Not Me.Range Is Nothing Then
                ' if resultset is null then set the title as ""
                If Me.DataProvider.Result Is Nothing Then Return iResult

                ' FirstDataCell.Y is used as the row and X as the column in Cells(row, column).
                ' With the item at A1 and a first data cell of X=3, Y=2, the address is $A$1:$C$2.
                iTopLeftCell = Me.DataProvider.Result.Grid.FirstDataCell
                Try

                    ''copies a range cell to the right corner of original range cell
                    iTempRangeObject = Me.Worksheet.Range(Me.Range.Cells(1, 1), Me.Range.Cells(iTopLeftCell.Y, iTopLeftCell.X))
                    iResult = CType(iTempRangeObject.address(), String)
                Catch exc As COMException
                    ' the range of the first value row could not be determined. 
                    ' this is a known problem.
                End Try
            End If
            Return iResult
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            ' A new properties form bound to this item is created on each read.
            Return New BExItemGridProperties(Me)
        End Get
    End Property

    Friend ReadOnly Property Protection() As Boolean
        Get
            Return Me.pProtection
        End Get
    End Property

    Public Property SuppressNewLines() As Boolean
        Get
            Return Me.pSuppressNewLines
        End Get
        Set(ByVal Value As Boolean)
            Me.pSuppressNewLines = Value
        End Set
    End Property

    Public Property ShowCommentsAsExcelComments() As Boolean
        Get
            Return Me.pShowCommentsAsExcelComments
        End Get
        Set(ByVal Value As Boolean)
            Me.pShowCommentsAsExcelComments = Value
        End Set
    End Property

    Friend ReadOnly Property ClipArea() As IBExGridClipArea
        Get
            Return Me.pGridClipArea
        End Get
    End Property

    Protected Overrides ReadOnly Property SupportsDragAndDrop() As Boolean
        Get
            Return True
        End Get
    End Property

#Region " Navigation "
    Private Sub AdjustItemRange()
        ' The item's stored address follows whatever range the clip area currently covers.
        Me.RangeAddress = pGridClipArea.ItemRange.Address
    End Sub

    ''' <summary>
    ''' The page setup changes only when pAdjustPrintArea is set. Null references and COM errors
    ''' leave the page setup as far as it got, and any other exception is rethrown wrapped as
    ''' "CriticalProgramError".
    ''' </summary>
    Private Sub AdjustPrintArea(ByVal iSheet As Object)
        Try
            Dim iSheetPageSetup As Object = iSheet.PageSetup

            If Me.pAdjustPrintArea Then
                'Only edit the print area if the print selection option in the Properties dialog-> Other
                'is set to Whole Result Set.
                iSheetPageSetup.PrintArea = pGridClipArea.DataRange.Address()
                iSheetPageSetup.PrintTitleRows = Me.PrintTitle()
                iSheetPageSetup.PrintTitleColumns = Me.PrintTitle()
            End If
        Catch nre As NullReferenceException
            ' known problem, silently ignore
        Catch exc As COMException
            ' known problem, silently ignore
        Catch exc As Exception
            Throw New Exception("CriticalProgramError", exc)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only in Analyzer mode, with a data provider and request present and the variables
    ''' submitted.
    ''' </summary>
    Private Sub AfterAutoFit() Handles oBExApplication.AfterAutofit

        If Application.Properties.ApplicationMode <> BExApplicationProperties.BExApplicationMode.Analyzer Then
            Return
        End If

        If DataProvider Is Nothing Then
            Return
        End If

        If DataProvider.Request Is Nothing Then
            Return
        Else
            ' An invalid request state stops rendering, except while the clip area is scrolling.
            If pGridClipArea.isCurrentlyScrolling = False AndAlso DataProvider.Request.State.Invalid Then
                Return
            End If
        End If

        If Not DataProvider.VariableContainer.Submitted Then
            Return
        End If

        ' Starting at 100 means the restore step at the end is skipped if the zoom cannot be read
        ' or set.
        Dim iOriginalZoom As Long = 100

        Try
            'Switch to current workbook (This is important for output that is not rendered via CapControl)
            Worksheet.activate()
            iOriginalZoom = CType(BExConnect.ExcelApplication.Windows(1).Zoom, Long)
            If iOriginalZoom <> 100 Then
                BExConnect.ExcelApplication.Windows(1).Zoom = 100
            End If
        Catch exc As Exception
            iOriginalZoom = 100
        End Try
        Try
            ' RecalcBuffer(False) gates all drawing; when it returns False, neither scroll arrows
            ' nor hierarchy shapes are drawn.
            If pGridClipArea.RecalcBuffer(False) Then
                'Draw the xplus/yplus arrows if necessary
                If pGridClipArea.isScrollbarVisible Then
                    pGridClipArea.RenderScrollBar()
                End If

                RenderHierarchyShapes()
            End If
        Catch afp As BExShape.FailedToAddPicture
            Trace.WriteLine("BExItem.Render: " & Me.Name & " -- " & afp.StackTrace)
            Application.Messages.AddRenderMessage(Me.Name & ": " & afp.Message, BExMessage.MessageType.Failure, "ITEM", "", "", False, "", "", "", "")
        Catch exc As COMException
            ' known problems, ignore
            Trace.WriteLine("BExItem.Render: " & Me.Name & " -- " & exc.StackTrace)
            Application.Messages.AddRenderMessage(Me.Name & ": " & exc.Message, BExMessage.MessageType.Failure, "ITEM", "", "", False, "", "", "", "")
        End Try

        ' The saved zoom is written back only if it differed from 100, and a failure here is
        ' ignored.
        If iOriginalZoom <> 100 Then
            Try
                BExConnect.ExcelApplication.Windows(1).Zoom = iOriginalZoom
            Catch exc As Exception
                ' error when setting zoom level. ignore this error
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs the user macro named in the ExitMacroOnRefresh property in this workbook, passing the
    ''' data provider name, the item range and the item name. Nothing runs without a data provider
    ''' or with a blank macro name, and the user setting DoNotRunExitMacros turns the call into a
    ''' trace line only.
    ''' </summary>
    Private Sub CallExitSAPBEXonrefresh()

        Dim pExitMacroOnRefresh As String = ""
        Dim pWorkbookName As String = ""

        'exit following if dataprovider IS null 
        If DataProvider Is Nothing Then
            Exit Sub
        End If

        pExitMacroOnRefresh = Trim(Application.Properties.ExitMacroOnRefresh)
        Try
            If pExitMacroOnRefresh <> "" Then
                If BExUserSettings.DoNotRunExitMacros Then
                    System.Diagnostics.Trace.WriteLine("Not Calling Macro " & pExitMacroOnRefresh _
                     & " in Workbook " & Application.Workbook.Name _
                     & " with DP " & Me.DataProvider.Name & " in Range " & Me.Range.ToString _
                     & " for name " & Me.Name.ToString)
                Else
                    pWorkbookName = CType(Application.Workbook.Name, String)
                    ' The workbook name sits inside single quotes in the macro reference, so
                    ' embedded quotes are doubled: a book named Q1's data.xlsx becomes 'Q1''s
                    ' data.xlsx'!MacroName.
                    pWorkbookName = pWorkbookName.Replace("'", "''")
                    BExConnect.ExcelApplication.Run("'" & pWorkbookName & "'!" & _
                                                          pExitMacroOnRefresh, _
                                                          Me.DataProvider.Name, Me.Range, Me.Name)
                End If

            End If
        Catch exc As COMException
            System.Diagnostics.Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
            System.Diagnostics.Trace.WriteLine(exc.ErrorCode)
            System.Diagnostics.Trace.WriteLine(exc.Message)
            System.Diagnostics.Trace.WriteLine(exc.StackTrace)
            ' One COM error code is reported as a missing macro and the other as a wrong
            ' signature; any other COM error is only traced.
            If exc.ErrorCode = -2146827284 Then
                Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" & pExitMacroOnRefresh & "' is not found in the workbook", BExMessage.MessageType.Error, "BexItemGrid : CallExitSAPBEXonrefresh", "119", "RSR_EXCEL_RUNTIME", True, pExitMacroOnRefresh, "", "", "")
            ElseIf exc.ErrorCode = -2147352571 Then
                Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" & pExitMacroOnRefresh & "' does not have the correct signature", BExMessage.MessageType.Error, "BexItemGrid : CallExitSAPBEXonrefresh", "120", "RSR_EXCEL_RUNTIME", True, pExitMacroOnRefresh, "", "", "")
            End If
        Catch exc As System.Reflection.TargetParameterCountException
            Try
                BExConnect.ExcelApplication.Run("'" & pWorkbookName & "'!" & _
                                                          pExitMacroOnRefresh, _
                                                          Me.DataProvider.Name, Me.Range)
            Catch exc2 As System.Exception
                Application.Messages.AddRenderMessage("Problems while calling the exit on refresh : Specified Macro '" & pExitMacroOnRefresh & "' does not have the correct signature", BExMessage.MessageType.Error, "BexItemGrid : CallExitSAPBEXonrefresh", "120", "RSR_EXCEL_RUNTIME", True, pExitMacroOnRefresh, "", "", "")
                System.Diagnostics.Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
                System.Diagnostics.Trace.WriteLine(exc.Message)
                System.Diagnostics.Trace.WriteLine(exc.StackTrace)
            End Try
        Catch exc As NullReferenceException
            System.Diagnostics.Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
            System.Diagnostics.Trace.WriteLine(exc.ToString)
            System.Diagnostics.Trace.WriteLine(exc.Message)
            System.Diagnostics.Trace.WriteLine(exc.StackTrace)
        Catch exc As Exception
            System.Diagnostics.Trace.WriteLine("Errors while executing the 7.0 exit : SAPBEXonRefresh")
            System.Diagnostics.Trace.WriteLine(exc.Message)
            System.Diagnostics.Trace.WriteLine(exc.StackTrace)
            Throw New Exception("CriticalProgramError", exc)
        End Try
    End Sub

#End Region

End Class
