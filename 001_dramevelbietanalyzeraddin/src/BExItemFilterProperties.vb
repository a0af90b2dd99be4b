' Dialog that edits the settings of a filter item placed in an Excel workbook: its name, autofit,
' characteristic-text and drilldown-highlight flags, presentation style, data provider, target
' range and the ordered list of dimensions it filters. The constructor runs InitializeComponent
' and Init first, and then SetProperties loads the controls from the item's serialized parameters
' and from its BExItemFilter properties. The pDataProviderDisplay and pRangeDisplay controls
' handle the data provider and the range. The user moves dimensions between the available and
' selected lists by buttons, double click or drag and drop. On OK, GetProperties writes the
' controls back into a BExParameter under a SET_PROPERTIES command, which goes to the item's
' application unless the target cell already holds an item. The technical-names mode and the last
' confirmed tab page are kept in shared state, so they carry over to later dialogs.
#Region "Import Namespaces"
Imports EXCEL = Microsoft.Office.Interop.Excel
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.analyzer.api.BExDimension
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices
Imports dramevel.bi.et.Communication.RSR_XLS_RFC
#End Region

''' <summary>
''' Instances are created only through the Friend constructor that takes the item, because the
''' parameterless constructor is private.
''' </summary>
<CLSCompliant(False)>
Public Class BExItemFilterProperties
    Inherits System.Windows.Forms.Form

#Region "Declarations"


#Region "Properties"

    ''' <summary>
    ''' Key and text presentation choices; the dropdown in this form is filled and read with
    ''' BExDimensionPresentation values instead, in SetPresentation and GetProperties.
    ''' </summary>
    Friend Enum PresentationStyle
        Key
        Text
        KeyText
        TextKey
    End Enum

#End Region

#Region "Declarations"
    ''' <summary>
    ''' Name of the tab page that was active at the last OK. It is shared, so every later instance
    ''' of the dialog opens on that page through SetSelectedTabstrip.
    ''' </summary>
    Private Shared psDefaultTabName As String
    ''' <summary>
    ''' Filter item being edited. Its Application receives the SET_PROPERTIES command and is asked
    ''' whether the target cell is already taken.
    ''' </summary>
    Private pItem As BExExcelItem
    ''' <summary>
    ''' Name of the list view where the current drag began. ltv_ItemDrag sets it and ltv_DragDrop
    ''' compares it to ignore drops onto the same list.
    ''' </summary>
    Private pSender As String
#End Region

#End Region

#Region "Construction/Destruction"

    ''' <summary>
    ''' Private, so the form is only built through the item constructor. Init runs right after the
    ''' designer code because it sets texts, icons and tooltips on the controls that code creates.
    ''' </summary>
    Private Sub New()
        'This call is required by the win form Designer
        Me.InitializeComponent()

        'Add any code after InitializeComponent
        Me.Init()
    End Sub

    Friend Sub New(ByVal iItem As BExExcelItem)
        ' Chains to the private constructor so the controls exist and are initialised before
        ' SetProperties fills them from the item.
        Me.New()

        Me.pItem = iItem

        Me.SetProperties(iItem)

    End Sub
#End Region

#Region "Public/Private/Protected/Friend"


    ''' <summary>
    ''' Fills iParameter from the controls. The data-provider and range controls add their own
    ''' entries first. Then come the trimmed item name and the three flags, each as "X" when checked
    ''' or an empty string when not. The presentation and the filtered dimensions follow. Every
    ''' entry uses index 0 except the dimension list.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)

        Me.pDataProviderDisplay.GetProperties(iParameter)
        Me.pRangeDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, Trim(Me.tbxItemName.Text))

        If cbxAutoFit.Checked Then
            iParameter.Add("AUTOFIT", 0, "X")
        Else
            iParameter.Add("AUTOFIT", 0, "")
        End If
        If Me.cbxDisplayCharText.Checked = True Then
            iParameter.Add("DISPLAY_CHAR_TEXT", 0, "X")
        Else
            iParameter.Add("DISPLAY_CHAR_TEXT", 0, "")
        End If

        If Me.cbxHighlightDrilldown.Checked = True Then
            iParameter.Add("HIGHLIGHT_DRILLDOWN", 0, "X")
        Else
            iParameter.Add("HIGHLIGHT_DRILLDOWN", 0, "")
        End If

        ' PRESENTATION is written only when the dropdown is bound and has a selection; otherwise
        ' the entry is left out entirely rather than given a default.
        If Not Me.drdnPresentation.DataSource Is Nothing AndAlso Not Me.drdnPresentation.SelectedValue Is Nothing Then
            ' Each enum value maps to a fixed string: bdpKey to KEY, bdpTextAndKey to KEY_TEXT and
            ' bdpKeyAndText to TEXT_KEY. Anything else, including bdpText, becomes TEXT.
            Select Case CType(Me.drdnPresentation.SelectedValue, BExDimensionPresentation)
                Case BExDimensionPresentation.bdpKey
                    iParameter.Add("PRESENTATION", 0, "KEY")
                Case BExDimensionPresentation.bdpTextAndKey
                    iParameter.Add("PRESENTATION", 0, "KEY_TEXT")
                Case BExDimensionPresentation.bdpKeyAndText
                    iParameter.Add("PRESENTATION", 0, "TEXT_KEY")
                Case Else
                    iParameter.Add("PRESENTATION", 0, "TEXT")
            End Select
        End If

        'Set the DIMENSIONS
        Dim lRequest As BExRequest = Me.pDataProviderDisplay.DataProviderRequest
        ' Without a data provider request no dimensions are written, even if the selected list
        ' still holds rows.
        If Not lRequest Is Nothing Then
            If Me.ltvSelectedDimensions.Items.Count > 0 Then
                ' The list order becomes the index order. For example, selected rows A then B give
                ' FILTER_DIMENSIONS 0 = A's InfoObject and 1 = B's. Sub-item 1 holds the
                ' InfoObject key used to look the dimension up in the request.
                For i As Integer = 0 To Me.ltvSelectedDimensions.Items.Count - 1
                    iParameter.Add("FILTER_DIMENSIONS", i, lRequest.Dimensions(Me.ltvSelectedDimensions.Items(i).SubItems(1).Text).InfoObject)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the dialog from the item. The serialized parameters supply the data provider, range,
    ''' name and autofit flag, while the other settings come from the item cast to BExItemFilter.
    ''' </summary>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)
        Me.pItem = iItem
        Dim lParameter As BExParameter = BExExcelItem.CopyTo(iItem.Serialize())

        ' The data provider is set before the dimension lists are built below, because
        ' SetDimensions reads the request that this display now holds.
        Me.pDataProviderDisplay.SetProperties(iItem.Application, lParameter.Item("DATA_PROVIDER", 0))
        Me.pRangeDisplay.SetProperties(iItem, lParameter)

        'Item-name
        Me.tbxItemName.Text = lParameter.Item("ITEM_NAME", 0)

        ' Any exception in this block is swallowed, including a failed cast when the item is not a
        ' BExItemFilter. The controls not yet reached then keep their designer defaults.
        Try
            Dim lItem As BExItemFilter = iItem

            Me.cbxAutoFit.Checked = IIf(lParameter.Item("AUTOFIT", 0) = "X", True, False)
            Me.cbxDisplayCharText.Checked = lItem.DisplayCharText
            Me.cbxHighlightDrilldown.Checked = lItem.HighlightDrilldown

            Dim lRequest As BExRequest = Me.pDataProviderDisplay.DataProviderRequest
            ' Passing the item's filtered dimensions puts them into the selected list in their
            ' stored order and keeps them out of the available list.
            SetDimensions(lRequest, lItem.FilteredDimensions)

            ' Called last, so the dropdown is bound and its selection is set from the item's
            ' stored presentation.
            SetPresentation(lItem.Presentation)

        Catch ex As Exception
        End Try

    End Sub


#End Region

#Region "Initialize"
    ''' <summary>
    ''' Runs from the private constructor before SetProperties, so the lists and the presentation
    ''' dropdown are still empty here. The presentation tooltip is therefore skipped until the user
    ''' hovers over it.
    ''' </summary>
    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
        InitTooltips()
        SetSelectedTabstrip()
    End Sub


#Region "Accessiblity"
    ''' <summary>
    ''' Same technical-names logic as SetAccessibility, which runs again after each toggle to keep
    ''' the button's accessible name matching the current mode.
    ''' </summary>
    Private Sub InitAccessibility()
        Me.btnMoveDimensionDown.AccessibleName = BExAddInTexts.MoveTheSelectedDisplayedDimensionDown
        Me.btnMoveDimensionLeft.AccessibleName = BExAddInTexts.RemoveSelectedDimensionsFromTheDisplayedDimensions
        Me.btnMoveDimensionRight.AccessibleName = BExAddInTexts.AddTheSelectedDimensionsToTheDisplayedDimensions
        Me.btnMoveDimensionUp.AccessibleName = BExAddInTexts.MoveTheSelectedDisplayedDimensionUp
        Me.ltvAvailableDimensions.AccessibleName = BExAddInTexts.AvailableDimensions
        Me.ltvSelectedDimensions.AccessibleName = BExAddInTexts.SelectedDimensions
        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub
#End Region

    '*************************************************************************************
    '-- initialize help info
    '*************************************************************************************
    Private Sub InitHelpInfo()
        ' Without a backend connection the help namespace is left unset, so no documentation is
        ' attached to the form.
        If Not CommunicationFactory.Connected() Then
            Exit Sub
        End If

        Me.hlpFilter.HelpNamespace = BExURLServices.GetDocuUrl(BExTopic.FILTER)
        Me.hlpFilter.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Index)
    End Sub


    ' *******************************************************************************************************
    ' initialize icons
    ' *******************************************************************************************************
    Private Sub InitIcons()
        ' The form icon is read from the resources of BExItemMessageListProperties under the
        ' "$this.Icon" key. The button images are indexes into the shared small image list.
        Dim lResources As New System.Resources.ResourceManager(GetType(BExItemMessageListProperties))
        Me.Icon = CType(lResources.GetObject("$this.Icon"), System.Drawing.Icon)

        Me.btnMoveDimensionDown.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionDown.ImageIndex = 18

        Me.btnMoveDimensionUp.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionUp.ImageIndex = 22

        Me.btnMoveDimensionDownTotal.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionDownTotal.ImageIndex = 17
        Me.btnMoveDimensionUpTotal.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionUpTotal.ImageIndex = 21

        Me.btnMoveDimensionLeft.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionLeft.ImageIndex = 19

        Me.btnMoveDimensionRight.ImageList = BExSharedImageList.SmallImageList
        Me.btnMoveDimensionRight.ImageIndex = 20

        Me.btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        Me.btnTechnicalNames.ImageIndex = 450
    End Sub


    '*************************************************************************************
    '-- Init Texts
    '*************************************************************************************
    Private Sub InitTexts()
        ' All captions come from BExAddInTexts. Column 0 of each list is the dimension text
        ' column.
        Me.Text = BExAddInTexts.FilterListProperties
        Me.lblItemName.Text = BExAddInTexts.FilterListName
        Me.btnCancel.Text = BExAddInTexts.Cancel
        Me.btnOkay.Text = BExAddInTexts.Ok
        Me.tabGeneral.Text = BExAddInTexts.General
        Me.tabDimensions.Text = BExAddInTexts.Dimensions
        Me.cbxDisplayCharText.Text = BExAddInTexts.DisplayCharacteristicText
        Me.cbxHighlightDrilldown.Text = BExAddInTexts.UseDifferentStyleToHighlightDrilldown
        Me.ltvSelectedDimensions.Columns(0).Text = BExAddInTexts.SelectedDimensions
        Me.ltvAvailableDimensions.Columns(0).Text = BExAddInTexts.AvailableDimensions
        Me.lblChangeOrder.Text = BExAddInTexts.ChangeOrder
        Me.lblPresentationStyle.Text = BExAddInTexts.PresentationStyle
        Me.cbxAutoFit.Text = BExAddInTexts.AutoFit

    End Sub

    '*************************************************************************************
    '-- initialize tooltips
    '*************************************************************************************
    Private Sub InitTooltips()
        Me.SetTooltips()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Reads the RANGE entry, which must already be in iParameter because btnOkay runs
    ''' GetProperties first. The range is resolved in the item's workbook and worksheet, and the
    ''' application's Item lookup is asked about it with the current item passed in. True makes
    ''' btnOkay refuse the change.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
        Dim lRangeItem As Object = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.Item("RANGE", 0))
        Return pItem.Application.Item(lRangeItem, pItem)
    End Function


    ''' <summary>
    ''' The flag lives in BExConnect, not in this form, so the toggle also changes how other dialogs
    ''' show names. SetTechnicalNames then relabels both lists.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        'Booleans arbeiten mit zwei States: True und False. Deshalb "!" (Not oder negierung)
        BExConnect.DisplayTechnicalNames = Not BExConnect.DisplayTechnicalNames
        Me.SetTechnicalNames()
    End Sub


    Private Sub SetAccessibility()
        If BExConnect.DisplayTechnicalNames Then
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            Me.btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub


    ''' <summary>
    ''' The available list is filled before the selected one. Both lists are cleared first, so a
    ''' Nothing request leaves both empty. A Nothing or empty selection puts every dimension in the
    ''' available list.
    ''' </summary>
    Private Sub SetDimensions(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        Me.SetDimensionsAvailable(iRequest, iSelectedDimensions)
        Me.SetDimensionsSelected(iRequest, iSelectedDimensions)
    End Sub

    Private Sub SetDimensionsAvailable(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        Me.ltvAvailableDimensions.Items.Clear()

        If iRequest Is Nothing Then
            Exit Sub
        End If

        ' Dimensions whose InfoObject is in the selection are skipped. For example, request X, Y,
        ' Z with selection {Z, X} leaves only Y here.
        For Each lDimension As BExDimension In iRequest.Dimensions
            If Not iSelectedDimensions Is Nothing AndAlso iSelectedDimensions.Contains(lDimension.InfoObject) Then
                Continue For
            End If
            ' Column 0 shows the text and column 1 the InfoObject key, which GetProperties and the
            ' drag code read back. The Tag keeps the dimension for relabelling in
            ' SetTechnicalNames.
            Dim lListViewItem As New ListViewItem(New String() {lDimension.Text, lDimension.InfoObject})
            lListViewItem.Tag = lDimension
            Me.ltvAvailableDimensions.Items.AddRange(New ListViewItem() {lListViewItem})
        Next
    End Sub


    Private Sub SetDimensionsSelected(ByVal iRequest As BExRequest, Optional ByVal iSelectedDimensions As ArrayList = Nothing)
        Me.ltvSelectedDimensions.Items.Clear()

        If iRequest Is Nothing Then
            Exit Sub
        End If

        If iSelectedDimensions Is Nothing OrElse iSelectedDimensions.Count = 0 Then
            Exit Sub
        End If

        Dim lInfoobject As String
        Dim lDimension As BExDimension
        Dim lListViewItem As ListViewItem

        ' Follows the order of iSelectedDimensions, not of the request, so the example selection
        ' {Z, X} lists Z before X. Keys not found in the request are dropped.
        For Each lInfoobject In iSelectedDimensions

            lDimension = iRequest.Dimensions(lInfoobject)
            If lDimension Is Nothing Then
                Continue For
            End If
            lListViewItem = New ListViewItem(New String() {lDimension.Text, lDimension.InfoObject})
            lListViewItem.Tag = lDimension
            Me.ltvSelectedDimensions.Items.AddRange(New ListViewItem() {lListViewItem})
        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the dropdown's key and text table on each call, with rows in the order Key, Text,
    ''' bdpTextAndKey, bdpKeyAndText. It then selects iPresentation, which defaults to bdpText.
    ''' </summary>
    Private Sub SetPresentation(Optional ByVal iPresentation As BExDimensionPresentation = BExDimensionPresentation.bdpText)
        Dim ldt As DataTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimensionPresentation), GetType(String), Me.drdnPresentation)
        Dim lDataRow As DataRow

        lDataRow = ldt.NewRow()
        lDataRow("Key") = BExDimensionPresentation.bdpKey
        lDataRow("Text") = BExAddInTexts.Key
        ldt.Rows.Add(lDataRow)
        lDataRow = ldt.NewRow()
        lDataRow("Key") = BExDimensionPresentation.bdpText
        lDataRow("Text") = BExAddInTexts.Text
        ldt.Rows.Add(lDataRow)
        lDataRow = ldt.NewRow()
        lDataRow("Key") = BExDimensionPresentation.bdpTextAndKey
        lDataRow("Text") = BExAddInTexts.KeyAndText
        ldt.Rows.Add(lDataRow)
        lDataRow = ldt.NewRow()
        lDataRow("Key") = BExDimensionPresentation.bdpKeyAndText
        lDataRow("Text") = BExAddInTexts.TextAndKey
        ldt.Rows.Add(lDataRow)

        ' Under Mono the new rows leave the list without a selection, so the value is set each
        ' time. An enum column keeps its values as Integer under Mono, so it is looked up as one.
        Me.drdnPresentation.SelectedValue = CInt(iPresentation)


    End Sub


    '*************************************************************************************
    '-- Selects the tab page that was active when the dialog was last confirmed
    '*************************************************************************************
    Private Sub SetSelectedTabstrip()
        ' Until the first OK the shared name is empty, so the first page is shown. A stored name
        ' with no matching page, such as a removed Dimensions tab, leaves the current selection as
        ' it is.
        If psDefaultTabName <> "" Then
            For Each lTabPage As TabPage In Me.tabCtrlProperties.TabPages
                If psDefaultTabName = lTabPage.Name Then
                    Me.tabCtrlProperties.SelectedTab = lTabPage
                End If
            Next
        Else
            Me.tabCtrlProperties.SelectedTab = Me.tabCtrlProperties.TabPages(0)
        End If
    End Sub


    '*************************************************************************************
    '-- Sets the texts of the listview entries with or without technical names,
    ' then refreshes tooltips and the accessible name
    '*************************************************************************************
    Private Sub SetTechnicalNames()
        Dim lDimension As BExDimension
        Dim lListViewItem As ListViewItem

        ' Item text is column 0 and is rebuilt from the tagged dimension. For example, text Region
        ' with InfoObject REG becomes "Region [REG] " with a trailing space, and plain "Region"
        ' when the mode is off. Column 1 keeps the bare key in both modes.
        If BExConnect.DisplayTechnicalNames Then
            For Each lListViewItem In Me.ltvAvailableDimensions.Items
                lDimension = CType(lListViewItem.Tag, BExDimension)
                lListViewItem.Text = lDimension.Text & " [" & lDimension.InfoObject & "] "
            Next
            For Each lListViewItem In Me.ltvSelectedDimensions.Items
                lDimension = CType(lListViewItem.Tag, BExDimension)
                lListViewItem.Text = lDimension.Text & " [" & lDimension.InfoObject & "] "
            Next
        Else
            For Each lListViewItem In Me.ltvAvailableDimensions.Items
                lDimension = CType(lListViewItem.Tag, BExDimension)
                lListViewItem.Text = lDimension.Text
            Next
            For Each lListViewItem In Me.ltvSelectedDimensions.Items
                lDimension = CType(lListViewItem.Tag, BExDimension)
                lListViewItem.Text = lDimension.Text
            Next
        End If

        ' Tooltips and the accessible name are refreshed because the wording for the
        ' technical-names button depends on the new mode.
        Me.SetTooltips()
        Me.SetAccessibility()
    End Sub


    '*************************************************************************************
    '-- Sets the tooltips for every control with the according function name,
    ' depening on which text should be shown. -> See "ProcessTechnicalNames"
    '*************************************************************************************
    Private Sub SetTooltips()
        ' Calls the hover handlers directly to set the tooltips up front. The handlers ignore
        ' sender and event args, so Me and Nothing are enough.
        Me.btnMoveDimensionDown_MouseHover(Me, Nothing)
        Me.btnMoveDimensionLeft_MouseHover(Me, Nothing)
        Me.btnMoveDimensionRight_MouseHover(Me, Nothing)
        Me.btnMoveDimensionUp_MouseHover(Me, Nothing)
        Me.btnMoveDimensionDownTotal_MouseHover(Me, Nothing)
        Me.btnMoveDimensionUpTotal_MouseHover(Me, Nothing)
        Me.btnTechnicalNames_MouseHover(Me, Nothing)
        Me.drdnPresentationStyle_MouseHover(Me, Nothing)

        Me.tbxItemName_MouseHover(Me, Nothing)
    End Sub
#End Region


    Private Sub btnMoveDimensionDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDown.Click

        HelperListView.MoveSelectedEntryDown(Me.ltvSelectedDimensions)
        ' Focus returns to the button, so the user can press it again at once to keep moving the
        ' same entry.
        Me.btnMoveDimensionDown.Select()
    End Sub

    Private Sub btnMoveDimensionDown_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDown.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionDown, BExAddInTexts.MoveTheSelectedDisplayedDimensionDown)
    End Sub

    Private Sub btnMoveDimensionLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionLeft.Click
        ' Left removes the selected rows from the selected list and appends them at the bottom of
        ' the available list; Right does the reverse.
        HelperListView.MoveItemSourceToTarget(Me.ltvSelectedDimensions, Me.ltvAvailableDimensions, HelperListView.ListViewPosition.bottom)
        Me.btnMoveDimensionLeft.Select()
    End Sub

    Private Sub btnMoveDimensionLeft_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionLeft.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionLeft, BExAddInTexts.RemoveSelectedDimensionsFromTheDisplayedDimensions)
    End Sub

    Private Sub btnMoveDimensionRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionRight.Click

        HelperListView.MoveItemSourceToTarget(Me.ltvAvailableDimensions, Me.ltvSelectedDimensions, HelperListView.ListViewPosition.bottom)
        Me.btnMoveDimensionRight.Select()
    End Sub

    Private Sub btnMoveDimensionRight_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionRight.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionRight, BExAddInTexts.AddTheSelectedDimensionsToTheDisplayedDimensions)
    End Sub

    Private Sub btnMoveDimensionUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUp.Click

        HelperListView.MoveSelectedEntryUp(Me.ltvSelectedDimensions)
        Me.btnMoveDimensionUp.Select()
    End Sub

    Private Sub btnMoveDimensionUp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUp.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionUp, BExAddInTexts.MoveTheSelectedDisplayedDimensionUp)
    End Sub

    Private Sub btnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOkay.Click

        ' The tab is remembered before validation, so even a refused OK changes where the next
        ' dialog opens.
        BExItemFilterProperties.psDefaultTabName = Me.tabCtrlProperties.SelectedTab.Name

        '*************************************************************************************
        '-- construct BExParameter and process command
        '*************************************************************************************
        Dim lParameter As New BExParameter()
        ' CMD comes first and GetProperties adds the rest to the same parameter. That parameter is
        ' both the command sent to the application and the input to IsAddressOccupied.
        lParameter.Add("CMD", 0, "SET_PROPERTIES")
        Me.GetProperties(lParameter)

        If Me.IsAddressOccupied(lParameter) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Else
            ' On success the form is hidden rather than closed. When the cell is occupied, the
            ' form stays open with the user's edits so that another cell can be chosen.
            Me.pItem.Application.Process(lParameter)
            Me.Hide()
        End If

    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.Click
        Me.ProcessTechnicalNames()
    End Sub

    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover

        If BExConnect.DisplayTechnicalNames Then
            Me.ttpFilterProperty.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
        Else
            Me.ttpFilterProperty.SetToolTip(Me.btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
        End If

    End Sub

    ''' <summary>
    ''' Opens the workbook properties form without waiting. Any failure is rethrown wrapped in a new
    ''' exception with the message CriticalProgramError, keeping the original as the inner
    ''' exception.
    ''' </summary>
    Private Sub cmdInvokeWBProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '*************************************************************************************
        '-- try to load and show workbook properties
        '*************************************************************************************
        Try

            Dim lForm As New BExWBProperties(Me.pItem.Application)
            lForm.Show()

        Catch ex As Exception

            Throw New Exception("CriticalProgramError", ex)

        End Try

    End Sub

    Private Sub drdnPresentationStyle_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnPresentation.MouseHover
        ' Skipped when nothing is selected, which is the case when SetTooltips runs during Init,
        ' so an empty tooltip is never set.
        If drdnPresentation.Text = "" Then
            Exit Sub
        End If
        Me.ttpFilterProperty.SetToolTip(Me.drdnPresentation, Me.drdnPresentation.Text)
    End Sub

    Private Sub lblDataProviderInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDataProviderInfo.TextChanged

        ' An info text from the data-provider control replaces the dimensions panel, and an empty
        ' text shows the panel again.
        If Me.lblDataProviderInfo.Text = "" Then
            Me.lblDataProviderInfo.Visible = False
            Me.pnlDimensions.Visible = True
        Else
            Me.lblDataProviderInfo.Visible = True
            Me.pnlDimensions.Visible = False
        End If

        ' The Dimensions tab is removed only when there is no info text, a request exists and that
        ' request has no dimensions. Nothing here adds the tab back, so it stays gone for this
        ' form instance even if a later provider has dimensions.
        If Me.lblDataProviderInfo.Text = "" AndAlso Not Me.pDataProviderDisplay.DataProviderRequest Is Nothing AndAlso Not Me.pDataProviderDisplay.DataProviderRequest.Dimensions.Count > 0 Then
            Me.tabCtrlProperties.TabPages.Remove(Me.tabDimensions)
        End If

    End Sub

    Private Sub ltv_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ltvSelectedDimensions.ItemDrag, ltvAvailableDimensions.ItemDrag
        If Not TypeOf sender Is System.Windows.Forms.ListView Then
            Exit Sub
        End If

        Dim lListView As System.Windows.Forms.ListView = CType(sender, System.Windows.Forms.ListView)
        If lListView Is Nothing Then
            Exit Sub
        End If

        ' The array is sized to the selection. Each entry is a fresh ListViewItem copying column
        ' 0, column 1 and the Tag, because a ListViewItem cannot belong to two list views when it
        ' is added to the target on drop.
        Dim lData(lListView.SelectedItems.Count - 1) As System.Windows.Forms.ListViewItem
        For i As Integer = 0 To lListView.SelectedItems.Count - 1 Step 1

            ' Records the source list name for ltv_DragDrop. It is the same for every item of one
            ' drag.
            pSender = lListView.SelectedItems(i).ListView.Name
            ' fill lData with selected items
            Dim ltaginfo As New ListViewItem(New String() {lListView.SelectedItems(i).SubItems(0).Text})
            Dim litem1 As New ListViewItem.ListViewSubItem
            litem1.Text() = lListView.SelectedItems(i).SubItems(1).Text
            ltaginfo.SubItems.Add(litem1)
            ltaginfo.Tag = lListView.SelectedItems(i).Tag
            lData(i) = ltaginfo
            i += 1
        Next
        ' The array is stored under the format name that ltv_DragEnter checks and ltv_DragDrop
        ' reads. Only a Move effect is offered.
        lListView.DoDragDrop(New DataObject("System.Windows.Forms.ListViewItem()", lData), DragDropEffects.Move)

    End Sub


    Private Sub ltv_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ltvSelectedDimensions.DragDrop, ltvAvailableDimensions.DragDrop
        If Not TypeOf sender Is System.Windows.Forms.ListView Then
            Exit Sub
        End If

        Dim lListView As System.Windows.Forms.ListView = CType(sender, System.Windows.Forms.ListView)
        If lListView Is Nothing Then
            Exit Sub
        End If

        Dim dragobj As System.Windows.Forms.ListViewItem() = CType(e.Data.GetData("System.Windows.Forms.ListViewItem()"), System.Windows.Forms.ListViewItem())
        Dim c As Integer = 0
        For Each item As ListViewItem In dragobj
            ' Dropping onto the list the drag came from does nothing, so ordering within a list is
            ' done with the up and down buttons instead.
            If pSender <> lListView.Name Then
                lListView.Items.Add(dragobj(c))

                ' For each copy added to the target, the first selected row of the other list is
                ' removed. The source selection at drop time must therefore still match the
                ' dragged rows.
                If sender Is Me.ltvAvailableDimensions Then
                    Me.ltvSelectedDimensions.Items.Remove(Me.ltvSelectedDimensions.SelectedItems(0))
                Else
                    Me.ltvAvailableDimensions.Items.Remove(Me.ltvAvailableDimensions.SelectedItems(0))
                End If

            End If
            c = c + 1
        Next
    End Sub

    Private Sub ltv_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ltvSelectedDimensions.DragEnter, ltvAvailableDimensions.DragEnter
        ' Only data carrying a ListViewItem array under that format is accepted; anything else
        ' shows the no-drop cursor.
        If (e.Data.GetDataPresent("System.Windows.Forms.ListViewItem()")) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' A double click moves the selected rows across, the same as the Right and Left buttons, but
    ''' focus stays on the list.
    ''' </summary>
    Private Sub ltvAvailableDimensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.DoubleClick
        HelperListView.MoveItemSourceToTarget(Me.ltvAvailableDimensions, Me.ltvSelectedDimensions, HelperListView.ListViewPosition.bottom)
    End Sub

    Private Sub ltvSelectedDimensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.DoubleClick
        HelperListView.MoveItemSourceToTarget(Me.ltvSelectedDimensions, Me.ltvAvailableDimensions, HelperListView.ListViewPosition.bottom)
    End Sub

    Private Sub pcbMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' These MouseUp handlers repeat the button actions and react only to the left mouse
        ' button; any other button returns at once.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        HelperListView.MoveSelectedEntryDown(Me.ltvSelectedDimensions)
    End Sub

    Private Sub pcbMoveLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        HelperListView.MoveItemSourceToTarget(Me.ltvSelectedDimensions, Me.ltvAvailableDimensions, HelperListView.ListViewPosition.bottom)
    End Sub

    Private Sub pcbMoveRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        HelperListView.MoveItemSourceToTarget(Me.ltvAvailableDimensions, Me.ltvSelectedDimensions, HelperListView.ListViewPosition.bottom)
    End Sub

    Private Sub pcbMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        HelperListView.MoveSelectedEntryUp(Me.ltvSelectedDimensions)

    End Sub


    Private Sub pcbTechnicalNames_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        ProcessTechnicalNames()

    End Sub

    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged

        ' A new data provider updates the info label, which shows or hides the panel and may
        ' remove the Dimensions tab. The lists are then reloaded with no selection, so previously
        ' chosen dimensions are cleared.
        Me.lblDataProviderInfo.Text = Me.pDataProviderDisplay.DataProviderInfo

        Dim lRequest As BExRequest = Me.pDataProviderDisplay.DataProviderRequest
        SetDimensions(lRequest)

    End Sub

    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered

        ' OK is enabled only while the range control reports a correct range.
        Me.btnOkay.Enabled = iCorrect
    End Sub


    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.tbxItemName, Me.tbxItemName.Text)
    End Sub

    Private Sub btnMoveDimensionUpTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUpTotal.Click
        ' Moves the selected entry to the very top or bottom of the selected list in one step.
        HelperListView.MoveSelectedEntryToTop(Me.ltvSelectedDimensions)
        Me.btnMoveDimensionUpTotal.Select()
    End Sub

    Private Sub btnMoveDimensionDownTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDownTotal.Click
        HelperListView.MoveSelectedEntryToBottom(Me.ltvSelectedDimensions)
        Me.btnMoveDimensionDownTotal.Select()
    End Sub

    Private Sub btnMoveDimensionDownTotal_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionUpTotal.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionDownTotal, BExAddInTexts.MoveTheSelectedDisplayedDimensionDown)
    End Sub

    Private Sub btnMoveDimensionUpTotal_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDimensionDownTotal.MouseHover
        Me.ttpFilterProperty.SetToolTip(Me.btnMoveDimensionUpTotal, BExAddInTexts.MoveTheSelectedDisplayedDimensionUp)
    End Sub
#Region "Focus handling for ListViews"
    '*************************************************************************************
    '-- FOCUS-HANDLING: define new focus path for the dimension lists
    '*************************************************************************************
    Private Sub ltvAvailableDimensions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.GotFocus

        ' While a list has focus, Enter triggers that list's move button instead of OK; LostFocus
        ' makes OK the AcceptButton again.
        Me.AcceptButton = Me.btnMoveDimensionRight

        If Me.ltvAvailableDimensions.SelectedItems.Count > 0 Then
            Me.ltvAvailableDimensions.SelectedItems(0).Focused = True
        Else
            ' With nothing selected, the first row is selected and focused so that Enter has a row
            ' to move. An empty list is left alone.
            If Me.ltvAvailableDimensions.Items.Count > 0 Then
                Me.ltvAvailableDimensions.Items(0).Selected = True
                Me.ltvAvailableDimensions.SelectedItems(0).Focused = True
            End If
        End If
    End Sub

    Private Sub ltvAvailableDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvAvailableDimensions.LostFocus

        Me.AcceptButton = Me.btnOkay
    End Sub

    Private Sub ltvSelectedDimensions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.GotFocus

        ' Same scheme for the selected list, where Enter moves the focused rows back to the
        ' available list.
        Me.AcceptButton = Me.btnMoveDimensionLeft

        If Me.ltvSelectedDimensions.SelectedItems.Count > 0 Then
            Me.ltvSelectedDimensions.SelectedItems(0).Focused = True
        Else
            If Me.ltvSelectedDimensions.Items.Count > 0 Then
                Me.ltvSelectedDimensions.Items(0).Selected = True
                Me.ltvSelectedDimensions.SelectedItems(0).Focused = True
            End If
        End If
    End Sub

    Private Sub ltvSelectedDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ltvSelectedDimensions.LostFocus

        Me.AcceptButton = Me.btnOkay
    End Sub
#End Region

End Class
