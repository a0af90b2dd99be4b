' Binds an analyzer item to a cell range on an Excel worksheet and to a design shape drawn over
' that range, and keeps the two in step as the workbook changes. Create builds or reattaches the
' design shape from saved parameters, SetAttributes then moves the item to the saved RANGE, and
' GetAttributes writes the name, sheet, shape, range and icon shapes back out. Handlers on the
' application and on the drag-and-drop processor pass mode switches, F4 help, hit tests and drops
' to overridable hooks, but only when the target intersects this item's range. The stored range
' pRange feeds RangeAddress, Worksheet and the X/Y bounds. A range or shape that cannot be reached
' surfaces as BExItem.DeleteMe, which many callers answer by removing the item from
' Application.Items.
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.analyzer.api.BExApplicationProperties


''' <summary>
''' MustInherit: a subclass supplies the four MustOverride members at the end (context-menu entries,
''' standard menu setup, design shape template and properties form).
''' </summary>
<CLSCompliant(False)> _
Public MustInherit Class BExExcelItem
    Inherits BExItem
    Implements IBExExcelItem

#Region "Definition"
    ''' <summary>
    ''' Geometry the RangeAddress setter copies onto the design shape instead of the range's bounds
    ''' when SupportsFloating returns True.
    ''' </summary>
    Public Structure ButtonPosition

        Public Top As Double
        Public Left As Double
        Public Width As Double
        Public Height As Double

    End Structure 'ButtonPosition

    Protected Structure ContextMenuVisibility
        Public Entry As BExItemContextMenu.BExEntries
        Public Visibility As BExItemContextMenu.BExVisibility
    End Structure

    ''' <summary>
    ''' Returned by AutofitRangeAddress and reset to Nothing in OnDispose; nothing in this class
    ''' assigns any other value.
    ''' </summary>
    Protected oAutofitRangeAddress As String = Nothing
    ''' <summary>
    ''' Assigned in Create, which attaches the Handles-clause handlers below (F4ValueHelp,
    ''' IsInRange, PostProcesSave, mode switches, WrapText); until then none of them fire for this
    ''' item.
    ''' </summary>
    Protected WithEvents oBExApplication As BExExcelApplication = Nothing
    ''' <summary>
    ''' Raised to True during a switch to runtime mode and lowered only after OnSwitchToRuntimeMode
    ''' returns, so a COM or null error in that switch leaves it True.
    ''' </summary>
    Protected oCurrentlySwitchingToOlapMode As Boolean = False
    ''' <summary>
    ''' Maps an InfoObjectLocation key (sheet name plus address) to a dimension name string;
    ''' GetInfoObjectFromLocation reads it and ResetAddress rebuilds its keys.
    ''' </summary>
    Protected oInfoObjectLocation As IDictionary = Nothing
    ''' <summary>
    ''' Icon shapes besides the design shape; each one is wired to OnIconClick when created and is
    ''' saved as a SHAPE_NAME/SHAPE_COMMAND/SHAPE_TYPE triple by GetAttributesShapes.
    ''' </summary>
    Protected oShapeList As IList = Nothing
    ''' <summary>
    ''' Set at the start of OnDelete and never cleared in this class.
    ''' </summary>
    Protected oIsDeleting As Boolean = False
    Private pAddinAdjusted As Boolean = False
    Private pContextMenu As BExMenuCustomization = Nothing
    ''' <summary>
    ''' Visibility per context-menu entry, read and written through the default Item property.
    ''' </summary>
    Private pContextMenuEntries As IDictionary = Nothing
    ''' <summary>
    ''' The shape placed over the item's range in design mode; clicking it runs PropertiesDialog
    ''' through pDesignShape_Clicked, and the Worksheet property falls back to its parent while
    ''' pRange is Nothing.
    ''' </summary>
    Private WithEvents pDesignShape As BExShape = Nothing
    Private WithEvents pDragAndDropProcessor As BExDragAndDropProcessor = Nothing
    Private pExcelName As String = Nothing
    ''' <summary>
    ''' The COM range object the item occupies; it stays Nothing until the RangeAddress setter
    ''' resolves an address, and while it is Nothing the sheet is found through the design shape.
    ''' </summary>
    Private pRange As Object = Nothing
    Private pScreenUpdating As Boolean = False
    ''' <summary>
    ''' Set by ShapeOverRange and cleared on a left click or a switch to runtime mode; while it is
    ''' True, pDesignShape_OnMoved copies the shape's cell address back into RangeAddress.
    ''' </summary>
    Private pShapeWasRightClicked As Boolean = False
    Protected pButtonPosition As ButtonPosition


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Both collections must exist before CreateStandardContextMenu runs, because a subclass
    ''' override fills them. That override runs inside the base constructor, so the subclass's own
    ''' field initializers have not run yet.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        oShapeList = New ArrayList
        oInfoObjectLocation = New Hashtable
        pContextMenu = New BExMenuCustomization
        pContextMenuEntries = New Hashtable
        CreateStandardContextMenu()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' return the UI application object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property Application() As BExExcelApplication
        Get
            ' Narrows the base application object to BExExcelApplication; since it Shadows rather
            ' than overrides, code that holds this item as a BExItem still gets the base property.
            Return MyBase.Application
        End Get
    End Property

    ''' <summary>
    ''' Overridable; the base class reports no autofit support.
    ''' </summary>
    Public Overridable ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property AutofitRangeAddress() As String
        Get
            Return oAutofitRangeAddress
        End Get
    End Property

    Public ReadOnly Property ContextMenu() As BExMenuCustomization
        Get
            Return pContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Hashtable.Add throws on a duplicate key, so the setter removes any existing entry first.
    ''' Reading an entry that was never set returns Nothing, which converts to the enum's zero
    ''' value.
    ''' </summary>
    Default Public Property Item(ByVal iEntry As BExItemContextMenu.BExEntries) As BExItemContextMenu.BExVisibility
        Get
            Return pContextMenuEntries(iEntry)
        End Get
        Set(ByVal Value As BExItemContextMenu.BExVisibility)
            If pContextMenuEntries.Contains(iEntry) Then
                pContextMenuEntries.Remove(iEntry)
            End If
            pContextMenuEntries.Add(iEntry, Value)
        End Set
    End Property

    Public Overridable ReadOnly Property DisplayFormats() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Goes through Worksheet, so an unreachable sheet raises DeleteMe here; ClearRange returns
    ''' without clearing anything while this is True.
    ''' </summary>
    Public ReadOnly Property DrawingObjectsProtected() As Boolean
        Get
            Return Worksheet.ProtectDrawingObjects
        End Get
    End Property

    Public ReadOnly Property ExcelName() As String
        Get
            Return pExcelName
        End Get
    End Property

    ''' <summary>
    ''' Deleted means no design shape, or a sheet that is Nothing or cannot be reached (COM error or
    ''' DeleteMe). Reading DesignShape may itself remove the item from Application.Items when the
    ''' shape's control no longer answers.
    ''' </summary>
    Public ReadOnly Property IsDeleted() As Boolean
        Get
            If DesignShape Is Nothing Then Return True

            Try
                If Worksheet Is Nothing Then
                    Return True
                End If
            Catch exc As COMException
                Return True
            Catch exc As BExItem.DeleteMe
                Return True
            End Try
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Resolves the stored address on the current sheet of this workbook. DeleteMe and null
    ''' references (including DeleteMe thrown by WorksheetName) give Nothing. A COM error falls back
    ''' to scanning the workbook's sheets by name; if that also fails, the result is Nothing.
    ''' </summary>
    Public ReadOnly Property Range() As Object
        Get
            Try
                Return BExRange.GetRange(Application.Workbook.Name, WorksheetName, RangeAddress)

            Catch exc As BExItem.DeleteMe

                Return Nothing
            Catch exc As NullReferenceException

                Return Nothing

            Catch ex As COMException
                Try
                    Trace.WriteLine("BExExcelItem.Range(Overload1): " & ex.Message)

                    ' Fallback path: it asks each sheet for the address directly, matching sheets
                    ' by their Name.
                    For Each ws As Object In Application.Workbook.Worksheets
                        If ws.Name = Worksheet.Name Then
                            Dim m_ReturnRange As Object
                            m_ReturnRange = ws.Range(RangeAddress)
                            Return m_ReturnRange
                        End If
                    Next

                Catch ex1 As COMException
                    Trace.WriteLine("ComException in Range of BexExcelItem")
                End Try

                Return Nothing

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Unlike the parameterless overload, a Nothing from BExRange.GetRange becomes a DeleteMe that
    ''' reaches the caller. A COM error falls back to a sheet scan, BExApplication.DeleteMe gives
    ''' Nothing, and any other error is wrapped as "BExExcelItem.Range-01". Callers must therefore
    ''' handle DeleteMe as well as Nothing.
    ''' </summary>
    Public ReadOnly Property Range(ByVal iSheetName As String, ByVal iRangeAddress As String) As Object
        Get
            Try
                Dim m_ReturnRange As Object = BExRange.GetRange(Application.Workbook.Name, iSheetName, iRangeAddress)
                If m_ReturnRange Is Nothing Then
                    Throw New BExItem.DeleteMe
                End If

                Return m_ReturnRange

            Catch ex As COMException

                Trace.WriteLine("BExExcelItem.Range(Overload2): " & ex.Message)
                Trace.WriteLine("'" & iSheetName & "'!" & iRangeAddress)

                ' Scans the sheets for a name match and returns Nothing when no sheet has that
                ' name. A COM error while reading the address also gives Nothing, and other errors
                ' are wrapped.
                For Each ws As Object In Application.Workbook.Worksheets
                    If ws.Name = iSheetName Then
                        Try
                            Dim m_ReturnRange As Object
                            m_ReturnRange = ws.Range(iRangeAddress)
                            Return m_ReturnRange
                        Catch ex1 As COMException
                            Return Nothing
                        Catch ex3 As Exception
                            Throw New Exception("BExExcelItem.Range-01", ex3)
                        End Try

                    End If
                Next
                Return Nothing

            Catch exc As BExApplication.DeleteMe
                Return Nothing
            Catch exc As BExItem.DeleteMe
                Throw New BExItem.DeleteMe
            Catch ex As Exception
                Try
                    Trace.WriteLine("BExExcelItem.Range(Overload2): '" & iSheetName & "'!" & iRangeAddress)

                Catch ex2 As Exception
                End Try
                Throw New Exception("BExExcelItem.Range-01", ex)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Prefers the stored range's parent and falls back to the design shape's parent. Null and COM
    ''' failures are turned into DeleteMe rather than Nothing, so callers need a DeleteMe handler;
    ''' IsDeleted has one, WorksheetName does not.
    ''' </summary>
    Public ReadOnly Property Worksheet() As Object
        Get
            Try
                If pRange Is Nothing Then
                    ' For Excel version 12 with a build below 6406, the sheet is taken one parent
                    ' level further up from the shape control.
                    If BExConnect.ExcelVersion = 12 And BExConnect.ExcelApplication.Build < 6406 Then
                        Return pDesignShape.Control.Parent.Parent
                    End If
                    Return pDesignShape.Control.Parent
                Else
                    Return pRange.Parent
                End If

            Catch exc As NullReferenceException
            Catch exc As COMException
            End Try
            Throw New BExItem.DeleteMe
        End Get
    End Property

    ''' <summary>
    ''' The "" branch applies only when Worksheet returns Nothing; a DeleteMe from Worksheet passes
    ''' through to the caller.
    ''' </summary>
    Public ReadOnly Property WorksheetName() As String
        Get
            If Worksheet Is Nothing Then
                Return ""
            End If
            Return Worksheet.Name
        End Get
    End Property

    Public ReadOnly Property WorkbookName() As String
        Get
            Return Worksheet.Parent.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns "" while no range is stored. Before reading, it calls pDesignShape_OnMoved, which
    ''' after a right click copies the shape's current cells into the setter. A single cell is
    ''' doubled, so "$B$2" comes back as "$B$2:$B$2"; COM and null errors give "".
    ''' </summary>
    Protected Friend Property RangeAddress() As String Implements IBExExcelItem.RangeAddress
        Get
            If pRange Is Nothing Then
                Return ""
            End If

            pDesignShape_OnMoved()
            Try
                If Not pRange.Address.Contains(":") Then
                    Return pRange.Address & ":" & pRange.Address
                End If
                Return pRange.Address
            Catch ex As COMException
                Return ""
            Catch ex As NullReferenceException
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            ' The address is always resolved on the item's current sheet, so this setter cannot
            ' move the item to another sheet. The active window's zoom is forced to 100 while the
            ' shape is placed and is restored afterwards even after a failure. All errors are
            ' swallowed, so an unresolvable address leaves the item as it was without any signal.
            Dim m_ExcelZoom As Integer = 100
            Try
                m_ExcelZoom = BExConnect.ExcelApplication.Windows(1).Zoom
                If m_ExcelZoom <> 100 Then BExConnect.ExcelApplication.Windows(1).Zoom = 100

                ' If the two-argument Range throws, pRange keeps its old value; if it returns
                ' Nothing, pRange becomes Nothing.
                pRange = Range(WorksheetName, value)
                If DesignShape IsNot Nothing Then
                    If pRange Is Nothing Then
                        Throw New BExItem.DeleteMe
                    End If
                    Try
                        DesignShape.Control.LockAspectRatio = BExConnect.BExMsoTriState.msoFalse
                        If Not SupportsFloating() Then
                            ' The shape's top-left sits on the range and it is one point smaller
                            ' in each direction, so its right and bottom edges stay inside the
                            ' range instead of lying on the next cell's boundary.
                            DesignShape.Control.Top = pRange.Top
                            DesignShape.Control.Left = pRange.Left
                            DesignShape.Control.Width = pRange.Width - 1
                            DesignShape.Control.Height = pRange.Height - 1
                        Else
                            ' Floating items keep their own saved button geometry and do not
                            ' follow the range.
                            DesignShape.Control.Top = pButtonPosition.Top
                            DesignShape.Control.Left = pButtonPosition.Left
                            DesignShape.Control.Width = pButtonPosition.Width
                            DesignShape.Control.Height = pButtonPosition.Height
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Catch ex As Exception
            End Try
            Try
                If m_ExcelZoom <> 100 Then BExConnect.ExcelApplication.Windows(1).Zoom = m_ExcelZoom
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' First column of the range; X2 and Y2 build on these. Example: for B3:D7, X1 = 2, Y1 = 3, X2
    ''' = 2 + 3 - 1 = 4 and Y2 = 3 + 5 - 1 = 7.
    ''' </summary>
    Protected Friend ReadOnly Property X1() As Integer
        Get
            Return Range.Column
        End Get
    End Property

    Protected Friend ReadOnly Property Y1() As Integer
        Get
            Return Range.Row
        End Get
    End Property

    Protected Friend ReadOnly Property X2() As Integer
        Get
            Return X1 + Range.Columns.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' Last row, inclusive.
    ''' </summary>
    Protected Friend ReadOnly Property Y2() As Integer
        Get
            Return Y1 + Range.Rows.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' InfoCubeName, InfoCubeText and QueryName read the data provider directly. Only QueryText
    ''' guards against a missing provider or request, and it returns "" in that case.
    ''' </summary>
    Protected Friend ReadOnly Property InfoCubeName() As String Implements IBExExcelItem.InfoCubeName
        Get
            Return DataProvider.InfoCube
        End Get
    End Property

    Protected Friend ReadOnly Property InfoCubeText() As String Implements IBExExcelItem.InfoCubeText
        Get
            Return DataProvider.InfoCubeText
        End Get
    End Property

    Protected Friend ReadOnly Property QueryName() As String Implements IBExExcelItem.QueryName
        Get
            Return DataProvider.Query
        End Get
    End Property

    Protected Friend ReadOnly Property QueryText() As String Implements IBExExcelItem.QueryText
        Get
            If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then
                Return ""
            End If
            Return DataProvider.Request.Properties.QueryDescription
        End Get
    End Property

    ''' <summary>
    ''' Touching the control's Name probes whether the shape still exists. If that fails, the item
    ''' is removed from Application.Items, and the field is then returned as it stands after that
    ''' removal.
    ''' </summary>
    Protected Friend ReadOnly Property DesignShape() As BExShape
        Get
            If pDesignShape IsNot Nothing Then
                Try
                    Dim m_ShapeName As String = pDesignShape.Control.Name
                Catch ex As COMException
                    Application.Items.Delete(Name)
                Catch ex As NullReferenceException
                    Application.Items.Delete(Name)
                End Try
            End If
            Return pDesignShape
        End Get
    End Property

    ''' <summary>
    ''' Uses the BExShape's own Name, not the Excel control's.
    ''' </summary>
    Protected Friend ReadOnly Property DesignShapeName() As String
        Get
            If pDesignShape Is Nothing Then
                Return ""
            End If
            Return pDesignShape.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, not "", when reading the shape fails with a COM or null error, and it
    ''' removes the item first. Failures inside GetShapeAddress itself give "". A DeleteMe from
    ''' Worksheet is not caught here.
    ''' </summary>
    Protected Friend ReadOnly Property DesignShapeAddress() As String
        Get
            Try
                Return GetShapeAddress(DesignShape)
            Catch ex As COMException
                Application.Items.Delete(Name)
            Catch ex As NullReferenceException
                Application.Items.Delete(Name)
            End Try
            Return Nothing
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Overridable; when False, RetrieveDropHandlerInsideItemRange returns before any drop
    ''' handling.
    ''' </summary>
    Protected Overridable ReadOnly Property SupportsDragAndDrop() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Overridable; when True, the RangeAddress setter places the shape from pButtonPosition
    ''' instead of over the range.
    ''' </summary>
    Protected Overridable Function SupportsFloating() As Boolean

        SupportsFloating = False

    End Function

    ''' <summary>
    ''' Returns the whole range when it has one area and otherwise its first area (Areas is
    ''' 1-based). Example: "A1:B2,D4" gives A1:B2.
    ''' </summary>
    Friend Shared Function GetFirstRange(ByVal iRange As Object) As Object
        If iRange.Areas.count = 1 Then
            Return iRange
        Else
            Return iRange.Areas(1)
        End If
    End Function

    ''' <summary>
    ''' Flattens deserialized item properties into a BExParameter, keeping each property's name,
    ''' index and value.
    ''' </summary>
    Public Shared Function CopyTo(ByVal iDeSerItem As BExDeSer_Item) As BExParameter
        Dim Parameter As New BExParameter
        Dim Prop As BExDeSer_ItemProp

        For Each Prop In iDeSerItem.Properties
            Parameter.Add(Prop.Name, Prop.Index, Prop.Value)
        Next
        Return Parameter

    End Function

    ''' <summary>
    ''' Overridable entry point; the base version returns a zero-based offset from the item's
    ''' top-left cell, swapping right-to-left display as needed. Example: item at C5, cell column 4
    ''' and row 7 give (1, 2).
    ''' </summary>
    Public Overridable Function GetItemCoordinates(ByVal iRangeX As Integer, ByVal iRangeY As Integer) As Point
        Return GetCoordinatesInItemRange(iRangeX, iRangeY, False)
    End Function

    ''' <summary>
    ''' Right-to-left display is turned off on the sheet while Range.Column and Range.Row are read
    ''' and is then set back. Passing iSkipRTLSwap = True leaves the display alone.
    ''' </summary>
    Public Function GetCoordinatesInItemRange(ByVal iX As Integer, ByVal iY As Integer, _
                                              Optional ByVal iSkipRTLSwap As Boolean = False) As Point
        Dim m_ReturnValue As New Point

        Dim m_AppIsRTL As Boolean = Worksheet.DisplayRightToLeft

        If (Not iSkipRTLSwap) AndAlso m_AppIsRTL Then Worksheet.DisplayRightToLeft = False

        m_ReturnValue.X = iX - Range.Column
        m_ReturnValue.Y = iY - Range.Row

        If (Not iSkipRTLSwap) AndAlso m_AppIsRTL Then Worksheet.DisplayRightToLeft = m_AppIsRTL

        Return m_ReturnValue
    End Function

    ''' <summary>
    ''' NotOverridable: subclasses change the dialog only through PropertiesForm. Unless iForceShow
    ''' is set, the method needs a live connection and a mode other than Plain.
    ''' </summary>
    Public NotOverridable Overrides Sub PropertiesDialog(Optional ByVal iForceShow As Boolean = False)
        Dim oDataProvider As New ArrayList

        If Not iForceShow Then
            If Not CommunicationFactory.Connected Then
                ' Attempts a logon with no connection argument when none is active, then gives up
                ' without showing anything if the connection is still missing.
                CommunicationFactory.LogOn(Nothing, False, CType(-1, BExSAPConnection.BExDebugLevel))
            End If
            If Not CommunicationFactory.Connected Then Return
            If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Plain Then Return
        End If

        Dim m_ScreenUpdating As Boolean
        m_ScreenUpdating = BExConnect.ExcelApplication.ScreenUpdating
        BExConnect.ExcelApplication.ScreenUpdating = False
        ' An offline data provider is refreshed and pushed to the front end before the dialog
        ' opens, with screen updating off for that work; this is skipped when the design-mode
        ' option is active.
        If Not BExUtil.isActiveANA_DESIGNMODE_OPT Then
            If Not DataProvider Is Nothing Then
                If Not DataProvider.Online Then
                    DataProvider.Refresh()
                    ' With SupportSingleDataProviderRefresh, only this item's provider is handed
                    ' to FrontendUpdate; otherwise the list passed is empty.
                    If Application.Properties.SupportSingleDataProviderRefresh Then
                        oDataProvider.Add(DataProvider)
                    End If
                    Application.FrontendUpdate(False, False, oDataProvider)
                End If
            End If
        End If
        ' Screen updating is turned on for the modal dialog and later restored to the value saved
        ' at entry.
        Dim oPropertiesForm As Form = PropertiesForm
        BExConnect.ExcelApplication.ScreenUpdating = True

        Dim m_Return As DialogResult
        ' If the form is already visible, no dialog is shown; m_Return stays DialogResult.None and
        ' the method ends quietly.
        If Not oPropertiesForm.Visible Then
            m_Return = oPropertiesForm.ShowDialog()
        End If

        BExConnect.ExcelApplication.ScreenUpdating = m_ScreenUpdating
        Select Case m_Return
            ' Abort is how the form reports failure. A connection-lost exception stored in its Tag
            ' is rethrown as is, and any other Tag raises a generic exception.
            Case DialogResult.Abort
                If TypeOf (oPropertiesForm.Tag) Is BExApplication.BExConnectionLostException Then
                    Throw CType(oPropertiesForm.Tag, BExApplication.BExConnectionLostException)
                Else
                    Throw New Exception("Invalid Tag of Properties Dialog")
                End If
            Case Windows.Forms.DialogResult.OK
        End Select

    End Sub

    'bad workaround
    Public Function ConvertTheViewIntoTable(ByVal iTableView As DataView) As DataTable
        ' Copies the rows the view exposes, in the view's order and filter, into a new table with
        ' the source schema; Clone copies columns and constraints but no rows. A row whose copy
        ' fails partway is still added with the values copied so far, and the error is only
        ' traced.
        Dim oResultTable As DataTable = iTableView.Table.Clone
        Dim iColumn As Integer = 0
        Dim oColumnNames(oResultTable.Columns.Count - 1) As String
        Dim oEnumerator As IEnumerator

        For Each iCol As DataColumn In oResultTable.Columns
            oColumnNames(iColumn) = iCol.ColumnName
            iColumn += 1
        Next

        oEnumerator = iTableView.GetEnumerator()
        While oEnumerator.MoveNext()
            Dim iRowView As DataRowView = oEnumerator.Current

            Dim oRow As DataRow = oResultTable.NewRow
            Try
                For Each col As String In oColumnNames
                    oRow(col) = iRowView(col)
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
            oResultTable.Rows.Add(oRow)
        End While
        Return oResultTable
    End Function

    ''' <summary>
    ''' Delegates to the base Copy with SHEET and DATA_PROVIDER overrides; AfterCopyToSheet is the
    ''' matching pass that fixes references inside the copy's attributes.
    ''' </summary>
    Friend Function CopyToSheet(ByVal iSheetName As String, ByVal iName As String, ByVal iDPName As String) As BExExcelItem
        Dim oParameter As New Hashtable

        oParameter.Add("SHEET", iSheetName)
        oParameter.Add("DATA_PROVIDER", iDPName)

        Return CType(Copy(iName, oParameter), BExExcelItem)
    End Function


    ''' <summary>
    ''' Rewrites the item's attributes after a copy. TARGET_DATA_PROVIDER values equal to
    ''' iFromDPName become iToDPName, and CHART_SHEET/CHART pairs that share an index are regrouped
    ''' so that charts on the source sheet point at the target sheet. Everything else is copied
    ''' unchanged, and the result goes through SetAttributes.
    ''' </summary>
    Friend Sub AfterCopyToSheet(ByVal iFromSheetName As String, ByVal iToSheetName As String, _
                                        ByVal iFromDPName As String, ByVal iToDPName As String)

        Dim oNewAttributes As New BExParameter
        Dim oProperties As BExDeSer_ItemProp() = GetAttributes()
        If oProperties Is Nothing Then Return
        Dim oChartDescr As BExChart.ChartDescription
        Dim oChartsHash As New Hashtable
        Dim m_number As Integer
        For m_number = 0 To oProperties.Length - 1
            ' preparing new chart properties
            If oProperties(m_number).Name = "CHART_SHEET" Or oProperties(m_number).Name = "CHART" Then
                ' The two chart properties of one index may come in either order; the partial
                ' description is taken out, completed and stored again, so the hash ends with one
                ' complete description per index.
                If oChartsHash.Contains(oProperties(m_number).Index) Then
                    oChartDescr = CType(oChartsHash(oProperties(m_number).Index), BExChart.ChartDescription)

                    oChartsHash.Remove(oProperties(m_number).Index)
                Else
                    ' a new chart
                    oChartDescr = New BExChart.ChartDescription()
                End If

                If oProperties(m_number).Name = "CHART_SHEET" Then
                    oChartDescr.SheetName = oProperties(m_number).Value
                ElseIf oProperties(m_number).Name = "CHART" Then
                    oChartDescr.ChartName = oProperties(m_number).Value
                End If
                oChartsHash.Add(oProperties(m_number).Index, oChartDescr)

            ElseIf oProperties(m_number).Name = "TARGET_DATA_PROVIDER" And oProperties(m_number).Value = iFromDPName Then
                ' modified new data providers in the data
                oProperties(m_number).Value = iToDPName
                oNewAttributes.Add(oProperties(m_number).Name, oProperties(m_number).Index, oProperties(m_number).Value)
            Else
                ' not relevant data for the new item
                oNewAttributes.Add(oProperties(m_number).Name, oProperties(m_number).Index, oProperties(m_number).Value)
            End If
        Next

        ' Iterating a Hashtable yields DictionaryEntry values, hence the late-bound .Key and
        ' .Value. Chart pairs are appended after all other attributes, in the hash's order.
        For Each chartEntry As Object In oChartsHash
            oChartDescr = CType(chartEntry.Value, BExChart.ChartDescription)

            ' for the dashboard we need to update the sheet name in the chart settings
            If oChartDescr.SheetName = iFromSheetName Then
                oChartDescr.SheetName = iToSheetName
                ' this is to avoid Office Web Components naming conflict
                Try
                    Dim cPos As Integer
                    ' The chart is matched by position rather than by name. Example: a chart at
                    ' index 2 on the source sheet takes the name of ChartObjects(2) on the target
                    ' sheet. On any failure the old chart name stays.
                    cPos = BExConnect.BExWorkbook(Nothing, False).Workbook.Sheets(iFromSheetName).ChartObjects(oChartDescr.ChartName).Index
                    oChartDescr.ChartName = BExConnect.BExWorkbook(Nothing, False).Workbook.Sheets(iToSheetName).ChartObjects(cPos).Name
                Catch ex As Exception
                    ' it does not matter
                End Try
            End If

            oNewAttributes.Add("CHART_SHEET", chartEntry.Key, oChartDescr.SheetName)
            oNewAttributes.Add("CHART", chartEntry.Key, oChartDescr.ChartName)

        Next

        ' Goes through the full SetAttributes, so a RANGE attribute in the list is applied again
        ' as well.
        SetAttributes(oNewAttributes)


    End Sub

    ''' <summary>
    ''' Looks up the dimension recorded for a sheet and address. Hashtable.Contains compares the
    ''' structure keys field by field; the loop repeats that comparison explicitly. If no key
    ''' matches, Dimensions.Item receives Nothing. iWorkbookName is not used in the lookup.
    ''' </summary>
    Friend Function GetInfoObjectFromLocation(ByVal iWorkbookName As String, ByVal iWorksheetName As String, _
                 ByVal iAddress As String) As BExDimension

        If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then Return Nothing

        Dim m_Location As New InfoObjectLocation
        m_Location.WorksheetName = iWorksheetName
        m_Location.RangeAddress = iAddress

        If Not oInfoObjectLocation.Contains(m_Location) Then
            For Each cEntry As InfoObjectLocation In oInfoObjectLocation.Keys
                If (cEntry.WorksheetName = iWorksheetName And cEntry.RangeAddress = iAddress) Then
                    Return DataProvider.Request.Dimensions.Item(CType(oInfoObjectLocation.Item(cEntry), String))
                End If
            Next
        End If

        Return DataProvider.Request.Dimensions.Item(CType(oInfoObjectLocation.Item(m_Location), String))

    End Function

    ''' <summary>
    ''' There are three possible results: False when the sheets differ, Nothing when the
    ''' rectangles do not overlap, and otherwise the overlapping worksheet range. Only the first
    ''' area of iFriendRange gives the position and size.
    ''' </summary>
    Friend Function Intersect(ByVal iFriendRange As Object) _
        As Object
        Try
            Dim FriendRange As Object = GetFirstRange(iFriendRange)

            If WorksheetName <> FriendRange.Worksheet.Name Then
                Return False
            End If

            ' Width and height hold count - 1, so Right and Bottom are the last column and row
            ' themselves. Example: B2:D4 is (2,2,2,2) and C3:E5 is (3,3,2,2); the intersection
            ' (3,3,1,1) gives Cells(3,3) to Cells(4,4), which is C3:D4. A shared single column
            ' gives width 0, which still counts as non-empty.
            Dim MyRect As New Rectangle, YourRect As New Rectangle

            MyRect.X = X1
            MyRect.Y = Y1
            MyRect.Width = Range.Columns.Count - 1
            MyRect.Height = Range.Rows.Count() - 1

            YourRect.X = FriendRange.Column
            YourRect.Y = FriendRange.Row
            YourRect.Width = FriendRange.Columns.Count - 1
            YourRect.Height = FriendRange.Rows.Count - 1

            MyRect.Intersect(YourRect)


            If Not MyRect.IsEmpty Then
                ' Cells takes row first, so Y is passed before X.
                Return Worksheet.Range(Worksheet.Cells(MyRect.Y, MyRect.X), Worksheet.Cells(MyRect.Bottom, MyRect.Right))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine("BExExcelItem.IntersectsWith: " & ex.Message)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Works on the first area of each range and uses full counts, and Rectangle.IntersectsWith
    ''' needs a real overlap. Example: A1:B2 (X 1, width 2) and C1:D2 (X 3) only touch, since 3 &lt;
    ''' 1 + 2 is false, so the result is False; B1:C2 overlaps. Null and COM errors give False.
    ''' </summary>
    Friend Shared Function IntersectsWith(ByVal iRangeLeft As Object, ByVal iRangeRight As Object) As Boolean

        Try
            Dim LeftRange As Object = GetFirstRange(iRangeLeft), _
                RightRange As Object = GetFirstRange(iRangeRight)

            If LeftRange.Worksheet.Name <> RightRange.Worksheet.Name Then
                Return False
            End If

            Dim MyRect As New Rectangle, YourRect As New Rectangle

            MyRect.X = LeftRange.Column
            MyRect.Y = LeftRange.Row
            MyRect.Width = LeftRange.Columns.Count
            MyRect.Height = LeftRange.Rows.Count

            YourRect.X = RightRange.Column
            YourRect.Y = RightRange.Row
            YourRect.Width = RightRange.Columns.Count
            YourRect.Height = RightRange.Rows.Count

            Return MyRect.IntersectsWith(YourRect)
        Catch ex As NullReferenceException
            Trace.WriteLine("BExExcelItem.IntersectsWith: " & ex.Message)
            Return False
        Catch ex3 As COMException
            Trace.WriteLine("BExExcelItem.IntersectsWith: " & ex3.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' True when the first area of the right range lies inside the first area of the left range on
    ''' the same sheet. Example: left B2:E6 ends at row 2 + 5 = 7 and column 2 + 4 = 6, and right
    ''' C3:D4 ends at 5 and 5, so it is contained. A Nothing argument gives False, and so does
    ''' falling off the end.
    ''' </summary>
    Friend Shared Function IsSubSet(ByVal iRangeLeft As Object, ByVal iRangeRight As Object) As Boolean

        If iRangeLeft Is Nothing Then
            Return False
        End If
        If iRangeRight Is Nothing Then
            Return False
        End If

        Dim LeftRange As Object = GetFirstRange(iRangeLeft), RightRange As Object = GetFirstRange(iRangeRight)

        If LeftRange.Worksheet.Name <> RightRange.Worksheet.Name Then
            Return False

        ElseIf (LeftRange.Row <= RightRange.Row And LeftRange.Column <= RightRange.Column) _
            AndAlso ((RightRange.Rows.Count + RightRange.Row) <= (LeftRange.Rows.Count + LeftRange.Row) _
            And (RightRange.Columns.Count + RightRange.Column) <= (LeftRange.Columns.Count + LeftRange.Column)) Then

            Return True

        End If

    End Function

    ''' <summary>
    ''' Forces a re-render regardless of any change check inside OnRender.
    ''' </summary>
    Friend Sub OnFrontendDataChanged()
        OnRender(True)
    End Sub

    ''' <summary>
    ''' The flag is cleared first, so a miss also cancels an earlier hit. A hit selects the design
    ''' shape and arms pDesignShape_OnMoved to copy its position back into RangeAddress.
    ''' </summary>
    Friend Function ShapeOverRange(ByVal iRange As Object) As Boolean
        pShapeWasRightClicked = False
        If IntersectsWith(Range, iRange) Then
            DesignShape.Control.Select()
            pShapeWasRightClicked = True
            Return True
        End If

        Return False


    End Function

    ''' <summary>
    ''' Resizes the item from its top-left cell to iRows by iColumns through the RangeAddress
    ''' setter, which also moves the shape, and hands the new range back through iRange. Example:
    ''' C3:E5 with 4 rows and 2 columns gives "$C$3:" &amp; Cells(4,2).Address = "$C$3:$D$6". Cells
    ''' may reach beyond the old range.
    ''' </summary>
    Protected Friend Overridable Sub AdjustRange(ByRef iRange As Object, ByVal iRows As Integer, ByVal iColumns As Integer)
        Dim AdjRange As Object = Nothing

        If iRange Is Nothing Then
            AdjRange = Range
        Else
            AdjRange = iRange
        End If
        If AdjRange Is Nothing Then Return

        Try
            Dim FirstAddress As Object = AdjRange.Cells(1, 1).Address & ":"

            Dim VariaRange As Object = AdjRange.Cells(iRows, iColumns)
            RangeAddress = FirstAddress & VariaRange.Address
            iRange = Range
        Catch ex As COMException
            Trace.WriteLine("BExExcelItem.AdjustRange: " & iRows.ToString & "," & iColumns.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves on the item's current sheet. An empty address does nothing, and a DeleteMe from the
    ''' two-argument Range reaches the caller.
    ''' </summary>
    Protected Friend Sub ClearAddress(ByVal iAddress As String, Optional ByVal iClearContents As Boolean = True, Optional ByVal iClearFormats As Boolean = True)
        If iAddress Is Nothing OrElse iAddress = "" Then
            Return
        End If

        Dim iRange As Object = Range(WorksheetName, iAddress)
        If iRange Is Nothing Then Return
        ClearRange(iRange, iClearContents, iClearFormats)
    End Sub

    ''' <summary>
    ''' Defaults to the item's own range and does nothing while drawing objects are protected.
    ''' </summary>
    Protected Friend Sub ClearRange(Optional ByVal iRange As Object = Nothing, Optional ByVal iClearContents As Boolean = True, Optional ByVal iClearFormats As Boolean = True)
        If DrawingObjectsProtected Then Return
        Dim m_ClearRange As Object = iRange
        If m_ClearRange Is Nothing Then
            m_ClearRange = Range
        End If
        If m_ClearRange Is Nothing Then
            Return
        End If

        Dim myAddresses As New ArrayList()
        ' Each merge area is unmerged before clearing and merged again afterwards, so merges
        ' survive the clear. After a merge area's first cell unmerges it, its other cells no
        ' longer report MergeCells, so each area is recorded once.
        For Each oldCell As Object In m_ClearRange
            If oldCell.MergeCells Then
                Dim tempCell As Object = oldCell.Cells(1, 1).MergeArea
                tempCell.MergeCells = False
                myAddresses.Add(tempCell)
            End If
        Next

        Try
            If iClearContents Then m_ClearRange.ClearContents()
            If iClearFormats Then m_ClearRange.ClearFormats()
            ' With both flags set, ClearContents and ClearFormats both run and then Clear runs as
            ' well.
            If iClearContents AndAlso iClearFormats Then m_ClearRange.Clear()

        Catch myCOMException As COMException
            ' A COM failure becomes a render message instead of an exception; the merges are
            ' restored either way.
            Trace.WriteLine("BExExcelItem.ClearRange: " & Name & " -- " & myCOMException.StackTrace)
            Application.Messages.AddRenderMessage(Name & ": " & myCOMException.Message, _
             BExMessage.MessageType.Int, "ITEM", "", "", False, "", "", "", "")

        End Try

        For Each mycell As Object In myAddresses
            mycell.MergeCells = True
        Next
    End Sub

    ''' <summary>
    ''' Deletes every icon shape, tracing COM and argument errors, and detaches its click handler
    ''' even when the delete failed; the list is emptied afterwards.
    ''' </summary>
    Protected Sub ClearShapes()
        If oShapeList IsNot Nothing Then
            For Each cShape As BExShape In oShapeList
                If cShape IsNot Nothing Then
                    Try
                        cShape.Delete(Application)
                    Catch ex As COMException
                        Trace.WriteLine("BExItemNavBlock.ClearShapes: " & ex.Message)
                    Catch ex As ArgumentException
                        Trace.WriteLine("BExItemNavBlock.ClearShapes: " & ex.Message)
                    End Try
                    RemoveHandler cShape.Clicked, AddressOf OnIconClick
                End If
            Next
            oShapeList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Overridable; the base version returns 0, the Integer default.
    ''' </summary>
    Protected Friend Overridable Function ColumnCount() As Integer

    End Function

    Protected Overrides Function Copy(ByVal iTargetItemName As String, ByVal iParameters As System.Collections.IDictionary) As BExItem
        Return MyBase.Copy(iTargetItemName, iParameters)
    End Function

    Protected Overrides Sub Copy(ByRef ctAttr() As BExDeSer_ItemProp)
        MyBase.Copy(ctAttr)
    End Sub

#Region "ITEM_LIFTIME"

    ''' <summary>
    ''' The order matters. The design shape must exist before SetAttributes, because with pRange
    ''' still Nothing, the RangeAddress setter finds its sheet through the shape's parent. Assigning
    ''' the two WithEvents fields attaches their Handles-clause handlers.
    ''' </summary>
    Protected NotOverridable Overrides Sub Create(ByVal iParameter As BExParameter)

        MyBase.Create(iParameter)

        oBExApplication = Application
        pDragAndDropProcessor = Application.DragAndDropProcessor
        pExcelName = iParameter.Item("EXCEL_NAME", 0)

        ' An item saved without EXCEL_NAME gets "BEx" followed by the result of
        ' BExGUID.GetGuid25().
        If pExcelName = "" Then
            pExcelName = "BEx" & BExGUID.GetGuid25()
        End If

        CreateDesignShape(iParameter)

        SetAttributes(iParameter)

    End Sub

    ''' <summary>
    ''' Base attributes come first (a Nothing from the base is tolerated through the
    ''' ArgumentNullException), followed by the general entries and then the icon shapes. A
    ''' DeleteMe, for example from an unreachable sheet, removes the item and returns Nothing, which
    ''' AfterCopyToSheet treats as nothing to do.
    ''' </summary>
    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Try
            Dim oPropList As New ArrayList
            Try
                oPropList.AddRange(MyBase.GetAttributes)
            Catch ex As ArgumentNullException
            End Try
            GetAttributesGeneral(oPropList)
            GetAttributesShapes(oPropList)
            Return oPropList.ToArray(GetType(BExDeSer_ItemProp))

        Catch ex As BExItem.DeleteMe
            Application.Items.Delete(Name)

            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads the cells under the shape as "TopLeft:BottomRight". Right-to-left display is
    ''' turned off and zoom forced to 100 while reading, then both are put back. On any failure
    ''' the result is "", but right-to-left, zoom and the shape's size are still restored.
    ''' </summary>
    Protected Function GetShapeAddress(ByVal iShape As BExShape) As String
        Dim oReturnValue As String = ""
        Dim m_AppIsRTL As Boolean = Worksheet.DisplayRightToLeft

        If m_AppIsRTL Then Worksheet.DisplayRightToLeft = False
        Dim m_ExcelZoom As Integer = 100
        ' -1 marks a size that was never read, so the restore step below does not write a size the
        ' shape never had.
        Dim iShapeWidth As Double = -1, iShapeHeight As Double = -1
        Try
            m_ExcelZoom = BExConnect.ExcelApplication.Windows(1).Zoom
            If m_ExcelZoom <> 100 Then BExConnect.ExcelApplication.Windows(1).Zoom = 100

            iShapeWidth = iShape.Control.Width
            iShapeHeight = iShape.Control.Height

            ' Shrinking by one point first moves a bottom-right corner that lies on a cell
            ' boundary back inside the last covered cell before BottomRightCell is read.
            iShape.Control.Width = iShape.Control.Width - 1
            iShape.Control.Height = iShape.Control.Height - 1
            oReturnValue = iShape.Control.TopLeftCell.Address & ":" & iShape.Control.BottomRightCell.Address
        Catch ex As Exception
        End Try
        Try
            If iShapeWidth >= 0 Then iShape.Control.Width = iShapeWidth
            If iShapeHeight >= 0 Then iShape.Control.Height = iShapeHeight
        Catch ex As Exception
        End Try
        Try
            If m_ExcelZoom <> 100 Then BExConnect.ExcelApplication.Windows(1).Zoom = m_ExcelZoom
        Catch ex As Exception
        End Try

        If m_AppIsRTL Then Worksheet.DisplayRightToLeft = True

        Return oReturnValue

    End Function

    ''' <summary>
    ''' Clears the old range and icon shapes, then deletes the design shape. Expected COM, null,
    ''' argument and DeleteMe failures are ignored, and anything else is rethrown as
    ''' "CriticalProgramError". pDesignShape is Nothing afterwards, so IsDeleted reports True.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        oIsDeleting = True

        Try
            OnRenderClearOldRange()
            pDesignShape.Delete(Application)
        Catch ex As COMException
        Catch ex As NullReferenceException
        Catch ex2 As ArgumentException
        Catch ex3 As BExItem.DeleteMe
            'do nothing, the item will soon be deleted anyway
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

        pDesignShape = Nothing

    End Sub

    ''' <summary>
    ''' Detaches handlers before dropping references; RaiseRemove runs while the fields are still
    ''' set, and then every field returns to its initial value.
    ''' </summary>
    Protected Overrides Sub OnDispose()

        If pDesignShape IsNot Nothing Then
            RemoveHandler pDesignShape.Clicked, AddressOf pDesignShape_Clicked
        End If
        RemoveHandler oBExApplication.F4ValueHelp, AddressOf oBExApplication_F4ValueHelp

        RaiseRemove()

        oAutofitRangeAddress = Nothing
        oBExApplication = Nothing
        oCurrentlySwitchingToOlapMode = False
        oInfoObjectLocation = Nothing
        oShapeList = Nothing

        pAddinAdjusted = False
        pContextMenu = Nothing
        pContextMenuEntries = Nothing
        pDesignShape = Nothing
        pDragAndDropProcessor = Nothing
        pRange = Nothing
        pScreenUpdating = False
        pShapeWasRightClicked = False

    End Sub

#End Region ' ITEM_LIFETIME

#Region "ITEM_EVENTS"

    ''' <summary>
    ''' Overridable; the base returns False, so RegisterDragSource never registers this item unless
    ''' a subclass accepts the drag.
    ''' </summary>
    Protected Overridable Function OnDrag(ByVal iDropSource As BExDragAndDropProcessor.BExDragSource) As Boolean

    End Function

    Protected Overridable Sub OnDrop(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)

    End Sub

    Protected Friend Overridable Sub OnDropNoTarget(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)

    End Sub

    ''' <summary>
    ''' Overridable; it receives the resolved range and sets cHandled to stop other items from
    ''' handling the same F4 request.
    ''' </summary>
    Protected Overridable Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
    End Sub

    ''' <summary>
    ''' Matches the Clicked event signature so it can be attached to icon shapes, and passes only
    ''' the shape on.
    ''' </summary>
    Protected Sub OnIconClick(ByVal iShape As BExShape, ByVal iParent As BExItem)
        OnIconClickThreaded(iShape)
    End Sub

    Protected Overridable Sub OnIconClickThreaded(ByVal iShape As BExShape)
    End Sub

    ''' <summary>
    ''' Called with cIsInRange already True; an override can set it back to False.
    ''' </summary>
    Protected Overridable Sub OnIsInRange(ByRef cIsInRange As Boolean)

    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)

    End Sub

    Protected Overrides Sub OnCollectProperties(ByRef iParameter As BExParameter, ByVal iDataProvider As BExDataProvider)
        MyBase.OnCollectProperties(iParameter, iDataProvider)
    End Sub

    Protected Overrides Sub OnNewResultSet()
        MyBase.OnNewResultSet()

    End Sub

    ''' <summary>
    ''' The base render only checks that the range still resolves and throws DeleteMe when it does
    ''' not.
    ''' </summary>
    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        If Range Is Nothing Then
            Throw New BExItem.DeleteMe
        End If
    End Sub

    ''' <summary>
    ''' Clears contents and formats of the current address and deletes the icon shapes, detaching
    ''' each handler before the delete. Only COM errors are ignored, and a missing range throws
    ''' DeleteMe first.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()
        If Range Is Nothing Then
            Throw New BExItem.DeleteMe
        End If
        ClearAddress(RangeAddress, True, True)
        For Each cShape As BExShape In oShapeList
            Try
                RemoveHandler cShape.Clicked, AddressOf OnIconClick
                cShape.Delete(Application)
            Catch ex As COMException
            End Try
        Next

        oShapeList.Clear()

    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub

    Protected Overridable Sub OnSwitchToRuntimeMode()

    End Sub

    Protected Overridable Sub OnSwitchToDesignMode()

    End Sub

#End Region ' ITEM_EVENTS

    ''' <summary>
    ''' Overridable; the base version returns 0.
    ''' </summary>
    Protected Friend Overridable Function RecordCount() As Integer

    End Function

    ''' <summary>
    ''' Re-inserts every entry under a newly built key with the same sheet name and address, passing
    ''' through a temporary table because a Hashtable cannot be changed while its keys are
    ''' enumerated. The values stay the same; only the keys are rebuilt and hashed again.
    ''' </summary>
    Protected Sub ResetAddress()

        Dim cAddress As String
        Dim cLocation As InfoObjectLocation
        Dim NewLoc As InfoObjectLocation
        Dim m_ObjectLocation As New Hashtable
        Dim m_WBName As String = Application.Workbook.Name

        For Each cLocation In oInfoObjectLocation.Keys
            cAddress = CType(oInfoObjectLocation.Item(cLocation), String)
            NewLoc = New InfoObjectLocation
            NewLoc.RangeAddress = cLocation.RangeAddress
            NewLoc.WorksheetName = cLocation.WorksheetName
            m_ObjectLocation.Add(NewLoc, cAddress)
        Next
        oInfoObjectLocation.Clear()
        For Each cLocation In m_ObjectLocation.Keys
            cAddress = CType(m_ObjectLocation.Item(cLocation), String)
            NewLoc = New InfoObjectLocation
            NewLoc.RangeAddress = cLocation.RangeAddress
            NewLoc.WorksheetName = cLocation.WorksheetName
            oInfoObjectLocation.Add(NewLoc, cAddress)
        Next

    End Sub

    ''' <summary>
    ''' RANGE is applied only when it is non-empty and differs from the current address. The old
    ''' address is cleared after the move, on the current sheet, unless the move left it unchanged.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)

        If iParameter.Item("RANGE", 0) <> "" Then
            ' The addresses are compared as strings, and the getter doubles single cells in
            ' absolute form. Example: a saved "B2" differs from the current "$B$2:$B$2" and is
            ' assigned again, but afterwards RangeAddress equals the old value, so nothing is
            ' cleared.
            Dim m_NewRangeAddress As String = iParameter.Item("RANGE", 0), m_CurrentRangeAddress As String = RangeAddress

            If m_CurrentRangeAddress <> m_NewRangeAddress Then
                RangeAddress = m_NewRangeAddress
                If m_CurrentRangeAddress <> "" AndAlso RangeAddress <> m_CurrentRangeAddress Then
                    ' Events are off while the old range is cleared, so the clear is no input into the item.
                    Dim lEnableEvents As Boolean = BExConnect.EnableEvents
                    BExConnect.EnableEvents = False
                    Try
                        ' The whole old address is cleared, including any cells it shares with the
                        ' new range.
                        Range(Worksheet.Name, m_CurrentRangeAddress).Clear()
                    Catch exc As COMException

                    Catch exc As NullReferenceException

                    End Try
                    BExConnect.EnableEvents = lEnableEvents
                End If
            End If
        End If

        ' A Trace.Flush failure is rethrown as "CriticalProgramError".
        Try
            Trace.Flush()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Protected Overloads Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)

    End Sub

    Protected Overridable Sub SetDefaultProperties()

    End Sub

    ''' <summary>
    ''' Reuses the shape named by DESIGN_SHAPE when it can be found, and otherwise creates a new one
    ''' from DesignShapeTemplateName on the SHEET sheet. Icon shapes listed under SHAPE_NAME are
    ''' then reattached. A sheet that cannot be found, a failed OnAction fix or a COM error while
    ''' creating disposes the item and throws DeleteMe; a failed picture throws CreationFailed.
    ''' </summary>
    Protected Overridable Sub CreateDesignShape(ByVal iParameter As BExParameter)
        Dim m_ShapeName As String = iParameter.Item("DESIGN_SHAPE", 0)
        Dim m_OldShape As Object = Nothing, m_Shapes As IDictionary, i As Integer

        Dim NewShapeName As String
        If m_ShapeName <> "" Then
            Dim m_Sheet As Object = Nothing
            'Get the worksheet where the designshape is located
            Try
                ' The sheet is activated as well as looked up. If SHEET does not resolve, every
                ' sheet is searched for a shape with that name, and the last match wins.
                m_Sheet = Application.Workbook.WorkSheets(iParameter.Item("SHEET", 0))
                m_Sheet.Activate()
            Catch ex2 As COMException

                Dim m_Worksheet As Object
                For Each m_Worksheet In Application.Workbook.Worksheets
                    Try
                        Dim currentShape As Object = m_Worksheet.shapes(m_ShapeName)

                        If BExConnect.ExcelVersion = 12 And BExConnect.ExcelApplication.Build < 6406 Then
                            m_Sheet = currentShape.parent.parent
                        Else
                            m_Sheet = currentShape.parent
                        End If
                    Catch ex As ArgumentException

                    Catch ex As COMException

                    End Try

                Next
            End Try

            If m_Sheet Is Nothing Then
                Me.Dispose()
                Throw New BExItem.DeleteMe
            End If

            Try
                ' When several shapes share the name, the last one wins.
                For Each item As Object In m_Sheet.Shapes
                    If item.Name = m_ShapeName Then
                        m_OldShape = item
                    End If
                Next

            Catch ex As COMException
                Trace.WriteLine(" BExExcelItem:SetDesignShape -- The excel sheet we are trying to get is wrong ")
            Catch ex8 As AccessViolationException
                ' An access violation while enumerating deletes the named shape from the sheet, so
                ' a new one is created below unless the loop had already found it.
                m_Sheet.Shapes(m_ShapeName).Delete()
            End Try
            Try
                If Application.Properties.ProtectWB Then
                    Application.Workbook.Worksheets(iParameter.Item("SHEET", 0)).Unprotect(Application.Properties.Password)
                End If
            Catch myCOMException As COMException
                Trace.WriteLine("BExExcelItem.CreateDesignShape: " & myCOMException.Message)
            End Try
            If Not m_OldShape Is Nothing Then

                Try
                    ' Keeps only the text after the last "!" of the shape's OnAction. Example:
                    ' "Book.xlsm!RunMacro" becomes "RunMacro"; a value without "!" is left as it
                    ' is.
                    Dim newName As String = CStr(m_OldShape.OnAction)
                    If Len(newName) > 0 Then
                        newName = newName.Substring(newName.LastIndexOf("!") + 1)
                        If Len(newName) > 0 Then m_OldShape.OnAction = newName
                    End If
                Catch ex0 As COMException
                    Trace.WriteLine("BExExcelItem.SetDesignShape: " & ex0.Message)
                    Me.Dispose()
                    Throw New BExItem.DeleteMe
                End Try

            End If
        End If
        If m_OldShape Is Nothing Then
            Try
                pDesignShape = BExShape.CreateShapeFromFile("DesignMode", Application.Workbook.Sheets(iParameter.Item("SHEET", 0)), DesignShapeTemplateName, Me, "", "", True, BExShape.BExShapePlacement.MoveAndSize, False, Nothing, Nothing)
            Catch ex As BExShape.FailedToAddPicture
                Throw New BExItem.CreationFailed()
            Catch ex As COMException
                Me.Dispose()
                Throw New BExItem.DeleteMe
            End Try
            ' A new shape is hidden in Plain mode and shown otherwise.
            If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Plain Then
                pDesignShape.Control.Visible = BExConnect.BExMsoTriState.msoFalse
            Else
                pDesignShape.Control.Visible = BExConnect.BExMsoTriState.msoCTrue
            End If
        Else
            NewShapeName = CStr(m_OldShape.name)
            pDesignShape = BExShape.CreateShapeFromExistingExcelObject(m_OldShape, NewShapeName, DesignShapeTemplateName, Me)
        End If

        ' Icon shapes are found on the sheet the design shape is on, since pRange is still Nothing
        ' at this point. A name that is no longer on the sheet raises ArgumentException and is
        ' skipped.
        m_Shapes = iParameter.ItemList("SHAPE_NAME")
        For Each i In m_Shapes.Keys
            Dim m_ShName As String = iParameter.Item("SHAPE_NAME", i)
            Dim m_shCommand As String = iParameter.Item("SHAPE_COMMAND", i), m_ShType As String = iParameter.Item("SHAPE_TYPE", i)

            Try
                m_OldShape = Worksheet.Shapes.Item(m_ShName)

                Dim m_Shape As BExShape
                Try
                    m_Shape = BExShape.CreateShapeFromExistingExcelObject(m_OldShape, m_shCommand, m_ShType, _
                                        Me)

                    oShapeList.Add(m_Shape)
                    AddHandler m_Shape.Clicked, AddressOf OnIconClick
                Catch ex2 As BExShape.FailedToAddPicture
                    Throw New BExItem.CreationFailed()
                End Try
            Catch ex As ArgumentException
                'NOP
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Overridable; when True, pDesignShape_OnMoved leaves RangeAddress alone.
    ''' </summary>
    Protected Overridable Function CheckIfItemButton() As Boolean

        Return False

    End Function

    ''' <summary>
    ''' BExDeSer_ItemProp is used without New and its fields are assigned, so it is a structure:
    ''' each Add stores a copy, and reusing the variable does not change entries already added. All
    ''' four entries keep index 0; an unreachable sheet throws DeleteMe, which GetAttributes
    ''' handles.
    ''' </summary>
    Private Sub GetAttributesGeneral(ByVal iPropList As IList)
        Dim m_DeSerProperty As BExDeSer_ItemProp
        m_DeSerProperty.Name = "EXCEL_NAME"
        m_DeSerProperty.Value = pExcelName
        iPropList.Add(m_DeSerProperty)

        m_DeSerProperty.Name = "SHEET"
        Try
            m_DeSerProperty.Value = Worksheet.Name
        Catch ex As COMException

            Throw New BExItem.DeleteMe
        End Try

        iPropList.Add(m_DeSerProperty)

        m_DeSerProperty.Name = "DESIGN_SHAPE"
        m_DeSerProperty.Value = pDesignShape.Name
        iPropList.Add(m_DeSerProperty)

        m_DeSerProperty.Name = "RANGE"
        m_DeSerProperty.Value = RangeAddress
        iPropList.Add(m_DeSerProperty)
    End Sub

    ''' <summary>
    ''' Index starts at 1 and rises once per non-null shape, and the three properties of a shape
    ''' share that index. Example: two shapes give index 1 and index 2, which CreateDesignShape
    ''' reads back through ItemList("SHAPE_NAME").
    ''' </summary>
    Private Sub GetAttributesShapes(ByVal iPropList As IList)
        Dim cShape As BExShape, m_DeSerProperty As BExDeSer_ItemProp
        For Each cShape In oShapeList
            If Not (cShape Is Nothing) Then
                m_DeSerProperty.Name = "SHAPE_NAME"
                m_DeSerProperty.Index += 1
                m_DeSerProperty.Value = cShape.Name
                iPropList.Add(m_DeSerProperty)

                m_DeSerProperty.Name = "SHAPE_COMMAND"
                m_DeSerProperty.Value = cShape.Command
                iPropList.Add(m_DeSerProperty)

                m_DeSerProperty.Name = "SHAPE_TYPE"
                m_DeSerProperty.Value = cShape.Id
                iPropList.Add(m_DeSerProperty)
            End If
        Next
    End Sub

#End Region 'METHODS

#Region "EVENT_HANDLERS"

    ''' <summary>
    ''' Every item receives this event. An item that is already handled or on another sheet returns
    ''' at once, and errors go to the global unhandled-exception path instead of propagating.
    ''' </summary>
    Private Sub oBExApplication_F4ValueHelp(ByVal iSheetName As String, ByVal iRangeAddress As String, _
             ByRef cHandled As Boolean) Handles oBExApplication.F4ValueHelp
        Try
            If cHandled Then Return

            If WorksheetName <> iSheetName Then Return
            Dim iRange As Object = Range(iSheetName, iRangeAddress)
            OnF4ValueHelp(iRange, cHandled)
        Catch ex As Exception
            BExConnect.Application_UnhandledException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Answers a hit test by setting iExcelItem to itself. Because an earlier answer is not
    ''' checked, a later intersecting item overwrites it. Deleted items and late-binding, null or
    ''' COM errors answer nothing.
    ''' </summary>
    Private Sub oBExApplication_IsInRange(ByVal iRange As Object, ByRef iExcelItem As BExExcelItem) Handles oBExApplication.IsInRange
        Try
            If IsDeleted Then Return

            If IntersectsWith(iRange, Range) Then

                iExcelItem = Me
                Return
            End If

        Catch exc3 As System.MissingMemberException

        Catch nre As NullReferenceException
        Catch excom As COMException
        End Try
    End Sub

    Private Sub oBExApplication_PostProcessSave() Handles oBExApplication.PostProcesSave
        ' when modified name is configured in ini file, key is not get correctly 
        ResetAddress()
    End Sub

    ''' <summary>
    ''' Acts only for the active workbook; a deleted item is removed. Otherwise the shape is locked,
    ''' brought to the front, unrotated, shown and laid over the range, with width capped at 10000
    ''' and height at 100000 points, before the OnSwitchToDesignMode hook runs.
    ''' </summary>
    Private Sub oBExApplication_SwitchToDesignMode() Handles oBExApplication.SwitchToDesignMode

        Try
            If Application.WorkbookName <> BExConnect.ActiveWorkbookName Then Return
        Catch ex As NullReferenceException
            Return
        End Try


        If IsDeleted Then
            Application.Items.Delete(Name)
            Return
        End If

        Dim cRange As Object = Range

        Try
            pDesignShape.Control.LockAspectRatio = BExConnect.BExMsoTriState.msoFalse
            pDesignShape.Control.Locked = True
            pDesignShape.Control.ZOrder(BExConnect.BExMsoZOrderCmd.msoBringToFront)
            pDesignShape.Control.Rotation = 0
            pDesignShape.Control.Visible = BExConnect.BExMsoTriState.msoTrue
            pDesignShape.Visible = BExConnect.BExMsoTriState.msoTrue
            ' A range that no longer resolves makes these late-bound calls fail with a null
            ' reference, which is only traced.
            pDesignShape.Control.Top = cRange.Top
            pDesignShape.Control.Left = cRange.Left
            pDesignShape.Control.Width = Math.Min(10000, cRange.Width)
            pDesignShape.Control.Height = Math.Min(100000, cRange.Height)

        Catch exc As COMException
            Trace.WriteLine("Setting the design shape to the item has failed")
        Catch ex As NullReferenceException
            Trace.WriteLine("Setting the design shape to the item has failed")
        Catch ex2 As Exception
            Throw New Exception("CriticalProgramError", ex2)
        End Try


        OnSwitchToDesignMode()

    End Sub

    ''' <summary>
    ''' Unlike the switch to design mode, there is no active-workbook check. The shape's position is
    ''' first copied back into RangeAddress if it was right-clicked, then the shape is hidden; COM
    ''' or null errors remove the item.
    ''' </summary>
    Private Sub oBExApplication_SwitchToRuntimeMode() Handles oBExApplication.SwitchToAnalysisMode
        If IsDeleted Then

            If Not Application Is Nothing Then

                Try
                    Application.Items.Delete(Name)
                Catch ex2 As NullReferenceException
                End Try
            End If

            Return

        End If

        oCurrentlySwitchingToOlapMode = True

        pDesignShape_OnMoved()
        pShapeWasRightClicked = False

        Try
            pDesignShape.Control.Visible = BExConnect.BExMsoTriState.msoFalse
            pDesignShape.Visible = BExConnect.BExMsoTriState.msoFalse
            pDesignShape.Control.Rotation = 0
            OnSwitchToRuntimeMode()
            oCurrentlySwitchingToOlapMode = False
        Catch ex As COMException
            Application.Items.Delete(Name)
        Catch ex2 As NullReferenceException
            If Not Application Is Nothing Then
                If Not Application.Items Is Nothing Then
                    If Not Application.Items(Name) Is Nothing Then
                        Application.Items.Delete(Name)
                    End If
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The shape's position is synced before the flag is cleared. A failed password check stops the
    ''' dialog, and a lost connection is shown as a server error box instead of propagating.
    ''' </summary>
    Private Sub pDesignShape_Clicked(ByVal iShape As BExShape, ByVal iParent As BExItem) Handles pDesignShape.Clicked
        Try
            pShapeWasRightClicked = False

            pDesignShape_OnMoved()
            If Not Application.CheckAndProcessPasswordValidation() Then
                Return
            End If

            Me.PropertiesDialog(False)
        Catch con As BExApplication.BExConnectionLostException
            BExTools.ShowServerErrorBox(con)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing unless the shape was armed by ShapeOverRange, and the flag is not cleared here.
    ''' Every RangeAddress read repeats the sync until a click or a runtime switch clears it.
    ''' </summary>
    Private Sub pDesignShape_OnMoved()
        If Not pShapeWasRightClicked Then Exit Sub

        If CheckIfItemButton() Then Return

        RangeAddress = DesignShapeAddress
    End Sub

    ''' <summary>
    ''' Requires Synchronize. When the range hit intersects this item, the drop source is filled
    ''' with this item and an Undefined type and then handed to OnDrag. A DeleteMe from resolving
    ''' the range is not caught here.
    ''' </summary>
    Private Sub pDragAndDropProcessor_DetermineDropSource(ByVal iRangeAddress As String, _
         ByVal iSheetName As String, ByVal iDropSource As BExDragAndDropProcessor.BExDragSource) _
         Handles pDragAndDropProcessor.DetermineDropSource
        If Not Application.Synchronize Then Return

        Dim iRange As Object = Range(iSheetName, iRangeAddress)
        If IntersectsWith(iRange, Range) Then
            iDropSource.RangeAddress = iRangeAddress
            iDropSource.SheetName = iSheetName
            iDropSource.Item = Me
            iDropSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.Undefined
            OnDrag(iDropSource)
        End If

    End Sub

    ''' <summary>
    ''' Marks the range as inside this item and lets OnIsInRange veto it. Late-binding, COM and null
    ''' errors are ignored, while DeleteMe removes the item.
    ''' </summary>
    Private Sub pDragAndDropProcessor_IsInRange(ByVal iSheetName As String, ByVal iRangeAddress As String, ByRef eIsInRange As Boolean) _
        Handles pDragAndDropProcessor.IsInRange
        Try
            Dim iRange As Object = Range(iSheetName, iRangeAddress)
            If IntersectsWith(iRange, Range) Then
                eIsInRange = True

                OnIsInRange(eIsInRange)
            End If
        Catch ex2 As COMException

        Catch ex3 As System.MissingMemberException

        Catch ex4 As NullReferenceException

        Catch exc As BExItem.DeleteMe
            Application.Items.Delete(Name)
        End Try

    End Sub

    ''' <summary>
    ''' cDragSource is replaced only when OnDrag accepts the filled source; otherwise the caller's
    ''' value stays as it was.
    ''' </summary>
    Private Sub pDragAndDropProcessor_RegisterDragSource(ByVal iRangeAddress As String, _
        ByVal iSheetName As String, ByRef cDragSource As BExDragAndDropProcessor.BExDragSource) _
        Handles pDragAndDropProcessor.RegisterDragSource
        Dim DragSource As New BExDragAndDropProcessor.BExDragSource
        Dim iRange As Object = Range(iSheetName, iRangeAddress)
        If IntersectsWith(iRange, Range) Then
            DragSource.RangeAddress = iRangeAddress
            DragSource.SheetName = iSheetName
            DragSource.Item = Me
            DragSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.Undefined

            If OnDrag(DragSource) Then
                cDragSource = DragSource
            End If

        End If
    End Sub

    ''' <summary>
    ''' Needs SupportsDragAndDrop and Synchronize. The target's parent must be the very same sheet
    ''' object, compared by reference, and the target must intersect the item before OnDrop is
    ''' called.
    ''' </summary>
    Private Sub pDragAndDropProcessor_RetrieveDropHandlerInsideItemRange(ByVal iRange As Object, _
        ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler) _
        Handles pDragAndDropProcessor.RetrieveDropHandlerInsideItemRange
        If Not SupportsDragAndDrop Then Exit Sub
        If Not Application.Synchronize Then Return

        Try

            Dim iTargetRange As Object

            iTargetRange = iRange
            If iTargetRange Is Nothing Then
                Return
            End If

            If iTargetRange.parent Is Worksheet AndAlso IntersectsWith(iTargetRange, Range) Then
                OnDrop(iTargetRange, cDropHandler)
            End If
        Catch ex As COMException
            Trace.WriteLine("BExExcelItem.OnDrop: " & ex.Message)
        Catch ex As BExItem.DeleteMe
            Trace.WriteLine("BExExcelItem.OnDrop: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other processor handlers it has no Handles clause. It calls OnDropNoTarget only
    ''' when the target does not intersect this item.
    ''' </summary>
    Friend Sub pDragAndDropProcessor_RetrieveDropHandlerOutsideItemRange(ByVal iRangeAddress As String, _
        ByVal iSheetName As String, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)
        If Not Application.Synchronize Then Return

        Try
            Dim iTargetRange As Object = Range(iSheetName, iRangeAddress)
            If iTargetRange Is Nothing Then
                Return
            End If

            If Not IntersectsWith(iTargetRange, Range) Then
                OnDropNoTarget(iTargetRange, cDropHandler)
            End If
        Catch ex As COMException
            Trace.WriteLine("BExExcelItem.OnDrop: " & ex.Message)
        Catch ex As BExItem.DeleteMe
            Trace.WriteLine("BExExcelItem.OnDrop: " & ex.Message)
        End Try
    End Sub

    Private Sub oBExApplication_WrapText() Handles oBExApplication.WrapText
    End Sub

#End Region ' EVENT_HANDLERS

#Region "INTERNAL_METHODS"

    ''' <summary>
    ''' The shared psDic table holds the standard menu entries, keyed by MenuEntry and built once.
    ''' Each instance keeps its own ordered list of custom entries plus a standard table keyed by
    ''' string that Visibility checks first.
    ''' </summary>
    Public Class BExMenuCustomization

        Protected oCustomMenu As IList
        Protected oStandardMenu As IDictionary

        Private Shared psDic As IDictionary
        ''' <summary>
        ''' psDic is created on first use. Hashtable.Add throws on a duplicate key, so each
        ''' MenuEntry can be registered only once.
        ''' </summary>
        Private Shared Sub Add(ByVal iInternalKey As MenuEntry, ByVal iKey As String, ByVal iText As String)
            If psDic Is Nothing Then psDic = New Hashtable

            Dim m_Entry As Entry
            m_Entry.InternalKey = iInternalKey
            m_Entry.Key = iKey
            m_Entry.Text = iText
            psDic.Add(iInternalKey, m_Entry)
        End Sub

        ''' <summary>
        ''' Runs once before the class is first used. Every MenuEntry member except HierarchyDrill
        ''' gets an entry.
        ''' </summary>
        Shared Sub New()

            Add(MenuEntry.Back, "033", BExAddInTexts.Back)
            Add(MenuEntry.BackToStart, "034", BExAddInTexts.BackToStart)
            Add(MenuEntry.Forward, "278", BExAddInTexts.Forward)
            Add(MenuEntry.Filter, "141", "&" & BExAddInTexts.KeepFilterValue)
            Add(MenuEntry.FilterOnAxis, "310", "&" & BExAddInTexts.KeepFilterValueOnAxis)
            Add(MenuEntry.SelectFilter, "L30", BExAddInTexts.SelectFilterValue)
            Add(MenuEntry.RemoveFilter, "273", BExAddInTexts.RemoveFilter)
            Add(MenuEntry.FilterDrillDown, "140", BExAddInTexts.FilterAndDrillDown)
            Add(MenuEntry.DrillDown, "052", BExAddInTexts.DrillDown(""))
            Add(MenuEntry.ExchangeObjects, "053", BExAddInTexts.ExchangeWith("&"))
            Add(MenuEntry.RemoveDrillDown, "191", BExAddInTexts.RemoveDrillDown)
            Add(MenuEntry.SwitchAxis, "312", BExAddInTexts.SwapAxes)
            Add(MenuEntry.Sort, "185", BExAddInTexts.SortAscending)
            Add(MenuEntry.CalculateResult, "L02", BExAddInTexts.CalculateResult)
            Add(MenuEntry.CalculateValue, "L03", BExAddInTexts.CalculateValue)
            Add(MenuEntry.CumulateValue, "L04", BExAddInTexts.CumulateValues)
            Add(MenuEntry.QueryProperties, "504", BExAddInTexts.QueryProperties)
            Add(MenuEntry.CurrencyConversion, "035", BExAddInTexts.CurrencyConversion)
            Add(MenuEntry.HierarchyStateActivate, "L24", BExAddInTexts.ActivateHierarchy)
            Add(MenuEntry.HierarchyStateDeactivate, "L25", BExAddInTexts.DeactivateHierarchy)
            Add(MenuEntry.HierarchyNodeExpand, "293", BExAddInTexts.ExpandHierarchyNode)
            Add(MenuEntry.HierarchyNodeCollapse, "294", BExAddInTexts.CollapseHierarchyNode)
            Add(MenuEntry.CharacteristicProperties, "503", BExAddInTexts.PropertiesWithDots)
            Add(MenuEntry.F4, "F4", BExAddInTexts.SelectValue)
            Add(MenuEntry.ValueCheck, "ValueCheck", BExAddInTexts.TransferValues)
            Add(MenuEntry.ValueSubmit, "ValueSubmit", BExAddInTexts.SaveValues)

        End Sub

        Public Enum MenuEntry
            Back
            Forward
            BackToStart
            Filter
            FilterOnAxis
            SelectFilter
            RemoveFilter
            FilterDrillDown
            DrillDown
            ExchangeObjects
            RemoveDrillDown
            SwitchAxis
            Sort
            CalculateResult
            CalculateValue
            CumulateValue
            QueryProperties
            CurrencyConversion
            HierarchyStateActivate
            HierarchyStateDeactivate
            HierarchyNodeExpand
            HierarchyNodeCollapse
            HierarchyDrill
            CharacteristicProperties
            F4
            ValueSubmit
            ValueCheck
        End Enum

        Public Structure Entry

            Public InternalKey As MenuEntry
            Public Key As String
            Public Text As String

        End Structure

        Public Sub ClearCustomMenuItems()
            Me.oCustomMenu.Clear()
        End Sub

        Public Sub New()
            oCustomMenu = New ArrayList
            oStandardMenu = New Hashtable
        End Sub

        ''' <summary>
        ''' The first custom entry with the same key is updated in place (entries are class
        ''' instances, so the change sticks); otherwise a new entry is appended. Keys therefore stay
        ''' unique among entries added here.
        ''' </summary>
        Friend Sub SetCustomMenuItem(ByVal iKey As String, ByVal iVisibility As BExMenuItem.BExVisibility, _
             ByVal iPosition As BExItemContextMenu.Position, ByVal iFunction As String, _
             ByVal iCellType As BExItemContextMenu.CellType, ByVal iText As String)

            Dim entry As BExExcelItem.BExMenuCustomizationEntry, Changed As Boolean = False

            For Each entry In oCustomMenu
                If entry.Key = iKey Then
                    entry.Visibility = iVisibility
                    entry.Position = iPosition
                    entry.FunctionName = iFunction
                    entry.CellType = iCellType
                    entry.Text = iText
                    Changed = True
                    Exit For
                End If
            Next

            If Not Changed Then
                oCustomMenu.Add(New BExExcelItem.BExMenuCustomizationEntry(iKey, iVisibility, iPosition, iFunction, iCellType, iText))
            End If
        End Sub

        ''' <summary>
        ''' Default property; it returns the cell type of the first custom entry with the key, or
        ''' CellType.All when there is none.
        ''' </summary>
        Default Public ReadOnly Property CellType(ByVal iKey As String) As BExItemContextMenu.CellType
            Get
                Dim cEntry As BExExcelItem.BExMenuCustomizationEntry, m_CellType As BExItemContextMenu.CellType

                For Each cEntry In Me.oCustomMenu
                    If cEntry.Key = iKey Then
                        m_CellType = cEntry.CellType
                        Return m_CellType
                    End If
                Next

                Return BExItemContextMenu.CellType.All

            End Get
        End Property

        ''' <summary>
        ''' Returns the internal list itself, so changes made through it change the menu.
        ''' </summary>
        Public ReadOnly Property CustomMenuItems() As ICollection
            Get
                Return Me.oCustomMenu
            End Get
        End Property

        ''' <summary>
        ''' Keys come out in the order the entries were added.
        ''' </summary>
        Public ReadOnly Property CustomMenuItemKeys() As ICollection
            Get
                Dim menu As New ArrayList, customMenu As BExExcelItem.BExMenuCustomizationEntry
                For Each customMenu In Me.oCustomMenu
                    menu.Add(customMenu.Key)
                Next
                Return menu
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the key has no custom entry.
        ''' </summary>
        Public ReadOnly Property FunctionName(ByVal iKey As String) As String
            Get
                Dim cEntry As BExExcelItem.BExMenuCustomizationEntry, m_FunctionName As String

                For Each cEntry In oCustomMenu
                    If cEntry.Key = iKey Then
                        m_FunctionName = cEntry.FunctionName
                        Return m_FunctionName
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Falls back to Position.Bottom when the key is unknown.
        ''' </summary>
        Public ReadOnly Property Position(ByVal iKey As String) As BExItemContextMenu.Position
            Get
                Dim cEntry As BExExcelItem.BExMenuCustomizationEntry, m_Position As BExItemContextMenu.Position

                For Each cEntry In oCustomMenu
                    If cEntry.Key = iKey Then
                        m_Position = cEntry.Position
                        Return m_Position
                    End If
                Next

                Return BExItemContextMenu.Position.Bottom
            End Get
        End Property

        Public ReadOnly Property Text(ByVal iKey As String) As String
            Get
                Dim customEntry As BExExcelItem.BExMenuCustomizationEntry

                For Each customEntry In oCustomMenu
                    If customEntry.Key = iKey Then
                        Return customEntry.Text
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' A standard entry with the key takes precedence over a custom one; a key found in neither
        ''' gives Never.
        ''' </summary>
        Friend ReadOnly Property Visibility(ByVal iKey As String) As BExMenuItem.BExVisibility
            Get

                Dim cEntry As BExExcelItem.BExMenuCustomizationEntry

                If Me.oStandardMenu.Contains(iKey) Then
                    cEntry = CType(Me.oStandardMenu(iKey), BExExcelItem.BExMenuCustomizationEntry)

                    Return cEntry.Visibility
                Else
                    For Each cEntry In oCustomMenu
                        If cEntry.Key = iKey Then
                            Return cEntry.Visibility
                        End If
                    Next

                    Return BExMenuItem.BExVisibility.Never
                End If


            End Get
        End Property

        Public ReadOnly Property StandardMenuItems() As ICollection
            Get
                Return oStandardMenu.Values
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One menu entry: key, visibility, position, macro name, cell type and text. Only the key is
    ''' fixed after construction.
    ''' </summary>
    Public Class BExMenuCustomizationEntry

        Protected oCellType As BExItemContextMenu.CellType
        Protected oFunction As String
        Protected oKey As String
        Protected oPosition As BExItemContextMenu.Position
        Friend oVisibility As BExMenuItem.BExVisibility
        Protected oText As String


        ''' <summary>
        ''' Position and cell type arrive as strings and are converted implicitly on assignment; a
        ''' string that does not convert throws InvalidCastException.
        ''' </summary>
        Friend Sub New(ByVal iKey As String, ByVal iVisibility As BExMenuItem.BExVisibility, _
         ByVal iPosition As String, ByVal iFunction As String, _
         ByVal iCellType As String, ByVal iText As String)
            Me.oKey = iKey
            Me.oVisibility = iVisibility
            Me.oPosition = iPosition
            Me.oFunction = iFunction
            Me.oCellType = iCellType
            Me.oText = iText

        End Sub



        ''' <summary>
        ''' Defaults to the bottom position, no macro and all cell types.
        ''' </summary>
        Friend Sub New(ByVal iKey As String, ByVal iVisibility As BExMenuItem.BExVisibility, ByVal iText As String)
            Me.oKey = iKey
            Me.oVisibility = iVisibility
            Me.oPosition = BExItemContextMenu.Position.Bottom
            Me.oFunction = Nothing
            Me.oCellType = BExItemContextMenu.CellType.All
            Me.oText = iText

        End Sub

        Public Property CellType() As BExItemContextMenu.CellType
            Get
                Return Me.oCellType
            End Get
            Set(ByVal iCellType As BExItemContextMenu.CellType)
                Me.oCellType = iCellType
            End Set
        End Property

        Public Property FunctionName() As String
            Get
                Return Me.oFunction
            End Get
            Set(ByVal iMacroName As String)
                Me.oFunction = iMacroName
            End Set
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return Me.oKey
            End Get
        End Property

        Public Property Position() As BExItemContextMenu.Position
            Get
                Return Me.oPosition
            End Get
            Set(ByVal iPosition As BExItemContextMenu.Position)
                Me.oPosition = iPosition
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Me.oText
            End Get
            Set(ByVal iText As String)
                Me.oText = iText
            End Set
        End Property

        Friend Property Visibility() As BExMenuItem.BExVisibility
            Get
                Return Me.oVisibility
            End Get
            Set(ByVal iVisibility As BExMenuItem.BExVisibility)
                Me.oVisibility = iVisibility
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Key type of oInfoObjectLocation; as a structure it compares by field values, which
    ''' ResetAddress and GetInfoObjectFromLocation depend on.
    ''' </summary>
    Protected Friend Structure InfoObjectLocation
        Friend WorksheetName As String
        Friend RangeAddress As String
    End Structure

#End Region 'INTERNAL_METHODS


#Region "IBexExcelItem -ImplementationOfAbstract"
    Public MustOverride ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
    ''' <summary>
    ''' Called from the base constructor, before the subclass's own initializers run.
    ''' </summary>
    Protected MustOverride Sub CreateStandardContextMenu()
    ''' <summary>
    ''' Used by CreateDesignShape both when creating a new design shape and when reattaching an
    ''' existing one.
    ''' </summary>
    Protected MustOverride ReadOnly Property DesignShapeTemplateName() As String
    ''' <summary>
    ''' Read on every PropertiesDialog call; an Abort result must carry its reason in the form's
    ''' Tag.
    ''' </summary>
    Protected MustOverride ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
#End Region

End Class
