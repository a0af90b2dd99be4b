' Edits the settings of a drop-down filter item placed on an Excel worksheet in a Windows Forms
' dialog. The constructor takes the item and loads its serialized parameters and its own
' properties into the controls through SetProperties; the data provider, range and target data
' provider panels each fill their own part. On OK, GetProperties writes the settings as string
' values into a new parameter list headed by a SET_PROPERTIES command. The item's application then
' processes that list unless it reports the chosen range as already occupied. A shared field
' remembers the last selected tab page, and the shared technical-names switch controls how
' dimension captions are shown.
Option Explicit On

Imports System.Runtime.InteropServices
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common


<System.CLSCompliant(False)> _
Public Class BExItemDropDownBoxProperties
    Inherits Windows.Forms.Form


#Region "Fields"
    ''' <summary>
    ''' Shared by every instance of the dialog. It holds the Name of the tab page that was selected
    ''' when OK was last pressed, and SetSelectedTabstrip opens that page again. While it is still
    ''' Nothing it compares equal to "" in VB, so the first page is used.
    ''' </summary>
    Private Shared psDefaultTabName As String

    ''' <summary>
    ''' The item being edited. The public constructor sets it before SetProperties runs, and the
    ''' range, application and dimension helpers below read it, so it must not be Nothing once the
    ''' dialog is shown.
    ''' </summary>
    Private pItem As BExExcelItem
#End Region

#Region "Constructor / Init / Dispose"
    ''' <summary>
    ''' Builds the designer controls and runs Init before any item is known. For that reason Init
    ''' and the methods it calls must not use pItem.
    ''' </summary>
    Private Sub New()
        Me.InitializeComponent()
        Me.Init()
    End Sub

    ''' <summary>
    ''' The order matters: the controls and their texts exist first, and pItem is stored before
    ''' SetProperties, whose helpers read Me.pItem.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExExcelItem)
        Me.New()
        pItem = iItem
        SetProperties(pItem)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Caption of a dimension row. When technical names are on, the InfoObject is appended in
    ''' brackets, so Text "Customer" with InfoObject "CUST" gives "Customer [CUST]"; otherwise only
    ''' the Text is shown. SetTechnicalNames uses this to relabel every row.
    ''' </summary>
    Private Shadows ReadOnly Property DimenstionText(ByVal iDimension As BExDimension) As String
        Get
            If BExConnect.DisplayTechnicalNames Then
                Return iDimension.Text + " [" + iDimension.InfoObject + "]"
            Else
                Return iDimension.Text
            End If
        End Get
    End Property

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Writes the controls directly onto the drop-down item object rather than through a parameter
    ''' list. Enum settings are matched by comparing SelectedValue.ToString with each member's
    ''' ToString, and a value that matches no Case leaves the item's property as it was.
    ''' </summary>
    Private Sub ApplyProperties()
        Try

            'Filter Item Properties

            Dim lDropDownBox As BExItemDropDownBox = CType(Me.pItem, BExItemDropDownBox)

            lDropDownBox.KeepOnAxis = Me.cbxKeepOnAxis.Checked

            ' Select Case True takes the first Case whose expression is True: Views when the views
            ' button is checked, Dimensions in every other case.
            Select Case True
                Case rbFilterViews.Checked
                    lDropDownBox.Filter = BExItemDropDownBox.EnumFilter.Views
                Case Else
                    lDropDownBox.Filter = BExItemDropDownBox.EnumFilter.Dimensions
            End Select

            ' When DataSource is Nothing, no dimension list was built, and the item's Dimension is
            ' left unchanged.
            If drdnDimension.DataSource IsNot Nothing Then

                lDropDownBox.Dimension = CType(drdnDimension.SelectedValue, BExDimension).InfoObject

            End If

            If drdnReadMode.DataSource IsNot Nothing Then
                Select Case drdnReadMode.SelectedValue.ToString
                    Case BExDimension.BExDimensionReadMode.Master.ToString
                        lDropDownBox.ReadMode = BExDimension.BExDimensionReadMode.Master
                    Case BExDimension.BExDimensionReadMode.Posted.ToString
                        lDropDownBox.ReadMode = BExDimension.BExDimensionReadMode.Posted
                    Case BExDimension.BExDimensionReadMode.Dimension.ToString
                        lDropDownBox.ReadMode = BExDimension.BExDimensionReadMode.Dimension
                End Select
            End If

            If drdnTextType.DataSource IsNot Nothing Then
                Select Case drdnTextType.SelectedValue.ToString
                    Case BExDimension.BExDimensionTextType.Default.ToString
                        lDropDownBox.TextType = BExDimension.BExDimensionTextType.Default
                    Case BExDimension.BExDimensionTextType.LongText.ToString
                        lDropDownBox.TextType = BExDimension.BExDimensionTextType.LongText
                    Case BExDimension.BExDimensionTextType.MiddleText.ToString
                        lDropDownBox.TextType = BExDimension.BExDimensionTextType.MiddleText
                    Case BExDimension.BExDimensionTextType.ShortText.ToString
                        lDropDownBox.TextType = BExDimension.BExDimensionTextType.ShortText
                End Select
            End If

            lDropDownBox.DisplayLabel = cbxDisplayLabel.Checked
            lDropDownBox.DisplayAll = cbxDisplayAllEntry.Checked

            lDropDownBox.SelectOwnViews = cbxFilterViewOwn.Checked
            lDropDownBox.SelectBookmarkViews = cbxFilterViewBookmarks.Checked

            If drdnPresentation.DataSource IsNot Nothing Then
                Select Case drdnPresentation.SelectedValue.ToString
                    Case BExDimension.BExDimensionPresentation.Text.ToString
                        lDropDownBox.Presentation = BExDimension.BExDimensionPresentation.Text
                    Case BExDimension.BExDimensionPresentation.Key.ToString
                        lDropDownBox.Presentation = BExDimension.BExDimensionPresentation.Key
                    Case BExDimension.BExDimensionPresentation.KeyText.ToString
                        lDropDownBox.Presentation = BExDimension.BExDimensionPresentation.KeyText
                    Case BExDimension.BExDimensionPresentation.TextKey.ToString
                        lDropDownBox.Presentation = BExDimension.BExDimensionPresentation.TextKey
                End Select
            End If

            lDropDownBox.NumberOfDisplayedValues = Convert.ToInt32(Me.nupDisplayValues.Value)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills iParameter with each setting under index 0. The three sub-panels add their entries
    ''' first. Flags use "X" for true and "" for false, and btnOkay_Click later reads the RANGE
    ''' entry from this same list in IsAddressOccupied.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)
        pDataProviderDisplay.GetProperties(iParameter)
        pRangeDisplay.GetProperties(iParameter)
        pTargetDataProviderDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)

        '//Filter Item Properties
        iParameter.Add("FILTER_COLLAPS", 0, CStr(IIf(Me.cbxKeepOnAxis.Checked, "", "X")))

        ' A checked dimensions button is written as "DIMENSION"; anything else is written as
        ' "VIEW".
        If rbFilterDimensions.Checked Then
            iParameter.Add("FILTER_BY", 0, "DIMENSION")
        Else
            iParameter.Add("FILTER_BY", 0, "VIEW")
        End If

        ' Both checks are needed, because SelectedValue can be Nothing even with a bound table,
        ' for example when the list is empty. In that case no DIMENSION entry is written.
        If (drdnDimension.DataSource IsNot Nothing) AndAlso (drdnDimension.SelectedValue IsNot Nothing) Then
            iParameter.Add("DIMENSION", 0, CType(drdnDimension.SelectedValue, BExDimension).InfoObject)

        End If

        If (drdnReadMode.DataSource IsNot Nothing) AndAlso (drdnReadMode.SelectedValue IsNot Nothing) Then
            ' Each read mode maps to a fixed string. Dimension and any value not listed both fall
            ' to the Case Else, so "Dimension table (D)" is the default.
            Select Case CType(drdnReadMode.SelectedValue, BExDimension.BExDimensionReadMode)
                Case BExDimension.BExDimensionReadMode.Posted
                    iParameter.Add("READ_MODE", 0, "Posted values (Q)")
                Case BExDimension.BExDimensionReadMode.Master
                    iParameter.Add("READ_MODE", 0, "Masterdata table (M)")
                Case Else
                    iParameter.Add("READ_MODE", 0, "Dimension table (D)")
            End Select
        End If

        If (drdnTextType.DataSource IsNot Nothing) AndAlso (drdnTextType.SelectedValue IsNot Nothing) Then
            ' LongText, MiddleText and ShortText map to their own codes. Default and any unlisted
            ' value are written as "DEFAULT".
            Select Case CType(drdnTextType.SelectedValue, BExDimension.BExDimensionTextType)
                Case BExDimension.BExDimensionTextType.LongText
                    iParameter.Add("TEXTTYPE", 0, "LONG")
                Case BExDimension.BExDimensionTextType.MiddleText
                    iParameter.Add("TEXTTYPE", 0, "MIDDLE")
                Case BExDimension.BExDimensionTextType.ShortText
                    iParameter.Add("TEXTTYPE", 0, "SHORT")
                Case Else
                    iParameter.Add("TEXTTYPE", 0, "DEFAULT")
            End Select
        End If

        iParameter.Add("DISPLAY_LABEL", 0, CStr(IIf(Me.cbxDisplayLabel.Checked, "X", "")))
        iParameter.Add("DISPLAY_ALL", 0, CStr(IIf(Me.cbxDisplayAllEntry.Checked, "X", "")))

        iParameter.Add("SELECT_OWN_VIEWS", 0, CStr(IIf(Me.cbxFilterViewOwn.Checked, "X", "")))
        iParameter.Add("SELECT_BOOKMARK_VIEWS", 0, CStr(IIf(Me.cbxFilterViewBookmarks.Checked, "X", "")))

        If (drdnPresentation.DataSource IsNot Nothing) AndAlso (drdnPresentation.SelectedValue IsNot Nothing) Then
            ' Key, KeyText and TextKey map to their own codes. Text and any other value fall to
            ' "TEXT".
            Select Case CType(drdnPresentation.SelectedValue, BExDimension.BExDimensionPresentation)
                Case BExDimension.BExDimensionPresentation.Key
                    iParameter.Add("PRESENTATION", 0, "KEY")
                Case BExDimension.BExDimensionPresentation.KeyText
                    iParameter.Add("PRESENTATION", 0, "KEY_TEXT")
                Case BExDimension.BExDimensionPresentation.TextKey
                    iParameter.Add("PRESENTATION", 0, "TEXT_KEY")
                Case Else
                    iParameter.Add("PRESENTATION", 0, "TEXT")
            End Select
        End If

        ' The up-down control's Decimal value is converted with CStr, so 20 becomes "20". AUTOFIT
        ' is always sent as an empty flag.
        iParameter.Add("MAX_DISPLAY_VALUE", 0, CStr(Me.nupDisplayValues.Value))
        iParameter.Add("AUTOFIT", 0, "")
    End Sub

    ''' <summary>
    ''' Serializes the item and copies the result into a parameter list, so that the sub-panels read
    ''' the stored values, for example the DATA_PROVIDER entry at index 0. The item is then cast to
    ''' a drop-down box. If it is another kind, the cast throws, the Catch skips the remaining
    ''' control setup, and SetTechnicalNames still runs.
    ''' </summary>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)
        pItem = iItem
        Dim lParameters As BExParameter = BExExcelItem.CopyTo(iItem.Serialize)

        pDataProviderDisplay.SetProperties(iItem.Application, lParameters.Item("DATA_PROVIDER", 0))
        pRangeDisplay.SetProperties(iItem, lParameters)
        pTargetDataProviderDisplay.SetProperties(iItem)

        Try
            Dim lDropDownBox As BExItemDropDownBox = CType(iItem, BExItemDropDownBox)

            Me.tbxItemName.Text = lDropDownBox.Name

            '//Initialize Filteritem
            Me.cbxKeepOnAxis.Checked = lDropDownBox.KeepOnAxis
            ' SetSelection runs before SetDimension. SetDimension calls UpdateTabSelection again
            ' once the dimension list exists, so which group box is enabled depends on both the
            ' filter kind and whether any dimensions were found.
            SetSelection(lDropDownBox.Filter)
            SetDimension(lDropDownBox.BExDimension)

            SetReadMode(lDropDownBox.ReadMode)
            SetTextType(lDropDownBox.TextType)

            'to display label by default checked
            RemoveHandler Me.cbxDisplayLabel.CheckedChanged, AddressOf Me.cbxDisplayLabel_CheckedChanged
            ' The handler is detached while the stored value is loaded because
            ' cbxDisplayLabel_CheckedChanged resizes the range in pRangeDisplay. Loading a saved
            ' flag must not widen or narrow the range that was already stored.
            Me.cbxDisplayLabel.Checked = lDropDownBox.DisplayLabel
            AddHandler Me.cbxDisplayLabel.CheckedChanged, AddressOf Me.cbxDisplayLabel_CheckedChanged

            Me.cbxDisplayAllEntry.Checked = lDropDownBox.DisplayAll

            Me.cbxFilterViewOwn.Checked = lDropDownBox.SelectOwnViews
            Me.cbxFilterViewBookmarks.Checked = lDropDownBox.SelectBookmarkViews

            SetPresentation(lDropDownBox.Presentation)
            ' Assigning a Value outside the control's Minimum to Maximum range throws
            ' ArgumentOutOfRangeException, which the Catch below absorbs.
            Me.nupDisplayValues.Value = lDropDownBox.NumberOfDisplayedValues

        Catch ex As Exception

        End Try

        ' Placed after the Try so that dimension captions, the accessible name and tooltips are
        ' set even when loading the item failed part way.
        SetTechnicalNames()
    End Sub

    ''' <summary>
    ''' Runs once from the private constructor, before pItem is assigned. SetSelectedTabstrip comes
    ''' last so that the page is chosen after visibility has been set.
    ''' </summary>
    Private Sub Init()
        '//set accessibility values

        Me.InitAccessibility()

        '//Init help navigator and topic
        Me.InitHelpInfo()

        '//Init Icons
        Me.InitIcons()

        '//translate tags
        Me.InitTexts()

        '//Init visibility 
        Me.InitVisibility()


        SetSelectedTabstrip()

    End Sub

    Private Sub InitAccessibility()

    End Sub

    ''' <summary>
    ''' Help is wired to the drop-down topic and Index navigation only while connected; otherwise
    ''' hlpDropDown keeps its designer settings.
    ''' </summary>
    Private Sub InitHelpInfo()
        If Communication.CommunicationFactory.Connected Then
            Me.hlpDropDown.HelpNamespace = Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.FilterDropDownBox, "", Nothing)
            Me.hlpDropDown.SetHelpNavigator(Me, Windows.Forms.HelpNavigator.Index)
        End If
    End Sub

    ''' <summary>
    ''' The form icon is read from this form's resources under the "$this.Icon" key. The
    ''' technical-names button takes its image from the shared small image list at a fixed index.
    ''' </summary>
    Private Sub InitIcons()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemDropDownBoxProperties))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        Me.btnTechnicalNames.ImageIndex = 450
    End Sub

    Private Sub InitTexts()

        Me.Text = BExAddInTexts.DropdownBoxProperties
        Me.lblItemName.Text = BExAddInTexts.DropdownBoxName

        Me.btnCancel.Text = BExAddInTexts.Cancel
        Me.btnOkay.Text = BExAddInTexts.Ok

        Me.tabGeneral.Text = BExAddInTexts.General
        Me.tabFilter.Text = BExAddInTexts.Selection
        Me.tabTargetDP.Text = BExAddInTexts.TargetDataProvider


        'Filter Tab
        Me.rbFilterDimensions.Text = BExAddInTexts.Dimensions
        Me.rbFilterViews.Text = BExAddInTexts.QueryViews

        Me.lblDimension.Text = BExAddInTexts.Dimension
        Me.lblReadMode.Text = BExAddInTexts.ReadMode
        Me.lblTextType.Text = BExAddInTexts.TextType

        Me.cbxDisplayLabel.Text = BExAddInTexts.DisplayLabel
        Me.cbxDisplayAllEntry.Text = BExAddInTexts.DisplayALLEntry
        Me.cbxKeepOnAxis.Text = BExAddInTexts.KeepFilterValueOnAxis
        Me.cbxFilterViewOwn.Text = BExAddInTexts.OwnViews
        Me.cbxFilterViewBookmarks.Text = BExAddInTexts.Bookmarks

        'Presentation Tab
        Me.lblPresentation.Text = BExAddInTexts.Display
        Me.lblMaxDisplayValue.Text = BExAddInTexts.MaximumNumberOfDisplayedValues

    End Sub

    ''' <summary>
    ''' When the server version check fails, the views button and its group are hidden, and
    ''' pnlDisplay moves to the views button's location to take up the space they leave. tabFilter
    ''' is then refreshed.
    ''' </summary>
    Private Sub InitVisibility()

        'Support Package 15: Saved Query Views
        If (Communication.CommunicationFactory.SAPConnection.CheckServerVersion("70015/0001")) Then
            Me.rbFilterViews.Visible = True
            Me.gbxFilterView.Visible = True
        Else
            Me.rbFilterViews.Visible = False
            Me.gbxFilterView.Visible = False

            Dim lLocation As Drawing.Point = rbFilterViews.Location

            Me.pnlDisplay.Location = lLocation
        End If

        Me.tabFilter.Update()

    End Sub

    ''' <summary>
    ''' Builds a range object from the item's workbook name, worksheet name and the RANGE entry of
    ''' the list, then passes it to the application's Item lookup along with pItem. The Boolean it
    ''' returns decides whether OK goes on to process the list.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean

        Dim lRangeName As Object = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.Item("RANGE", 0))
        Return pItem.Application.Item(lRangeName, pItem)
    End Function

    ''' <summary>
    ''' Flips the shared switch, so the new state also holds for later dialogs that read
    ''' BExConnect.DisplayTechnicalNames, then relabels this dialog.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

    Private Sub SetAccessibility()

        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the dimension list through the helper from the item, the data provider panel, the
    ''' given dimension and the info label's text. The list's row count drives UpdateTabSelection,
    ''' so drdnDimension_DataChanged is called right after the rebuild.
    ''' </summary>
    Private Sub SetDimension(Optional ByVal iDimension As BExDimension = Nothing)
        BExFilterItemsPropHelper.FillDataTableWithDimensions(Me.pItem, Me.pDataProviderDisplay, iDimension, Me.drdnDimension, Me.lblDataProviderInfo.Text)

        Me.drdnDimension_DataChanged()
    End Sub

    ''' <summary>
    ''' Called without an argument, this selects Text. The Key column is created with the enum type
    ''' and the Text column with String, and the four texts come from BExAddInTexts.
    ''' </summary>
    Private Sub SetPresentation(Optional ByVal iPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.Text)
        Dim lPresentationTable As DataTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimension.BExDimensionPresentation), GetType(String), drdnPresentation)

        Dim lRow As DataRow = lPresentationTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionPresentation.Key
        lRow.Item("Text") = BExAddInTexts.Key
        lPresentationTable.Rows.Add(lRow)

        lRow = lPresentationTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionPresentation.Text
        lRow.Item("Text") = BExAddInTexts.Text
        lPresentationTable.Rows.Add(lRow)

        lRow = lPresentationTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionPresentation.KeyText
        lRow.Item("Text") = BExAddInTexts.KeyAndText
        lPresentationTable.Rows.Add(lRow)

        lRow = lPresentationTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionPresentation.TextKey
        lRow.Item("Text") = BExAddInTexts.TextAndKey
        lPresentationTable.Rows.Add(lRow)

        ' The list is rebuilt on every call, and then the stored value is selected; under Mono the
        ' new rows leave the list without a selection, so it is set each time. The rows are added
        ' in the order Key, Text, KeyText, TextKey. An enum column keeps its values as Integer under
        ' Mono, so each value is looked up as one.
        Me.drdnPresentation.SelectedValue = CInt(iPresentation)
    End Sub

    ''' <summary>
    ''' Rebuilds the read-mode list with the rows Posted, Master and Dimension, then selects the
    ''' stored mode as an Integer, as SetPresentation does. Dimension is the default when no mode is
    ''' passed.
    ''' </summary>
    Private Sub SetReadMode(Optional ByVal iReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.Dimension)
        Dim lReadModeTable As DataTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimension.BExDimensionReadMode), GetType(String), drdnReadMode)


        Dim lRow As DataRow = lReadModeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionReadMode.Posted
        lRow.Item("Text") = BExAddInTexts.PostedValues
        lReadModeTable.Rows.Add(lRow)

        lRow = lReadModeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionReadMode.Master
        lRow.Item("Text") = BExAddInTexts.Masterdata
        lReadModeTable.Rows.Add(lRow)

        lRow = lReadModeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionReadMode.Dimension
        lRow.Item("Text") = BExAddInTexts.DimensionTable
        lReadModeTable.Rows.Add(lRow)

        Me.drdnReadMode.SelectedValue = CInt(iReadMode)
    End Sub

    ''' <summary>
    ''' Compares each page's Name with the remembered name. If no page matches, the selection stays
    ''' as the designer left it.
    ''' </summary>
    Private Sub SetSelectedTabstrip()

        If psDefaultTabName <> "" Then
            Dim lTab As Windows.Forms.TabPage

            For Each lTab In Me.tabCtrlProperties.TabPages
                If psDefaultTabName = lTab.Name Then
                    Me.tabCtrlProperties.SelectedTab = lTab
                End If
            Next
        Else
            Me.tabCtrlProperties.SelectedTab = Me.tabCtrlProperties.TabPages(0)
        End If
    End Sub

    ''' <summary>
    ''' Setting Checked raises CheckedChanged only when the value actually changes. The direct call
    ''' makes sure UpdateTabSelection runs even when the button was already checked.
    ''' </summary>
    Private Sub SetSelection(ByVal iSelection As BExItemDropDownBox.EnumFilter)

        Select Case iSelection
            Case BExItemDropDownBox.EnumFilter.Views
                Me.rbFilterViews.Checked = True
            Case Else
                Me.rbFilterDimensions.Checked = True
        End Select

        Me.rbFilterDimensions_CheckedChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Rewrites the Text column of every dimension row through DimenstionText so that the captions
    ''' follow the technical-names switch. The index saved before the edit is restored afterwards.
    ''' The accessible name and tooltips are then refreshed for the same switch.
    ''' </summary>
    Private Sub SetTechnicalNames()
        'First: dimensions
        If (drdnDimension.DataSource IsNot Nothing) Then
            Dim lTable As DataTable = DirectCast(drdnDimension.DataSource, DataTable)
            ' AcceptChanges resets the bound list under Mono, so the selection is kept and set again.
            Dim lDimensionIndex As Integer = drdnDimension.SelectedIndex

            If ((lTable IsNot Nothing) AndAlso (lTable.Rows IsNot Nothing)) Then
                For Each lRow As DataRow In lTable.Rows
                    lRow("Text") = DimenstionText(CType(lRow("Dimension"), BExDimension))
                Next
            End If
            lTable.AcceptChanges()
            drdnDimension.SelectedIndex = lDimensionIndex
        End If


        SetAccessibility()
        SetToolTips()
    End Sub

    ''' <summary>
    ''' Rebuilds the text-type list with the rows Default, LongText, MiddleText and ShortText, then
    ''' selects the stored type as an Integer. Default is used when no type is passed.
    ''' </summary>
    Private Sub SetTextType(Optional ByVal iTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.Default)
        Dim lTextTypeTable As DataTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimension.BExDimensionTextType), GetType(String), drdnTextType)

        Dim lRow As DataRow = lTextTypeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionTextType.Default
        lRow.Item("Text") = BExAddInTexts.Default
        lTextTypeTable.Rows.Add(lRow)

        lRow = lTextTypeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionTextType.LongText
        lRow.Item("Text") = BExAddInTexts.LongText
        lTextTypeTable.Rows.Add(lRow)

        lRow = lTextTypeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionTextType.MiddleText
        lRow.Item("Text") = BExAddInTexts.MiddleText
        lTextTypeTable.Rows.Add(lRow)

        lRow = lTextTypeTable.NewRow
        lRow.Item("Key") = BExDimension.BExDimensionTextType.ShortText
        lRow.Item("Text") = BExAddInTexts.ShortText
        lTextTypeTable.Rows.Add(lRow)

        Me.drdnTextType.SelectedValue = CInt(iTextType)
    End Sub

    ''' <summary>
    ''' Calls the hover handlers directly so that the tooltips show current texts without waiting
    ''' for the mouse. The handlers only read the controls, so Nothing is passed as the event
    ''' arguments.
    ''' </summary>
    Private Sub SetToolTips()

        btnTechnicalNames_MouseHover(Me, Nothing)
        drdnDimension_MouseHover(Me, Nothing)
        drdnReadMode_MouseHover(Me, Nothing)
        tbxItemName_MouseHover(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Shows or hides the whole tab strip panel. lblDataProviderInfo_TextChanged calls it opposite
    ''' to the info label's visibility.
    ''' </summary>
    Private Sub SetVisibility(ByVal iVisible As Boolean)

        Me.pnlTabstrip.Visible = iVisible
    End Sub

    ''' <summary>
    ''' Enables exactly one group box according to the filter kind. It then disables the dimension
    ''' group whenever there is no dimension table or the table has no rows, even when Dimensions is
    ''' selected, so both groups can end up disabled.
    ''' </summary>
    Private Sub UpdateTabSelection()

        Select Case True
            Case rbFilterViews.Checked
                Me.gbxFilterDimension.Enabled = False
                Me.gbxFilterView.Enabled = True
            Case Else
                Me.gbxFilterDimension.Enabled = True
                Me.gbxFilterView.Enabled = False
        End Select

        Dim lDimensions As DataTable = Nothing
        If (drdnDimension.DataSource IsNot Nothing) Then
            lDimensions = DirectCast(drdnDimension.DataSource, DataTable)
        End If

        ' OrElse keeps lDimensions from being read when no table is bound, since it is still
        ' Nothing in that case.
        If ((drdnDimension.DataSource Is Nothing) OrElse (Not lDimensions.Rows.Count > 0)) Then
            gbxFilterDimension.Enabled = False
        End If

        Me.gbxFilterDimension.Update()
        Me.gbxFilterView.Update()
    End Sub
#End Region

#Region "EventHandlers"
    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click

        ' The tab name is recorded before processing, so the page is remembered even when
        ' processing fails.
        psDefaultTabName = Me.tabCtrlProperties.SelectedTab.Name

        Try
            Dim lParameter As BExParameter = New BExParameter
            lParameter.Add("CMD", 0, "SET_PROPERTIES")

            GetProperties(lParameter)

            ' An occupied range shows a message and leaves the dialog open so that another cell
            ' can be chosen. No parameters are processed in that case.
            If IsAddressOccupied(lParameter) Then
                MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, BExAddInTexts.BusinessExplorer)
            Else
                Try
                    ' On success the dialog closes. On a lost connection it closes and shows the
                    ' server error box. Any other failure closes it and is rethrown wrapped as
                    ' "CriticalProgramError".
                    pItem.Application.Process(lParameter)

                    Me.Close()
                Catch ex As BExApplication.BExConnectionLostException
                    Me.Close()
                    BExTools.ShowServerErrorBox(ex)
                Catch ex As Exception
                    Me.Close()
                    Throw New System.Exception("CriticalProgramError", ex)
                End Try
            End If

        Catch e1 As COMException
            ' A COMException from building or checking the parameters closes the dialog without a
            ' message.
            Me.Close()
        Catch ex As Exception
            Me.Close()
            Throw New System.Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click

        ProcessTechnicalNames()

    End Sub

    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover

        If BExConnect.DisplayTechnicalNames Then
            Me.ttpDropDownProperties.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            Me.ttpDropDownProperties.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

    ''' <summary>
    ''' Adds or removes one column of the range while keeping its rows. C5:C5 with the box checked
    ''' gives an offset of 2 and an end column of 3+2-1=4, so the range becomes C5:D5. Unchecking
    ''' C5:D5 gives an offset of 1 and returns to C5:C5. Unchecking a one-column range gives end
    ''' column 2, which is clamped to 3, so the range stays one column wide.
    ''' </summary>
    Private Sub cbxDisplayLabel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDisplayLabel.CheckedChanged


        Dim lRange As Object = Me.pItem.Worksheet.Range(Trim(Me.pRangeDisplay.Range))
        Dim lOffset As Integer = 0
        If Me.cbxDisplayLabel.Checked Then
            lOffset = lRange.Columns.Count + 1
        Else
            lOffset = lRange.Columns.Count - 1
        End If

        Dim lInt1 As Integer = lRange.Column
        Dim lInt2 As Integer = lRange.Column + lOffset - 1
        If lInt2 < lInt1 Then lInt2 = lInt1
        Dim lInt3 As Integer = lRange.Row
        Dim lInt4 As Integer = lRange.Row + lRange.Rows.Count - 1
        lRange = BExRange.GetRange(Me.pItem.Application.Workbook.Name, Me.pItem.WorksheetName, lInt1, lInt2, lInt3, lInt4)

        ' pRangeDisplay_RangeEntered can call this method again. The handler is detached around
        ' the assignment so that, if setting Range raises RangeEntered, the resize is not applied
        ' a second time.
        RemoveHandler Me.pRangeDisplay.RangeEntered, AddressOf pRangeDisplay_RangeEntered
        Me.pRangeDisplay.Range = lRange.Address
        AddHandler Me.pRangeDisplay.RangeEntered, AddressOf pRangeDisplay_RangeEntered

    End Sub

    ''' <summary>
    ''' Opens the workbook properties dialog without blocking. It has no Handles clause, and any
    ''' failure is rethrown wrapped as "CriticalProgramError".
    ''' </summary>
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim lWBProperties As BExWBProperties = New BExWBProperties(pItem.Application)
            lWBProperties.Show()
        Catch ex As Exception
            Throw New System.Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called by SetDimension after each rebuild, so the group boxes match the new row count.
    ''' </summary>
    Private Sub drdnDimension_DataChanged()
        UpdateTabSelection()
    End Sub

    Private Sub drdnDimension_Dropdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles drdnDimension.DropDown
        BExFilterItemsPropHelper.DoDropDown(Me.drdnDimension)
    End Sub

    Private Sub drdnDimension_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDimension.MouseHover
        If (Me.drdnDimension.Text <> "") Then
            Me.ttpDropDownProperties.SetToolTip(Me.drdnDimension, Me.drdnDimension.Text)
        End If
    End Sub

    ''' <summary>
    ''' Each change of the selected dimension is handed to the helper together with the item and the
    ''' target data provider panel.
    ''' </summary>
    Private Sub drdnDimension_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDimension.SelectedValueChanged
        BExFilterItemsPropHelper.SelectedDimensionChanged(Me.pItem, Me.drdnDimension, Me.pTargetDataProviderDisplay)
    End Sub

    Private Sub drdnReadMode_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.drdnReadMode.Text <> "" Then
            Me.ttpDropDownProperties.SetToolTip(Me.drdnReadMode, Me.drdnReadMode.Text)
        End If
    End Sub


    ''' <summary>
    ''' Non-empty info text shows the label and hides the tab strip panel. Empty text hides the
    ''' label and shows the panel again.
    ''' </summary>
    Private Sub lblDataProviderInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDataProviderInfo.TextChanged

        If Me.lblDataProviderInfo.Text = "" Then
            Me.lblDataProviderInfo.Visible = False
            SetVisibility(True)
        Else
            Me.lblDataProviderInfo.Visible = True
            SetVisibility(False)
        End If
    End Sub

    ''' <summary>
    ''' Only the left button triggers the toggle. This method has no Handles clause.
    ''' </summary>
    Private Sub pcbTechnicalNames_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            btnTechnicalNames_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' After a data provider change, the dimension list is rebuilt with no dimension passed, and
    ''' the target panel reloads from the item.
    ''' </summary>
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        SetDimension(Nothing)
        pTargetDataProviderDisplay.SetProperties(pItem)
    End Sub

    ''' <summary>
    ''' A valid range enables OK and an invalid one disables it. While the label box is checked, a
    ''' range of one column or less is widened by one column through cbxDisplayLabel_CheckedChanged.
    ''' </summary>
    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered

        btnOkay.Enabled = iCorrect

        If iCorrect Then
            Dim lRange As Object = Me.pItem.Worksheet.Range(Trim(pRangeDisplay.Range))

            If Me.cbxDisplayLabel.Checked AndAlso (lRange.Columns.Count <= 1) Then
                Me.cbxDisplayLabel_CheckedChanged(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub rbFilterDimensions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFilterDimensions.CheckedChanged
        UpdateTabSelection()
    End Sub

    ''' <summary>
    ''' Forwarded so that a change on either radio button runs UpdateTabSelection.
    ''' </summary>
    Private Sub rbFilterViews_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFilterViews.CheckedChanged
        rbFilterDimensions_CheckedChanged(sender, e)
    End Sub


    ''' <summary>
    ''' The tooltip is reset on every hover to the current item name text.
    ''' </summary>
    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        Me.ttpDropDownProperties.SetToolTip(Me.tbxItemName, Me.tbxItemName.Text)
    End Sub
#End Region
End Class
