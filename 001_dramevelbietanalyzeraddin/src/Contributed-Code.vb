' Declares data shapes that XmlSerializer fills from metadata, selector, personalization and
' hierarchy XML payloads, along with interfaces and enums for wizard steps, keyed collection
' entries, Excel items and clip areas. It also defines a DataGridView column and cell pair that
' shows a DataTable value as a picture of a grid nested inside one cell. NestedDgvColumn uses
' NestedDgvCell as its template. Each cell copies its DataTable into a hidden inner grid once,
' captures that grid as a bitmap, and paints the bitmap into its bounds. Editing is routed to
' DgvEditingControl, which is itself a grid.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Drawing.Imaging
Imports System.Xml.Serialization
Imports dramevel.bi.et.analyzer.api

''' <summary>
''' XmlRoot binds this structure to the root element "bianalyzermd". Items is read from an "items"
''' wrapper that holds "item" children. If the wrapper is absent from the XML, the array stays
''' Nothing, so callers must check it before iterating.
''' </summary>
<XmlRoot("bianalyzermd")> Public Structure BExCWMetaDataDeSer
    <XmlArray("items"), XmlArrayItem("item")> Public Items() As BExCWMetaDataDeSer_Items
End Structure

''' <summary>
''' One entry pairs a CHAVL string with the list of values read from the T_VALUE wrapper, where each
''' value is an RSR_SX_VALUE element.
''' </summary>
Public Structure BExCWMetaDataDeSer_Items
    Public CHAVL As String
    <XmlArray("T_VALUE"), XmlArrayItem("RSR_SX_VALUE")> Public TValues() As SelSelectorDeSer_TValue
End Structure

''' <summary>
''' Fields without attributes bind to child elements whose names match the field names exactly,
''' including case. Renaming a field changes which element it reads.
''' </summary>
Public Structure SelSelectorDeSer_TValue
    Public OBJNM As String 'Name of the InfoObject
    Public CHAVLEXT As String 'External Value of characteristic
End Structure

''' <summary>
''' Has no serialization attributes, so every field maps to an element with the same name.
''' XmlSerializer parses POSITION as an integer, and non-numeric text in that element makes
''' deserialization fail.
''' </summary>
Public Structure SelSelectorDeSer_ValuesStruct
    Public IOBJNM As String
    Public ROLE As String
    Public PRSNT As String
    Public POSITION As Integer
End Structure

''' <summary>
''' Groups three tables. MetaData and ReadMode are wrapped arrays, while OtherMetaData is a single
''' T_OTHER_METADATA element rather than a list.
''' </summary>
Public Structure SelSelectorDeSer_MetaDataTables
    <XmlArray("T_META_DATA"), XmlArrayItem("RSMD_RS_SX_METADATA")> Public MetaData() As BExSelectorDeSer_MetaData
    <XmlArray("T_READ_MODES"), XmlArrayItem("RSMD_RS_S_READ_MODE")> Public ReadMode() As BExSelectorDeSer_ReadMode
    <XmlElement("T_OTHER_METADATA")> Public OtherMetaData As BExSelectorDeSer_OtherMetaData
End Structure


''' <summary>
''' Both arrays use the same item element name, RSD_SX_PERS_VALUE. Only their wrapper names,
''' T_PERS_VALUES and T_NON_TXT_VALUES, decide which array an item lands in.
''' </summary>
Public Structure SelSelectorDeSer_PersValues
    Public IOBJNM As String
    Public VALUESETNM As String
    Public HIENM As String
    <XmlArray("T_PERS_VALUES"), XmlArrayItem("RSD_SX_PERS_VALUE")> Public PersValues() As SelSelectorDeSer_PersValueSet
    <XmlArray("T_NON_TXT_VALUES"), XmlArrayItem("RSD_SX_PERS_VALUE")> Public NonTextPersValues() As SelSelectorDeSer_PersValueSet
End Structure

''' <summary>
''' Low and high bounds are carried in several forms (_INT, _EXT and their _NC variants), all kept
''' as unparsed strings. LOW_TEXT and HIGH_TEXT are nested elements, not plain strings.
''' </summary>
Public Structure SelSelectorDeSer_PersValueSet
    Public VALUESET_TYPE As String
    Public LOW_INT As String
    Public LOW_INT_NC As String
    Public HIGH_INT As String
    Public HIGH_INT_NC As String
    Public LOW_FLAG As String
    Public HIGH_FLAG As String
    Public SIGN As String
    Public OPT As String
    Public HIENM As String
    Public HIEVERSION As String
    Public HIEDATETO As String
    Public NODE_IOBJNM As String
    Public PERS_ID As String
    Public VALUESET_ID As String
    Public VALUESET_TEXT As String
    Public TOOL_TYPE As String
    Public LOW_EXT As String
    Public LOW_EXT_NC As String
    Public HIGH_EXT As String
    Public HIGH_EXT_NC As String
    Public LOW_TEXT As SelSelectorDeSer_PersValueText
    Public HIGH_TEXT As SelSelectorDeSer_PersValueText
End Structure

''' <summary>
''' A nested element holding three text fields, each read as a plain string.
''' </summary>
Public Structure SelSelectorDeSer_PersValueText
    Public TXTSH As String
    Public TXTMD As String
    Public TXTLG As String
End Structure

''' <summary>
''' MAX_ROWS, START_LEVEL and the other settings stay strings here. Any numeric use of them needs
''' parsing by the caller.
''' </summary>
Public Structure SelSelectorDeSer_UserSettings
    Public IOBJNM As String
    Public HIENM As String
    Public F4MODE As String
    Public MAX_ROWS As String
    Public START_LEVEL As String
    Public START_MODE As String
    <XmlArray("T_ATRLIST"), XmlArrayItem("RSVHS_S_ATRLIST")> Public AttrSettings() As SelSelectorDeSer_AttrSettings
End Structure

Public Structure SelSelectorDeSer_AttrSettings
    Public ATRINM As String
    Public PRSNT As String
End Structure

''' <summary>
''' Unlike SelSelectorDeSer_MetaDataTables, XmlElement on the array means items appear as repeated
''' RSMD_RS_SX_METADATA elements directly under the parent, with no wrapper element.
''' </summary>
Public Structure SelSelectorDeSer_BasicMetaDataTable
    <XmlElement("RSMD_RS_SX_METADATA")> Public MetaData() As BExSelectorDeSer_MetaData
End Structure

''' <summary>
''' Same unwrapped layout as the metadata table: read modes appear as repeated RSMD_RS_S_READ_MODE
''' elements with no container.
''' </summary>
Public Structure SelSelectorDeSer_ReadModeTable
    <XmlElement("RSMD_RS_S_READ_MODE")> Public ReadMode() As BExSelectorDeSer_ReadMode
End Structure

''' <summary>
''' Hierarchy details are read from a T_HIERARCHIES wrapper, one RSMD_RS_S_HIER_DETAIL element per
''' hierarchy.
''' </summary>
Public Structure SelSelectorDeSer_HierMetaData
    <XmlArray("T_HIERARCHIES"), XmlArrayItem("RSMD_RS_S_HIER_DETAIL")> Public HierDetail() As BExSelectorDeSer_HierDetail
End Structure

''' <summary>
''' Uses the same item type and item element name as SelSelectorDeSer_HierSearchResults. Only the
''' wrapper T_HIER_NODES tells the two apart.
''' </summary>
Public Structure SelSelectorDeSer_HierNodeData
    <XmlArray("T_HIER_NODES"), XmlArrayItem("RSMD_RS_S_HIERNODE")> Public HierNodeDetail() As BExSelectorDeSer_HierNodeDetail
End Structure

''' <summary>
''' Node list read from the T_HIER_SEARCH_RESULTS wrapper. Its items have the same shape as the
''' T_HIER_NODES items.
''' </summary>
Public Structure SelSelectorDeSer_HierSearchResults
    <XmlArray("T_HIER_SEARCH_RESULTS"), XmlArrayItem("RSMD_RS_S_HIERNODE")> Public HierNodeDetail() As BExSelectorDeSer_HierNodeDetail
End Structure

''' <summary>
''' A flat value set for hierarchy selections. Unlike SelSelectorDeSer_PersValueSet, the text is a
''' single TXTLG string rather than a nested text element.
''' </summary>
Public Structure SelSelectorDeSer_HierPersValueSet
    Public LOW_INT As String
    Public LOW_EXT As String
    Public HIGH_INT As String
    Public HIGH_EXT As String
    Public SIGN As String
    Public OPT As String
    Public NODE_IOBJNM As String
    Public PERS_ID As String
    Public NOT_UNIQUE As String
    Public TXTLG As String
End Structure

''' <summary>
''' The four format elements, and the three text-existence elements, all reuse
''' BExSelectorDeSer_SupportedFormat. This structure therefore reads seven nested elements of the
''' same shape, each under its own element name.
''' </summary>
Public Structure BExSelectorDeSer_MetaData
    Public IOBJNM As String
    Public IOBJ_TEXT As String
    Public ROLE As String
    Public IS_TIME_DEP As String
    Public IS_COMPOUND As String
    <XmlElement("SX_INT_FORMAT")> Public InternalFormat As BExSelectorDeSer_SupportedFormat
    <XmlElement("SX_EXT_FORMAT")> Public ExternalFormat As BExSelectorDeSer_SupportedFormat
    <XmlElement("SX_INT_NC_FORMAT")> Public InternalNCFormat As BExSelectorDeSer_SupportedFormat
    <XmlElement("SX_EXT_NC_FORMAT")> Public ExternalNCFormat As BExSelectorDeSer_SupportedFormat
    Public TXT_LANGU_DEP As String
    Public TXT_TIME_DEP As String
    <XmlElement("SX_TXTSH_EXISTS")> Public ShortText As BExSelectorDeSer_SupportedFormat
    <XmlElement("SX_TXTMD_EXISTS")> Public MediumText As BExSelectorDeSer_SupportedFormat
    <XmlElement("SX_TXTLG_EXISTS")> Public LongText As BExSelectorDeSer_SupportedFormat
    Public CONV_EXISTS As String
    Public VALUEHELP_ALLOWED As String
    Public SUPPORTS_TREX As String
    Public AUTHORIZED As String
End Structure

''' <summary>
''' SupportedSelOpts is a string array taken from the T_SUPPORTED_SELOPTS wrapper, one RALDB_OPTI
''' element per option.
''' </summary>
Public Structure BExSelectorDeSer_SupportedFormat
    <XmlArray("T_SUPPORTED_SELOPTS"), XmlArrayItem("RALDB_OPTI")> Public SupportedSelOpts() As String
    Public SUPPORTS_SORTING As String
    Public SUPPORTS_RETURN As String
End Structure

Public Structure BExSelectorDeSer_OtherMetaData
    Public INFOPROV As String
    Public IOBJNM As String
    Public IOBJTP As String
    Public CHABASNM As String
    Public CMPSTA As String
    Public ATTRIBFL As String
    Public HIETABFL As String
    Public HIEVERFL As String
    Public HIETJOINFL As String
    Public HIENMTFL As String
    Public HIENDTFL As String
    Public LOWERCASE As String
    Public DATATP As String
    Public CHACONST As String
End Structure

''' <summary>
''' All fields except STARTLEVEL are strings. STARTLEVEL is parsed as an integer, so its element
''' must hold numeric text.
''' </summary>
Public Structure BExSelectorDeSer_HierDetail
    Public HIESID As String 'Sequence number of the hierarchy
    Public SVER As String 'Hierarchy Version
    Public HIEID As String 'Hierarchy ID
    Public HIENM As String 'Name of Hierarchy
    Public HIETYPE As String 'Type of Hierarchy (Fiscal Year, Calender Month etc...)
    Public VERSION As String 'Version of a Fiscal Year or Calender Year Hierarchy
    Public DATETO As String 'Valid to Date
    Public DATEFROM As String 'Valid From Date
    Public LOGSYS As String 'Logical system from which the Hierarchy originates
    Public HIENDTFL As String 'Hierarchy Supports Navigation Status indicator
    Public TXTLG As String 'Hierarchy Text
    Public STARTLEVEL As Integer 'Start level of the charac
End Structure

''' <summary>
''' Nodes arrive as a flat array. A tree can only be rebuilt by matching each entry's RELATKEY
''' against another entry's NODEKEY.
''' </summary>
Public Structure BExSelectorDeSer_HierNodeDetail
    Public NODEKEY As String 'Node Identifier
    Public RELATKEY As String 'Relationship node identifier of superordinate node
    Public CHAVL As String 'Characteristic Value
    Public CHAVL_EXT As String
    Public TXTLG As String 'Text for Hierarchy Node
    Public NIOBJNM As String 'Name of the InfoObject referred to by the node
    Public NTYPEID As String
    Public IS_NODE As String
End Structure

''' <summary>
''' Pairs a read mode value with its display TEXT.
''' </summary>
Public Structure BExSelectorDeSer_ReadMode
    Public READ_MODE As String
    Public TEXT As String
End Structure

''' <summary>
''' A wizard step contract. Next and LastControl move between steps, the Supports* functions tell
''' the host which buttons to enable, and Finish returns the built item properties or reports a
''' message through the ByRef eText. AdjustButtons asks the host to query Supports* again.
''' </summary>
<CLSCompliant(False)> _
Public Interface BExWizStepControl
    Function SupportsBack() As Boolean
    Function LastControl() As BExWizStepControl
    Function Control() As System.Windows.Forms.UserControl
    Function SupportsNext() As Boolean
    Function SupportsFinish() As Boolean
    Function Finish(ByRef eText As String) As BExDeSer_ItemProp()
    Function [Next]() As BExWizStepControl
    ReadOnly Property Application() As BExExcelApplication
    Event AdjustButtons()
End Interface

''' <summary>
''' The values are fixed explicitly, so stored or compared integers keep their meaning even if the
''' members are reordered.
''' </summary>
Public Enum CWTItemCategory
    ItemGroup = 0
    Item = 1
    ItemParams = 2
End Enum

''' <summary>
''' Explicit values from 0 to 7 keep each category's number stable wherever it is stored as an
''' integer.
''' </summary>
Public Enum CWTParamCategory
    SingleValue = 0
    MultipleValue = 1
    DataProvider = 2
    CharacteristicValues = 3
    KeyFigureValues = 4
    DimensionList = 5
    KeyFigureList = 6
    DimensionAndKeyFigureList = 7
End Enum

''' <summary>
''' Distinguishes creating a new command (0) from editing an existing one (1).
''' </summary>
Public Enum CWTEditMode
    NewCommand = 0
    EditCommand = 1
End Enum

''' <summary>
''' Entries can be disposed, and they raise KeyChanged and IsDisposing. A collection holding entries
''' by Key can use these events to track key changes and disposal.
''' </summary>
Public Interface IBExCWCollectionEntry
    Inherits IDisposable

    ReadOnly Property Key() As String

    Event KeyChanged(ByVal iSender As IBExCWCollectionEntry, ByVal iEventArgs As BExCWKeyChangedEventArgs)
    Event IsDisposing(ByVal iSender As IBExCWCollectionEntry, ByVal iEventArgs As EventArgs)
End Interface

''' <summary>
''' Only RangeAddress is writable. The cube and query names and texts are read-only.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExExcelItem
    Property RangeAddress As String
    ReadOnly Property InfoCubeName() As String
    ReadOnly Property InfoCubeText() As String
    ReadOnly Property QueryName() As String
    ReadOnly Property QueryText() As String

End Interface

''' <summary>
''' ScrollRange is typed as Object. GetAttributes takes its list ByRef, so an implementation may
''' replace the list and not only add to it.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExClipArea
    ReadOnly Property ScrollRange() As Object
    ReadOnly Property isScrollbarVisible() As Boolean
    ReadOnly Property isCurrentlyScrolling() As Boolean
    Sub GetAttributes(ByRef iPropList As ArrayList)
    Sub SetAttributes(ByVal iParameter As BExParameter)
    Sub RenderScrollBar()
    Sub RenderNoScrollBar()
End Interface

''' <summary>
''' Adds selection-box settings on top of the Excel item's range and query info. DisplayLabel,
''' KeepOnAxis and DisplayAll are plain flags here.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExItemDropDownBox
    Inherits IBExExcelItem


    Property Dimension As String
    ReadOnly Property BExDimension() As BExDimension

    Property TextType() As BExDimension.BExDimensionTextType

    'Special Properties (only valid if Presentation = List or Dropdown)
    Property Presentation() As BExDimension.BExDimensionPresentation
    Property ReadMode() As BExDimension.BExDimensionReadMode
    Property Filter() As BExItemDropDownBox.EnumFilter

    Property SelectOwnViews() As Boolean
    Property SelectBookmarkViews() As Boolean
    Property NumberOfDisplayedValues() As Integer

    Property DisplayLabel() As Boolean 'Label influences the ScreenID as well as Label can be stored separately. Label can be different to short text and must be unique
    Property KeepOnAxis() As Boolean
    Property DisplayAll() As Boolean

End Interface

''' <summary>
''' X1 to Y2 bound the grid area. The GetCoordinates* functions convert a point between model, range
''' and sheet coordinates, and GetRangeFromModelCoordinates returns the matching range as Object.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExGridClipArea
    Inherits IBExClipArea

    ReadOnly Property DataRange() As Object
    ReadOnly Property DataRangeExisting() As Object
    ReadOnly Property DataRangeNew() As Object
    ReadOnly Property ItemRange() As Object
    ReadOnly Property ItemSheet() As Object
    ReadOnly Property X1() As Integer  'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y1() As Integer 'Index in Rows collection, not cell coordinates, 1 based
    ReadOnly Property X2() As Integer 'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y2() As Integer 'Index in Rows collection, not cell coordinates, 1 based

    ReadOnly Property ClipPartKeyFigure() As BExGridClipPart
    ReadOnly Property ClipPartLeadColRow() As BExGridClipPart
    ReadOnly Property ClipPartLeadRow() As BExGridClipPart
    ReadOnly Property ClipPartLeadCol() As BExGridClipPart
    ReadOnly Property ClipModeX() As BExClipAreaAbstract.ClipMode
    ReadOnly Property ClipModeY() As BExClipAreaAbstract.ClipMode
    ReadOnly Property areNewLinesExternRequested() As Boolean
    ReadOnly Property areNewLinesInternallyActive() As Boolean
    ReadOnly Property areNewLinesAllowed() As Boolean
    ReadOnly Property areNewLinesEntered() As Boolean

    Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean
    Sub clearNewLinesStore()
    Sub clearExistingCellsChangeLog()
    Sub updatedChangeLog(ByRef coordInModel As Point, ByRef value As Object)
    Sub renderChangeLogToGrid()
    Sub getNewLinesAsParameter(ByRef cOk As Boolean, ByVal cParameter As BExParameter)
    Sub renderNewLinesValues()
    Sub storeNewLines()
    Function GetCoordinatesInModel(ByVal iRangeX As Integer, _
                                   ByVal iRangeY As Integer) As Point
    Function GetCoordinatesInRange(ByVal iX As Integer,
                                   ByVal iY As Integer) As Point
    Function GetCoordinatesInSheet(ByVal iX As Integer,
                                   ByVal iY As Integer) As Point
    Function GetRangeFromModelCoordinates(ByVal iX As Integer, _
                                          ByVal iY As Integer) As Object
    Function GetClipParts() As ArrayList
    Function isGridModelCellVisible(ByVal iX As Integer, ByVal iY As Integer) As Boolean

End Interface

''' <summary>
''' Same bounds and buffer recalculation as the grid clip area, but with a single clip part and a
''' message row count.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExMessageListClipArea
    Inherits IBExClipArea

    ReadOnly Property DataRange() As Object
    ReadOnly Property ItemRange() As Object
    ReadOnly Property ItemSheet() As Object
    ReadOnly Property X1() As Integer  'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y1() As Integer 'Index in Rows collection, not cell coordinates, 1 based
    ReadOnly Property X2() As Integer 'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y2() As Integer 'Index in Rows collection, not cell coordinates, 1 based


    ReadOnly Property NrMessageListRows() As Integer

    Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean
    Function GetClipPart() As BExMessageListClipPart

End Interface

''' <summary>
''' Like the message list area, but it reports both a row count and a column count for its
''' navigation block.
''' </summary>
<CLSCompliant(False)> _
Public Interface IBExNavBlockClipArea
    Inherits IBExClipArea

    ReadOnly Property DataRange() As Object
    ReadOnly Property ItemRange() As Object
    ReadOnly Property ItemSheet() As Object
    ReadOnly Property X1() As Integer  'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y1() As Integer 'Index in Rows collection, not cell coordinates, 1 based
    ReadOnly Property X2() As Integer 'Index in Columns collection, not cell coordinates, 1 based
    ReadOnly Property Y2() As Integer 'Index in Rows collection, not cell coordinates, 1 based


    ReadOnly Property NrNavBlockRows() As Integer
    ReadOnly Property NrNavBlockColumns() As Integer

    Function RecalcBuffer(Optional ByVal iWithMessage As Boolean = False) As Boolean
    Function GetClipPart() As BExNavBlockClipPart

End Interface


''' <summary>
''' A column whose default cell template is a NestedDgvCell, so new rows in this column get
''' nested-grid cells.
''' </summary>
Public Class NestedDgvColumn
    Inherits System.Windows.Forms.DataGridViewColumn

    Public Sub New()
        MyBase.New(New NestedDgvCell)
    End Sub

    ''' <summary>
    ''' Adds nothing and defers to the base sizing.
    ''' </summary>
    Public Overrides Function GetPreferredWidth(ByVal autoSizeColumnMode As System.Windows.Forms.DataGridViewAutoSizeColumnMode, ByVal fixedHeight As Boolean) As Integer
        Return MyBase.GetPreferredWidth(autoSizeColumnMode, fixedHeight)
    End Function

    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCell)

            ' The check passes for Nothing, or when the value's runtime type is NestedDgvCell or
            ' one of its base types. A type derived from NestedDgvCell fails the check and throws
            ' InvalidCastException.
            If value IsNot Nothing AndAlso _
                Not value.GetType.IsAssignableFrom(GetType(NestedDgvCell)) Then
                Throw New System.InvalidCastException("Must be a NestedDgvCell")
            End If
            MyBase.CellTemplate = value

        End Set
    End Property


End Class

''' <summary>
''' Paints a DataTable value as an image of a grid nested inside the cell.
''' </summary>
Public Class NestedDgvCell
    Inherits System.Windows.Forms.DataGridViewCell

    ''' <summary>
    ''' The inner grid is never added to a form. It exists only to be drawn into img, which caches
    ''' that drawing.
    ''' </summary>
    Private dgv As New DataGridView
    Private img As Bitmap

    Protected Overrides Function GetContentBounds(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer) As System.Drawing.Rectangle
        Return MyBase.GetContentBounds(graphics, cellStyle, rowIndex)
    End Function

    ''' <summary>
    ''' Disposes both the cached bitmap and the hidden inner grid when managed cleanup is requested.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If img IsNot Nothing Then img.Dispose()
            dgv.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' The early exit means the image is built only once per cell instance. Later paints reuse it,
    ''' even if Value has changed since.
    ''' </summary>
    Private Sub SetupDGVToDraw()
        If img IsNot Nothing Then Exit Sub
        dgv.BackgroundColor = System.Drawing.SystemColors.Control
        dgv.AllowUserToAddRows = False
        dgv.RowHeadersVisible = False
        dgv.ColumnHeadersVisible = True
        dgv.AutoSize = True

        ' Only a DataTable value is copied. Any other value leaves the inner grid without rows,
        ' which makes Paint draw just a border.
        If TypeOf Value Is DataTable Then
            dgv.Columns.Clear()
            For Each c As System.Data.DataColumn In DirectCast(Value, DataTable).Columns
                dgv.Columns.Add(c.ColumnName, c.ColumnName)
            Next

            For Each r As System.Data.DataRow In DirectCast(Value, DataTable).Rows
                ' ItemArray lists values in column order, which matches the columns added just
                ' above.
                dgv.Rows.Add(r.ItemArray)
            Next
        End If

        ' Columns are fitted to their content first. PreferredSize then gives the full grid size,
        ' and the bitmap is made exactly that size so DrawToBitmap captures the whole grid.
        dgv.AutoResizeColumns()
        dgv.Size = dgv.PreferredSize
        img = New Bitmap(dgv.Width, dgv.Height)
        dgv.DrawToBitmap(img, New Rectangle(0, 0, dgv.Width, dgv.Height))

    End Sub

    Protected Overrides Sub Paint( _
        ByVal graphics As System.Drawing.Graphics, _
        ByVal clipBounds As System.Drawing.Rectangle, _
        ByVal cellBounds As System.Drawing.Rectangle, _
        ByVal rowIndex As Integer, _
        ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
        ByVal value As Object, _
        ByVal formattedValue As Object, _
        ByVal errorText As String, _
        ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
        ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
        ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' The base cell paints first, the image is built if needed, and the background fill then
        ' covers the whole cell before the image is drawn.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
            value, formattedValue, errorText, cellStyle, _
            advancedBorderStyle, paintParts)
        SetupDGVToDraw()

        Using backBrush As New System.Drawing.SolidBrush(cellStyle.BackColor)
            graphics.FillRectangle(backBrush, cellBounds)
        End Using

      ' The full image is stretched into cellBounds. For example, a 300x120 image in a 150x60 cell
      ' is drawn at half size on both axes. With no rows, only a grid-colored rectangle, shifted
      ' up and left by one pixel, is drawn.
      If dgv.RowCount > 0 Then
        graphics.DrawImage(img, cellBounds, New Rectangle(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)
      Else
        Using gridPen As New Pen(DataGridView.GridColor)
            graphics.DrawRectangle(gridPen, cellBounds.X - 1, cellBounds.Y - 1, cellBounds.Width, cellBounds.Height)
        End Using
      End If

    End Sub

    Public Overrides Sub InitializeEditingControl( _
    ByVal rowIndex As Integer, _
    ByVal initialFormattedValue As Object, _
    ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)

        ' Runs the base setup for the editing control.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        Dim ctl = CType((DataGridView.EditingControl), System.Windows.Forms.DataGridView)

    End Sub

    ''' <summary>
    ''' Tells the host grid which control type to create when this cell enters edit mode.
    ''' </summary>
    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            ' Return the type of the editing control that NestedDgvCell uses. 
            Return GetType(DgvEditingControl)
        End Get
    End Property

    ''' <summary>
    ''' Reports Object so that a DataTable can be held as the value. The setter ignores any assigned
    ''' type.
    ''' </summary>
    Public Overrides Property ValueType() As System.Type
        Get
            ' Return the type of the value that NestedDgvCell contains.
            Return GetType(Object)
        End Get
        Set(ByVal Value As System.Type)
        End Set
    End Property

    ''' <summary>
    ''' Once the inner grid has rows, the preferred size equals its measured size, letting
    ''' auto-sizing fit the whole nested grid. Before the first paint the inner grid is still empty,
    ''' so the base size is used.
    ''' </summary>
    Protected Overrides Function GetPreferredSize( _
    ByVal graphics As System.Drawing.Graphics, _
    ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
    ByVal rowIndex As Integer, _
    ByVal constraintSize As System.Drawing.Size) _
    As System.Drawing.Size

        If dgv.RowCount > 0 Then
            Return dgv.Size
        Else
            Return MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        End If

    End Function

End Class


''' <summary>
''' The editing control is itself a DataGridView that the host grid places over the cell while
''' editing.
''' </summary>
Class DgvEditingControl
    Inherits DataGridView
    Implements System.Windows.Forms.IDataGridViewEditingControl

    Private dataGridViewControl As DataGridView
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    ''' <summary>
    ''' The formatted value reported to the host grid is this control's row count, not the cell
    ''' contents. Assignments are ignored.
    ''' </summary>
    Public Property EditingControlFormattedValue() As Object _
            Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return RowCount
        End Get
        Set(ByVal value As Object)
            ' No property setter code needs to be added.
        End Set
    End Property

    ''' <summary>
    ''' Returns the same row count as EditingControlFormattedValue, whatever the context.
    ''' </summary>
    Public Function GetEditingControlFormattedValue( _
        ByVal context As DataGridViewDataErrorContexts) As Object _
        Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return RowCount
    End Function

    ''' <summary>
    ''' Copies only the font, fore color and background color from the cell style.
    ''' </summary>
    Public Sub ApplyCellStyleToEditingControl( _
        ByVal dataGridViewCellStyle As DataGridViewCellStyle) _
        Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackgroundColor = dataGridViewCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' Stores the row index the host grid assigns while editing.
    ''' </summary>
    Public Property EditingControlRowIndex() As Integer _
        Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal Value As Integer)
            rowIndexNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Masking with Keys.KeyCode strips modifiers, so Shift+Tab counts as Tab. Tab, Enter, Escape
    ''' and the arrow keys stay with this control, and every other key goes back to the host grid.
    ''' </summary>
    Public Function EditingControlWantsInputKey( _
        ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) _
        As Boolean _
        Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey

        Select Case key And Keys.KeyCode
            Case Keys.Tab, Keys.Enter, Keys.Escape, Keys.Left, _
                Keys.Up, Keys.Right, Keys.Down
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit( _
        ByVal selectAll As Boolean) _
        Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit

        ' No preparation needs to be done.
    End Sub

    ''' <summary>
    ''' False, so the host grid does not move the control when its value changes.
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean _
        Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Holds the host grid assigned by the framework when editing begins.
    ''' </summary>
    Public Property EditingControlDataGridView() As DataGridView _
        Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' The flag changes only through this setter. Nothing in this class sets it when the user
    ''' edits.
    ''' </summary>
    Public Property EditingControlValueChanged() As Boolean _
        Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Uses this control's own cursor for the editing panel.
    ''' </summary>
    Public ReadOnly Property EditingPanelCursor() _
        As Cursor _
        Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

End Class
