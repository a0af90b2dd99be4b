' A worksheet drop-down item that lists either the members of one dimension of its data provider's
' request or the query views of that request, and applies the user's choice as a filter or as a
' query or view switch. Settings are saved and restored as string attributes by GetAttributes and
' SetAttributes. OnNewResultSet and attribute changes set the pNewResult flag, and
' GetDropDownValues rebuilds the cached pDropdownValues table only while that flag is set.
' Rendering goes RenderDropDown, CreateDropDown (which places the control and an optional label
' cell) and then FillDropdown, which loads the cached rows. A click goes through
' OnIconClickThreaded to pDropDown_Clicked, which maps the list position to a cached row, changes
' the providers and re-renders the application.
Option Explicit On

Imports System.Diagnostics

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common

''' <summary>
''' Inherits the range, shape list, data provider and cell-clearing helpers of BExExcelItem.
''' Implements the drop-down settings as Protected Friend properties, each backed by a p-prefixed
''' field that the private methods read directly.
''' </summary>
<CLSCompliant(False)> Public Class BExItemDropDownBox
    Inherits BExExcelItem
    Implements IBExItemDropDownBox

    ''' <summary>
    ''' Prefix for the shape name that Copy gives a duplicated item, followed by a fresh value from
    ''' BExGUID.GetGuid25.
    ''' </summary>
    Private Const cShapePrefix As String = "BEx"


    '======================================
    ' Properties for IBExItemDropDownBox
    '======================================
#Region "IBExItemDropDownBox Implementing"
#Region "Internal Members"
    ''' <summary>
    ''' Resolves pDimension against the data provider's current request on every read. It returns
    ''' Nothing when there is no provider or no request, which is why CreateDropDownLabel and
    ''' GetDropDownValues test it before use.
    ''' </summary>
    Protected Friend ReadOnly Property BExDimension() As BExDimension Implements IBExItemDropDownBox.BExDimension
        Get
            If DataProvider Is Nothing OrElse DataProvider.Request Is Nothing Then
                Return Nothing
            Else
                Return DataProvider.Request.Dimensions.Item(pDimension)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Technical dimension name. It is also the column name under which member rows are stored in
    ''' pDropdownValues, and the key used to find the dimension to filter in each target data
    ''' provider.
    ''' </summary>
    Dim pDimension As String = Nothing
    Protected Friend Property Dimension() As String Implements IBExItemDropDownBox.Dimension
        Get
            Return pDimension
        End Get
        Set(ByVal Value As String)
            pDimension = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, GetDropDownValues inserts an extra "all" row at position 0 of the member list.
    ''' </summary>
    Dim pDisplayAll As Boolean = False
    Protected Friend Property DisplayAll() As Boolean Implements IBExItemDropDownBox.DisplayAll
        Get
            Return pDisplayAll
        End Get
        Set(ByVal Value As Boolean)
            pDisplayAll = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as DISPLAY_LABEL. It only takes effect while Filter is Dimensions, as
    ''' DropdownLabelDisplay shows.
    ''' </summary>
    Dim pDisplayLabel As Boolean = False
    Protected Friend Property DisplayLabel() As Boolean Implements IBExItemDropDownBox.DisplayLabel
        Get
            Return pDisplayLabel
        End Get
        Set(ByVal value As Boolean)
            pDisplayLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Dimensions lists dimension members and Views lists query views. The two values are saved
    ''' under FILTER_BY as "DIMENSION" and "VIEW".
    ''' </summary>
    Public Enum EnumFilter
        Dimensions
        Views
    End Enum
    Dim pFilter As EnumFilter = EnumFilter.Dimensions
    Protected Friend Property Filter() As EnumFilter Implements IBExItemDropDownBox.Filter
        Get
            Return pFilter
        End Get
        Set(ByVal Value As EnumFilter)
            pFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved inverted under FILTER_COLLAPS: True is written as an empty string and False as "X".
    ''' </summary>
    Dim pKeepOnAxis As Boolean = True
    Protected Friend Property KeepOnAxis() As Boolean Implements IBExItemDropDownBox.KeepOnAxis
        Get
            Return pKeepOnAxis
        End Get
        Set(ByVal Value As Boolean)
            pKeepOnAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Row limit passed to both value reads. When reading members, 0 is replaced by 33000.
    ''' SetAttributes falls back to 20 when the stored value is empty.
    ''' </summary>
    Dim pNumberOfDisplayedValues As Integer = 20
    Protected Friend Property NumberOfDisplayedValues() As Integer Implements IBExItemDropDownBox.NumberOfDisplayedValues
        Get
            Return pNumberOfDisplayedValues
        End Get
        Set(ByVal Value As Integer)
            pNumberOfDisplayedValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to both the member and the query view reads, and also used for the default query
    ''' entry that GetDropDownValues appends in Views mode.
    ''' </summary>
    Dim pPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.Text
    Protected Friend Property Presentation() As BExDimension.BExDimensionPresentation Implements IBExItemDropDownBox.Presentation
        Get
            Return pPresentation
        End Get
        Set(ByVal Value As BExDimension.BExDimensionPresentation)
            pPresentation = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as a descriptive label. Any label that SetAttributes does not recognise falls back to
    ''' Default.
    ''' </summary>
    Dim pReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.Default
    Protected Friend Property ReadMode() As BExDimension.BExDimensionReadMode Implements IBExItemDropDownBox.ReadMode
        Get
            Return pReadMode
        End Get
        Set(ByVal Value As BExDimension.BExDimensionReadMode)
            pReadMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to GetQueryViews together with SelectOwnViews, so it only matters while Filter is
    ''' Views.
    ''' </summary>
    Dim pSelectBookmarkViews As Boolean = False
    Protected Friend Property SelectBookmarkViews() As Boolean Implements IBExItemDropDownBox.SelectBookmarkViews
        Get
            Return pSelectBookmarkViews
        End Get
        Set(ByVal Value As Boolean)
            pSelectBookmarkViews = Value
        End Set
    End Property

    Dim pSelectOwnViews As Boolean = False
    Protected Friend Property SelectOwnViews() As Boolean Implements IBExItemDropDownBox.SelectOwnViews
        Get
            Return pSelectOwnViews
        End Get
        Set(ByVal Value As Boolean)
            pSelectOwnViews = Value
        End Set
    End Property

    Dim pTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.Default
    Protected Friend Property TextType() As BExDimension.BExDimensionTextType Implements IBExItemDropDownBox.TextType
        Get
            Return pTextType
        End Get
        Set(ByVal Value As BExDimension.BExDimensionTextType)
            pTextType = Value
        End Set
    End Property
#End Region
#End Region


    ''' <summary>
    ''' Snapshot of the item's cells, taken as a BExRange. BExRange.FillRange writes it back when
    ''' the control is removed or hidden, and a new snapshot is taken after each create or show.
    ''' </summary>
    Dim pContent As BExRange = Nothing


    ''' <summary>
    ''' Finds the control by the item's Name, first in the sheet's Dropdowns collection and then
    ''' through the drawing object of the shape with that name. Both lookup failures are swallowed,
    ''' so Nothing means neither route found the control. The result is late-bound.
    ''' </summary>
    Private ReadOnly Property Dropdown() As Object
        Get
            Dim pDropdown As Object = Nothing
            If pDropdown Is Nothing Then
                Try
                    pDropdown = Worksheet.Dropdowns(Name)
                Catch ex As ArgumentException ' seams that the control is of type SharedDrawingObjects (MS Office 2003)
                Catch ex As Runtime.InteropServices.COMException ' seams that the control is of type SharedDrawingObjects
                End Try
            End If
            If pDropdown Is Nothing Then
                Try
                    pDropdown = Worksheet.Shapes(Name).drawingobject
                Catch ex As ArgumentException ' seams that the control is of type SharedDrawingObjects (MS Office 2003)
                Catch ex As Runtime.InteropServices.COMException ' seams that the control is of type SharedDrawingObjects
                End Try
            End If
            Return pDropdown
        End Get
    End Property
    ''' <summary>
    ''' Address of the cells the control was last placed over. DeleteDropDown sets it to an empty
    ''' string, and SetDropDownVisible(False) then substitutes RangeAddress.
    ''' </summary>
    Dim pDropDownAddress As String
    ''' <summary>
    ''' Address of the cell holding the label text. It is Nothing when no label address is known.
    ''' </summary>
    Dim pDropDownLabelAddress As String = Nothing

    ' indicates, if we display the label or not 
    ' (not if we only do not displaying the label because its empty because of no filter is set)
    Private ReadOnly Property DropdownLabelDisplay() As Boolean
        Get
            If Filter = EnumFilter.Dimensions Then
                Return pDisplayLabel
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Cached list rows. In Views mode column 0 holds a BExRequest.QueryView. In Dimensions mode
    ''' the column named by pDimension holds a CharacteristicValue or a BExMember. Row n-1 backs
    ''' drop-down position n.
    ''' </summary>
    Dim pDropdownValues As DataTable = Nothing

    ''' <summary>
    ''' Staleness flag for pDropdownValues. It is set by OnNewResultSet and by SetAttributes when
    ''' the filter kind or the dimension changes, and cleared by GetDropDownValues only after a
    ''' complete rebuild.
    ''' </summary>
    Dim pNewResult As Boolean = False

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    ''' <summary>
    ''' Autofit applies to the label cell, whose address CreateDropDownLabel stores in
    ''' oAutofitRangeAddress.
    ''' </summary>
    Public Overrides ReadOnly Property AutoFitEnabled() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' There are no context menu entries; right-clicks are handled in
    ''' oBExApplication_SheetBeforeRightClick instead.
    ''' </summary>
    Public Overrides ReadOnly Property PossibleContextMenuEntries() As BExItemContextMenu.BExEntries()
        Get
            Return Nothing
        End Get
    End Property

#Region "Protected Members"
    ''' <summary>
    ''' Adjusts the attributes of a duplicated item: it gets a newly generated shape name and this
    ''' item's current range address. All other attributes pass through unchanged.
    ''' </summary>
    Protected Overrides Sub Copy(ByRef ctAttr() As BExDeSer_ItemProp)
        Dim i As Integer
        For i = 0 To ctAttr.Length - 1
            Select Case ctAttr(i).Name
                Case "SHAPE_NAME"
                    ctAttr(i).Value = cShapePrefix & BExGUID.GetGuid25
                Case "RANGE"
                    ctAttr(i).Value = Range.Address
            End Select
        Next
    End Sub

    Protected Overrides Sub CreateStandardContextMenu()

    End Sub
    Protected Overrides ReadOnly Property DesignShapeTemplateName() As String
        Get
            Return BExSharedImageList.FileName(BExSharedImageList.BExImage.DropDownBox)
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesForm() As System.Windows.Forms.Form
        Get
            Return New BExItemDropDownBoxProperties(Me)
        End Get
    End Property

    ''' <summary>
    ''' Serialises every setting as a name and value pair with index 0, appended after the base
    ''' class attributes. SetAttributes parses the same names and strings back, so any text changed
    ''' here must change there too. An ArgumentNullException from the base is treated as having no
    ''' base attributes.
    ''' </summary>
    Protected Overrides Function GetAttributes() As BExDeSer_ItemProp()
        Dim oAttrs As New ArrayList
        Try
            oAttrs.AddRange(MyBase.GetAttributes)
        Catch ex As ArgumentNullException 'In this case there are no more base attributes 
        End Try

        Dim ctAttr As BExDeSer_ItemProp

        ctAttr.Index = 0 : ctAttr.Name = "FILTER_COLLAPS"
        ' Example: KeepOnAxis True is written as "" and False as "X".
        ctAttr.Value = CStr(IIf(pKeepOnAxis, "", "X"))
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "FILTER_BY"
        Select Case Filter
            Case EnumFilter.Views
                ctAttr.Value = "VIEW"
            Case Else
                ctAttr.Value = "DIMENSION"
        End Select
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "DIMENSION"
        ctAttr.Value = Dimension
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "READ_MODE"
        ' These labels must match the Case strings in SetAttributes exactly, or the read mode
        ' falls back to Default when reloaded.
        Select Case pReadMode
            Case BExDimension.BExDimensionReadMode.MasterdataTable
                ctAttr.Value = "Masterdata table (M)"
            Case BExDimension.BExDimensionReadMode.Posted
                ctAttr.Value = "Posted values (Q)"
            Case Else
                ctAttr.Value = "Dimension table (D)"
        End Select
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "TEXTTYPE"
        Select Case pTextType
            Case BExDimension.BExDimensionTextType.Long
                ctAttr.Value = "LONG"
            Case BExDimension.BExDimensionTextType.Middle
                ctAttr.Value = "MIDDLE"
            Case BExDimension.BExDimensionTextType.Short
                ctAttr.Value = "SHORT"
            Case Else
                ctAttr.Value = "DEFAULT"
        End Select
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "DISPLAY_LABEL"
        ctAttr.Value = CStr(IIf(pDisplayLabel, "X", ""))
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "DISPLAY_ALL"
        ctAttr.Value = CStr(IIf(pDisplayAll, "X", ""))
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "SELECT_OWN_VIEWS"
        ctAttr.Value = CStr(IIf(pSelectOwnViews, "X", ""))
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "SELECT_BOOKMARK_VIEWS"
        ctAttr.Value = CStr(IIf(pSelectBookmarkViews, "X", ""))
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "PRESENTATION"
        Select Case pPresentation
            Case BExDimension.BExDimensionPresentation.Key
                ctAttr.Value = "KEY"
            Case BExDimension.BExDimensionPresentation.TextKey
                ctAttr.Value = "TEXT_KEY"

            Case BExDimension.BExDimensionPresentation.KeyText
                ctAttr.Value = "KEY_TEXT"

            Case Else
                ctAttr.Value = "TEXT"
        End Select
        oAttrs.Add(ctAttr)

        ctAttr.Index = 0 : ctAttr.Name = "MAX_DISPLAY_VALUE"
        ' Written as plain digits, for example 20 becomes "20", which SetAttributes reads back
        ' with CInt.
        ctAttr.Value = pNumberOfDisplayedValues.ToString
        oAttrs.Add(ctAttr)

        Return CType(oAttrs.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    ''' <summary>
    ''' A BExItem.DeleteMe raised while removing the control is swallowed so that the base deletion
    ''' still runs.
    ''' </summary>
    Protected Overrides Sub OnDelete()
        Try
            DeleteDropDown()
        Catch dm As BExItem.DeleteMe
        End Try

        MyBase.OnDelete()
    End Sub

    ''' <summary>
    ''' Restores the same defaults that the field initialisers use and drops the cell snapshot, the
    ''' label address and the cached rows before the base cleanup.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        pDimension = Nothing
        pDisplayAll = False
        pDisplayLabel = False
        pFilter = EnumFilter.Dimensions
        pKeepOnAxis = True
        pNumberOfDisplayedValues = 20
        pPresentation = BExDimension.BExDimensionPresentation.Text
        pReadMode = BExDimension.BExDimensionReadMode.Default
        pSelectBookmarkViews = False
        pSelectOwnViews = False
        pTextType = BExDimension.BExDimensionTextType.Default

        pContent = Nothing

        pDropDownLabelAddress = Nothing
        pDropdownValues = Nothing
        pNewResult = False

        MyBase.OnDispose()
    End Sub

    Protected Overrides Sub OnF4ValueHelp(ByVal iRange As Object, ByRef cHandled As Boolean)
        MyBase.OnF4ValueHelp(iRange, cHandled)
    End Sub

    ''' <summary>
    ''' Clicks that arrive while another sheet is active are dropped; otherwise the selection is
    ''' handled on this thread path.
    ''' </summary>
    Protected Overrides Sub OnIconClickThreaded(ByVal iShape As BExShape)
        If Application.Workbook.Activesheet.Name <> WorksheetName Then Exit Sub
        pDropDown_Clicked(iShape)
    End Sub

    Protected Overrides Sub OnIsInRange(ByRef cIsInRange As Boolean)
        MyBase.OnIsInRange(cIsInRange)
    End Sub

    Protected Overrides Sub OnNewLines(ByRef cOk As Boolean, ByVal iParameter As BExParameter)
        MyBase.OnNewLines(cOk, iParameter)
    End Sub

    ''' <summary>
    ''' Marks the cache stale and rebuilds it at once; a later render fills the control from it.
    ''' </summary>
    Protected Overrides Sub OnNewResultSet()
        pNewResult = True
        GetDropDownValues()
    End Sub

    Protected Overrides Sub OnRender(Optional ByVal iForceRendering As Boolean = False)
        RenderDropDown()
    End Sub

    ''' <summary>
    ''' The control and its cells are cleared only when there is no provider or the provider is
    ''' online. An offline provider keeps what is currently shown.
    ''' </summary>
    Protected Overrides Sub OnRenderClearOldRange()
        If DataProvider Is Nothing OrElse DataProvider.Online Then
            DeleteDropDown()
        End If
    End Sub

    Protected Overrides Sub OnRendered(ByVal iItem As BExItem)
        MyBase.OnRendered(iItem)
    End Sub
    ''' <summary>
    ''' Does nothing while drawing objects are protected. Otherwise it hides the control and clears
    ''' its cells.
    ''' </summary>
    Protected Overrides Sub OnSwitchToDesignMode()
        If DrawingObjectsProtected Then Exit Sub
        SetDropDownVisible(False)
    End Sub
    ''' <summary>
    ''' Does nothing while drawing objects are protected. Otherwise it shows the control, writes the
    ''' label and restores the cell snapshot.
    ''' </summary>
    Protected Overrides Sub OnSwitchToRuntimeMode()
        If DrawingObjectsProtected Then Exit Sub
        SetDropDownVisible(True)
    End Sub

    ''' <summary>
    ''' Parses the attributes written by GetAttributes. Flags are True only for an exact "X", and
    ''' unknown enumeration strings fall back to their defaults. Changes to the filter kind or the
    ''' dimension mark the cached values stale.
    ''' </summary>
    Protected Overrides Sub SetAttributes(ByVal iParameter As BExParameter)
        MyBase.SetAttributes(iParameter)

        ' "X" means the filter is collapsed, so KeepOnAxis becomes False. Any other value,
        ' including empty, gives True.
        pKeepOnAxis = CBool(IIf(iParameter.Item("FILTER_COLLAPS", 0) = "X", False, True))

        Dim sFilter As String = iParameter.Item("FILTER_BY", 0)
        ' Only the exact string VIEW selects Views. DIMENSION, an empty value or any other value
        ' selects Dimensions.
        Select Case sFilter
            Case "VIEW"
                ' Switching from Dimensions to Views requires a new value read.
                If Not Filter = EnumFilter.Views Then pNewResult = True
                Filter = EnumFilter.Views
            Case Else 'Can be DIMENSION or nothing
                If CInt(Filter) Then pNewResult = True
                Filter = EnumFilter.Dimensions
        End Select

        ' The dimension is replaced only when the attribute is present. A different name marks the
        ' cache stale so that the next read fetches the new members.
        If iParameter.Exist("DIMENSION") Then
            Dim sDim As String = iParameter.Item("DIMENSION", 0)

            If pDimension <> sDim Then pNewResult = True
            pDimension = sDim
        End If

        Select Case iParameter.Item("READ_MODE", 0)
            Case "Masterdata table (M)"
                pReadMode = BExDimension.BExDimensionReadMode.MasterdataTable
            Case "Posted values (Q)"
                pReadMode = BExDimension.BExDimensionReadMode.Posted
            Case Else
                pReadMode = BExDimension.BExDimensionReadMode.Default
        End Select

        Select Case iParameter.Item("TEXTTYPE", 0)
            Case "LONG"
                pTextType = BExDimension.BExDimensionTextType.Long
            Case "MIDDLE"
                pTextType = BExDimension.BExDimensionTextType.Middle
            Case "SHORT"
                pTextType = BExDimension.BExDimensionTextType.Short
            Case Else
                pTextType = BExDimension.BExDimensionTextType.Default
        End Select

        pDisplayLabel = CBool(IIf(iParameter.Item("DISPLAY_LABEL", 0) = "X", True, False))
        pDisplayAll = CBool(IIf(iParameter.Item("DISPLAY_ALL", 0) = "X", True, False))
        pSelectOwnViews = CBool(IIf(iParameter.Item("SELECT_OWN_VIEWS", 0) = "X", True, False))
        pSelectBookmarkViews = CBool(IIf(iParameter.Item("SELECT_BOOKMARK_VIEWS", 0) = "X", True, False))

        Select Case iParameter.Item("PRESENTATION", 0)
            Case "KEY"
                pPresentation = BExDimension.BExDimensionPresentation.Key
            Case "TEXT_KEY"
                pPresentation = BExDimension.BExDimensionPresentation.TextKey

            Case "KEY_TEXT"
                pPresentation = BExDimension.BExDimensionPresentation.KeyText

            Case Else
                pPresentation = BExDimension.BExDimensionPresentation.Text
        End Select

        ' An empty attribute restores the default of 20.
        If Not iParameter.Item("MAX_DISPLAY_VALUE", 0) = "" Then
            pNumberOfDisplayedValues = CInt(iParameter.Item("MAX_DISPLAY_VALUE", 0))
        Else
            pNumberOfDisplayedValues = 20 'default value
        End If

        Dim sDefaultValue As String = Nothing
        ' The snapshot is taken only once. If the range has no value, the item's Name is stored as
        ' its default text, for example an empty cell yields a BExRange that shows the item name.
        If pContent Is Nothing Then
            If Range.Value Is Nothing Then
                sDefaultValue = Me.Name
            End If
            pContent = New BExRange(Range, oShapeList, sDefaultValue)
        End If
    End Sub

    Protected Overrides Sub SetDataProvider(ByVal iDataProvider As String)
        MyBase.SetDataProvider(iDataProvider)
    End Sub

    Protected Overrides Sub SetDefaultProperties()
        MyBase.SetDefaultProperties()
    End Sub

#End Region

#Region "Private Members"
    ''' <summary>
    ''' Handles two cases. With no provider, or an offline provider, it restores the cell snapshot
    ''' at RangeAddress and takes a new one. Online, it refreshes the values if they are stale,
    ''' writes the label, reuses or adds a worksheet drop-down fitted to the target range, registers
    ''' it as a clickable BExShape and fills it.
    ''' </summary>
    Private Sub CreateDropDown(Optional ByVal iRange As Object = Nothing)
        If DataProvider Is Nothing OrElse Not DataProvider.Online Then
            ' design mode is just enabled
            BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
            pDropDownAddress = RangeAddress

            pContent = New BExRange(Range, oShapeList, Nothing)
        Else
            Dim aRange As Object = Nothing
            If iRange Is Nothing Then
                aRange = Range
            Else
                aRange = iRange
            End If

            ' This rebuilds only when pNewResult is set; otherwise the cached rows are reused.
            GetDropDownValues()

            ' Nothing here means no control exists yet, and a new one is added below.
            Dim aDropdown As Object = Dropdown

            ' aRange is passed ByRef. When a label is written, it comes back as the block to the
            ' right of the label cell, so the control is placed beside the label instead of over
            ' it.
            CreateDropDownLabel(aRange)

            pDropDownAddress = aRange.Address
            ' Re-resolves the address through the workbook and sheet names, so the size used below
            ' comes from that sheet's range object.
            aRange = BExRange.GetRange(WorkbookName, WorksheetName, pDropDownAddress)
            If aDropdown Is Nothing Then
                Dim iTop As Integer = aRange.Top
                Dim iLeft As Integer = aRange.Left
                Dim iWidth As Integer = aRange.Width
                Dim iHeight As Integer = aRange.Height
                ' The control is created with the range's left, top, width and height so that it
                ' overlays exactly those cells.
                aDropdown = Worksheet.Dropdowns.Add(iLeft, iTop, iWidth, iHeight)
            End If
            ' COM errors while naming, moving or showing the control are ignored, so the control
            ' keeps whatever state it already had.
            Try
                aDropdown.Name = Name
                aDropdown.Top = aRange.Top
                aDropdown.Left = aRange.Left
                aDropdown.Width = aRange.Width
                aDropdown.Height = aRange.Height
                aDropdown.Visible = True
            Catch ex As Runtime.InteropServices.COMException
            End Try

            ' Wraps the Excel control as a BExShape so that its Clicked event reaches OnIconClick.
            ' DeleteDropDown removes this handler before deleting the shape.
            Dim oShape As BExShape = BExShape.CreateShapeFromExistingExcelObject(aDropdown, DesignShapeName, DesignShapeName, Me)
            oShapeList.Add(oShape)

            AddHandler oShape.Clicked, AddressOf OnIconClick

            FillDropdown()

            ' The new snapshot is taken without a shape list or default text.
            pContent = New BExRange(aRange, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' First removes any previous label. Then, when labels apply, it writes the dimension text into
    ''' the top-left cell of the range and styles it. When a range was passed, it also narrows that
    ''' ByRef range for the caller.
    ''' </summary>
    Private Sub CreateDropDownLabel(Optional ByRef iRange As Object = Nothing)
        DeleteDropDownLabel()
        If DrawingObjectsProtected Then Exit Sub

        ' no range are set and no displaying are necessary
        If Not DropdownLabelDisplay Then Exit Sub

        Dim aRange As Object = Nothing
        If iRange Is Nothing Then
            aRange = Range
        Else
            aRange = iRange
        End If
        ' The label cell is the top-left cell of the original range.
        Dim aPrevRange As Object = aRange.Cells(1, 1)

        ' Shifts the caller's range one column right and drops one column. For example, a range
        ' starting in column 3 and three columns wide becomes columns 4 to 5. A one-column range
        ' at column 3 gives an end of 3, which is raised to 4. Rows stay the same.
        If iRange IsNot Nothing Then
            Dim iStart As Integer = iRange.Column + 1
            Dim iEnd As Integer = iStart + (iRange.Columns.Count - 1) - 1
            If iEnd < iStart Then iEnd = iStart

            Dim iRow As Integer = iRange.Row
            Dim iRowEnd As Integer = iRange.Row + iRange.Rows.Count - 1
            iRange = BExRange.GetRange(WorkbookName, WorksheetName, iStart, iEnd, iRow, iRowEnd)
        End If
        ' The label cell is recorded so that DeleteDropDownLabel can clear it, and it also becomes
        ' the autofit target.
        pDropDownLabelAddress = aPrevRange.Cells(1, 1).Address
        oAutofitRangeAddress = pDropDownLabelAddress
        ' Text is written only when the dimension can be resolved in the current request; the
        ' style is applied in any case.
        If BExDimension IsNot Nothing Then aPrevRange.Cells(1, 1).Value = CObj(BExDimension.Text)
        aPrevRange.Cells(1, 1).Style = BExFormat.BExStyle.E_Stammdkopf.ToString
    End Sub

    ''' <summary>
    ''' Removes everything the item placed on the sheet, in this order: any OLE control with the
    ''' item's name, the cells under the control and under the item range, the label, the registered
    ''' shapes (handler removed first) and finally the worksheet drop-down. Failures at each step
    ''' are swallowed.
    ''' </summary>
    Private Sub DeleteDropDown()
        DeleteLegacyDropDown()

        ClearAddress(pDropDownAddress, True, True)
        pDropDownAddress = ""
        ClearAddress(RangeAddress, True, True)

        DeleteDropDownLabel()
        For Each oShape As BExShape In oShapeList
            Try
                RemoveHandler oShape.Clicked, AddressOf OnIconClick
                oShape.Delete(Application)
            Catch ex As Runtime.InteropServices.COMException
            End Try
        Next
        ' Emptying the list means the next CreateDropDown registers exactly one shape again.
        oShapeList.Clear()

        Dim aDropDown As Object = Dropdown
        Try
            If aDropDown IsNot Nothing Then aDropDown.Delete()
        Catch ex As ArgumentException
        Catch ex As Runtime.InteropServices.COMException
        Catch ex As NullReferenceException
        End Try

    End Sub
    ''' <summary>
    ''' When a label is enabled but its address is unknown, it infers the address. This happens only
    ''' if the control exactly covers the item range; the label is then the cell left of the range,
    ''' or the range's first cell when the range starts in column 1. Example: a range starting in
    ''' column C gives iStart 2, so column B is cleared.
    ''' </summary>
    Private Sub DeleteDropDownLabel()
        If pDisplayLabel AndAlso pDropDownLabelAddress Is Nothing Then
            Dim oRange As Object = Range
            Dim aDropDown As Object = Dropdown
            If aDropDown IsNot Nothing Then
                If aDropDown.Top = oRange.Top AndAlso aDropDown.Left = oRange.Left AndAlso _
                aDropDown.Width = oRange.Width AndAlso aDropDown.Height = oRange.Height Then
                    Dim aPrevRange As Object = Nothing
                    Dim iStart As Integer = oRange.Column - 1
                    If iStart > 0 Then
                        aPrevRange = oRange.Cells(1, 0)
                    Else
                        aPrevRange = oRange.Cells(1, 1)
                    End If
                    pDropDownLabelAddress = aPrevRange.Cells(1, 1).Address
                End If
            End If
        End If
        ClearAddress(pDropDownLabelAddress, True, True)
        pDropDownLabelAddress = Nothing
    End Sub
    ''' <summary>
    ''' Removes an OLE object carrying the item's name, if the sheet has any OLE objects. A missing
    ''' one only produces a trace line.
    ''' </summary>
    Private Sub DeleteLegacyDropDown()
        If Worksheet Is Nothing Then Exit Sub

        If Not Worksheet.OLEObjects.Count > 0 Then Exit Sub
        Try
            Worksheet.OLEObjects(Name).Delete()
        Catch ex As Runtime.InteropServices.COMException 'Control does not exist yet
            Trace.WriteLine("BExItemDropDownBox.DeleteLegacyDropdown: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the cache. Positions start at 1, and position n corresponds to cache
    ''' row n-1, which pDropDown_Clicked relies on. The entry matching the current provider state is
    ''' then selected.
    ''' </summary>
    Private Sub FillDropdown()
        If DrawingObjectsProtected Then Exit Sub
        Dim oDropdown As Object = Dropdown
        If oDropdown Is Nothing Then Exit Sub

        Try
            oDropdown.RemoveAllItems()
        Catch ex As MissingMemberException
            BExExcelTraceListener.WriteExceptionToTrace(ex)
        End Try

        If pDropdownValues Is Nothing Then
            GetDropDownValues()
        End If

        If pDropdownValues Is Nothing OrElse pDropdownValues.Rows.Count = 0 Then
            Exit Sub
        End If

        ' iPos stays -1 until a matching entry is found; i is the 1-based list position of the
        ' next entry.
        Dim iPos As Integer = -1
        Dim i As Integer = 1
        Dim iRows As Integer = 0

        Select Case Filter
            Case EnumFilter.Views
                Dim sView As String = Nothing
                If Not DataProvider Is Nothing Then
                    Try
                        sView = DataProvider.View
                    Catch ex As NullReferenceException
                    End Try
                End If

                ' Selects the internal default entry when the provider has no view, otherwise the
                ' entry whose key equals the current view. If several rows match, the last one
                ' wins.
                For Each oRow As DataRow In pDropdownValues.Rows
                    iRows += 1
                    Dim qView As BExRequest.QueryView = CType(oRow.Item(0), BExRequest.QueryView)

                    oDropdown.AddItem(qView.Presentation, i)
                    If (sView = Nothing OrElse sView = "") AndAlso _
                    qView.Type = BExRequest.QueryView.QueryViewType.E_QueryViewIsInternal Then
                        iPos = i
                    ElseIf sView = qView.Key Then
                        iPos = i
                    End If
                    i += 1
                Next
                If iPos >= 0 Then oDropdown.Listindex = iPos
            Case Else
                ' Selects the member equal to a single active selection's internal value, or the
                ' "all" entry when the selection is E_All.
                Dim eActiveSelection As BExDimension.BExActiveSelection = BExDimension.ActiveSelection
                Dim sActiveSelectionValue As String = BExDimension.ActiveSelectionValue
                For Each oRow As DataRow In pDropdownValues.Rows
                    ' first get the values from the row
                    Dim vMember As Object = oRow.Item(pDimension)
                    Dim sValue As String = Nothing
                    ' Non-structure members show CharacteristicValue.ToString, or their external
                    ' value when ToString gives Nothing. Structures may hold a BExMember, which
                    ' shows its Text.
                    If BExDimension.IsStructure = False Then
                        If CType(vMember, BExDimension.CharacteristicValue).ToString Is Nothing Then
                            sValue = CStr(vMember.CharacteristicValueExternal)
                        Else
                            sValue = CType(vMember, BExDimension.CharacteristicValue).ToString
                        End If
                    Else
                        If TypeOf vMember Is BExMember Then
                            sValue = CType(vMember, BExMember).Text
                        Else
                            sValue = CType(vMember, BExDimension.CharacteristicValue).ToString
                        End If
                    End If

                    iRows += 1
                    oDropdown.AddItem(sValue, i)
                    If (eActiveSelection = BExDimension.BExActiveSelection.E_Single AndAlso _
                    sActiveSelectionValue = oRow.Item(pDimension).CharacteristicValueInternal) _
                    OrElse (eActiveSelection = BExDimension.BExActiveSelection.E_All AndAlso _
                    sValue = BExAddInTexts.All) Then
                        iPos = i
                    End If
                    i += 1
                Next
                ' When nothing matches, the current filter text is appended as an extra last entry
                ' and selected. It has no cache row, so with 5 rows that entry is position 6, and
                ' pDropDown_Clicked ignores it because 6 exceeds the row count.
                If iPos = -1 Then
                    oDropdown.AddItem(BExDimension.GetFilterText(250), i)
                    iPos = i
                End If

                If iPos >= 0 Then oDropdown.Listindex = iPos
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds only while pNewResult is set. With an offline provider the old cache is kept. With
    ''' no provider, request or query, or with an empty query, the cache is cleared. In all these
    ''' early exits the flag stays set, so a later call tries again.
    ''' </summary>
    Private Sub GetDropDownValues()
        If Not pNewResult Then Exit Sub

        If Not DataProvider Is Nothing AndAlso Not DataProvider.Online Then Exit Sub

        pDropdownValues = Nothing

        If Not (Not DataProvider Is Nothing AndAlso _
        Not DataProvider.Request Is Nothing AndAlso _
        Not DataProvider.Query Is Nothing) Then Exit Sub
        If DataProvider.Query = "" Then Exit Sub

        Select Case Filter
            Case EnumFilter.Views
                ' Reads the query views and then appends an entry for the query itself. It is
                ' labelled with the query description, or the query name when that is empty,
                ' followed by the default text. It is typed internal so that FillDropdown can
                ' select it when no view is active.
                pDropdownValues = DataProvider.Request.GetQueryViews(pSelectOwnViews, pSelectBookmarkViews, pPresentation, pNumberOfDisplayedValues)

                If DataProvider.Query IsNot Nothing AndAlso DataProvider.Query <> "" Then
                    Dim pQueryView As BExRequest.QueryView = Nothing

                    Dim oNewRow As DataRow = pDropdownValues.NewRow

                    Dim sQueryDescription As String = DataProvider.Request.Properties.QueryDescription
                    If sQueryDescription Is Nothing OrElse sQueryDescription = "" Then
                        sQueryDescription = DataProvider.Query
                    End If
                    pQueryView = New BExRequest.QueryView(pPresentation, DataProvider.Query, sQueryDescription & " (" & BExAddInTexts.TextDefault & ")", BExRequest.QueryView.QueryViewType.E_QueryViewIsInternal)

                    oNewRow.Item(0) = pQueryView
                    pDropdownValues.Rows.Add(oNewRow)
                End If
            Case Else
                If BExDimension Is Nothing Then Exit Sub
                Dim iDisplayValues As Integer = pNumberOfDisplayedValues
                ' A limit of 0 is sent to the member read as 33000.
                If iDisplayValues = 0 Then iDisplayValues = 33000

                Dim oMemberList As DataTable = BExDimension.GetMemberList(pTextType, pPresentation, pReadMode, iDisplayValues)
                ' When the member list carries a SORTCRITERIA column, the rows are sorted
                ' ascending on it and the sorted view is turned back into a table with
                ' ConvertTheViewIntoTable.
                If oMemberList.Columns.Contains("SORTCRITERIA") Then
                    oMemberList.DefaultView.Sort = "SORTCRITERIA ASC"
                    oMemberList = ConvertTheViewIntoTable(oMemberList.DefaultView)
                End If
                pDropdownValues = oMemberList
                ' The "all" row goes first, so it appears at list position 1. Its internal value
                ' "!ALL" is what pDropDown_Clicked passes to SetFilterValue when it is chosen.
                If pDisplayAll Then
                    Dim oCharVal As BExDimension.CharacteristicValue = New BExDimension.CharacteristicValue(pTextType, BExDimension.BExDimensionPresentation.Key)
                    oCharVal.CharacteristicValueInternal = "!ALL"
                    oCharVal.CharacteristicValueExternal = BExAddInTexts.All
                    oCharVal.LongText = BExAddInTexts.All
                    oCharVal.ShortText = BExAddInTexts.All
                    oCharVal.MiddleText = BExAddInTexts.All
                    Dim oRow As DataRow = pDropdownValues.NewRow
                    oRow.Item(pDimension) = CObj(oCharVal)
                    pDropdownValues.Rows.InsertAt(oRow, 0)
                End If
        End Select

        ' The flag is cleared only after a complete rebuild.
        pNewResult = False
    End Sub

    ''' <summary>
    ''' Draws nothing in design mode. If the item's range no longer resolves, the item removes
    ''' itself from the application's items; otherwise the control is created over the range.
    ''' </summary>
    Private Sub RenderDropDown()
        If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.BExDesign Then
            Exit Sub
        Else
            Dim aRange As Object = Range
            If aRange Is Nothing Then
                Application.Items.Delete(Name)
            Else
                CreateDropDown(aRange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Showing makes the control visible, writes the label, restores the cell snapshot and takes a
    ''' new one. Hiding makes it invisible, removes the label and clears the cells the control
    ''' covered.
    ''' </summary>
    Private Sub SetDropDownVisible(Optional ByVal iVisible As Boolean = True)
        Const bDefaultStatus As Boolean = True
        Dim oDropDown As Object = Dropdown
        If oDropDown Is Nothing Then Exit Sub
        oDropDown.Visible = iVisible

        Select Case iVisible
            Case bDefaultStatus
                Dim aRange As Object = Nothing
                ' Passing Nothing places the label in the range's top-left cell and skips the
                ' ByRef range shift that CreateDropDown uses.
                CreateDropDownLabel(aRange)
                BExRange.FillRange(Me, RangeAddress, pContent, DisplayFormats)
                pDropDownAddress = RangeAddress

                pContent = New BExRange(Range, oShapeList, Nothing)
                Exit Sub
            Case Else
        End Select
        DeleteDropDownLabel()
        ' If no placement was recorded, the item's own range is cleared instead.
        If pDropDownAddress = "" Then
            pDropDownAddress = RangeAddress
        End If
        ClearAddress(pDropDownAddress, True, True)
    End Sub

#Region "Event Handlers Application"
    ''' <summary>
    ''' When the right-clicked cells belong to the item's range, Excel's own menu is cancelled, and
    ''' in design mode the item's design menu is shown at the cursor. A DeleteMe signal removes the
    ''' item, and any other exception cancels the menu and writes a trace line.
    ''' </summary>
    Private Sub oBExApplication_SheetBeforeRightClick(ByVal iSheetName As String, ByVal iRange As Object, ByRef cCancel As Boolean) Handles oBExApplication.SheetBeforeRightClick
        If oIsDeleting Then Exit Sub

        Try
            Dim oDeltaRange As Boolean = False

            If Not iRange Is Nothing Then oDeltaRange = IsSubSet(Range, iRange)

            If oDeltaRange Then
                If Application.Properties.ApplicationMode = BExApplicationProperties.BExApplicationMode.BExDesign Then
                    Dim oConMenu As New BexItemDropDownBoxContextMenu(Me)
                    Dim x As Integer = System.Windows.Forms.Cursor.Position.X
                    Dim y As Integer = System.Windows.Forms.Cursor.Position.Y
                    If iRange IsNot Nothing Then oConMenu.ShowDesignContextMenu(iRange.Areas, x, y)
                End If
                cCancel = True
            End If

        Catch ioor As IndexOutOfRangeException
            Trace.WriteLine("BExItemDropdown.oBExApplication_SheetBeforeRightClick: " & ioor.Message)
        Catch dm As BExItem.DeleteMe
            Application.Items.Delete(Name)
        Catch ex As Exception
            cCancel = True
            Trace.WriteLine("BExItemDropDown.Sheet_BeforeRightClick: " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Applies the selected list entry. If there is no server state, the provider is offline or a
    ''' single-provider refresh is due, it logs on first and remembers the selected position and
    ''' text so they can be found again after the list is rebuilt. It then maps the position to a
    ''' cache row and filters or switches the query.
    ''' </summary>
    Private Sub pDropDown_Clicked(ByVal iShape As BExShape)
        Dim pDropDownValue As Integer = -1
        Dim vPreviousSelectedDropdownValue As String = Nothing

        Dim bDesignModeSwitch As Boolean = BExUtil.CheckServerSingleDPRefresh()

        If (Not Application.ServerStateExists OrElse Not DataProvider.Online) OrElse bDesignModeSwitch Then
            BExConnect.LogOn()
            If dramevel.bi.et.Communication.CommunicationFactory.Connected = True Then
                pDropDownValue = CInt(Dropdown.ListIndex)

                vPreviousSelectedDropdownValue = Dropdown.List(pDropDownValue)

                ' Example: with DisplayAll set and entry 1 not the "all" text, a remembered
                ' position of 3 becomes 4.
                If pDisplayAll AndAlso Not Dropdown.List(1) = BExAddInTexts.All Then
                    pDropDownValue += 1
                End If

                If bDesignModeSwitch Then
                    ' With a pending single-provider refresh the query is refreshed through
                    ' BExThreads; otherwise the application is only flagged to synchronise.
                    BExThreads.Process(Me, BExAddInTexts.RefreshThisQuery)
                Else
                    Application.Synchronize = True 'Just temporarily until it is fixed to avoid conflict with other controls
                End If
            Else
                Exit Sub
            End If
        End If

        If Not Application.ServerStateExists Then Exit Sub

        ' Without a remembered position, the current ListIndex is used. Otherwise, if the text at
        ' the remembered position changed, the list is searched for the remembered text, and the
        ' position is kept if it is not found.
        If pDropDownValue < 0 Then
            pDropDownValue = CInt(Dropdown.ListIndex)
        Else
            ' get the index of the member if it changed after the refresh
            If Not Dropdown.List(pDropDownValue) = vPreviousSelectedDropdownValue Then
                Dim bFoundIndex As Boolean = False
                For iCounter As Integer = 1 To Dropdown.ListCount
                    If Dropdown.List(iCounter) = vPreviousSelectedDropdownValue Then
                        bFoundIndex = True
                        pDropDownValue = iCounter
                        Exit For
                    End If
                Next
                If Not bFoundIndex Then
                    vPreviousSelectedDropdownValue = Dropdown.List(pDropDownValue)
                End If
            End If
        End If

        ' Position 0 (no selection), a negative value, or a position beyond the cached rows, such
        ' as the appended filter-text entry, ends here without any change.
        If pDropdownValues Is Nothing OrElse pDropDownValue <= 0 OrElse pDropDownValue > pDropdownValues.Rows.Count Then Exit Sub

        Dim oRow As DataRow = pDropdownValues.Rows(pDropDownValue - 1)

        Dim bQueryChanged As Boolean = False

        ' Query views with an empty key are ignored. Internal entries reassign the query for the
        ' request's InfoCube, reset entries reset the request, and BEx entries assign the view.
        Select Case Filter
            Case EnumFilter.Views
                Dim oQueryView As BExRequest.QueryView = CType(oRow.Item(0), BExRequest.QueryView)

                If Not oQueryView Is Nothing AndAlso Not oQueryView.Key Is Nothing AndAlso oQueryView.Key <> "" Then
                    Select Case oQueryView.Type
                        Case BExRequest.QueryView.QueryViewType.E_QueryViewIsInternal
                            DataProvider.AssignQuery(oQueryView.Key, DataProvider.Request.Properties.InfoCube, "", "")
                            bQueryChanged = True
                        Case BExRequest.QueryView.QueryViewType.E_QueryViewResetQuery
                            DataProvider.Request.Reset()
                            bQueryChanged = True
                        Case BExRequest.QueryView.QueryViewType.E_QueryViewIsBEx
                            DataProvider.AssignView(oQueryView.Key)
                            bQueryChanged = True
                    End Select
                End If

            Case Else
                ' The member's internal value is set as the filter in every target data provider
                ' whose request contains the dimension. If none matched and the item's own
                ' provider's dimension ContainsKeyfigure, that provider becomes the target and is
                ' filtered instead.
                Dim sInt As String = oRow.Item(Dimension).CharacteristicValueInternal

                For Each oDP As BExDataProvider In TargetDataProviders
                    Dim oDimension As BExDimension = oDP.Request.Dimensions.Item(Dimension)
                    If Not oDimension Is Nothing Then
                        oDimension.Filters.SetFilterValue(sInt)
                        bQueryChanged = True
                    End If
                Next

                ' no dataprovider found, therefore filter for the selected DP
                If Not bQueryChanged Then
                    Dim oDimension As BExDimension = DataProvider.Request.Dimensions.Item(Dimension)
                    If Not oDimension Is Nothing AndAlso oDimension.ContainsKeyfigure Then
                        ' sets the targetdataprovider (filtered) and the default DataProvider
                        MyBase.SetTargetDataProvider(DataProvider)
                        ' filters this DP also
                        oDimension.Filters.SetFilterValue(sInt)
                        bQueryChanged = True
                    End If
                End If

        End Select

        ' Updates the frontend without touching sheet items, prompts for variables if they have
        ' not been submitted yet, and then re-renders all items.
        Application.FrontendUpdate(False, False, Nothing) ' do not touch any item in the excel sheet

        If Not Application.VariableContainer.Submitted Then
            If Application.ShowVariableScreen(False, Nothing) Then
                Application.Synchronize = True
            End If
        End If

        Application.Render(Nothing, BExApplication.BExRenderMode.BExNoForce, Nothing) ' can take some time there is seams that the focus from the drop down is changing
    End Sub
#End Region

End Class
