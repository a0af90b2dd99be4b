' Drives a dialog for editing the properties of a navigation block item placed on a worksheet. On
' load, SetProperties serializes the item into a BExParameter and spreads its values over the
' embedded display controls, the check boxes and the two dimension lists. On OK, GetProperties
' collects everything back into a new parameter set tagged with CMD SET_PROPERTIES, which is
' handed to the item's application for processing. Boolean options travel as "X" for on and an
' empty string for off. The dimension lists hold ListView items whose Tag is the BExDimension, so
' relabeling, reordering and drag-and-drop all work on the same objects.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Resources
Imports System.Collections.Generic

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.common
Imports dramevel.bi.et.COMMUNICATION
Imports dramevel.bi.ta.businessobjects.analytics.analyzer.communication.clr.sapnco
Imports dramevel.bi.et.analyzer.Localization

<CLSCompliant(False)> _
Public Class BExItemNavBlockProperties

    ''' <summary>
    ''' Shared by every instance of this dialog: holds the name of the tab that was selected when OK
    ''' was last pressed, so that SetSelectedTabstrip can reopen on it. Until the first OK click it
    ''' is empty, and the first tab page is used.
    ''' </summary>
    Private Shared psDefaultTabName As String

    ''' <summary>
    ''' The item being edited. It is set by the Friend constructor and again by SetProperties, and
    ''' it is read by the range check, the icon column resize and the OK handler.
    ''' </summary>
    Private pItem As BExExcelItem
    Private pSender As String

#Region "Constructors"
    ''' <summary>
    ''' Builds the controls and runs Init. This runs before pItem is assigned, so nothing reached
    ''' from Init may use pItem.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich
        InitializeComponent()

        'Initialisierungen
        Init()

    End Sub

    ''' <summary>
    ''' The only non-private constructor. It stores the item, but the item's values are loaded only
    ''' later, in the Load handler.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExExcelItem)
        Me.New()
        pItem = iItem
    End Sub
#End Region

    ''' <summary>
    ''' Writes every setting of the dialog into iParameter, each under a fixed key at index 0. The
    ''' displayed dimensions are the exception: they use their list position as the index. The
    ''' sub-displays add their own keys first. These keys mirror the ones read in SetProperties, so
    ''' a key added here must also be read there to survive a reopen.
    ''' </summary>
    Private Overloads Sub GetProperties(ByVal iParameter As BExParameter)

        'Query Properties
        pDataProviderDisplay.GetProperties(iParameter)

        'Range Properties
        pRangeDisplay.GetProperties(iParameter)

        'Target dataprovider Properties 
        pTargetDataProviderDisplay.GetProperties(iParameter)

        'Clipping Properties
        pClippingDisplay.GetProperties(iParameter)

        'Context Menu Properties
        pContextMenuDisplay.GetProperties(iParameter)

        'Name 
        iParameter.Add("ITEM_NAME", 0, Trim(tbxItemName.Text))

        'design branch properties
        If cbxAutoFit.Checked = True Then
            ' A check box becomes "X" when checked and an empty string when not. SetProperties
            ' treats any value other than "X" as unchecked.
            iParameter.Add("AUTOFIT", 0, "X")
        Else
            iParameter.Add("AUTOFIT", 0, "")
        End If

        ' FORMAT is written alongside DISPLAY_FORMATS with the same value. The highlight flag is
        ' kept only when formats are on; with formats off, all three keys are cleared.
        If cbxDisplayFormats.Checked = True Then
            iParameter.Add("DISPLAY_FORMATS", 0, "X")
            iParameter.Add("FORMAT", 0, "X")
            If Me.cbxHighlightDrilldown.Checked = True Then
                iParameter.Add("HIGHLIGHT_DRILLDOWN", 0, "X")
            Else
                iParameter.Add("HIGHLIGHT_DRILLDOWN", 0, "")
            End If
        Else
            iParameter.Add("DISPLAY_FORMATS", 0, "")
            iParameter.Add("FORMAT", 0, "")
            iParameter.Add("HIGHLIGHT_DRILLDOWN", 0, "")
        End If

        ' Dimensions are written only when a data provider request exists. The list order becomes
        ' the index: with items A, B and C the entries are DISPLAY_DIMENSIONS 0=A, 1=B and 2=C,
        ' and SetProperties rebuilds the list in that order. An empty list writes no
        ' DISPLAY_DIMENSIONS entry at all.
        Dim lRequest As BExRequest = pDataProviderDisplay.DataProviderRequest
        If Not lRequest Is Nothing Then
            If ltvSelectedDimensions.Items.Count > 0 Then
                Dim lDimension As BExDimension
                For i As Integer = 0 To ltvSelectedDimensions.Items.Count - 1
                    lDimension = CType(ltvSelectedDimensions.Items(i).Tag, BExDimension)
                    iParameter.Add("DISPLAY_DIMENSIONS", i, lDimension.InfoObject)
                Next
            End If
        End If

        ' Only the classic radio button is tested. Any other state is saved as CUSTOM.
        If rdbClippingClassicStyle.Checked Then
            iParameter.Add("NAV_BLOCK_STYLE", 0, "CLASSIC")
        Else
            iParameter.Add("NAV_BLOCK_STYLE", 0, "CUSTOM")
        End If

        If cbxDisplayFilterTexts.Checked Then
            iParameter.Add("DISPLAY_FILTER_TEXTS", 0, "X")
        Else
            iParameter.Add("DISPLAY_FILTER_TEXTS", 0, "")
        End If

        If cbxAllowNavigation.Checked Then
            iParameter.Add("ALLOW_NAVIGATION", 0, "X")
        Else
            iParameter.Add("ALLOW_NAVIGATION", 0, "")
        End If

        If cbxDisplayIcons.Checked Then
            iParameter.Add("DISPLAY_ICONS", 0, "X")
        Else
            iParameter.Add("DISPLAY_ICONS", 0, "")
        End If

        If cbxDimOnColumns.Checked Then
            iParameter.Add("DISPLAY_DIMS_ON_COLUMNS", 0, "X")
        Else
            iParameter.Add("DISPLAY_DIMS_ON_COLUMNS", 0, "")
        End If

        If cbxDimOnRows.Checked Then
            iParameter.Add("DISPLAY_DIMS_ON_ROWS", 0, "X")
        Else
            iParameter.Add("DISPLAY_DIMS_ON_ROWS", 0, "")
        End If

        If cbxDimOnSlicer.Checked Then
            iParameter.Add("DISPLAY_DIMS_ON_SLICER", 0, "X")
        Else
            iParameter.Add("DISPLAY_DIMS_ON_SLICER", 0, "")
        End If

        If cbxDisplayStyle.Checked Then
            iParameter.Add("DISPLAY_STYLE", 0, "X")
        Else
            iParameter.Add("DISPLAY_STYLE", 0, "")
        End If

        ' With horizontal display on, the spin box text is saved as the number of dimensions per
        ' row and CLIPMODEY is forced to FULLSIZE, which matches the clipping display being
        ' disabled in cbxDisplayStyle_CheckedChanged. With horizontal display off, the count is
        ' saved as 0 and CLIPMODEY is left to the clipping display.
        If cbxDisplayStyle.Checked Then
            iParameter.Add("NUMBER_OF_DIMS_PER_ROW", 0, nudNumDimsPerRow.Text.ToString)
            iParameter.Add("CLIPMODEY", 0, "FULLSIZE")
        Else
            iParameter.Add("NUMBER_OF_DIMS_PER_ROW", 0, "0")
        End If

    End Sub

    ''' <summary>
    ''' Loads the dialog from a serialized copy of iItem. The data provider is set first because the
    ''' dimension lookup below uses its request. SetTechnicalNames then relabels the freshly built
    ''' list items, and HandleTabSelectionChanged updates the dimension group box to match the
    ''' loaded selection.
    ''' </summary>
    Private Overloads Sub SetProperties(ByVal iItem As BExExcelItem)

        Dim lItemSerialization As BExParameter = BExExcelItem.CopyTo(iItem.Serialize())
        pItem = iItem

        pDataProviderDisplay.SetProperties(iItem.Application, lItemSerialization("DATA_PROVIDER", 0))       'Datenprovider setzen

        pRangeDisplay.SetProperties(iItem, lItemSerialization)      'Range setzen
        pTargetDataProviderDisplay.SetProperties(iItem)         'target dataprovider settings
        pClippingDisplay.SetProperties(iItem, Nothing)

        pContextMenuDisplay.SetProperties(iItem, lItemSerialization)

        tbxItemName.Text = lItemSerialization("ITEM_NAME", 0)
        'design branch properties
        cbxAutoFit.Checked = IIf(lItemSerialization("AUTOFIT", 0) = "X", True, False)
        ' The highlight option applies only when display formats are on. Otherwise it is cleared
        ' and disabled, the same rule that cbxDisplayFormats_CheckedChanged enforces while the
        ' dialog is in use.
        cbxDisplayFormats.Checked = IIf(lItemSerialization("DISPLAY_FORMATS", 0) = "X", True, False)
        If cbxDisplayFormats.Checked = True Then
            cbxDisplayFormats.Checked = IIf(lItemSerialization("DISPLAY_FORMATS", 0) = "X", True, False)

            cbxHighlightDrilldown.Checked = IIf(lItemSerialization("HIGHLIGHT_DRILLDOWN", 0) = "X", True, False)

            cbxHighlightDrilldown.Enabled = True
        Else
            cbxHighlightDrilldown.Checked = False
            cbxHighlightDrilldown.Enabled = False
        End If

        Dim lDimensionList As New ArrayList

        Dim lRequest As BExRequest = pDataProviderDisplay.DataProviderRequest
        If Not lRequest Is Nothing Then
            ' Entries are read by position, from 0 to Count-1, matching the indexes that
            ' GetProperties wrote. Each technical name is looked up in the current request's
            ' dimensions. If the lookup gives Nothing, the name is skipped, so it disappears from
            ' the list and is dropped on the next save.
            Dim listSelDimensions As IDictionary = lItemSerialization.ItemList("DISPLAY_DIMENSIONS")
            '... selected dimensions can also contain structure elements
            For selIndex As Integer = 0 To listSelDimensions.Count - 1
                Dim lDimension As BExDimension = lRequest.Dimensions.Item(listSelDimensions(selIndex).ToString)
                If lDimension IsNot Nothing Then lDimensionList.Add(lDimension)
            Next
        End If

        ' This is called even when the request is Nothing, in which case both lists are simply
        ' emptied.
        SetDimensions(lRequest, lDimensionList)

        ' Any stored value other than CLASSIC, including an empty one, selects the custom style.
        If lItemSerialization("NAV_BLOCK_STYLE", 0) = "CLASSIC" Then
            rdbClippingClassicStyle.Checked = True

        Else
            rdbClippingCustomStyle.Checked = True
        End If

        cbxDisplayFilterTexts.Checked = IIf(lItemSerialization("DISPLAY_FILTER_TEXTS", 0) = "X", True, False)
        cbxAllowNavigation.Checked = IIf(lItemSerialization("ALLOW_NAVIGATION", 0) = "X", True, False)
        cbxDisplayIcons.Checked = IIf(lItemSerialization("DISPLAY_ICONS", 0) = "X", True, False)

        cbxDimOnRows.Checked = IIf(lItemSerialization("DISPLAY_DIMS_ON_ROWS", 0) = "X", True, False)
        cbxDimOnColumns.Checked = IIf(lItemSerialization("DISPLAY_DIMS_ON_COLUMNS", 0) = "X", True, False)
        cbxDimOnSlicer.Checked = IIf(lItemSerialization("DISPLAY_DIMS_ON_SLICER", 0) = "X", True, False)
        cbxDisplayStyle.Checked = IIf(lItemSerialization("DISPLAY_STYLE", 0) = "X", True, False)


        ' With horizontal display off, the spin box shows 0, mirroring what GetProperties stores
        ' in that case. cbxDisplayStyle_CheckedChanged also toggles the spin box whenever the
        ' check state actually changes.
        If cbxDisplayStyle.Checked Then
            nudNumDimsPerRow.Enabled = True
            nudNumDimsPerRow.Text = lItemSerialization("NUMBER_OF_DIMS_PER_ROW", 0)
        Else
            nudNumDimsPerRow.Text = "0"
        End If

        SetTechnicalNames()

        HandleTabSelectionChanged()

    End Sub

    ' Hier werden die initialen Einstellungen für das Formular vorgenommen. Dazu gehört:
    ' Hiden of tabstrips
    Private Sub Init()

        ' The context menu and target data provider tabs are taken out of view. Their displays are
        ' still loaded in SetProperties and read in GetProperties, so their settings pass through
        ' unchanged.
        tabCtrlProperties.TabPages.Remove(tabContextMenu)
        tabCtrlProperties.TabPages.Remove(tabTargetDataProvider)

        InitAccessibility()
        'help informations
        InitHelpInfo()

        'Icons 
        InitIcons()
        InitTexts()
        InitTooltips()

        ' This runs after the tabs are removed. A remembered name that belongs to a removed tab
        ' matches nothing, and the control keeps its default selection.
        SetSelectedTabstrip()

    End Sub

    ''' <summary>
    ''' The Down Total and Up Total buttons reuse the single-step texts. The technical names button
    ''' is named after the action a click would perform, and SetAccessibility repeats that choice
    ''' after each toggle.
    ''' </summary>
    Private Sub InitAccessibility()

        Me.btnMoveDimensionDown.AccessibleName() = BExAddInTexts.MoveTheSelectedDisplayedDimensionDown
        Me.btnMoveDimensionDownTotal.AccessibleName() = BExAddInTexts.MoveTheSelectedDisplayedDimensionDown
        Me.btnMoveDimensionLeft.AccessibleName() = BExAddInTexts.RemoveSelectedDimensionsFromTheDisplayedDimensions
        Me.btnMoveDimensionRight.AccessibleName() = BExAddInTexts.AddTheSelectedDimensionsToTheDisplayedDimensions
        Me.btnMoveDimensionUp.AccessibleName() = BExAddInTexts.MoveTheSelectedDisplayedDimensionUp
        Me.btnMoveDimensionUpTotal.AccessibleName() = BExAddInTexts.MoveTheSelectedDisplayedDimensionUp
        Me.ltvAvailableDimensions.AccessibleRole = AccessibleRole.List
        Me.ltvAvailableDimensions.AccessibleName() = BExAddInTexts.AvailableDimensions
        Me.ltvSelectedDimensions.AccessibleRole = AccessibleRole.List
        Me.ltvSelectedDimensions.AccessibleName() = BExAddInTexts.SelectedDimensions

        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName() = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName() = BExAddInTexts.DisplayTechnicalNames
        End If


    End Sub

    ''' <summary>
    ''' Help is wired up only when a backend connection exists; otherwise the form gets no help
    ''' namespace. The documentation URL is requested for the navigation pane topic and opened at
    ''' the index.
    ''' </summary>
    Private Sub InitHelpInfo()
        If Communication.CommunicationFactory.Connected Then
            Dim lDocuText As String = ""
            Dim lMessage As Communication.RSR_XLS_RFC.BICS_PROV_T_MESSAGE = Nothing
            hlpNavPane.HelpNamespace() = BExURLServices.GetDocuUrl(BExURLServices.BExTopic.NavigationPanePropertiesForAReportInExcel, lDocuText, lMessage)
            hlpNavPane.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    ''' <summary>
    ''' Loads the form icon from this type's own resource set and assigns the shared small image
    ''' list to the move buttons and the technical names button.
    ''' </summary>
    Private Sub InitIcons()

        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemNavBlockProperties))

        Me.Icon() = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)


        btnMoveDimensionDown.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionDown.ImageIndex = 18

        btnMoveDimensionUp.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionUp.ImageIndex = 22

        btnMoveDimensionDownTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionDownTotal.ImageIndex = 17

        btnMoveDimensionUpTotal.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionUpTotal.ImageIndex = 21

        btnMoveDimensionRight.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionRight.ImageIndex = 20

        btnMoveDimensionLeft.ImageList = BExSharedImageList.SmallImageList
        btnMoveDimensionLeft.ImageIndex = 19

        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450

    End Sub

    ''' <summary>
    ''' Every visible caption comes from BExAddInTexts, including the captions of the tabs that Init
    ''' removes.
    ''' </summary>
    Private Sub InitTexts()

        Me.Text() = BExAddInTexts.NavigationPaneProperties
        Me.lblItemName.Text() = BExAddInTexts.NavigationPaneName

        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        tabGeneral.Text = BExAddInTexts.General
        tabDimensions.Text = BExAddInTexts.Dimensions
        tabContextMenu.Text = BExAddInTexts.ContextMenu
        tabClipping.Text = BExAddInTexts.Clipping
        tabDisplaySettings.Text = BExAddInTexts.DisplaySettings
        tabTargetDataProvider.Text = BExAddInTexts.TargetDataProvider

        cbxAutoFit.Text = BExAddInTexts.AutoFit
        cbxDisplayFormats.Text = BExAddInTexts.DisplayFormats

        cbxHighlightDrilldown.Text = BExAddInTexts.UseDifferentStyleToHighlightDrilldown

        ltvAvailableDimensions.Columns(0).Text = BExAddInTexts.AvailableDimensions
        ltvSelectedDimensions.Columns(0).Text = BExAddInTexts.SelectedDimensions

        lblDimensionChangeOrder.Text = BExAddInTexts.ChangeOrder

        grpClippingDisplayStyle.Text = BExAddInTexts.DisplayStyle
        rdbClippingClassicStyle.Text = BExAddInTexts.ClassicStyle
        rdbClippingCustomStyle.Text = BExAddInTexts.CustomStyle
        cbxDisplayFilterTexts.Text = BExAddInTexts.DisplayFilterTexts
        cbxAllowNavigation.Text = BExAddInTexts.AllowNavigation
        cbxDisplayIcons.Text = BExAddInTexts.DisplayIcons

        cbxDimOnColumns.Text = BExAddInTexts.ShowDimensionsOnColumns
        cbxDimOnRows.Text = BExAddInTexts.ShowDimensionsOnRows
        cbxDimOnSlicer.Text = BExAddInTexts.ShowDimensionsonFreeCharacteristics
        cbxDisplayStyle.Text = BExAddInTexts.DisplayDimensionsHorizontally

        lblNumOfDimsPerRow.Text() = BExAddInTexts.NumberOfDimensionsPerRow

    End Sub

    ''' <summary>
    ''' Tooltips are assigned up front so they exist before the first hover event.
    ''' </summary>
    Private Sub InitTooltips()

        SetTooltips()

    End Sub

    ''' <summary>
    ''' Builds the worksheet range from the item's workbook, its sheet and the RANGE value that
    ''' GetProperties produced. It then passes that range and this item to the item's Application
    ''' and returns the result, which btnOkay_Click treats as the cell being occupied. It needs the
    ''' RANGE key, so it must run after GetProperties.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
        Dim lItemAddress As Object = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter("RANGE", 0))
        Return pItem.Application(lItemAddress, pItem)
    End Function

    ''' <summary>
    ''' The flag lives on BExConnect rather than on this form, so the choice outlives the dialog.
    ''' The lists are relabeled at once to reflect it.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        SetTechnicalNames()
    End Sub

    Private Sub SetAccessibility()

        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName() = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName() = BExAddInTexts.DisplayTechnicalNames
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds both lists from the request. Every request dimension not in iSelectedDimensions
    ''' goes to the available list, and the selected list shows iSelectedDimensions in the given
    ''' order. When no selection is passed, all dimensions are available and the selected list is
    ''' empty.
    ''' </summary>
    Private Sub SetDimensions(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        SetDimensionsAvailable(iRequest, iSelectedDimensions)
        SetDimensionsSelected(iRequest, iSelectedDimensions)
    End Sub

    Private Sub SetDimensionsAvailable(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        Dim lItem As ListViewItem

        ltvAvailableDimensions.Items.Clear()

        If iRequest Is Nothing Then
            Exit Sub
        End If

        For Each lDimension As BExDimension In iRequest.Dimensions
            ' Contains compares using Equals on the dimension objects. In SetProperties, the
            ' selected dimensions are taken from this same request's Dimensions collection.
            If iSelectedDimensions Is Nothing OrElse Not iSelectedDimensions.Contains(lDimension) Then
                ' Column 0 shows the text and column 1 the technical name. The Tag keeps the
                ' dimension itself, so later steps never have to parse the display strings.
                lItem = New ListViewItem(New String() {lDimension.Text, lDimension.InfoObject})
                lItem.Tag = lDimension
                ltvAvailableDimensions.Items.AddRange(New ListViewItem() {lItem})
            End If
        Next
    End Sub

    Private Sub SetDimensionsSelected(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        Dim lItem As ListViewItem

        ltvSelectedDimensions.Items.Clear()

        If iRequest Is Nothing Then
            Exit Sub
        End If

        ' Selected entries are shown exactly as given, without being checked against iRequest.
        If iSelectedDimensions Is Nothing OrElse iSelectedDimensions.Count = 0 Then
            Exit Sub
        End If

        For Each lDimension As BExDimension In iSelectedDimensions
            lItem = New ListViewItem(New String() {lDimension.Text, lDimension.InfoObject})
            lItem.Tag = lDimension
            ltvSelectedDimensions.Items.AddRange(New ListViewItem() {lItem})
        Next
    End Sub

    ''' <summary>
    ''' Looks for a tab page whose Name equals the remembered name. If none matches, the selection
    ''' is left as the tab control set it.
    ''' </summary>
    Private Sub SetSelectedTabstrip()
        If psDefaultTabName <> "" Then
            For Each lTabPage As TabPage In tabCtrlProperties.TabPages
                If psDefaultTabName = lTabPage.Name Then
                    tabCtrlProperties.SelectedTab = lTabPage
                End If
            Next
        Else
            tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages(0)
        End If
    End Sub

    ''' <summary>
    ''' Relabels column 0 of every item in both lists from its Tag. With technical names on, a
    ''' dimension with the text Region and the technical name REGION reads "Region [REGION] ",
    ''' including the trailing space; with them off, only the text remains. Tooltips and accessible
    ''' names are then refreshed so they describe the next toggle.
    ''' </summary>
    Private Sub SetTechnicalNames()
        Dim iItem As ListViewItem
        Dim lDimension As BExDimension

        If BExConnect.DisplayTechnicalNames Then

            For Each iItem In ltvAvailableDimensions.Items
                lDimension = CType(iItem.Tag, BExDimension)
                iItem.Text = lDimension.Text & " [" & lDimension.InfoObject & "] "
            Next

            For Each iItem In ltvSelectedDimensions.Items
                lDimension = CType(iItem.Tag, BExDimension)
                iItem.Text = lDimension.Text & " [" & lDimension.InfoObject & "] "
            Next

        Else

            For Each iItem In ltvAvailableDimensions.Items
                lDimension = CType(iItem.Tag, BExDimension)
                iItem.Text = lDimension.Text
            Next

            For Each iItem In ltvSelectedDimensions.Items
                lDimension = CType(iItem.Tag, BExDimension)
                iItem.Text = lDimension.Text
            Next

        End If

        SetTooltips()
        SetAccessibility()

    End Sub

    ''' <summary>
    ''' Calls each button's hover handler directly so its tooltip is set before any hover happens.
    ''' The handlers ignore both of their arguments, which is why Me and Nothing can be passed.
    ''' </summary>
    Private Sub SetTooltips()

        btnTechnicalNames_MouseHover(Me, Nothing)
        btnMoveDimensionDown_MouseHover(Me, Nothing)
        btnMoveDimensionLeft_MouseHover(Me, Nothing)
        btnMoveDimensionRight_MouseHover(Me, Nothing)
        btnMoveDimensionUp_MouseHover(Me, Nothing)
        btnMoveDimensionDownTotal_MouseHover(Me, Nothing)
        btnMoveDimensionUpTotal_MouseHover(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Controls the show-dimensions group box. It is disabled when no tab is selected, and on the
    ''' display settings tab it is enabled only while no dimensions are selected for display. On any
    ''' other tab its state is left unchanged.
    ''' </summary>
    Private Sub HandleTabSelectionChanged()
        If tabCtrlProperties.SelectedTab Is Nothing Then
            gbxShowDimensions.Enabled = False
        Else

            If tabCtrlProperties.SelectedTab.Name = tabDisplaySettings.Name Then

                'load dimensions tab only the first time, when selected dimensions are not empty, 
                If ltvSelectedDimensions.Items.Count > 0 Then
                    gbxShowDimensions.Enabled = False
                Else
                    gbxShowDimensions.Enabled = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The context menu display is created here because it needs pItem, which the constructor chain
    ''' sets only after Init has run. SetProperties must come after it, since it loads values into
    ''' pContextMenuDisplay.
    ''' </summary>
    Private Sub BExItemNavBlockProperties_Load(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles MyBase.Load

        'Kontextmenü Displayelement laden
        pContextMenuDisplay = New BExContextMenuDisplay(pItem)
        tabContextMenu.Controls.Add(pContextMenuDisplay)
        pContextMenuDisplay.Location = New Point(8, 8)
        pContextMenuDisplay.Name = "pContextMenuDisplay"
        pContextMenuDisplay.Size = New Size(336, 192)
        pContextMenuDisplay.TabIndex = 0

        SetProperties(pItem)

    End Sub

    Private Sub btnOkay_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnOkay.Click

        ' The tab is remembered before validation, so it is stored even if the click is then
        ' rejected.
        psDefaultTabName = tabCtrlProperties.SelectedTab.Name


        ' An empty or blank range stops the click before any parameter is built.
        If Trim(pRangeDisplay.Range) = "" Then
            MsgBox(BExAddInTexts.PleaseEnterACorrectRange, MsgBoxStyle.Critical, BExAddInTexts.BusinessExplorer)
            Exit Sub
        End If

        Dim lParameter As New BExParameter

        ' The command key goes in first, then the properties. IsAddressOccupied depends on the
        ' RANGE key that GetProperties supplies, so the check must follow it.
        lParameter.Add("CMD", 0, "SET_PROPERTIES")

        GetProperties(lParameter)

        If IsAddressOccupied(lParameter) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
            Exit Sub
        Else
            ' The form is hidden rather than closed, so the instance stays alive after the changes
            ' are handed on.
            pItem.Application.Process(lParameter)
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' The reordering helpers act only on the selected list. Focus returns to the button so it can
    ''' be pressed again from the keyboard.
    ''' </summary>
    Private Sub btnMoveDimensionDown_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionDown.Click
        HelperListView.MoveSelectedEntryDown(ltvSelectedDimensions)
        btnMoveDimensionDown.Select()
    End Sub

    Private Sub btnMoveDimensionDown_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDown.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionDown, BExAddInTexts.MoveTheSelectedDisplayedDimensionDown)
    End Sub

    Private Sub btnMoveDimensionDownTotal_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionDownTotal.Click
        HelperListView.MoveSelectedEntryToBottom(ltvSelectedDimensions)
        btnMoveDimensionDownTotal.Select()
    End Sub

    Private Sub btnMoveDimensionDownTotal_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDownTotal.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionDownTotal, BExAddInTexts.MoveTheSelectedDisplayedDimensionDown)
    End Sub

    ''' <summary>
    ''' Moves the chosen displayed dimensions back to the end of the available list. The Right
    ''' button does the reverse.
    ''' </summary>
    Private Sub btnMoveDimensionLeft_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionLeft.Click
        HelperListView.MoveItemSourceToTarget(ltvSelectedDimensions, ltvAvailableDimensions, HelperListView.ListViewPosition.bottom)
        btnMoveDimensionLeft.Select()
    End Sub

    Private Sub btnMoveDimensionLeft_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionLeft.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionLeft, BExAddInTexts.RemoveSelectedDimensionsFromTheDisplayedDimensions)
    End Sub

    Private Sub btnMoveDimensionRight_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionRight.Click
        HelperListView.MoveItemSourceToTarget(ltvAvailableDimensions, ltvSelectedDimensions, HelperListView.ListViewPosition.bottom)
        btnMoveDimensionRight.Select()
    End Sub

    Private Sub btnMoveDimensionRight_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionRight.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionRight, BExAddInTexts.AddTheSelectedDimensionsToTheDisplayedDimensions)
    End Sub

    Private Sub btnMoveDimensionUp_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionUp.Click
        HelperListView.MoveSelectedEntryUp(ltvSelectedDimensions)
        btnMoveDimensionUp.Select()
    End Sub

    Private Sub btnMoveDimensionUp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUp.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionUp, BExAddInTexts.MoveTheSelectedDisplayedDimensionUp)
    End Sub

    Private Sub btnMoveDimensionUpTotal_Click(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles btnMoveDimensionUpTotal.Click
        HelperListView.MoveSelectedEntryToTop(ltvSelectedDimensions)
        btnMoveDimensionUpTotal.Select()
    End Sub

    Private Sub btnMoveDimensionUpTotal_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUpTotal.MouseHover
        ttpNavBlockProperty.SetToolTip(btnMoveDimensionUpTotal, BExAddInTexts.MoveTheSelectedDisplayedDimensionUp)
    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub


    ''' <summary>
    ''' The tooltip names the action a click would take, so it flips together with the flag.
    ''' </summary>
    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover
        If BExConnect.DisplayTechnicalNames Then
            ttpNavBlockProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            ttpNavBlockProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If
    End Sub

    ''' <summary>
    ''' Horizontal display and clipping exclude each other. Turning horizontal display on enables
    ''' the per-row count and disables the clipping display, and GetProperties then fixes CLIPMODEY
    ''' to FULLSIZE.
    ''' </summary>
    Private Sub cbxDisplayStyle_CheckedChanged(ByVal iSender As System.Object, ByVal iEventArgs As System.EventArgs) Handles cbxDisplayStyle.CheckedChanged
        If cbxDisplayStyle.Checked Then
            nudNumDimsPerRow.Enabled = True
            pClippingDisplay.Enabled = False
        Else
            nudNumDimsPerRow.Enabled = False
            pClippingDisplay.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the workbook properties window for the item's application. Any failure is rethrown
    ''' with the message CriticalProgramError, with the original exception as the inner exception.
    ''' </summary>
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim lWBProperties As New BExWBProperties(pItem.Application)
            lWBProperties.Show()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try

    End Sub

    ''' <summary>
    ''' A non-empty info text replaces the dimension panel, so the lists and the message are never
    ''' shown together. When there is no message but the request has no dimensions at all, the
    ''' Dimensions tab is removed, and nothing here puts it back.
    ''' </summary>
    Private Sub lblDataProviderInfo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDataProviderInfo.TextChanged
        If lblDataProviderInfo.Text = "" Then
            lblDataProviderInfo.Visible = False
            pnlDimensions.Visible = True
        Else
            lblDataProviderInfo.Visible = True
            pnlDimensions.Visible = False
        End If

        If (lblDataProviderInfo.Text = "") AndAlso
        (Not pDataProviderDisplay.DataProviderRequest Is Nothing) AndAlso
        (pDataProviderDisplay.DataProviderRequest.Dimensions.Count <= 0) Then
            tabCtrlProperties.TabPages.Remove(tabDimensions)
        End If
    End Sub

    ''' <summary>
    ''' Both lists start a drag the same way: the source list is wrapped in a DragContext so the
    ''' drop handler knows where the items come from. Only Move is offered.
    ''' </summary>
    Private Sub ltv_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ltvSelectedDimensions.ItemDrag, ltvAvailableDimensions.ItemDrag
        If Not TypeOf sender Is ListView Then Exit Sub

        Dim lListView As ListView = TryCast(sender, ListView)

        If lListView Is Nothing Then Exit Sub
        Dim ldragContext As New DragContext
        ldragContext.ListView = lListView
        lListView.DoDragDrop(ldragContext, DragDropEffects.Move)

    End Sub

    ''' <summary>
    ''' The drop point is converted to client coordinates to find the item under it, and that item's
    ''' index becomes the insert position. A drop on empty space uses Items.Count, which places the
    ''' items after the last entry. The same list may be both source and target.
    ''' </summary>
    Private Sub ltv_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ltvSelectedDimensions.DragDrop, ltvAvailableDimensions.DragDrop
        If Not TypeOf sender Is ListView Then Exit Sub
        Dim lListView As ListView = TryCast(sender, ListView)
        If lListView Is Nothing Then Exit Sub

        If Not e.Data.GetDataPresent(GetType(DragContext)) Then Exit Sub

        Dim lDragContext As DragContext = TryCast(e.Data.GetData(GetType(DragContext)), DragContext)
        If lDragContext Is Nothing Then Exit Sub

        Dim ldropLocation As Point = lListView.PointToClient(New Point(e.X, e.Y))
        Dim litemTarget As ListViewItem = lListView.GetItemAt(ldropLocation.X, ldropLocation.Y)
        Dim liTargetIndex As Integer = lListView.Items.Count
        If (Not litemTarget Is Nothing) Then
            liTargetIndex = litemTarget.Index
        End If

        HelperListView.MoveItemSourceToTarget(lDragContext.ListView, lListView, liTargetIndex)

    End Sub

    ''' <summary>
    ''' Only drags that carry a DragContext, which means drags started from these lists, get the
    ''' move effect.
    ''' </summary>
    Private Sub ltv_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ltvSelectedDimensions.DragEnter, ltvAvailableDimensions.DragEnter
        If e.Data.GetDataPresent(GetType(DragContext)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking moves the selection to the other list by reusing the button handlers.
    ''' </summary>
    Private Sub ltvAvailableDimensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.DoubleClick
        Me.btnMoveDimensionRight_Click(sender, e)
    End Sub

    Private Sub ltvSelectedDimensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.DoubleClick
        btnMoveDimensionLeft_Click(sender, e)
    End Sub

    ''' <summary>
    ''' A changed provider resets both lists with no selection, so all of its dimensions become
    ''' available and earlier choices are discarded. The info text is set first so that, when it
    ''' changes, lblDataProviderInfo_TextChanged switches between the panel and the message.
    ''' </summary>
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        lblDataProviderInfo.Text = pDataProviderDisplay.DataProviderInfo
        Dim lRequest As BExRequest = pDataProviderDisplay.DataProviderRequest

        SetDimensions(lRequest)
    End Sub

    ''' <summary>
    ''' OK stays enabled only while the range display reports a correct range.
    ''' </summary>
    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        btnOkay.Enabled = iCorrect
    End Sub

    Private Sub tabCtrlProperties_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabCtrlProperties.SelectedIndexChanged
        HandleTabSelectionChanged()
    End Sub

    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        ttpNavBlockProperty.SetToolTip(tbxItemName, tbxItemName.Text)
    End Sub

    ''' <summary>
    ''' Clearing display formats also clears and locks the highlight option, so GetProperties never
    ''' stores highlight without formats.
    ''' </summary>
    Private Sub cbxDisplayFormats_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDisplayFormats.CheckedChanged
        If cbxDisplayFormats.Checked Then
            cbxHighlightDrilldown.Enabled = True
        Else
            cbxHighlightDrilldown.Checked = False
            cbxHighlightDrilldown.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Resizes the item range to fit the icon column. The block is 3 columns wide with icons and 2
    ''' without, and it keeps its top-left cell and its row count. For example, a range starting at
    ''' column 4 over rows 5 to 8 becomes columns 4 to 6, rows 5 to 8, when icons are turned on.
    ''' Nothing changes if the width already fits. Columns, Rows, Column and Row are read through
    ''' late binding.
    ''' </summary>
    Private Sub cbxDisplayIcons_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDisplayIcons.CheckedChanged

        Dim lItemAddress As Object = BExRange.GetRange(pItem.Application.Workbook.Name, pItem.WorksheetName, pRangeDisplay.Range)
        Dim lNumColumnIcons As Integer
        lNumColumnIcons = CInt(Nothing)
        If cbxDisplayIcons.Checked Then
            lNumColumnIcons = 3
        Else
            lNumColumnIcons = 2
        End If

        If lNumColumnIcons <> lItemAddress.Columns.Count Then
            Dim columnStart As Integer = lItemAddress.Column
            Dim columnEnd As Integer = lItemAddress.Column + lNumColumnIcons - 1
            Dim rowStart As Integer = lItemAddress.Row
            Dim rowEnd As Integer = lItemAddress.Row + lItemAddress.Rows.Count - 1
            lItemAddress = BExRange.GetRange(pItem.Application.Workbook.Name, pItem.WorksheetName, columnStart, columnEnd, rowStart, rowEnd)
            pRangeDisplay.Range = lItemAddress.Address

        End If

    End Sub

    ''' <summary>
    ''' While this list has focus, Enter triggers the move-right button. If nothing is selected, the
    ''' first item is selected so that Enter has something to move. LostFocus gives the accept role
    ''' back to OK.
    ''' </summary>
    Private Sub ltvAvailableDimensions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.GotFocus
        Me.AcceptButton = Me.btnMoveDimensionRight
        If Me.ltvAvailableDimensions.SelectedItems.Count > 0 Then
            Me.ltvAvailableDimensions.SelectedItems(0).Focused = True
        ElseIf Me.ltvAvailableDimensions.Items.Count > 0 Then
            Me.ltvAvailableDimensions.Items(0).Selected = True
            Me.ltvAvailableDimensions.SelectedItems(0).Focused = True
        End If

    End Sub

    Private Sub ltvAvailableDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.LostFocus
        Me.AcceptButton = Me.btnOkay
    End Sub

    ''' <summary>
    ''' While this list has focus, Enter triggers the move-left button. If nothing is selected, the
    ''' first item is selected and focused; with an empty list nothing happens.
    ''' </summary>
    Private Sub ltvSelectedDimensions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.GotFocus
        Me.AcceptButton = Me.btnMoveDimensionLeft
        If Me.ltvSelectedDimensions.SelectedItems.Count > 0 Then
            Me.ltvSelectedDimensions.SelectedItems(0).Focused = True
        ElseIf Me.ltvSelectedDimensions.Items.Count > 0 Then
            Me.ltvSelectedDimensions.Items(0).Selected = True
            Me.ltvSelectedDimensions.SelectedItems(0).Focused = True
        End If
    End Sub

    Private Sub ltvSelectedDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.LostFocus
        Me.AcceptButton = Me.btnOkay
    End Sub

    ''' <summary>
    ''' The drag payload carries only a reference to the list the drag started from, so a drop can
    ''' be told apart from data dragged in from elsewhere.
    ''' </summary>
    Private Class DragContext
        Public ListView As ListView
    End Class
End Class
