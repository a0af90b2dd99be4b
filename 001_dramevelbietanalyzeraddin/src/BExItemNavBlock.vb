' Renders and drives a navigation block, a worksheet area that lists the dimensions of a data
' provider's query: one caption cell per dimension, optionally followed by a cell of drill and
' filter icons and a cell of filter text. Settings arrive through SetAttributes and are written
' back by GetAttributes as "X" flag parameters. OnRender calls RenderNavigationBlock, which lays
' the cells out through CreateNavigationBlock and its CreateNavigationBlockItem helpers;
' RecordCount and ColumnCount size the item range. While drawing, the block fills lookup tables
' keyed by cell position or address. The double-click, sheet-change, drag-and-drop and icon-click
' handlers read those tables to turn user actions into expand, filter or exchange requests on the
' query, each followed by FrontendUpdate and Render.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExApplication
Imports dramevel.bi.et.analyzer.api.BExResult
Imports dramevel.bi.et.common
Imports dramevel.bi.et.selector.api
Imports dramevel.bi.et.Communication

''' <summary>
''' Navigation Block Item Class
''' </summary>
''' <remarks></remarks>
<CLSCompliant(False)>
Public Class BExItemNavBlock
    Inherits BExExcelItem

#Region "Declarations"

    Private pDefaultNavPane As Boolean = False
    ''' <summary>
    ''' Clipping helper created in the constructor; it supplies the visible row window
    ''' (GetClipPart), the data range, the scroll bar rendering and its own persisted attributes.
    ''' </summary>
    Private pNavBlockClipArea As BExNavBlockClipArea
    Private pAllowNavigation As Boolean = False
    Private pAutoFit As Boolean = False
    Private pCustomStyle As Boolean = False
    ''' <summary>
    ''' Names of the dimensions to show, read by integer keys 0 to Count-1 in both GetAttributes and
    ''' CreateNavigationBlock. When it is empty, every displayable dimension of the request is drawn
    ''' instead.
    ''' </summary>
    Private pDisplayDimensions As IDictionary = New Hashtable
    Private pDisplayDimOnColumns As Boolean = False
    Private pDisplayDimOnRows As Boolean = False
    Private pDisplayDimOnSlicer As Boolean = False
    Private pDisplayFilterTexts As Boolean = False
    Private pDisplayFormats As Boolean = False
    Private pHighlightDrilldown As Boolean = False
    ''' <summary>
    ''' True lays dimensions side by side with pNumOfDimsPerRow per row; False stacks one dimension
    ''' per row.
    ''' </summary>
    Private pDisplayHorizontal As Boolean = False
    Private pDisplayIcons As Boolean = False
    ''' <summary>
    ''' Dimensions per row in horizontal mode. It is also the divisor in RecordCount, and zero means
    ''' "no limit" in both places.
    ''' </summary>
    Private pNumOfDimsPerRow As Integer = 0
    ''' <summary>
    ''' Snapshot of the last drawn range (values and shapes); it is written back to the sheet when
    ''' the provider is offline or the block is made visible again.
    ''' </summary>
    Private pContent As BExRange = Nothing
    ''' <summary>
    ''' Address of the area last drawn, kept so DeleteNavigationBlock can clear it even after
    ''' RangeAddress has moved.
    ''' </summary>
    Private pNavigationBlockAddress As String = Nothing
    ''' <summary>
    ''' Set by OnNewResultSet and reset by GetNavigationBlockValues.
    ''' </summary>
    Private pNewResult As Boolean = False
    ''' <summary>
    ''' Filter-text cells keyed by their address string; OnDrag refuses drags that start on one of
    ''' these cells.
    ''' </summary>
    Private pCellTypeAddress As IDictionary = New Hashtable
    ''' <summary>
    ''' Maps the sheet position (column, row) of each caption cell to its dimension; the
    ''' double-click and sheet-change handlers look the clicked cell up here.
    ''' </summary>
    Private pDimensionContent As IDictionary = New Hashtable
    ''' <summary>
    ''' First filter-text cell drawn for each InfoObject, returned by the default property
    ''' FilterRangeOfDimension.
    ''' </summary>
    Private pFilterRangeForDim As IDictionary = New Hashtable

#End Region

#Region "Public Enums"

    ''' <summary>
    ''' Classic and Custom differ in RecordCount, where Custom doubles the row count when no
    ''' dimensions per row are set, and in the horizontal offset of the filter icon.
    ''' </summary>
    Public Enum BExClippingStyle
        Classic
        Custom
    End Enum

    Public Enum BExClippingDisplay
        Clip = 0
        FullSize = 1
        Scroll = 2
    End Enum

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Reports autofit as off whenever the first column or first row of the item range is hidden,
    ''' and also when the range cannot be resolved; otherwise it returns the stored AUTOFIT flag.
    ''' </summary>
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean

        Get
            Try
                If Range.Columns(1).Hidden = True Then
                    Return False
                ElseIf Range.Rows(1).Hidden = True Then
                    Return False
                End If

            Catch nullEx As NullReferenceException
                Return False
            End Try

            Return pAutoFit

        End Get

    End Property

    ''' <summary>
    ''' Returns the cell holding the filter text for the given InfoObject name. The table is filled
    ''' only while drawing with filter texts enabled, so before the first render, or with texts off,
    ''' the lookup finds no entry.
    ''' </summary>
    Default Public ReadOnly Property FilterRangeOfDimension(ByVal iIobjnm As String) As Object
        Get
            Return pFilterRangeForDim.Item(iIobjnm)
        End Get
    End Property

    ''' <summary>
    ''' Lists the entries this item can offer in its context menu. CreateStandardContextMenu
    ''' separately marks the entries that are always shown, and that set also includes SortEnhanced.
    ''' </summary>
    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Dim lBExContextEntries As New ArrayList

            lBExContextEntries.Add(BExItemContextMenu.BExEntries.Back)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.BackToStart)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.Properties)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.SelectFilterValue)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.DrillDown)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.QueryProperties)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.RemoveDrillDown)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.RemoveFilter)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.DrillDown)
            lBExContextEntries.Add(BExItemContextMenu.BExEntries.DrillAcross)

            Return CType(lBExContextEntries.ToArray(GetType(BExItemContextMenu.BExEntries)), BExItemContextMenu.BExEntries())
        End Get
    End Property

#End Region

#Region "Internal Properties"

    ''' <summary>
    ''' Image file used as the placeholder shape while the workbook is in design mode.
    ''' </summary>
    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.DesignNavigationBlockIcon)
        End Get
    End Property

    ''' <summary>
    ''' A new properties dialog bound to this item is built on every access.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertiesForm() As Form
        Get
            Return New BExItemNavBlockProperties(Me)
        End Get

    End Property

    Protected Friend Property AllowNavigation() As Boolean
        Get
            Return pAllowNavigation
        End Get
        Set(ByVal Value As Boolean)
            pAllowNavigation = Value
        End Set
    End Property

    Protected Friend Property AutoFit() As Boolean
        Get
            Return pAutoFit
        End Get

        Set(ByVal value As Boolean)
            pAutoFit = value
        End Set

    End Property

    ''' <summary>
    ''' Maps the single pCustomStyle flag to the enum; any value other than Classic is stored as
    ''' Custom.
    ''' </summary>
    Protected Friend Property ClippingStyle() As BExClippingStyle
        Get
            If pCustomStyle Then
                Return BExClippingStyle.Custom
            Else
                Return BExClippingStyle.Classic
            End If
        End Get
        Set(ByVal value As BExClippingStyle)
            Select Case value
                Case BExClippingStyle.Classic
                    pCustomStyle = False
                Case Else
                    pCustomStyle = True
            End Select
        End Set
    End Property

    Protected Friend Property DisplayDimensions() As IDictionary
        Get
            Return pDisplayDimensions
        End Get
        Set(ByVal Value As IDictionary)
            pDisplayDimensions = Value
        End Set
    End Property

    Protected Friend Property DisplayDimensionsOnColumns() As Boolean
        Get
            Return pDisplayDimOnColumns
        End Get
        Set(ByVal Value As Boolean)
            pDisplayDimOnColumns = Value
        End Set
    End Property

    Protected Friend Property DisplayDimensionsOnRows() As Boolean
        Get
            Return pDisplayDimOnRows
        End Get
        Set(ByVal Value As Boolean)
            pDisplayDimOnRows = Value
        End Set
    End Property

    Protected Friend Property DisplayDimensionsOnSlicer() As Boolean
        Get
            Return pDisplayDimOnSlicer
        End Get
        Set(ByVal Value As Boolean)
            pDisplayDimOnSlicer = Value
        End Set
    End Property

    Protected Friend Property DisplayFilterTexts() As Boolean
        Get
            Return pDisplayFilterTexts
        End Get
        Set(ByVal Value As Boolean)
            pDisplayFilterTexts = Value
        End Set
    End Property

    Protected Friend Property DisplayFormats() As Boolean
        Get
            Return pDisplayFormats
        End Get
        Set(ByVal Value As Boolean)
            pDisplayFormats = Value
        End Set
    End Property

    Protected Friend Property HighlightDrilldown() As Boolean
        Get
            Return pHighlightDrilldown
        End Get
        Set(ByVal value As Boolean)
            pHighlightDrilldown = value
        End Set
    End Property

    Protected Friend Property DisplayHorizontal() As Boolean
        Get
            Return pDisplayHorizontal
        End Get
        Set(ByVal Value As Boolean)
            pDisplayHorizontal = Value
        End Set
    End Property

    Protected Friend Property DisplayIcons() As Boolean
        Get
            Return pDisplayIcons
        End Get
        Set(ByVal Value As Boolean)
            pDisplayIcons = Value
        End Set
    End Property

    ''' <summary>
    ''' Read back as zero when NUMBER_OF_DIMS_PER_ROW is empty in the stored parameters.
    ''' </summary>
    Protected Friend Property NumberOfDimensionsPerRow() As Integer
        Get
            Return pNumOfDimsPerRow
        End Get
        Set(ByVal Value As Integer)
            pNumOfDimsPerRow = Value
        End Set

    End Property

    Protected Overrides ReadOnly Property SupportsDragAndDrop() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The clip area needs a back reference to this item, so it is created here rather than in a
    ''' field initializer.
    ''' </summary>
    Public Sub New()
        pNavBlockClipArea = New BExNavBlockClipArea(Me)
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Resizes the item range to iRows by iColumns, starting from iRange or, if none is given, from
    ''' the current Range, and hands the resized Range back through iRange. When the clip area clips
    ''' vertically and already has an item range, that range wins and the requested sizes are
    ''' ignored.
    ''' </summary>
    Protected Friend Overloads Overrides Sub AdjustRange(ByRef iRange As Object, ByVal iRows As Integer, ByVal iColumns As Integer)
        Dim lRange As Object = Nothing
        ' // If the user didn't give an address, use the current range
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If

        ' Without any range there is nothing to resize, and iRange stays unchanged.
        If lRange Is Nothing Then
            Exit Sub
        End If

        ' // Set minimum of 1 in top left corner
        Dim lRows As Integer = iRows
        Dim lColumns As Integer = iColumns
        ' Non-positive sizes are raised to 1, so at least the top-left cell stays in the range.
        If lRows <= 0 Then lRows = 1
        If lColumns <= 0 Then lColumns = 1

        Try
            ' A clipped block takes its size from the scroll window rather than from the record
            ' count, so the buffer is recalculated first.
            If pNavBlockClipArea IsNot Nothing AndAlso pNavBlockClipArea.ClipModeY <> BExClipAreaAbstract.ClipMode.Full AndAlso pNavBlockClipArea.ItemRange IsNot Nothing Then
                pNavBlockClipArea.RecalcBuffer(False)
                RangeAddress = pNavBlockClipArea.ItemRange.Address
            Else
                ' set range to correct size
                Dim lTopLeft As Object = lRange.Cells(1, 1).Address & ":"
                Dim lBottomRight As Object = lRange.Cells(lRows, lColumns)
                RangeAddress = CStr(lTopLeft & lBottomRight.Address)
            End If
            iRange = Range
        Catch exc As System.Runtime.InteropServices.COMException
            Trace.WriteLine("BExExcelItem.AdjustRange: " & iRows.ToString & "," & iColumns.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Each dimension uses a caption column plus one column for icons and one for filter text when
    ''' those are enabled. For example, icons off and filter text on gives 2 columns; in horizontal
    ''' mode with 4 dimensions per row that becomes 8.
    ''' </summary>
    Protected Friend Overloads Overrides Function ColumnCount() As Integer
        Dim lColumnsPerDimension As Integer = 3
        If pDisplayIcons = False Then
            lColumnsPerDimension -= 1
        End If
        If pDisplayFilterTexts = False Then
            lColumnsPerDimension -= 1
        End If

        If pDisplayHorizontal = True Then
            Return (pNumOfDimsPerRow * lColumnsPerDimension)
        Else
            Return lColumnsPerDimension
        End If
    End Function

    Protected Overrides Sub CreateStandardContextMenu()
        Me.Item(BExItemContextMenu.BExEntries.Back) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.BackToStart) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.Properties) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.DrillDown) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.RemoveDrillDown) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.DrillAcross) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.QueryProperties) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.SelectFilterValue) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.RemoveFilter) = BExItemContextMenu.BExVisibility.Always
        Me.Item(BExItemContextMenu.BExEntries.SortEnhanced) = BExItemContextMenu.BExVisibility.Always
    End Sub

    ''' <summary>
    ''' Serialises the settings as name/value pairs: base attributes first, then the clip area's,
    ''' then this item's. Boolean flags are "X" when set and empty otherwise, which is exactly what
    ''' SetAttributes tests for.
    ''' </summary>
    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Dim lAttributes As New ArrayList
        Try
            ' An ArgumentNullException from the base means it had no attributes, so only this
            ' item's attributes are added.
            lAttributes.AddRange(MyBase.GetAttributes())
        Catch anEx As ArgumentNullException
            'no more attributes, don't add anything - else exception is thrown.
        End Try
        Dim lAttribute As BExDeSer_ItemProp

        pNavBlockClipArea.GetAttributes(lAttributes)

        lAttribute.Index = 0
        lAttribute.Name = "AUTOFIT"
        lAttribute.Value = CType(IIf(pAutoFit, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_FORMATS"
        lAttribute.Value = CType(IIf(pDisplayFormats, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "HIGHLIGHT_DRILLDOWN"
        lAttribute.Value = CType(IIf(pHighlightDrilldown, "X", ""), String)
        lAttributes.Add(lAttribute)

        ' One DISPLAY_DIMENSIONS entry is written per dimension, with its position as the index;
        ' SetAttributes reads them back as an item list.
        For i As Integer = 0 To pDisplayDimensions.Count - 1
            Dim dimname As String = CType(pDisplayDimensions(i), String)
            lAttribute.Index = i
            lAttribute.Name = "DISPLAY_DIMENSIONS"
            lAttribute.Value = dimname
            lAttributes.Add(lAttribute)
        Next

        ' Stored as the text "CUSTOM" or "CLASSIC"; SetAttributes treats anything other than
        ' "CUSTOM" as Classic.
        lAttribute.Index = 0
        lAttribute.Name = "NAV_BLOCK_STYLE"
        lAttribute.Value = CType(IIf(pCustomStyle = True, "CUSTOM", "CLASSIC"), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_FILTER_TEXTS"
        lAttribute.Value = CType(IIf(pDisplayFilterTexts, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "ALLOW_NAVIGATION"
        lAttribute.Value = CType(IIf(pAllowNavigation, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_ICONS"
        lAttribute.Value = CType(IIf(pDisplayIcons, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_DIMS_ON_COLUMNS"
        lAttribute.Value = CType(IIf(pDisplayDimOnColumns, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_DIMS_ON_ROWS"
        lAttribute.Value = CType(IIf(pDisplayDimOnRows, "X", ""), String)
        lAttributes.Add(lAttribute)

        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_DIMS_ON_SLICER"
        lAttribute.Value = CType(IIf(pDisplayDimOnSlicer, "X", ""), String)
        lAttributes.Add(lAttribute)

        ' DISPLAY_STYLE "X" means horizontal layout.
        lAttribute.Index = 0
        lAttribute.Name = "DISPLAY_STYLE"
        lAttribute.Value = CType(IIf(pDisplayHorizontal, "X", ""), String)
        lAttributes.Add(lAttribute)

        ' Stored as a number string; SetAttributes converts it back with CType, so a non-numeric
        ' value would raise an InvalidCastException there.
        lAttribute.Index = 0
        lAttribute.Name = "NUMBER_OF_DIMS_PER_ROW"
        lAttribute.Value = pNumOfDimsPerRow.ToString
        lAttributes.Add(lAttribute)

        Return CType(lAttributes.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    Protected Overrides Sub OnDelete()

        ' Delete companion items first - otherwise they won't be
        ' rendered due to visibility checks.(Example: two vars in navigation block)
        Try
            ' A DeleteMe raised while clearing means the block was already gone, so the base
            ' deletion still runs.
            DeleteNavigationBlock()
        Catch ex As BExItem.DeleteMe
            ' everything ok - navigation block was deleted already.
        End Try
        MyBase.OnDelete()

    End Sub

    ''' <summary>
    ''' Resets every setting to its field default and releases the clip area before the base
    ''' dispose.
    ''' </summary>
    Protected Overrides Sub OnDispose()

        pAllowNavigation = False
        pAutoFit = False
        pCustomStyle = False
        pDisplayDimensions = New Hashtable
        pDisplayDimOnColumns = False
        pDisplayDimOnRows = False
        pDisplayDimOnSlicer = False
        pDisplayFilterTexts = False
        pDisplayFormats = False
        pHighlightDrilldown = False
        pDisplayHorizontal = False
        pDisplayIcons = False
        pNumOfDimsPerRow = 0
        pContent = Nothing
        pNavigationBlockAddress = Nothing
        pNewResult = False
        pNavBlockClipArea.OnDispose()
        MyBase.OnDispose()

    End Sub

    ''' <summary>
    ''' Decides whether a drag may start from the given cell. It needs navigation enabled, an online
    ''' provider (an offline provider ends the function with the default False), and a dimension
    ''' recorded at that cell location. Cells listed in pCellTypeAddress, which holds only
    ''' filter-text cells, are refused.
    ''' </summary>
    Protected Overrides Function OnDrag(ByVal cDragSource As BExDragAndDropProcessor.BExDragSource) As Boolean

        If Not pAllowNavigation Then
            Return False
        End If

        If DataProvider IsNot Nothing Then
            If Not DataProvider.Online Then
                Exit Function
            End If
        End If

        Dim lCellAddress As Object = Me.Range(cDragSource.SheetName, cDragSource.RangeAddress)
        Dim lPoint As New Point(lCellAddress.Column, lCellAddress.Row)

        ' Try to find the corresponding dimension.
        cDragSource.Dimension = GetInfoObjectFromLocation(WorkbookName, cDragSource.SheetName, cDragSource.RangeAddress)

        If cDragSource.Dimension Is Nothing Then
            Return False
        End If

        ' Any drag that starts in the block is treated as a characteristic caption drag, so OnDrop
        ' and OnDropNoTarget choose exchange or remove-drilldown handling for it.
        cDragSource.DragDropSourceType = BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption

        ' If the dimension is already displayed, it won't be possible to drop it.
        If pCellTypeAddress.Contains(cDragSource.RangeAddress) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Chooses the drop action for something dropped onto the block; leaving HandleDrop unset means
    ''' the drop is ignored. Filter values or structure members become a filter on their dimension,
    ''' and a caption dropped on another dimension's cell becomes an exchange of the two dimensions.
    ''' </summary>
    Protected Overrides Sub OnDrop(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)

        If cDropHandler.DragSource Is Nothing Then
            Exit Sub
        End If

        If cDropHandler.DragSource.Item Is Nothing Then
            Exit Sub
        End If

        If Not pAllowNavigation Then
            Exit Sub
        End If

        ' Drops are accepted only from items that use the same data provider, compared by name.
        If DataProvider Is Nothing OrElse Not (DataProvider.Name = cDropHandler.DragSource.Item.DataProvider.Name) Then
            Exit Sub
        End If

        If Not DataProvider Is Nothing Then
            If Not DataProvider.Online Then
                Exit Sub
            End If
        End If

        Select Case cDropHandler.DragSource.DragDropSourceType
            Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicValues, BExDragAndDropProcessor.BExDragDropSourceType.StructureMember
                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropSetFilterValues(cDropHandler.DragSource.Dimension, _
                                                                                          cDropHandler.DragSource.Values, _
                                                                                          False)
                cDropHandler.Cursor = BExDragAndDropProcessor.psDropFilterCursor
            Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption
                Dim lPoint As New Point(iTargetRange.Column, iTargetRange.Row)
                Dim lTargetDim As BExDimension = _
                    GetInfoObjectFromLocation(Application.Workbook.Name, _
                                              iTargetRange.Parent.Name, _
                                              iTargetRange.Address)

                ' Check target dimension
                If lTargetDim Is Nothing Then
                    Return
                End If

                ' Trivial case - dimensions are the same.
                If lTargetDim Is cDropHandler.DragSource.Dimension Then
                    Return
                End If

                ' Swapping two slicer dimensions doesn't make sense.
                If lTargetDim.Axis = BExDimension.BExAxis.Slicer And cDropHandler.DragSource.Dimension.Axis = BExDimension.BExAxis.Slicer Then
                    Return
                End If

                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropExchange(lTargetDim, cDropHandler.DragSource.Dimension.InfoObject)
                cDropHandler.Cursor = BExDragAndDropProcessor.psDropExchangeCursor
        End Select

    End Sub

    ''' <summary>
    ''' Handles a drag out of the block onto an empty target. A caption on rows or columns removes
    ''' its drill-down, a slicer caption does nothing, and filter text removes the filter of that
    ''' dimension.
    ''' </summary>
    Protected Friend Overrides Sub OnDropNoTarget(ByVal iTargetRange As Object, ByVal cDropHandler As BExDragAndDropProcessor.BExDropHandler)

        If cDropHandler.DragSource.Dimension Is Nothing Then
            Exit Sub
        End If

        If DataProvider IsNot Nothing Then
            If Not DataProvider.Online Then
                Exit Sub
            End If
        End If

        Select Case cDropHandler.DragSource.DragDropSourceType
            Case BExDragAndDropProcessor.BExDragDropSourceType.CharacteristicCaption
                ' Navigation: remove variable from display
                If Not cDropHandler.DragSource.Dimension.Axis = BExDimension.BExAxis.Slicer Then
                    cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropRemoveDrillDown(cDropHandler.DragSource.Dimension)
                    cDropHandler.Cursor = BExDragAndDropProcessor.psDropRemoveDrillCursor
                End If
            Case BExDragAndDropProcessor.BExDragDropSourceType.FilterText
                ' Filtering: remove variable from filters
                cDropHandler.HandleDrop = New BExDragAndDropProcessor.DropRemoveFilter(cDropHandler.DragSource.Dimension)
                cDropHandler.Cursor = BExDragAndDropProcessor.psDropFilterExcludeCursor
        End Select

    End Sub

    ''' <summary>
    ''' F4 on a block cell runs the same logic as a double-click; a cancel set by that logic marks
    ''' the key as handled.
    ''' </summary>
    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)

        Dim lCancel As Boolean = False
        BExItemNavBlock_DoubleClick(WorksheetName, iRange.Address, lCancel)
        If lCancel Then
            cHandled = True
        End If

    End Sub

    ''' <summary>
    ''' Runs the action of a clicked icon shape. The shape's Command holds the dimension name and
    ''' its Id holds the image file name, which selects the action. Clicks are ignored unless the
    ''' block's sheet is active, and the method first logs on and refreshes when there is no server
    ''' state, the provider is offline, or a single data-provider refresh is forced.
    ''' </summary>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)

        If Application.Workbook.Activesheet.Name <> WorksheetName Then
            Exit Sub
        End If

        Dim lForceRefresh As Boolean = BExUtil.CheckServerSingleDPRefresh()

        ' After a successful logon, a forced refresh reprocesses this query in a thread; otherwise
        ' the application is flagged for synchronisation.
        If (Not (Application.ServerStateExists AndAlso DataProvider.Online)) OrElse lForceRefresh Then
            ' Connect in case we need a refresh.
            BExConnect.LogOn()

            If CommunicationFactory.Connected Then
                If lForceRefresh Then
                    BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
                Else
                    Application.Synchronize = True
                End If
            Else
                Exit Sub
            End If
        End If

        If Not Application.ServerStateExists Then
            Exit Sub
        End If

        ' Without an online provider, or when the shape names an unknown dimension, the sheet is
        ' only re-rendered so it matches the current state.
        If DataProvider Is Nothing OrElse (Not DataProvider.Online) Then
            Application.Render()
            Exit Sub
        End If
        ' Assume it's a dimension command
        Dim lDimensionName As String
        Dim lDimension As BExDimension
        lDimensionName = iShape.Command
        lDimension = DataProvider.Request.Dimensions(lDimensionName)
        If lDimension Is Nothing Then
            Application.Render()
            Exit Sub
        End If

        Try
            ' Column and row icons expand the dimension onto that axis, the up icon moves it to
            ' the slicer (removing the drill-down), the filter icon opens the value selector and
            ' the undo icon removes its filter.
            Select Case iShape.Id
                Case BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockColumnIcon)
                    ' drill down on column
                    DataProvider.Request.Dimensions(lDimensionName).Expand(BExDimension.BExAxis.Column)
                Case BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockRowIcon)
                    ' drill down on row
                    DataProvider.Request.Dimensions(lDimensionName).Expand(BExDimension.BExAxis.Row)
                Case BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockUpIcon)
                    ' remove drill-down
                    DataProvider.Request.Dimensions(lDimensionName).Expand(BExDimension.BExAxis.Slicer)
                Case BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockFilterIcon)
                    ' set filter value
                    DataProvider.Request.Dimensions(lDimensionName).Filters.InvokeSelector()
                Case BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockUndoFilterIcon)
                    DataProvider.Request.Dimensions(lDimensionName).Filters.RemoveFilter()
            End Select
            Application.FrontendUpdate()
            Application.Render()
        Catch connLostEx As BExConnectionLostException
            Throw connLostEx
        Catch exc As Exception
            Throw New Exception("CriticalProgramError", exc)
        End Try

    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)

        MyBase.OnIsInRange(cIsInRange)

    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub

    ''' <summary>
    ''' Marks the data as changed; GetNavigationBlockValues consumes this flag.
    ''' </summary>
    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetNavigationBlockValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)

        RenderNavigationBlock()

    End Sub

    ''' <summary>
    ''' Offline content is left on the sheet because it cannot be redrawn from the server; with no
    ''' provider or an online one, the old block is cleared before rendering.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()

        If DataProvider Is Nothing OrElse DataProvider.Online Then
            DeleteNavigationBlock()
        End If

    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)

        MyBase.OnRendered(iItem)

    End Sub

    Protected Overrides Sub OnSwitchToDesignMode()

        ' Nothing is cleared or hidden while the parent protects its drawing objects.
        If DrawingObjectsProtected Then
            Exit Sub
        End If
        ' Clears the drawn block and then hides the remaining shapes, which resizes the range back
        ' to the computed record and column count.
        OnRenderClearOldRange()
        SetNavigationBlockVisible(False)

    End Sub

    Protected Overrides Sub OnSwitchToRuntimeMode()

        ' If the parent doesn't allow to change the drawings, text boxes...
        ' Then don't change them
        If DrawingObjectsProtected Then
            Exit Sub
        End If

        ' make all objects visible
        SetNavigationBlockVisible()

    End Sub

    ''' <summary>
    ''' Number of sheet rows the block needs. With explicit dimensions and a per-row count, it is
    ''' the ceiling of dimensions divided by per row, e.g. 5 dimensions at 2 per row give 3 rows,
    ''' and the style is not consulted. Without a per-row count, each dimension takes one row, or
    ''' two in Custom style. Without explicit dimensions, the count of all request dimensions is
    ''' used the same way, and there Custom doubles the divided result.
    ''' </summary>
    Protected Friend Overloads Overrides Function RecordCount() As Integer
        ' Every dimension can be displayed either as a text with filter or as 3 icons.
        Dim TotalRecordsForNavBlockByChecking_upto_100_of_variables As Integer

        ' Without a provider or request there is nothing to lay out.
        If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then
            Return 0
        ElseIf pDisplayDimensions.Count > 0 AndAlso pNumOfDimsPerRow > 0 Then
            'total row count is calculated based on the number of display dimensions and the number of dimensions per row
            TotalRecordsForNavBlockByChecking_upto_100_of_variables = CInt(System.Math.Ceiling((pDisplayDimensions.Count / pNumOfDimsPerRow)))
            Return TotalRecordsForNavBlockByChecking_upto_100_of_variables
        ElseIf pDisplayDimensions.Count > 0 Then
            If Not pCustomStyle Then
                Return pDisplayDimensions.Count
            Else
                Return (pDisplayDimensions.Count * 2)
            End If
        Else
            If pNumOfDimsPerRow > 0 Then
                If Not pCustomStyle Then
                    TotalRecordsForNavBlockByChecking_upto_100_of_variables = CInt(System.Math.Ceiling((DataProvider.Request.Dimensions.Count / pNumOfDimsPerRow)))
                Else
                    TotalRecordsForNavBlockByChecking_upto_100_of_variables = CInt(System.Math.Ceiling(DataProvider.Request.Dimensions.Count / pNumOfDimsPerRow) * 2)
                End If
                Return TotalRecordsForNavBlockByChecking_upto_100_of_variables
            Else
                If Not pCustomStyle Then
                    Return DataProvider.Request.Dimensions.Count
                Else
                    Return DataProvider.Request.Dimensions.Count * 2
                End If
            End If


        End If

    End Function

    ''' <summary>
    ''' Reads settings stored by GetAttributes. NAV_BLOCK_STYLE, DISPLAY_ICONS, DISPLAY_STYLE,
    ''' AUTOFIT, DISPLAY_FORMATS and HIGHLIGHT_DRILLDOWN count as set only when present and "X".
    ''' Filter texts, navigation and the three axis filters default to True when their attribute is
    ''' absent.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)

        MyBase.SetAttributes(iParameter)

        pNavBlockClipArea.SetAttributes(iParameter)

        pAutoFit = CType(IIf(iParameter("AUTOFIT", 0) = "X", True, False), Boolean)
        pDisplayFormats = CType(IIf(iParameter("DISPLAY_FORMATS", 0) = "X", True, False), Boolean)
        pHighlightDrilldown = CType(IIf(iParameter("HIGHLIGHT_DRILLDOWN", 0) = "X", True, False), Boolean)
        ' Replaces the whole dimension list with the item list from the parameters.
        pDisplayDimensions = iParameter.ItemList("DISPLAY_DIMENSIONS")
        ' The "defaults" are different for backend and frontend.
        pCustomStyle = CType(IIf(iParameter("NAV_BLOCK_STYLE", 0) = "CUSTOM", True, False), Boolean)

        If iParameter.Exist("DISPLAY_FILTER_TEXTS") Then
            pDisplayFilterTexts = CType(IIf(iParameter("DISPLAY_FILTER_TEXTS", 0) = "X", True, False), Boolean)
        Else
            pDisplayFilterTexts = True
        End If

        If iParameter.Exist("ALLOW_NAVIGATION") Then
            pAllowNavigation = CType(IIf(iParameter("ALLOW_NAVIGATION", 0) = "X", True, False), Boolean)
        Else
            pAllowNavigation = True
        End If

        pDisplayIcons = CType(IIf(iParameter("DISPLAY_ICONS", 0) = "X", True, False), Boolean)
        If iParameter.Exist("DISPLAY_DIMS_ON_COLUMNS") Then
            pDisplayDimOnColumns = CType(IIf(iParameter("DISPLAY_DIMS_ON_COLUMNS", 0) = "X", True, False), Boolean)
        Else
            pDisplayDimOnColumns = True
        End If
        If iParameter.Exist("DISPLAY_DIMS_ON_ROWS") Then
            pDisplayDimOnRows = CType(IIf(iParameter("DISPLAY_DIMS_ON_ROWS", 0) = "X", True, False), Boolean)
        Else
            pDisplayDimOnRows = True
        End If
        If iParameter.Exist("DISPLAY_DIMS_ON_SLICER") Then
            pDisplayDimOnSlicer = CType(IIf(iParameter("DISPLAY_DIMS_ON_SLICER", 0) = "X", True, False), Boolean)
        Else
            pDisplayDimOnSlicer = True
        End If
        pDisplayHorizontal = CType(IIf(iParameter("DISPLAY_STYLE", 0) = "X", True, False), Boolean)
        If iParameter("NUMBER_OF_DIMS_PER_ROW", 0) <> "" Then
            pNumOfDimsPerRow = CType(iParameter("NUMBER_OF_DIMS_PER_ROW", 0), Integer)
        Else
            pNumOfDimsPerRow = 0
        End If
        Dim lRangeName As String = Nothing
        ' The content snapshot is created only once per item. When the range is still empty, the
        ' item name is passed along with it.
        If pContent Is Nothing Then
            If Range.Value Is Nothing Then
                lRangeName = Me.Name
            End If
            pContent = New BExRange(Range, oShapeList, lRangeName)
        End If


    End Sub


    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub


    Protected Overrides Sub SetDefaultProperties()

        MyBase.SetDefaultProperties()

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Draws the whole block into iRange, or into Range when no range is given. Offline, the stored
    ''' snapshot is written back and nothing is queried. Online, every lookup table is rebuilt, each
    ''' displayed dimension is drawn at its row and column, the range is resized to the last row and
    ''' ColumnCount, and a new snapshot is taken.
    ''' </summary>
    Private Sub CreateNavigationBlock(Optional ByVal iRange As Object = Nothing)

        If DataProvider Is Nothing OrElse (Not DataProvider.Online) Then
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pNavigationBlockAddress = RangeAddress
            pContent = New BExRange(Range, oShapeList, Nothing)
            Exit Sub
        End If

        ' If the user didn't give an address, use the current range
        Dim lRange As Object = Nothing
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If
        Dim lDataProvider As BExDataProvider = DataProvider
        ' A missing request or provider name leaves a notice text in the first cell, and the
        ' snapshot keeps it.
        If lDataProvider Is Nothing OrElse lDataProvider.Request Is Nothing OrElse lDataProvider.Name Is Nothing Then
            lRange.Cells(1, 1).Value = BExAddInTexts.NoDataProviderAssigned
            pContent = New BExRange(lRange, oShapeList, Nothing)
            Exit Sub
        End If

        ' Get values for text boxes 
        GetNavigationBlockValues()
        Dim lHelpIcons As Integer = 0
        If Not pCustomStyle Then
            lHelpIcons = 1
        Else
            lHelpIcons = 2
        End If

        ' oInfoObjectLocation collection has to be cleared, because otherwise same 
        'Web_CLNT_NAME will point previous columns or row variables
        oInfoObjectLocation.Clear()
        pCellTypeAddress.Clear()
        pDimensionContent.Clear()
        pFilterRangeForDim.Clear()
        ' The column starts one increment to the left of 1, so the first addition lands on column
        ' 1. With 3 columns per dimension and 2 per row, dimensions go to (1,1), (1,4), then the
        ' third resets to row 2 and column 0, which is clamped to 1.
        Dim lRow As Integer = 0, lColumn As Integer = 1

        ' Number of columns in row (if icons and filter are displayed)
        Dim lColumnIncrement As Integer = 3
        If Not Me.pDisplayIcons Then lColumnIncrement -= 1
        If Not Me.pDisplayFilterTexts Then lColumnIncrement -= 1
        lColumn = lColumn - lColumnIncrement
        Dim lDimIndex As Integer = 0
        Dim lMaxNumberOfColumns As Integer = 0
        Dim lDimension As BExDimension

        ' Go through all the displayed dimensions and draw them
        If pDisplayDimensions.Count = 0 Then

            For Each lDimension In lDataProvider.Request.Dimensions
                If Me.IsDimensionDisplayable(lDimension) Then
                    If pDisplayHorizontal Then
                        lColumn = lColumn + lColumnIncrement
                        ' lDimIndex counts dimensions drawn in the current row. With zero
                        ' dimensions per row only the first dimension triggers this wrap (from row
                        ' 0 to row 1), so every dimension stays on one row.
                        If lDimIndex = pNumOfDimsPerRow Then
                            lRow = lRow + 1
                            lColumn = 0
                            lDimIndex = 0
                        End If
                    Else
                        lRow = lRow + 1
                    End If

                    If lMaxNumberOfColumns < lColumn Then
                        lMaxNumberOfColumns = lColumn
                    End If
                    ' These clamps move the first row and column from 0 to 1; the values then
                    ' persist for the following dimensions.
                    If lRow <= 0 Then lRow = 1
                    If lColumn <= 0 Then lColumn = 1
                    If Not lDimension Is Nothing Then
                        Me.CreateNavigationBlockItem(lRange, lRow, lColumn, lDimension)
                        lDimIndex += 1
                    End If
                End If
            Next
        Else

            Dim lDimensionIndex As Integer
            For lDimensionIndex = 0 To pDisplayDimensions.Count - 1
                ' The position still advances for a listed name the request does not know, but
                ' nothing is drawn there.
                lDimension = lDataProvider.Request.Dimensions(CType(pDisplayDimensions(lDimensionIndex), String))
                If pDisplayHorizontal Then
                    lColumn = lColumn + lColumnIncrement
                    If lDimIndex = pNumOfDimsPerRow Then
                        lRow = lRow + 1
                        lColumn = 0
                        lDimIndex = 0
                    End If
                Else
                    lRow = lRow + 1
                End If

                If lMaxNumberOfColumns < lColumn Then
                    lMaxNumberOfColumns = lColumn
                End If
                If lRow <= 0 Then lRow = 1
                If lColumn <= 0 Then lColumn = 1
                If Not lDimension Is Nothing Then
                    Me.CreateNavigationBlockItem(lRange, lRow, lColumn, lDimension)
                    lDimIndex += 1
                End If
            Next
        End If
        ' check for scroll bar and render
        If pNavBlockClipArea.isScrollBarVisible Then
            pNavBlockClipArea.RenderScrollBar()
        Else
            pNavBlockClipArea.RenderNoScrollBar()
        End If
        If lRow <= 0 Then lRow = 1
        If lColumn <= 0 Then lColumn = 1
        ' adjust range
        Dim lColCount As Integer = ColumnCount()
        ' The row count passed here is the last row used, so the range covers exactly the drawn
        ' rows.
        Me.AdjustRange(lRange, lRow, lColCount)
        pNavigationBlockAddress = lRange.Address
        pContent = New BExRange(lRange, oShapeList, Nothing)

        ' Autofit works on the address recorded here, which is the freshly drawn area.
        If pAutoFit Then
            oAutofitRangeAddress = pNavigationBlockAddress
        End If
    End Sub

    ''' <summary>
    ''' Draws one dimension as caption, then icons, then filter text in consecutive columns,
    ''' matching ColumnCount. Rows outside the clip window P1.Y..P2.Y are skipped entirely, so
    ''' scrolled-out dimensions produce no cells, shapes or lookup entries.
    ''' </summary>
    Private Sub CreateNavigationBlockItem(ByVal iRange As Object, _
                                          ByVal iRow As Integer, _
                                          ByVal iColumn As Integer, _
                                          ByVal iDimension As BExDimension)

        Dim lRange As Object = Nothing
        ' If the user didn't give an address, use the current range
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If

        Dim lColumn As Integer = iColumn
        Dim lClippingRange As BExNavBlockClipPart = pNavBlockClipArea.GetClipPart()
        Dim lRows As Integer = lClippingRange.P2.Y
        If pCustomStyle Then
            lRows = lRows * 2
        End If

        If iRow < lClippingRange.P1.Y OrElse iRow > lClippingRange.P2.Y Then
            Exit Sub
        End If

        ' Display the dimension ( Text, filter and eventuelly icons).
        ' Display text
        Me.CreateNavigationBlockItemDimensionText(lRange, iRow, lColumn, iDimension)
        lColumn = lColumn + 1
        ' Display Icons
        If pDisplayIcons Then
            Me.CreateNavigationBlockItemDimensionIcons(lRange, iRow, lColumn, iDimension)
            lColumn = lColumn + 1
        End If
        ' Display filter
        If pDisplayFilterTexts Then
            Me.CreateNavigationBlockItemDimensionFilter(lRange, iRow, lColumn, iDimension)
        End If

    End Sub

    ''' <summary>
    ''' Writes the dimension's filter text into its cell, styles it, and registers the cell in the
    ''' filter-range, location and cell-type tables.
    ''' </summary>
    Private Sub CreateNavigationBlockItemDimensionFilter(ByVal iRange As Object, _
                                                         ByVal iRow As Integer, _
                                                         ByVal iColumn As Integer, _
                                                         ByVal iDimension As BExDimension)

        If pDisplayFilterTexts = False Then
            Exit Sub
        End If

        Dim lRange As Object = Nothing
        ' If the user didn't give an address, use the current range
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If

        ' Retrieve the range of the Filter-TextBox
        Dim lClippingRange As BExNavBlockClipPart = pNavBlockClipArea.GetClipPart()
        ' The logical row is shifted by the clip window's first row, e.g. with P1.Y = 3 row 5
        ' lands in the third row of the range.
        lRange = lRange.Cells(iRow - lClippingRange.P1.Y + 1, iColumn)
        ' Get the filter text

        Dim lFilterText As String = iDimension.GetFilterText(100)

        ' Prefix the filter text with a single quote so that Excel keeps it as text.
        If Not lFilterText Is Nothing And Not lFilterText.StartsWith("'") Then
            lFilterText = "'" & lFilterText
        End If

        ' Both branches write the same value; the first one also switches wrapping off explicitly.
        If iDimension.SuppressResults = BExDimension.BExSuppressResult.No And lRange.wraptext = False And lFilterText.Length > 1 Then
            lRange.Value = lFilterText
            lRange.wraptext = False
        Else
            lRange.Value = lFilterText
        End If
        If pDisplayFormats Then
            ' Highlighting marks dimensions that are drilled down (not on the slicer) with a
            ' different style than slicer dimensions.
            If (iDimension.Axis <> BExDimension.BExAxis.Slicer) And pHighlightDrilldown Then
                lRange.Style = "SAPBEXfilterDrill"
            Else
                lRange.Style = "SAPBEXfilterItem"
            End If
        End If
        ' The text number format keeps Excel from reinterpreting filter values as numbers or
        ' dates.
        lRange.NumberFormat = "@"

        ' Only the first filter cell per InfoObject is kept; later cells for the same InfoObject
        ' are not recorded.
        If Not pFilterRangeForDim.Contains(iDimension.InfoObject) Then
            pFilterRangeForDim.Add(iDimension.InfoObject, lRange)
        End If

        If Not iDimension Is Nothing Then
            ' Memorize location to allow exchange of variables later.
            Dim lInfoObjectLocation As New BExExcelItem.InfoObjectLocation
            lInfoObjectLocation.WorksheetName = WorksheetName
            lInfoObjectLocation.RangeAddress = lRange.Address
            ' Recording the cell lets GetInfoObjectFromLocation map it back to the dimension for
            ' drag, drop, double-click and change handling.
            If Not oInfoObjectLocation.Contains(lInfoObjectLocation) Then
                oInfoObjectLocation.Add(lInfoObjectLocation, iDimension.InfoObject)
            End If
        End If

        Dim lCellAddress As New CellTypeAddress
        lCellAddress.WorkbookName = Me.WorkbookName
        lCellAddress.WorksheetName = Me.WorksheetName
        lCellAddress.Address = lRange.Address
        lCellAddress.CellType = CellType.FilterText
        If Not pCellTypeAddress.Contains(lCellAddress) Then
            pCellTypeAddress.Add(lRange.Address, lCellAddress)
        End If


    End Sub

    ''' <summary>
    ''' Fills the icon cell: it applies the style, records the cell for location lookup, then places
    ''' the axis icons and the filter icons and sets the cell's column width to 12.
    ''' </summary>
    Private Sub CreateNavigationBlockItemDimensionIcons(ByVal iRange As Object, _
                                                        ByVal iRow As Integer, _
                                                        ByVal iColumn As Integer, _
                                                        ByVal iDimension As BExDimension)

        If pDisplayIcons = False Then
            Exit Sub
        End If

        Dim lRange As Object = Nothing
        ' If the user didn't give an address, use the current range
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If

        ' Retrieve the range of the Axis Icon-Textbox
        Dim lClippingDataRange As BExNavBlockClipPart = pNavBlockClipArea.GetClipPart()
        lRange = lRange.Cells(iRow - lClippingDataRange.P1.Y + 1, iColumn)
        If pDisplayFormats Then
            If (iDimension.Axis <> BExDimension.BExAxis.Slicer) And pHighlightDrilldown Then
                lRange.Style = BExFormat.BExStyle.SAPBEXstdEmphASNavBlock.ToString
            Else
                lRange.Style = BExFormat.BExStyle.SAPBEXstdData.ToString
            End If
        End If


        If Not iDimension Is Nothing Then
            ' Memorize location to allow exchange of variables later.
            Dim lInfoObjectLocation As New BExExcelItem.InfoObjectLocation
            lInfoObjectLocation.WorksheetName = WorksheetName
            lInfoObjectLocation.RangeAddress = lRange.Address
            If Not oInfoObjectLocation.Contains(lInfoObjectLocation) Then
                oInfoObjectLocation.Add(lInfoObjectLocation, iDimension.InfoObject)
            End If
        End If
        CreateNavigationBlockItemDimensionIconAxis(iDimension, lRange)
        Application.SetColumnWidth(WorksheetName, lRange.Address, 12)
        CreateNavigationBlockItemDimensionIconFilter(iDimension, lRange)
        Application.SetColumnWidth(WorksheetName, lRange.Address, 12)

    End Sub

    ''' <summary>
    ''' Places the drill icons at the cell's top-left corner plus 2 points, with the second icon 15
    ''' points to the right. The icons offer the axes the dimension is not on: a column dimension
    ''' gets row and up, a row dimension gets up and column, a slicer dimension gets row and column.
    ''' Structures get no up icon.
    ''' </summary>
    Private Sub CreateNavigationBlockItemDimensionIconAxis(ByVal iDimension As BExDimension, ByVal iRange As Object)

        If iDimension Is Nothing Then
            Exit Sub
        End If

        Dim lPoint As New Point
        ' We don't display the dimension text, therefore add something to left and top to display icon at the right location 
        lPoint.X = iRange.Left + 2
        lPoint.Y = iRange.Top + 2
        If Not pDisplayIcons Then
            Exit Sub
        End If

        Dim lHelpIcon As BExShape

        Try
            ' Depending on the current axis, add filter and drill-icons to the grid.
            Select Case iDimension.Axis
                Case BExDimension.BExAxis.Column
                    lHelpIcon = Me.GetDrillRowShape(iDimension.InfoObject, iRange, lPoint)
                    '2nd Icon is not required for structure variable
                    If Not iDimension.IsStructure Then
                        lPoint.X = iRange.Left + 15
                        lHelpIcon = Me.GetDrillUpShape(iDimension.InfoObject, iRange, lPoint)
                    End If

                Case BExDimension.BExAxis.Row
                    '2nd Icon is not required for structure variable
                    If Not iDimension.IsStructure Then
                        lHelpIcon = Me.GetDrillUpShape(iDimension.InfoObject, iRange, lPoint)
                    End If
                    lPoint.X = iRange.Left + 15
                    lHelpIcon = Me.GetDrillColumnShape(iDimension.InfoObject, iRange, lPoint)
                Case BExDimension.BExAxis.Slicer
                    lHelpIcon = Me.GetDrillRowShape(iDimension.InfoObject, iRange, lPoint)
                    lPoint.X = iRange.Left + 15
                    lHelpIcon = Me.GetDrillColumnShape(iDimension.InfoObject, iRange, lPoint)
            End Select

        Catch ex As BExShape.FailedToAddPicture
            Trace.WriteLine("BExItemNavBlock:CreateAxisIconForDimension: " & iDimension.Axis.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Places the filter icon and, when a selection is active, the undo-filter icon 15 points to
    ''' its right. In Classic style both move 30 points further, e.g. a cell at left 100 puts the
    ''' filter icon at 130 and the undo icon at 145.
    ''' </summary>
    Private Sub CreateNavigationBlockItemDimensionIconFilter(ByVal iDimension As BExDimension, ByVal iRange As Object)
        If iDimension Is Nothing Then
            Exit Sub
        End If

        Dim lPoint As New Point
        lPoint.X = iRange.Left
        lPoint.Y = iRange.Top + 2

        If iDimension Is Nothing Then
            Exit Sub
        End If


        If pDisplayIcons Then

            Dim lHelpIcon As BExShape

            Try
                ' Add filter icons to the grid if filter is supported and filter icon is enabled (User choice).
                If Not pCustomStyle Then lPoint.X = lPoint.X + 30
                lHelpIcon = Me.GetFilterShape(iDimension.InfoObject, iRange, lPoint)

                ' Add undo filter icons to the grid if filter is supported and filter icon is enabled (User choice).
                If iDimension.ActiveSelection <> BExDimension.BExActiveSelection.False Then
                    lPoint.X = lPoint.X + 15
                    lHelpIcon = Me.GetUndoFilterShape(iDimension.InfoObject, iRange, lPoint)
                End If
            Catch ex As BExShape.FailedToAddPicture
                Trace.WriteLine("BExItemNavBlock.CreateFilterIconForDimension: " & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes the dimension caption and registers its absolute sheet position in pDimensionContent,
    ''' which marks the cell as a caption for the double-click and sheet-change handlers.
    ''' </summary>
    Private Sub CreateNavigationBlockItemDimensionText(ByVal iRange As Object, _
                                                       ByVal iRow As Integer, _
                                                       ByVal iColumn As Integer, _
                                                       ByVal iDimension As BExDimension)

        Dim lRange As Object = Nothing
        ' If the user didn't give an address, use the current range
        If iRange Is Nothing Then
            lRange = Range
        Else
            lRange = iRange
        End If

        ' Retrieve the range of the Axis Icon-Textbox
        Dim lClippingRange As BExNavBlockClipPart = pNavBlockClipArea.GetClipPart()
        lRange = lRange.Cells(iRow - lClippingRange.P1.Y + 1, iColumn)

        ' Characteristic text
        If Not iDimension Is Nothing Then
            lRange.Value = iDimension.Text
        End If
        If pDisplayFormats Then BExConnect.AssignStyle(Application.WorkbookName, WorksheetName, lRange.Address, "SAPBEXchaText")
        Dim lPoint As New Point
        ' The key uses the sheet's own column and row numbers rather than offsets inside the
        ' block; the handlers build their lookup points the same way.
        lPoint.X = lRange.Column
        lPoint.Y = lRange.Row

        If Not pDimensionContent.Contains(lPoint) Then
            pDimensionContent.Add(lPoint, iDimension)
        End If


        If Not iDimension Is Nothing Then
            ' Memorize location to allow exchange of variables later.
            Dim lInfoObjectLocation As New BExExcelItem.InfoObjectLocation
            lInfoObjectLocation.WorksheetName = WorksheetName
            lInfoObjectLocation.RangeAddress = lRange.Address
            If Not oInfoObjectLocation.Contains(lInfoObjectLocation) Then
                oInfoObjectLocation.Add(lInfoObjectLocation, iDimension.InfoObject)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes everything the block drew: the previously drawn area, the current range (cell
    ''' formats are cleared too only when formats are displayed), all icon shapes with their click
    ''' handlers, and the scroll bar. COM errors in each step are traced and the remaining steps
    ''' still run.
    ''' </summary>
    Private Sub DeleteNavigationBlock()

        ' delete NavBlock background
        Try
            If pDisplayFormats Then
                ClearAddress(pNavigationBlockAddress, True, True)
            Else
                ClearAddress(pNavigationBlockAddress, True, False)
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' just don't delete it if there's a problem.
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

        ' Once the old area is cleared its address is forgotten, so a later delete does not clear
        ' it again.
        pNavigationBlockAddress = ""

        Try
            If pDisplayFormats Then
                ClearAddress(RangeAddress, True, True)
            Else
                ClearAddress(RangeAddress, True, False)
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' just don't delete it if there's a problem.
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

        ' Unsubscribing before deleting keeps a removed shape from calling back into this item.
        For Each item As BExShape In oShapeList
            ' delete Shapes
            Try
                RemoveHandler item.Clicked, AddressOf OnIconClick
                item.Delete(Application)
            Catch ex As System.Runtime.InteropServices.COMException
            End Try
        Next
        'Clear later to avoid errors in LinkDictionaries
        Try
            If Not (pNavBlockClipArea Is Nothing) Then
                pNavBlockClipArea.RenderNoScrollBar()
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

        ' The shape list is emptied only after the scroll bar step, as the existing note explains.
        oShapeList.Clear()

    End Sub

    ''' <summary>
    ''' Consumes the new-result flag. While the provider is offline the flag stays set, so the
    ''' update is still pending when the provider comes back online.
    ''' </summary>
    Private Sub GetNavigationBlockValues()

        If Not pNewResult Then
            ' no updates required
            Exit Sub
        End If

        If DataProvider IsNot Nothing AndAlso Not DataProvider.Online Then
            Exit Sub
        End If

        pNewResult = False

    End Sub

    ''' <summary>
    ''' Drawing happens only outside design mode and recalculates the clip buffer first. If the item
    ''' no longer has a range, the item removes itself from the application instead.
    ''' </summary>
    Private Sub RenderNavigationBlock()

        If Application.Properties.ApplicationMode <> BExApplicationProperties.BExApplicationMode.Design Then
            pNavBlockClipArea.RecalcBuffer(False)

            ' Default behavior is expand from here
            Dim initialRange As Object = Range

            If initialRange Is Nothing Then
                Application.Items.Delete(Name)
                Exit Sub
            End If

            CreateNavigationBlock(initialRange)
        End If

    End Sub

    ''' <summary>
    ''' Clears the item's shapes and removes the scroll bar without touching cell contents.
    ''' </summary>
    Friend Sub RemoveOldShapes()

        ClearShapes()
        pNavBlockClipArea.RenderNoScrollBar()

    End Sub

    ''' <summary>
    ''' Shows or hides all icon shapes. Showing also writes the snapshot back into the range and
    ''' takes a fresh one. Hiding clears the drawn area including formats, resizes the range to
    ''' RecordCount rows by ColumnCount columns, and unmerges its cells.
    ''' </summary>
    Private Sub SetNavigationBlockVisible(Optional ByVal iVisible As Boolean = True)

        Dim lNewResults As Boolean = True
        Dim lRange As Object = Nothing
        Dim numRows As Integer = ColumnCount()
        Dim numColumns As Integer = RecordCount()

        Try ' to access Range. If Range is empty filters won't exist
            For Each shape As BExShape In oShapeList
                Try
                    shape.Control.Visible = iVisible
                    ' Filters and Icon cannot be deleted in Web or ITS Mobile, but they can be invisible. 
                Catch ex As System.Runtime.InteropServices.COMException

                End Try

            Next

            Select Case iVisible
                ' lNewResults is always True, so this branch runs when the block is being made
                ' visible.
                Case lNewResults

                    BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                    pNavigationBlockAddress = RangeAddress
                    pContent = New BExRange(Range, oShapeList, Nothing)

                Case Else
                    Try
                        ' Without a remembered address, the current range is cleared instead.
                        If pNavigationBlockAddress = "" Then
                            pNavigationBlockAddress = RangeAddress
                        End If

                        ClearAddress(pNavigationBlockAddress, True, True)
                        AdjustRange(lRange, numColumns, numRows)

                        Range.MergeCells = False
                    Catch ex As Exception
                    End Try

            End Select

        Catch exc As System.Runtime.InteropServices.COMException
            BExExcelTraceListener.WriteExceptionToTrace(exc)
        End Try

    End Sub

    ''' <summary>
    ''' Copies each selected value of the selector dialog into iParameter as FILTER_* entries,
    ''' numbered from 1 in the order the selections are enumerated.
    ''' </summary>
    Private Sub CopySelectionToParameter(ByVal lSelector As selector.BExSelectorDialog.SelUIDialog, ByRef iParameter As BExParameter)

        'Create Restriction
        Dim iFilters As ISelFullSelectedValues = lSelector.Selections
        Dim lIndexLowerBound As Integer = 0
        For Each lFSelValue As ISelFullSelectedValue In iFilters
            lIndexLowerBound += 1
            iParameter.Add("FILTER_IOBJNM", lIndexLowerBound, lFSelValue.InfoObjectName)
            iParameter.Add("FILTER_VALUE_LOW_EXT", lIndexLowerBound, lFSelValue.ValueLowExt)
            iParameter.Add("FILTER_VALUE_HIGH_EXT", lIndexLowerBound, lFSelValue.ValueHighExt)
            iParameter.Add("FILTER_OPERATOR", lIndexLowerBound, lFSelValue.ValueOperator)
            iParameter.Add("FILTER_SIGN", lIndexLowerBound, lFSelValue.ValueSign)
        Next

    End Sub

    ''' <summary>
    ''' Each shape getter creates its icon from the image file, adds it to oShapeList so
    ''' DeleteNavigationBlock can remove it, and wires the click only when navigation is allowed;
    ''' without navigation the icons are shown but do nothing.
    ''' </summary>
    Private Function GetDrillUpShape(ByVal iCommand As String, ByVal iRange As Object, ByVal iPoint As Point) As BExShape

        ' From left to right and than the bottom line from left to right
        Dim lShape As BExShape = BExShape.CreateShapeFromFile(iCommand, Worksheet, BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockUpIcon), Me, "", "", False, BExShape.BExShapePlacement.MoveAndSize, False, iRange, iPoint)
        oShapeList.Add(lShape)
        If pAllowNavigation Then
            AddHandler lShape.Clicked, AddressOf OnIconClick
        End If
        Return lShape

    End Function

    Private Function GetDrillRowShape(ByVal iCommand As String, ByVal iRange As Object, ByVal iPoint As Point) As BExShape

        ' From left to right and than the bottom line from left to right
        Dim lShape As BExShape
        lShape = BExShape.CreateShapeFromFile(iCommand, _
                                              Worksheet, _
                                              BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockRowIcon), _
                                              Me, "", "", False, _
                                              BExShape.BExShapePlacement.MoveAndSize, _
                                              False, iRange, iPoint)
        oShapeList.Add(lShape)

        If pAllowNavigation Then
            AddHandler lShape.Clicked, AddressOf OnIconClick
        End If

        Return lShape

    End Function

    Private Function GetDrillColumnShape(ByVal iCommand As String, ByVal iRange As Object, ByVal iPoint As Point) As BExShape

        ' From left to right and than the bottom line from left to right
        Dim lShape As BExShape
        lShape = BExShape.CreateShapeFromFile(iCommand, _
                                              Worksheet, _
                                              BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockColumnIcon), _
                                              Me, "", "", False, _
                                              BExShape.BExShapePlacement.MoveAndSize, _
                                              False, iRange, iPoint)
        oShapeList.Add(lShape)
        If pAllowNavigation Then
            AddHandler lShape.Clicked, AddressOf OnIconClick
        End If
        Return lShape

    End Function

    Private Function GetFilterShape(ByVal iCommand As String, ByVal iRange As Object, ByVal iPoint As Point) As BExShape

        ' From left to right and than the bottom line from left to right
        Dim lShape As BExShape
        lShape = BExShape.CreateShapeFromFile(iCommand, Worksheet, _
                                              BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockFilterIcon), _
                                              Me, "", "", False, _
                                              BExShape.BExShapePlacement.MoveAndSize, False, iRange, iPoint)
        oShapeList.Add(lShape)
        If pAllowNavigation Then
            AddHandler lShape.Clicked, AddressOf OnIconClick
        End If
        Return lShape

    End Function

    Private Function GetUndoFilterShape(ByVal iCommand As String, ByVal iRange As Object, ByVal iPoint As Point) As BExShape


        ' From left to right and than the bottom line from left to right
        Dim lShape As BExShape
        lShape = BExShape.CreateShapeFromFile(iCommand, Worksheet, _
                                              BExSharedImageList.FileName(BExSharedImageList.BExImage.NavigationBlockUndoFilterIcon), _
                                              Me, "", "", False, BExShape.BExShapePlacement.MoveAndSize, False, iRange, iPoint)
        oShapeList.Add(lShape)
        If pAllowNavigation Then
            AddHandler lShape.Clicked, AddressOf OnIconClick
        End If
        Return lShape

    End Function

    ''' <summary>
    ''' A dimension is shown only if it has a caption and sits on an axis whose display flag is set.
    ''' </summary>
    Private Function IsDimensionDisplayable(ByVal iDimension As BExDimension) As Boolean

        If iDimension.Text = "" Then
            Return False
        End If

        If pDisplayDimOnColumns Then
            If iDimension.Axis = BExDimension.BExAxis.Column Then
                Return True
            End If
        End If

        If pDisplayDimOnRows Then
            If iDimension.Axis = BExDimension.BExAxis.Row Then
                Return True
            End If
        End If

        ' Reached only for dimensions not already accepted above, so this test decides the slicer
        ' case and rejects everything else.
        If pDisplayDimOnSlicer Then
            If iDimension.Axis = BExDimension.BExAxis.Slicer Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Handles a double-click inside the block. A caption cell toggles the dimension between
    ''' drilled and slicer in a background executer, or opens the local formula dialog for a
    ''' structure. Any other cell opens the filter value selector of the dimension recorded at that
    ''' location. The shared IsNotDone and IsNavBlockIntersected flags tell other handlers that a
    ''' navigation block has claimed this click.
    ''' </summary>
    Private Sub BExItemNavBlock_DoubleClick(ByVal iSheetName As String, ByVal iAddress As String, ByRef cCancel As Boolean) Handles oBExApplication.DoubleClick

        If DataProvider IsNot Nothing Then
            If Not DataProvider.Online Then
                Exit Sub
            End If
        End If

        Dim x As Integer
        Dim y As Integer

        Try
            If BExExcelApplication.IsNotDone AndAlso IntersectsWith(Me.Range(iSheetName, iAddress), Range) Then
                BExExcelApplication.IsNavBlockIntersected = True
                BExExcelApplication.IsNotDone = False

                ' Navigation disabled, no connection or no server state still cancels the
                ' double-click, so Excel does not start editing the cell.
                If Not AllowNavigation Then
                    cCancel = True
                    Exit Sub
                End If

                If Not CommunicationFactory.Connected Then
                    cCancel = True
                    Exit Sub
                End If


                ' No Navigation in non-online state.
                If Not Application.ServerStateExists Then
                    cCancel = True
                    Exit Sub
                End If

                If IsSubSet(Range, Me.Range(iSheetName, iAddress)) Then
                    ' The offsets cancel out again, so lPoint is the clicked cell's sheet column
                    ' and row. For example, a block at C5 double-clicked at E6 gives x = 3, y = 2
                    ' and the point (5, 6), which matches the caption keys.
                    x = CInt(Me.Range(iSheetName, iAddress).Column - Range.Column) + 1
                    y = CInt(Me.Range(iSheetName, iAddress).Row - Range.Row) + 1
                    Dim lPoint As Point
                    lPoint.X = Range.Column + x - 1
                    lPoint.Y = Range.Row + y - 1

                    Dim lExcecuter As BExThreads.BExExecuter


                    Dim lDimension As BExDimension

                    If pDimensionContent.Contains(lPoint) Then
                        lDimension = CType(pDimensionContent(lPoint), BExDimension)
                        If lDimension.IsStructure Then
                            'open up RBS
                            Dim tryFormula As New BExHWindLocalFormula(lDimension, Nothing)
                            tryFormula.ShowDialog()
                        Else
                            lExcecuter = New ExpandAndRenderExcecuter(lDimension)

                            BExThreads.Execute(lExcecuter, True, True)
                        End If
                    Else

                        ' Non-caption cells resolve their dimension through the recorded
                        ' locations; a cell with no entry leads to the NullReferenceException
                        ' handled below.
                        lDimension = GetInfoObjectFromLocation(Application.Workbook.Name, iSheetName, iAddress)

                        ' speed up cursor feedback by switching to hour glass immediately.
                        BExConnect.ExcelApplication.Cursor = 2

                        lDimension.Filters.InvokeSelector()

                        Application.FrontendUpdate()
                        Application.Render()

                        ' reset the cursor to default.
                        BExConnect.ExcelApplication.Cursor = -4143

                    End If

                    cCancel = True
                End If

            Else

                BExExcelApplication.IsNavBlockIntersected = False

            End If

        Catch ex As NullReferenceException
            Trace.WriteLine("BExItemNavBlock.DoubleClick: " & ex.Message & " " & ex.StackTrace)

            BExConnect.ExcelApplication.Cursor = -4143

        Catch exc As Exception
            Throw New Exception("CriticalProgramError", exc)
        End Try

    End Sub

    ''' <summary>
    ''' Shows this block's context menu when the right-clicked cell lies inside the block: the
    ''' runtime menu in runtime mode, otherwise the design menu. Excel's own menu is then
    ''' suppressed.
    ''' </summary>
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, _
                                                      ByVal iRange As Object, _
                                                      ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        If oIsDeleting Then
            Exit Sub
        End If
        Dim lRangeB As Object
        Dim lIsSubSet As Boolean
        ' Resolving Range can raise DeleteMe when the block's area no longer exists, in which case
        ' the item removes itself.
        Try
            'Range may not be available!
            lRangeB = Range
        Catch deletedEx As BExItem.DeleteMe
            ' nav block is invalid - delete it.
            Application.Items.Delete(Name)
            Exit Sub
        Catch exc As Exception
            cCancel = True
            Trace.WriteLine("BExItemNavBlock.Sheet_BeforeRightClick: " & exc.Message)
            Exit Sub
        End Try
        ' The visible entries are reset to the standard set before every menu is shown.
        CreateStandardContextMenu()
        lIsSubSet = False
        If Not iRange Is Nothing Then
            lIsSubSet = IsSubSet(Range, iRange)
        End If

        If lIsSubSet Then
            Dim x As Integer = CInt(iRange.Column - Range.Column) + 1
            Dim y As Integer = CInt(iRange.Row - Range.Row) + 1
            Dim lXLocation As Integer = System.Windows.Forms.Cursor.Position.X
            Dim lYLocation As Integer = System.Windows.Forms.Cursor.Position.Y

            Dim lContextMenu As New BExItemNavBlockContextMenu(Me)
            If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.Runtime Then

                If Not iRange Is Nothing Then
                    lContextMenu.ShowContextMenu(iRange.Areas, lXLocation, lYLocation)
                End If
            Else
                If Not iRange Is Nothing Then
                    lContextMenu.ShowDesignContextMenu(iRange.Areas, lXLocation, lYLocation)
                End If
            End If

            cCancel = True
        End If
    End Sub

    ''' <summary>
    ''' Turns a typed edit in a filter cell into a filter on its dimension: empty text removes the
    ''' filter, otherwise the text is split at Excel's list separator into filter values. Edits on
    ''' caption cells are ignored. The handler does nothing without navigation, a connection or
    ''' server state.
    ''' </summary>
    Private Sub oBExApplication_SheetChanged(ByVal iSheetName As String, ByVal iAddress As String) Handles oBExApplication.SheetChanged

        Dim lRange As Object
        Dim lDataRange As Object

        ' Delete this item if the range was invalid (until someone decides to implement fall back)
        Try
            lDataRange = pNavBlockClipArea.DataRange
        Catch ex As BExItem.DeleteMe
            Application.Items.Delete(Name)
            Exit Sub
        End Try

        Try
            If IntersectsWith(Me.Range(iSheetName, iAddress), lDataRange) Then

                ' Nothing could've changed if the user cannot navigate.
                If Not AllowNavigation Then
                    Exit Sub
                End If

                If Not CommunicationFactory.Connected Then
                    Exit Sub
                End If

                ' No Navigation in non-online state.
                If Not Application.ServerStateExists Then
                    Exit Sub
                End If

                If IsSubSet(Range, Me.Range(iSheetName, iAddress)) Then

                    ' Calculate index
                    Dim x As Integer = CInt(Me.Range(iSheetName, iAddress).Column - Range.Column) + 1
                    Dim y As Integer = CInt(Me.Range(iSheetName, iAddress).Row - Range.Row) + 1
                    Dim lPoint As Point

                    lPoint.X = Range.Column + x - 1
                    lPoint.Y = Range.Row + y - 1

                    ' content of some cell changed
                    If pDimensionContent.Contains(lPoint) Then
                        Exit Sub
                    End If

                    ' apply variable value
                    Dim lDimension As BExDimension

                    lDimension = GetInfoObjectFromLocation(Application.Workbook.Name, iSheetName, iAddress)

                    ' speed up cursor feedback by switching to hour glass immediately.
                    BExConnect.ExcelApplication.Cursor = 2

                    Dim lText As String

                    Try
                        lRange = Worksheet.Range(iAddress)
                        ' it's a date
                        If IsDate(lRange.Value) Then
                            lRange = Worksheet.Range(iAddress)
                            lText = lRange.Text
                        Else
                            lRange = Worksheet.Range(iAddress)
                            lText = lRange.Value
                        End If
                    Catch castEx As InvalidCastException
                        Trace.WriteLine("BExItemNavBlock.OnSheetChange: " & castEx.Message)
                        BExConnect.ExcelApplication.Cursor = -4143
                        Exit Sub
                    End Try

                    If lText = "" Then
                        lDimension.Filters.RemoveFilter()
                    Else
                        ' convert a string to the filter list. Take into consideration the Excel list separator.
                        Dim lFilterArray() As String = lText.Split(CChar(BExConnect.ListSeparator))

                        lDimension.Filters.SetFilterValuesExt(lFilterArray, False)
                    End If

                    Application.FrontendUpdate()
                    Application.Render()

                    ' reset the cursor to default.
                    BExConnect.ExcelApplication.Cursor = -4143

                End If
            End If
        Catch ex As NullReferenceException
            Trace.WriteLine("BExItemNavBlock.DoubleClick: " & ex.Message)

            BExConnect.ExcelApplication.Cursor = -4143

        Catch exc As Exception
            Throw New Exception("CriticalProgramError", exc)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Background job started by a double-click on a caption. It moves a drilled-down dimension to
    ''' the slicer, or a slicer dimension onto the rows, then updates and renders through the
    ''' provider's application.
    ''' </summary>
    Friend Class ExpandAndRenderExcecuter
        Inherits BExThreads.BExExecuter

        Private pDimension As BExDimension

        Public Sub New(ByVal iDimension As BExDimension)
            pDimension = iDimension
        End Sub

        Public Overrides Sub Execute()
            ' speed up cursor feedback by switching to hour glass immediately.
            BExConnect.ExcelApplication.Cursor = 2

            Dim lAxis As BExDimension.BExAxis

            If Not (pDimension.Axis = BExDimension.BExAxis.Slicer) Then
                lAxis = BExDimension.BExAxis.Slicer
            Else
                lAxis = BExDimension.BExAxis.Row
            End If

            pDimension.Expand(lAxis)
            pDimension.Request.DataProvider.Application.FrontendUpdate()
            pDimension.Request.DataProvider.Application.Render()

            ' reset the cursor to default.
            BExConnect.ExcelApplication.Cursor = -4143

        End Sub
    End Class

#Region "Private Enums"

    ' Defines the different cell types in the navigation block.
    Friend Enum CellType
        ''' <summary>
        ''' Kinds of cell the block draws; only FilterText entries are stored by the shown drawing
        ''' code.
        ''' </summary>
        CharacteristicCaption
        Icons
        FilterText
    End Enum

#End Region

#Region "Private Structures"

    ' Address of a cell of the navigation block together with its cell type.
    Friend Structure CellTypeAddress
        ''' <summary>
        ''' Stored in pCellTypeAddress under its Address string, with workbook and sheet names so
        ''' the entry identifies the cell outside the sheet as well.
        ''' </summary>
        Friend CellType As CellType
        Friend Address As String
        Friend WorkbookName As String
        Friend WorksheetName As String
    End Structure

#End Region

End Class
