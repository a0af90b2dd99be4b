' Edits the settings of a radio-button item in a dialog. The Friend constructor serializes the
' item and loads its values into the controls and the embedded data provider, range and target
' data provider displays. When OK is clicked, GetProperties collects the controls back into a
' BExParameter that starts with CMD SET_PROPERTIES. Unless the chosen cell is already occupied,
' that parameter goes to the item's application. The two display checkboxes resize the range shown
' in the range display. The shared tab name carries the last selected tab from one dialog to the
' next.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication.BExURLServices
Imports dramevel.bi.et.common

<CLSCompliant(False)> Public Class BExItemRadioProperties

#Region "Members"

    ''' <summary>
    ''' Shared by every instance of the dialog. btnOkay_Click stores the selected tab's name here
    ''' and SetSelectedTabstrip reads it when the next dialog opens. While it is still Nothing it
    ''' compares equal to "" in VB, so the first tab is selected.
    ''' </summary>
    Private Shared psDefaultTabName As String

    ''' <summary>
    ''' Item being edited, assigned once by the Friend constructor. The range, occupation check and
    ''' helper calls all read it.
    ''' </summary>
    Private pItem As BExItemRadio

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs Init before pItem is assigned, so none of the Init methods may touch pItem.
    ''' </summary>
    Private Sub New()
        'Dieser Aufruf ist fü den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Init

        Init()
    End Sub

    Friend Sub New(iItem As BExItemRadio)
        Me.New()

        pItem = iItem
        ' Must follow the assignment, because SetDimension and the helper calls reach the item
        ' through pItem.
        SetProperties(pItem)
    End Sub

#End Region

#Region "Methods"

    Private Sub ApplyPropterties()
    End Sub


    ''' <summary>
    ''' The three sub-displays write their entries first, and RANGE among them is what
    ''' IsAddressOccupied reads later. DIMENSION and READ_MODE are only added when their list has a
    ''' data source and a selection. When no radio button is checked, TEXTTYPE falls back to DEFAULT
    ''' and PRESENTATION to TEXT.
    ''' </summary>
    Private Sub GetProperties(iParameter As BExParameter)
        pDataProviderDisplay.GetProperties(iParameter)
        pRangeDisplay.GetProperties(iParameter)
        pTargetDataProviderDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", , tbxItemName.Text)
        If drdnDimension.DataSource IsNot Nothing AndAlso
                drdnDimension.SelectedValue IsNot Nothing Then
            ' The dimension list's selected value is a BExDimension object, and only its
            ' InfoObject is sent.
            iParameter.Add("DIMENSION", , CType(drdnDimension.SelectedValue, BExDimension).InfoObject)
        End If

        If drdnReadMode.DataSource IsNot Nothing AndAlso
            drdnReadMode.SelectedValue IsNot Nothing Then
            ' Posted and Masterdata are mapped explicitly, and any other value, Dimension
            ' included, is sent as the dimension table text.
            Select Case CType(drdnReadMode.SelectedValue, BExDimension.BExDimensionReadMode)
                Case BExDimension.BExDimensionReadMode.Posted
                    iParameter.Add("READ_MODE", , "Posted values (Q)")
                Case BExDimension.BExDimensionReadMode.Masterdata
                    iParameter.Add("READ_MODE", , "Masterdata table (M)")
                Case Else
                    iParameter.Add("READ_MODE", , "Dimension table (D)")
            End Select
        End If

        If rbDefault.Checked Then
            iParameter.Add("TEXTTYPE", , "DEFAULT")
        ElseIf rbShort.Checked Then
            iParameter.Add("TEXTTYPE", , "SHORT")
        ElseIf rbMiddle.Checked Then
            iParameter.Add("TEXTTYPE", , "MIDDLE")
        ElseIf rbLong.Checked Then
            iParameter.Add("TEXTTYPE", , "LONG")
        Else
            iParameter.Add("TEXTTYPE", , "DEFAULT")
        End If

        ' Flags use "X" for checked and an empty string for unchecked.
        iParameter.Add("DISPLAY_ALL", , IIf(cbxDisplayAll.Checked, "X", ""))
        iParameter.Add("DISPLAY_LABEL", , IIf(cbxDisplayLabel.Checked, "X", ""))
        iParameter.Add("DISPLAY_STYLE", , IIf(cbxDisplayStyle.Checked, "X", ""))

        If rbKey.Checked Then
            iParameter.Add("PRESENTATION", , "KEY")
        ElseIf rbText.Checked Then
            iParameter.Add("PRESENTATION", , "TEXT")
        ElseIf rbKeyText.Checked Then
            iParameter.Add("PRESENTATION", , "KEY_TEXT")
        ElseIf rbTextKey.Checked Then
            iParameter.Add("PRESENTATION", , "TEXT_KEY")
        Else
            iParameter.Add("PRESENTATION", , "TEXT")
        End If

        iParameter.Add("MAX_DISPLAY_VALUE", , nupDisplayValues.Value)
        ' AUTOFIT is added as a bare key without a value.
        iParameter.Add("AUTOFIT")

    End Sub

    ''' <summary>
    ''' The item's serialized form is copied into a BExParameter, and each sub-display receives its
    ''' part of that definition. Both checkbox handlers are detached while the stored values are
    ''' loaded. Otherwise setting Checked would call SetRange and resize the range that was just
    ''' read from the item.
    ''' </summary>
    Private Sub SetProperties(iItem As BExExcelItem)

        Dim lItemDef As BExParameter

        lItemDef = BExExcelItem.CopyTo(iItem.Serialize)

        pDataProviderDisplay.SetProperties(iItem.Application, lItemDef.Item("DATA_PROVIDER"))
        pRangeDisplay.SetProperties(iItem, lItemDef)
        pTargetDataProviderDisplay.SetProperties(iItem)

        RemoveHandler cbxDisplayLabel.CheckedChanged, AddressOf cbxDisplayLabel_CheckedChanged
        RemoveHandler cbxDisplayStyle.CheckedChanged, AddressOf cbxDisplayStyle_CheckedChanged
        Try
            ' The parameter is typed as BExExcelItem, so the cast is needed for the radio-specific
            ' properties. If the cast or any setter throws, the remaining controls keep their
            ' designer values.
            With CType(iItem, BExItemRadio)
                'Tbx and lbl
                tbxItemName.Text = .Name

                'Dimensions
                SetDimension(.BExDimension)

                SetReadMode(.ReadMode)


                'Text Type
                SetTextType(.TextType)

                cbxDisplayAll.Checked = .DisplayAll
                cbxDisplayLabel.Checked = .DisplayLabel
                ' The DisplayHorizontal value drives the display style checkbox.
                cbxDisplayStyle.Checked = .DisplayHorizontal

                'Presentation
                SetPresentation(.Presentation)


                'Max number of display values
                nupDisplayValues.Value = .NumberOfDisplayedValues
            End With

        Catch ex As Exception
            'Darf nicht passieren
        End Try
        ' These come after the Try block, so the handlers are reattached even when loading fails.
        AddHandler cbxDisplayLabel.CheckedChanged, AddressOf cbxDisplayLabel_CheckedChanged
        AddHandler cbxDisplayStyle.CheckedChanged, AddressOf cbxDisplayStyle_CheckedChanged

    End Sub
    ''' <summary>
    ''' SetSelectedTabstrip runs last, after all tab texts are set.
    ''' </summary>
    Private Sub Init()
        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
        SetSelectedTabstrip()
    End Sub

    Private Sub InitAccessibility()
    End Sub

    Private Sub InitHelpInfo()
        ' The help URL comes from the communication services, so help is only wired up while
        ' connected.
        If Communication.CommunicationFactory.Connected Then
            hlpRadio.HelpNamespace =
                Communication.BExURLServices.GetDocuUrl(Communication.BExURLServices.BExTopic.DisplayProperties)
            hlpRadio.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitIcons()
        Dim lResource As System.Resources.ResourceManager

        lResource = New System.Resources.ResourceManager(GetType(BExItemMessageListProperties))
        Me.Icon = CType(lResource.GetObject("$this.Icon"), System.Drawing.Icon)


        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450
    End Sub
    Private Sub InitTexts()
        Me.Text = BExAddInTexts.RadioButtonGroupProperties

        lblItemName.Text = BExAddInTexts.RadioButtonGroupName
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        tabGeneral.Text = BExAddInTexts.General
        tabDimension.Text = BExAddInTexts.Dimensions
        tabTargetDP.Text = BExAddInTexts.TargetDataProvider

        'tab General
        cbxDisplayLabel.Text = BExAddInTexts.DisplayLabel
        cbxDisplayStyle.Text = BExAddInTexts.DisplayDimensionsHorizontally

        'tab Dimension
        lblDimension.Text = BExAddInTexts.Dimension
        lblReadMode.Text = BExAddInTexts.ReadMode

        'Texttype
        gbxTextType.Text = BExAddInTexts.TextType
        rbDefault.Text = BExAddInTexts.Default
        rbLong.Text = BExAddInTexts.LongText
        rbShort.Text = BExAddInTexts.ShortText
        rbMiddle.Text = BExAddInTexts.MiddleText

        'Presentation
        gbxPresentation.Text = BExAddInTexts.Display
        rbKey.Text = BExAddInTexts.Key
        rbText.Text = BExAddInTexts.Text
        rbKeyText.Text = BExAddInTexts.KeyAndText
        rbTextKey.Text = BExAddInTexts.TextAndKey

        lblMaxDisplayValue.Text = BExAddInTexts.MaximumNumberOfDisplayedValues
    End Sub

    ''' <summary>
    ''' Resolves the RANGE entry written by the range display into a range in the item's workbook
    ''' and worksheet. Returns the Boolean that pItem.Application gives for that range and this
    ''' item. A True result stops btnOkay_Click before anything is processed.
    ''' </summary>
    Private Function IsAddressOccupied(iParameter As BExParameter) As Boolean
        Dim lRange As Object

        lRange = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter.Item("RANGE"))

        Return pItem.Application(lRange, pItem)
    End Function

    ''' <summary>
    ''' SetTooltips runs before the technical names are applied to the data provider display and the
    ''' dimension list.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        SetTooltips()
        BExFilterItemsPropHelper.SetTechnicalNames(pItem, pDataProviderDisplay, drdnDimension, lblDataProviderInfo.Text)
    End Sub

    ''' <summary>
    ''' The loop does not stop at the first match. If no tab carries the stored name, the designer's
    ''' selected tab stays.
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

    Private Sub SetTooltips()
        ' The hover handlers ignore sender and e, so calling them directly with Nothing just
        ' refreshes the tooltips.
        btnTechnicalNames_MouseHover(Me, Nothing)
        drdnDimension_MouseHover(Me, Nothing)
        drdnReadMode_MouseHover(Me, Nothing)
        tbxItemName_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows or hides every control that needs a usable data provider. Only
    ''' lblDataProviderInfo_TextChanged calls it.
    ''' </summary>
    Private Sub SetVisibility(iVisible As Boolean)
        lblDimension.Visible = iVisible
        drdnDimension.Visible = iVisible
        lblReadMode.Visible = iVisible
        drdnReadMode.Visible = iVisible
        gbxPresentation.Visible = iVisible
        gbxTextType.Visible = iVisible
        lblMaxDisplayValue.Visible = iVisible
        nupDisplayValues.Visible = iVisible
    End Sub

    ''' <summary>
    ''' With iStyleChanged True the size is set absolutely, and with False the label toggle adds or
    ''' removes one row. Example for B2:D5 (3 columns, 4 rows): turning the label on gives B2:D6,
    ''' and turning it off gives B2:D4. Switching to vertical with the label on gives 1 column and 2
    ''' rows, B2:B3. Switching to horizontal keeps 3 columns, giving B2:D3.
    ''' </summary>
    Private Sub SetRange(Optional iStyleChanged As Boolean = False)
        Dim lRange As Object
        Dim lRowCount As Integer, lColumnCount As Integer
        Dim lColumn1 As Integer, lColumn2 As Integer
        Dim lRow1 As Integer, lRow2 As Integer


        ' The range text is trimmed before Excel parses it.
        lRange = pItem.Worksheet.Range(Trim(pRangeDisplay.Range))
        lRowCount = lRange.Rows.Count
        lColumnCount = lRange.Columns.Count

        If Not cbxDisplayStyle.Checked Then
            'Vertikal
            If iStyleChanged Then lColumnCount = 1
        Else
            'Horizontal
        End If

        If cbxDisplayLabel.Checked Then
            'Labeltext
            If iStyleChanged Then
                lRowCount = 2
            Else
                lRowCount += 1
            End If
        Else
            'ohne Labeltext
            If iStyleChanged Then
                lRowCount = 1
            Else
                lRowCount -= 1
            End If
        End If

        lColumn1 = lRange.Column
        lColumn2 = lColumn1 + lColumnCount - 1
        ' Keeps at least one column. Rows are clamped the same way below.
        If lColumn2 < lColumn1 Then
            lColumn2 = lColumn1
        End If

        lRow1 = lRange.Row
        ' Turning the label off on a single-row range such as B2 gives a row count of 0, so lRow2
        ' becomes 1 and is raised back to 2.
        lRow2 = lRow1 + lRowCount - 1
        If lRow2 < lRow1 Then
            lRow2 = lRow1
        End If
        lRange = BExRange.GetRange(pItem.Application.Workbook.Name, pItem.WorksheetName, lColumn1, lColumn2, lRow1, lRow2)

        ' RangeEntered is detached while the address is written, so this programmatic change
        ' cannot run pRangeDisplay_RangeEntered and change btnOkay.Enabled.
        RemoveHandler pRangeDisplay.RangeEntered, AddressOf Me.pRangeDisplay_RangeEntered
        pRangeDisplay.Range = lRange.Address
        AddHandler pRangeDisplay.RangeEntered, AddressOf Me.pRangeDisplay_RangeEntered
    End Sub

    ''' <summary>
    ''' Called with Nothing after the data provider changes, so no dimension is preselected.
    ''' Afterwards drdnDimension_DataChanged enables or disables the dimension tab to match the
    ''' refilled list.
    ''' </summary>
    Private Sub SetDimension(Optional iDimension As BExDimension = Nothing)
        BExFilterItemsPropHelper.FillDataTableWithDimensions(pItem, pDataProviderDisplay, iDimension, drdnDimension, lblDataProviderInfo.Text)

        drdnDimension_DataChanged()
    End Sub

    ''' <summary>
    ''' A value outside the four cases leaves the radio buttons as they are.
    ''' </summary>
    Private Sub SetPresentation(Optional iPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.Text)
        Select Case iPresentation
            Case BExDimension.BExDimensionPresentation.Key
                rbKey.Checked = True
            Case BExDimension.BExDimensionPresentation.Text
                rbText.Checked = True
            Case BExDimension.BExDimensionPresentation.KeyText
                rbKeyText.Checked = True
            Case BExDimension.BExDimensionPresentation.TextKey
                rbTextKey.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the key/text table on each call with three rows in a fixed order: Posted,
    ''' Masterdata, Dimension. GetProperties turns the selected key back into the matching READ_MODE
    ''' text.
    ''' </summary>
    Private Sub SetReadMode(Optional iReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.Dimension)
        Dim lTable As DataTable
        Dim lRow As DataRow

        lTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimension.BExDimensionReadMode), GetType(String), drdnReadMode)

        lRow = lTable.NewRow
        lRow("Key") = BExDimension.BExDimensionReadMode.Posted
        lRow("Text") = BExAddInTexts.PostedValues
        lTable.Rows.Add(lRow)

        lRow = lTable.NewRow
        lRow("Key") = BExDimension.BExDimensionReadMode.Masterdata
        lRow("Text") = BExAddInTexts.Masterdata
        lTable.Rows.Add(lRow)

        lRow = lTable.NewRow
        lRow("Key") = BExDimension.BExDimensionReadMode.Dimension
        lRow("Text") = BExAddInTexts.DimensionTable
        lTable.Rows.Add(lRow)

        ' Under Mono the new rows leave the list without a selection, so the value is set each
        ' time. An enum column keeps its values as Integer under Mono, so it is looked up as one.
        drdnReadMode.SelectedValue = CInt(iReadMode)


    End Sub

    ''' <summary>
    ''' TextType_NotSet selects the Default button, and GetProperties writes DEFAULT for it, so an
    ''' unset text type survives a round trip.
    ''' </summary>
    Private Sub SetTextType(Optional iTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.TextType_NotSet)
        Select Case iTextType
            Case BExDimension.BExDimensionTextType.TextType_NotSet
                rbDefault.Checked = True
            Case BExDimension.BExDimensionTextType.Short
                rbShort.Checked = True
            Case BExDimension.BExDimensionTextType.Middle
                rbMiddle.Checked = True
            Case BExDimension.BExDimensionTextType.Long
                rbLong.Checked = True
        End Select

    End Sub

#End Region

#Region "Eventhandling"

#Region "Buttons"
    Private Sub btnOkay_Click(sender As Object, e As EventArgs) Handles btnOkay.Click

        Dim lParameter As BExParameter

        ' The tab name is saved before the occupation check, so it is remembered even when the
        ' dialog stays open.
        psDefaultTabName = tabCtrlProperties.SelectedTab.Name

        lParameter = New BExParameter
        lParameter.Add("CMD", , "SET_PROPERTIES")


        GetProperties(lParameter)

        ' On an occupied cell the message is shown and the dialog stays open so another range can
        ' be chosen.
        If IsAddressOccupied(lParameter) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)

            Exit Sub
        End If

        Try
            ' The dialog only closes after Process returns. A lost connection closes it and shows
            ' the server error. Any other exception closes it and is rethrown wrapped with the
            ' message "CriticalProgramError".
            pItem.Application.Process(lParameter)

            Me.Close()
        Catch ex As BExApplication.BExConnectionLostException
            Me.Close()
            BExTools.ShowServerErrorBox(ex)
        Catch ex As Exception
            'Fängt BExExceptions und alle Unbekannten ab und gibt generische Meldung aus und beendet
            Me.Close()
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    Private Sub btnTechnicalNames_Click(sender As Object, e As EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    Private Sub btnTechnicalNames_MouseHover(sender As Object, e As EventArgs) Handles btnTechnicalNames.MouseHover
        ' The tooltip and accessible name describe what a click would do next: hide the technical
        ' names while they are shown, and show them otherwise.
        If BExConnect.DisplayTechnicalNames Then
            ttpRadioProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)

            btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            ttpRadioProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)

            btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub
#End Region

#Region "Controls"

    Private Sub cbxDisplayStyle_CheckedChanged(sender As Object, e As EventArgs) Handles cbxDisplayStyle.CheckedChanged
        ' A display style change resizes the range to absolute sizes.
        SetRange(True)
    End Sub

    Private Sub cbxDisplayLabel_CheckedChanged(sender As Object, e As EventArgs) Handles cbxDisplayLabel.CheckedChanged
        ' A label change resizes the range relative to its current size.
        SetRange()
    End Sub
    ''' <summary>
    ''' Called from SetDimension rather than as an event handler. The dimension tab is disabled when
    ''' the list has no data source or its table has no rows.
    ''' </summary>
    Private Sub drdnDimension_DataChanged()
        Dim lTable As DataTable = Nothing

        If drdnDimension.DataSource IsNot Nothing Then
            lTable = CType(drdnDimension.DataSource, DataTable)
        End If
        ' AndAlso short-circuits, so lTable is never read while the data source is Nothing.
        If Not (drdnDimension.DataSource IsNot Nothing AndAlso lTable.Rows.Count > 0) Then
            tabDimension.Enabled = False
        Else
            tabDimension.Enabled = True
        End If

    End Sub

    Private Sub drdnDimension_MouseHover(sender As Object, e As EventArgs) Handles drdnDimension.MouseHover
        ' An empty text leaves any earlier tooltip in place.
        If CStr(drdnDimension.Text) <> "" Then
            ttpRadioProperty.SetToolTip(drdnDimension, drdnDimension.Text)
        End If
    End Sub

    Private Sub drdnDimension_SelectedValueChanged(sender As Object, e As EventArgs) Handles drdnDimension.SelectedValueChanged
        BExFilterItemsPropHelper.SelectedDimensionChanged(pItem, drdnDimension, pTargetDataProviderDisplay)
    End Sub

    Private Sub drdnDimension_DropDown(sender As Object, e As EventArgs) Handles drdnDimension.DropDown
        BExFilterItemsPropHelper.DoDropDown(drdnDimension)
    End Sub

    Private Sub drdnReadMode_MouseHover(sender As Object, e As EventArgs) Handles drdnReadMode.MouseHover
        If CStr(drdnReadMode.Text) <> "" Then
            ttpRadioProperty.SetToolTip(drdnReadMode, drdnReadMode.Text)
        End If
    End Sub

#Region "Workarounds"

    Private Sub cmdInvokeWBProperties_Click(sender As System.Object, e As System.EventArgs)
        Dim frmBExWBProperties As BExWBProperties

        Try
            frmBExWBProperties = New BExWBProperties(pItem.Application)

            frmBExWBProperties.Show()
        Catch ex As Exception
            Throw New Exception("CriticalProgramError", ex)
        End Try
    End Sub

    ''' <summary>
    ''' While the info label has text, it is shown and the dimension settings are hidden. An empty
    ''' text reverses this.
    ''' </summary>
    Private Sub lblDataProviderInfo_TextChanged(sender As Object, e As EventArgs) Handles lblDataProviderInfo.TextChanged
        If Me.lblDataProviderInfo.Text = "" Then
            lblDataProviderInfo.Visible = False
            SetVisibility(True)
        Else
            lblDataProviderInfo.Visible = True
            SetVisibility(False)
        End If
    End Sub

    Private Sub pcbTechnicalNames_MouseUp(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            btnTechnicalNames_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Refills the dimension list without a preselection, then reloads the target data provider
    ''' display for the item.
    ''' </summary>
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        SetDimension()
        Me.pTargetDataProviderDisplay.SetProperties(pItem)
    End Sub

    Private Sub pRangeDisplay_RangeEntered(iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        ' The OK button is enabled only while the range display reports a correct range.
        btnOkay.Enabled = iCorrect
    End Sub

    Private Sub tbxItemName_MouseHover(sender As Object, e As EventArgs) Handles tbxItemName.MouseHover
        ' Unlike the list tooltips, this one is set even when the name is empty.
        ttpRadioProperty.SetToolTip(tbxItemName, tbxItemName.Text)
    End Sub

#End Region

#End Region

#End Region

End Class
