' Edits the settings of a checkbox group item in a dialog and sends them back to the item's
' application as one parameter set. The Friend constructor builds the controls, then loads the
' item's serialized parameters and properties into the data provider, range and target data
' provider displays and into the form's own controls. On OK, GetProperties collects every setting
' into a BExParameter tagged with CMD SET_PROPERTIES, the target range is checked for another
' item, and the set is passed to the application's Process. The label and display style checkboxes
' resize the range in the range display, and a change of data provider refills the dimension list.
' The shared tab name carries the last selected tab from one dialog to the next.
#Region " Option Statements "

Option Explicit On
Option Strict Off

#End Region

#Region " Imports Statements "

Imports System

Imports Microsoft.Win32

Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.Communication.BExURLServices
Imports dramevel.bi.et.common

#End Region

#Region " Diverse "
<System.CLSCompliant(False)> Partial Public Class BExItemCheckboxProperties
    Inherits System.Windows.Forms.Form

#Region " Constants "

    ''' <summary>
    ''' Shared by all instances. OK stores the selected tab's name here, and Init reads it back so
    ''' the next dialog opens on that tab. Until OK is first pressed it is Nothing, which VB string
    ''' comparison treats as equal to "", so the first tab is shown.
    ''' </summary>
    Private Shared psDefaultTabName As String

#End Region

#Region " Parameters "

    ''' <summary>
    ''' The item being edited. It is set once by the Friend constructor and read by the range,
    ''' dimension, occupancy and apply steps.
    ''' </summary>
    Private pItem As BExItemCheckbox

#End Region

#Region " Constructor / Destructor "

    ''' <summary>
    ''' Builds the controls and runs Init before anything else. The Friend constructor chains here
    ''' so that every control exists before SetProperties fills it.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        InitializeComponent()
        ' Init removes the context menu tab first, so a remembered name of that tab later finds no
        ' match.
        Init()

    End Sub

    Friend Sub New(ByVal iItem As BExItemCheckbox)
        Me.New()

        pItem = iItem
        ' Loading happens after pItem is set because the dimension and range steps inside
        ' SetProperties read pItem.
        SetProperties(pItem)

    End Sub

#End Region

#Region " Methods "

    Private Sub ApplyPropterties()

    End Sub

    ''' <summary>
    ''' Writes each setting under its key at index 0, with every value as a string. The three
    ''' sub-displays add their own keys first, and the RANGE key that IsAddressOccupied later reads
    ''' comes from the range display.
    ''' </summary>
    Private Sub GetProperties(ByVal iParameter As BExParameter)
        pDataProviderDisplay.GetProperties(iParameter)
        pRangeDisplay.GetProperties(iParameter)
        pTargetDataProviderDisplay.GetProperties(iParameter)

        iParameter.Add("ITEM_NAME", 0, tbxItemName.Text)

        ' DIMENSION is left out entirely when the list is unbound or nothing is selected, rather
        ' than being sent empty.
        If drdnDimension.DataSource IsNot Nothing AndAlso drdnDimension.SelectedValue IsNot Nothing Then
            iParameter.Add("DIMENSION", 0, (DirectCast(drdnDimension.SelectedValue, BExDimension).InfoObject))
        End If

        If drdnReadMode.DataSource IsNot Nothing AndAlso drdnReadMode.SelectedValue IsNot Nothing Then
            ' Maps the selected enum to the text the application expects. Any value that is not
            ' Posted or Masterdata is sent as the dimension table.
            Select Case CType(drdnReadMode.SelectedValue, BExDimension.BExDimensionReadMode)
                Case BExDimension.BExDimensionReadMode.Posted : iParameter.Add("READ_MODE", 0, "Posted values (Q)")
                Case BExDimension.BExDimensionReadMode.Masterdata : iParameter.Add("READ_MODE", 0, "Masterdata table (M)")
                Case Else : iParameter.Add("READ_MODE", 0, "Dimension table (D)")
            End Select
        End If

        ' If no radio button is checked, DEFAULT is sent, the same value the first branch sends.
        If rbDefault.Checked Then : iParameter.Add("TEXTTYPE", 0, "DEFAULT")
        ElseIf rbShort.Checked Then : iParameter.Add("TEXTTYPE", 0, "SHORT")
        ElseIf rbMiddle.Checked Then : iParameter.Add("TEXTTYPE", 0, "MIDDLE")
        ElseIf rbLong.Checked Then : iParameter.Add("TEXTTYPE", 0, "LONG")
        Else
            iParameter.Add("TEXTTYPE", 0, "DEFAULT")
        End If
        ' The flags are sent as "X" when checked and as an empty string otherwise.
        iParameter.Add("DISPLAY_LABEL", 0, CStr(IIf(cbxDisplayLabel.Checked, "X", "")))
        iParameter.Add("DISPLAY_STYLE", 0, CStr(IIf(cbxDisplayStyle.Checked, "X", "")))

        ' If no presentation button is checked, TEXT is sent.
        If rbKey.Checked Then : iParameter.Add("PRESENTATION", 0, "KEY")
        ElseIf rbText.Checked Then : iParameter.Add("PRESENTATION", 0, "TEXT")
        ElseIf rbKeyText.Checked Then : iParameter.Add("PRESENTATION", 0, "KEY_TEXT")
        ElseIf rbTextKey.Checked Then : iParameter.Add("PRESENTATION", 0, "TEXT_KEY")
        Else
            iParameter.Add("PRESENTATION", 0, "TEXT")
        End If
        ' The spinner's Decimal value is converted to a string, so a value of 5 is sent as "5".
        iParameter.Add("MAX_DISPLAY_VALUE", 0, CStr(nupDisplayValues.Value))

        ' AUTOFIT is sent on every OK, always with an empty value.
        iParameter.Add("AUTOFIT", 0, "")

    End Sub

    ''' <summary>
    ''' Loads the dialog from the item. The serialized parameters give the data provider
    ''' (DATA_PROVIDER at index 0) and the range, and the typed item gives the remaining settings.
    ''' </summary>
    Private Sub SetProperties(ByVal iItem As BExExcelItem)
        Dim lvParameter As BExParameter
        Dim lvItemCheckbox As BExItemCheckbox

        lvParameter = BExExcelItem.CopyTo(iItem.Serialize)

        pDataProviderDisplay.SetProperties(iItem.Application, lvParameter("DATA_PROVIDER", 0))
        pRangeDisplay.SetProperties(iItem, lvParameter)
        pTargetDataProviderDisplay.SetProperties(iItem)

        ' The checkbox handlers are detached while the item's values are loaded. Otherwise setting
        ' Checked would call SetRange and change the range that was just read from the item.
        RemoveHandler cbxDisplayLabel.CheckedChanged, AddressOf Me.cbxDisplayLabel_CheckedChanged
        RemoveHandler cbxDisplayStyle.CheckedChanged, AddressOf Me.cbxDisplayStyle_CheckedChanged
        ' Any exception here, whether from the cast or from one of the setters, is swallowed. The
        ' controls after the failing line then keep their designer defaults.
        Try
            lvItemCheckbox = DirectCast(iItem, BExItemCheckbox)

            tbxItemName.Text = lvItemCheckbox.Name

            SetDimension(lvItemCheckbox.BExDimension)
            SetReadMode(lvItemCheckbox.ReadMode)
            SetTextType(lvItemCheckbox.TextType)
            cbxDisplayLabel.Checked = lvItemCheckbox.DisplayLabel
            cbxDisplayStyle.Checked = lvItemCheckbox.DisplayHorizontal
            SetPresentation(lvItemCheckbox.Presentation)
            ' The NumericUpDown throws on a value outside its Minimum and Maximum, and that
            ' exception ends up in the empty Catch below.
            nupDisplayValues.Value = lvItemCheckbox.NumberOfDisplayedValues
        Catch lvException As System.Exception
        End Try
        ' The handlers are attached again whether or not loading failed.
        AddHandler cbxDisplayLabel.CheckedChanged, AddressOf Me.cbxDisplayLabel_CheckedChanged
        AddHandler cbxDisplayStyle.CheckedChanged, AddressOf Me.cbxDisplayStyle_CheckedChanged
    End Sub

    ''' <summary>
    ''' The help, icons and texts are set up before the remembered tab is selected.
    ''' </summary>
    Private Sub Init()

        tabCtrlProperties.TabPages.Remove(tabContextMenu)

        InitAccessibility()
        InitHelpInfo()
        InitIcons()
        InitTexts()
        SetSelectedTabstrip()

    End Sub

    Private Sub InitAccessibility()
    End Sub

    Private Sub InitHelpInfo()
        ' The help namespace is only set while a connection exists, so offline the dialog has no
        ' help link.
        If CommunicationFactory.Connected Then
            hlpCheckbox.HelpNamespace = BExURLServices.GetDocuUrl(BExTopic.BExProperty, "", Nothing)
            hlpCheckbox.SetHelpNavigator(Me, HelpNavigator.Index)
        End If
    End Sub

    Private Sub InitIcons()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BExItemMessageListProperties))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)

        btnTechnicalNames.ImageList = BExSharedImageList.SmallImageList
        btnTechnicalNames.ImageIndex = 450
    End Sub

    Private Sub InitTexts()
        Me.Text = BExAddInTexts.CheckboxGroupProperties

        lblItemName.Text = BExAddInTexts.CheckboxGroupName
        btnCancel.Text = BExAddInTexts.Cancel
        btnOkay.Text = BExAddInTexts.Ok

        tabGeneral.Text = BExAddInTexts.General
        tabDimension.Text = BExAddInTexts.Dimensions
        tabTargetDP.Text = BExAddInTexts.TargetDataProvider
        tabContextMenu.Text = BExAddInTexts.ContextMenu

        cbxDisplayLabel.Text = BExAddInTexts.DisplayLabel
        cbxDisplayStyle.Text = BExAddInTexts.DisplayDimensionsHorizontally


        lblDimension.Text = BExAddInTexts.Dimension
        lblReadMode.Text = BExAddInTexts.ReadMode

        gbxTextType.Text = BExAddInTexts.TextType
        rbDefault.Text = BExAddInTexts.Default
        rbLong.Text = BExAddInTexts.LongText
        rbShort.Text = BExAddInTexts.ShortText
        rbMiddle.Text = BExAddInTexts.MiddleText

        gbxPresentation.Text = BExAddInTexts.Display
        rbKey.Text = BExAddInTexts.Key
        rbText.Text = BExAddInTexts.Text
        rbKeyText.Text = BExAddInTexts.KeyAndText
        rbTextKey.Text = BExAddInTexts.TextAndKey
        lblMaxDisplayValue.Text = BExAddInTexts.MaximumNumberOfDisplayedValues
    End Sub

    ''' <summary>
    ''' Resolves the RANGE value against the item's workbook and worksheet, then asks the
    ''' application's Item whether that address is occupied, passing pItem along with the range.
    ''' </summary>
    Private Function IsAddressOccupied(ByVal iParameter As BExParameter) As Boolean
        Dim lvRangeAddress As Object

        lvRangeAddress = BExRange.GetRange(pItem.WorkbookName, pItem.WorksheetName, iParameter("RANGE", 0))
        IsAddressOccupied = pItem.Application.Item(lvRangeAddress, pItem)
    End Function

    ''' <summary>
    ''' Refreshes all four tooltips, then hands the data provider display, the dimension list and
    ''' the info label text to the helper that switches technical names.
    ''' </summary>
    Private Sub ProcessTechnicalNames()
        SetTooltips()
        BExFilterItemsPropHelper.SetTechnicalNames(pItem, pDataProviderDisplay, drdnDimension, lblDataProviderInfo.Text)
    End Sub

    ''' <summary>
    ''' Refills the dimension list for the current data provider through the helper. It then calls
    ''' DataChanged because the helper may bind an empty table, and the dimension tab must be
    ''' disabled in that case.
    ''' </summary>
    Private Sub SetDimension(Optional ByVal iDimension As BExDimension = Nothing)

        BExFilterItemsPropHelper.FillDataTableWithDimensions(pItem, pDataProviderDisplay, iDimension, drdnDimension, lblDataProviderInfo.Text)
        drdnDimension_DataChanged()
    End Sub

    ''' <summary>
    ''' A value that matches none of the four cases leaves the radio buttons as they are, and
    ''' GetProperties then sends whichever one is checked.
    ''' </summary>
    Private Sub SetPresentation(Optional ByVal iPresentation As BExDimension.BExDimensionPresentation = BExDimension.BExDimensionPresentation.Text)

        If iPresentation = BExDimension.BExDimensionPresentation.Key Then
            rbKey.Checked = True
        ElseIf iPresentation = BExDimension.BExDimensionPresentation.Text Then
            rbText.Checked = True
        ElseIf iPresentation = BExDimension.BExDimensionPresentation.Key_and_Text Then
            rbKeyText.Checked = True
        ElseIf iPresentation = BExDimension.BExDimensionPresentation.Text_and_Key Then
            rbTextKey.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the three-row key/text table on every call, with the enum as the key and the
    ''' localized label as the text.
    ''' </summary>
    Private Sub SetReadMode(Optional ByVal iReadMode As BExDimension.BExDimensionReadMode = BExDimension.BExDimensionReadMode.Dimension)
        Dim lvDataTable As DataTable
        Dim lvDataRow As DataRow

        lvDataTable = BExFilterItemsPropHelper.CreateKeyTextTable(GetType(BExDimension.BExDimensionReadMode), GetType(String), drdnReadMode)

        'Posted values (Q)
        lvDataRow = lvDataTable.NewRow()
        lvDataRow("Key") = BExDimension.BExDimensionReadMode.Posted
        lvDataRow("Text") = BExAddInTexts.PostedValues
        lvDataTable.Rows.Add(lvDataRow)

        'Masterdata table (M)
        lvDataRow = lvDataTable.NewRow()
        lvDataRow("Key") = BExDimension.BExDimensionReadMode.Masterdata
        lvDataRow("Text") = BExAddInTexts.Masterdata
        lvDataTable.Rows.Add(lvDataRow)

        'Dimension table (D)
        lvDataRow = lvDataTable.NewRow()
        lvDataRow("Key") = BExDimension.BExDimensionReadMode.Dimension
        lvDataRow("Text") = BExAddInTexts.DimensionTable
        lvDataTable.Rows.Add(lvDataRow)

        ' Under Mono the new rows leave the list without a selection, so the value is set each
        ' time. An enum column keeps its values as Integer under Mono, so it is looked up as one.
        drdnReadMode.SelectedValue = CInt(iReadMode)
    End Sub

    ''' <summary>
    ''' If the remembered name matches no tab, for example the removed context menu tab, the
    ''' selection stays at the control's current tab.
    ''' </summary>
    Private Sub SetSelectedTabstrip()
        If BExItemCheckboxProperties.psDefaultTabName <> "" Then
            For Each lvTabPage As TabPage In tabCtrlProperties.TabPages
                If BExItemCheckboxProperties.psDefaultTabName = lvTabPage.Name Then
                    tabCtrlProperties.SelectedTab = lvTabPage
                End If
            Next lvTabPage
        Else
            tabCtrlProperties.SelectedTab = tabCtrlProperties.TabPages(0)
        End If
    End Sub

    ''' <summary>
    ''' A value that matches none of the four cases leaves the radio buttons unchanged.
    ''' </summary>
    Private Sub SetTextType(Optional ByVal iTextType As BExDimension.BExDimensionTextType = BExDimension.BExDimensionTextType.DEFAULT)

        If iTextType = BExDimension.BExDimensionTextType.DEFAULT Then
            rbDefault.Checked = True
        ElseIf iTextType = BExDimension.BExDimensionTextType.SHORT Then
            rbShort.Checked = True
        ElseIf iTextType = BExDimension.BExDimensionTextType.MIDDLE Then
            rbMiddle.Checked = True
        ElseIf iTextType = BExDimension.BExDimensionTextType.LONG Then
            rbLong.Checked = True
        End If
    End Sub

    Private Sub SetTooltips()
        ' Runs the hover handlers directly so that each tooltip reflects the current text and
        ' state without waiting for the mouse.
        btnTechnicalNames_MouseHover(Me, Nothing)
        drdnDimension_MouseHover(Me, Nothing)
        drdnReadMode_MouseHover(Me, Nothing)
        tbxItemName_MouseHover(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows or hides every dimension-related control on the dimension tab together.
    ''' </summary>
    Private Sub SetVisibility(ByVal iVisible As Boolean)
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
    ''' Resizes the range in the range display from its current size. For a label toggle, B2:D4 (3
    ''' rows) becomes B2:D5 when the label is checked and B2:D3 when it is unchecked. For a style
    ''' toggle with horizontal display off, the columns become 1 and the rows become 2 with a label
    ''' or 1 without, so B2:D4 becomes B2:B3.
    ''' </summary>
    Private Sub SetRange(Optional ByVal iStyleChanged As Boolean = False)
        Dim lvRange As Object

        Dim lvNumberOfRows As Integer
        Dim lvNumberOfColumns As Integer

        lvRange = pItem.Worksheet.Range(Trim(pRangeDisplay.Range))
        lvNumberOfRows = lvRange.Rows.Count
        lvNumberOfColumns = lvRange.Columns.Count

        If cbxDisplayStyle.Checked = False Then
            ' With horizontal display checked, a style change keeps the current column count.
            If iStyleChanged = True Then : lvNumberOfColumns = 1
            End If
        End If

        If cbxDisplayLabel.Checked = True Then
            If iStyleChanged = True Then : lvNumberOfRows = 2
            Else
                lvNumberOfRows += 1
            End If
        Else
            If iStyleChanged = True Then : lvNumberOfRows = 1
            Else
                lvNumberOfRows -= 1
            End If
        End If

        Dim lvLeftColumn As Integer
        Dim lvRightColumn As Integer
        Dim lvUpperRow As Integer
        Dim lvLowerRow As Integer

        lvLeftColumn = lvRange.Column
        lvRightColumn = lvLeftColumn + lvNumberOfColumns - 1
        ' The right column is clamped so the range is at least one column wide.
        If lvRightColumn < lvLeftColumn Then : lvRightColumn = lvLeftColumn
        End If

        lvUpperRow = lvRange.Row
        lvLowerRow = lvUpperRow + lvNumberOfRows - 1
        ' The lower row is clamped, so a one-row range with the label removed (1 - 1 = 0 rows)
        ' stays one row.
        If lvLowerRow < lvUpperRow Then : lvLowerRow = lvUpperRow
        End If

        lvRange = BExRange.GetRange(pItem.Application.Workbook.Name, pItem.WorksheetName, lvLeftColumn, lvRightColumn, lvUpperRow, lvLowerRow)

        ' RangeEntered is detached while the range is written, so the programmatic change does not
        ' reach the handler that enables or disables OK.
        RemoveHandler pRangeDisplay.RangeEntered, AddressOf Me.pRangeDisplay_RangeEntered
        pRangeDisplay.Range = lvRange.Address
        AddHandler pRangeDisplay.RangeEntered, AddressOf Me.pRangeDisplay_RangeEntered
    End Sub

#End Region

#Region " Event Handling "

    Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOkay.Click
        Dim lvParameter As BExParameter

        ' The tab name is stored before validation, so it is remembered even when the cell turns
        ' out to be occupied.
        BExItemCheckboxProperties.psDefaultTabName = tabCtrlProperties.SelectedTab.Name

        lvParameter = New BExParameter()
        lvParameter.Add("CMD", 0, "SET_PROPERTIES")

        GetProperties(lvParameter)

        ' If the cell is occupied, a message is shown and the dialog stays open so another range
        ' can be entered.
        If IsAddressOccupied(lvParameter) Then
            MsgBox(BExAddInTexts.TheCellIsAlreadyOccupiedByAnItemChooseADifferentCell, MsgBoxStyle.Information, BExAddInTexts.BusinessExplorer)
        Else
            Try
                pItem.Application.Process(lvParameter)

                Me.Close()

            Catch lvException As BExApplication.BExConnectionLostException
                Me.Close()
                BExTools.ShowServerErrorBox(lvException)

            Catch lvException As Exception
                Me.Close()
                Throw New Exception("CriticalProgramError", lvException)

            End Try
        End If
    End Sub

    Private Sub btnTechnicalNames_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTechnicalNames.Click
        ProcessTechnicalNames()
    End Sub

    Private Sub btnTechnicalNames_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTechnicalNames.MouseHover
        ' The tooltip and the accessible name describe what pressing the button will do, which is
        ' the opposite of the current technical-names state.
        If BExConnect.DisplayTechnicalNames Then
            ttpCheckBoxProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DoNotDisplayTechnicalNames)
            btnTechnicalNames.AccessibleName = BExAddInTexts.DoNotDisplayTechnicalNames
        Else
            ttpCheckBoxProperty.SetToolTip(btnTechnicalNames, BExAddInTexts.DisplayTechnicalNames)
            btnTechnicalNames.AccessibleName = BExAddInTexts.DisplayTechnicalNames
        End If
    End Sub

    Private Sub cbxDisplayStyle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDisplayStyle.CheckedChanged
        ' Passing True recomputes the range from the style and label rules, not by adding or
        ' removing one row.
        SetRange(True)

    End Sub

    Private Sub cbxDisplayLabel_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxDisplayLabel.CheckedChanged
        SetRange()
    End Sub

    Private Sub drdnDimension_DataChanged()
        Dim lvDatatable As DataTable = Nothing

        If Not (drdnDimension.DataSource Is Nothing) Then
            lvDatatable = DirectCast(drdnDimension.DataSource, DataTable)
        End If

        ' The dimension tab is disabled when the list has no table bound or the table has no rows.
        If drdnDimension.DataSource Is Nothing OrElse lvDatatable.Rows.Count <= 0 Then
            tabDimension.Enabled = False
        Else
            tabDimension.Enabled = True
        End If
    End Sub

    Private Sub drdnDimension_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDimension.MouseHover
        If drdnDimension.Text <> "" Then
            ttpCheckBoxProperty.SetToolTip(drdnDimension, drdnDimension.Text)
        End If
    End Sub

    ''' <summary>
    ''' Forwards every change of dimension to the helper together with the target data provider
    ''' display.
    ''' </summary>
    Private Sub drdnDimension_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drdnDimension.SelectedValueChanged
        BExFilterItemsPropHelper.SelectedDimensionChanged(pItem, drdnDimension, pTargetDataProviderDisplay)
    End Sub

    Private Sub drdnDimension_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles drdnDimension.DropDown
        BExFilterItemsPropHelper.DoDropDown(drdnDimension)
    End Sub

    Private Sub drdnReadMode_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnReadMode.MouseHover
        If drdnReadMode.Text <> "" Then
            ttpCheckBoxProperty.SetToolTip(drdnReadMode, drdnReadMode.Text)
        End If
    End Sub

    Private Sub cmdInvokeWBProperties_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim lvWBProperty As BExWBProperties
            lvWBProperty = New BExWBProperties(pItem.Application)
            lvWBProperty.Show()
        Catch lvException As System.Exception
            Throw New Exception("CriticalProgramError", lvException)
        End Try

    End Sub

    ''' <summary>
    ''' The helper writes text to this label. Any non-empty text hides the dimension controls and
    ''' shows the message in their place, and empty text reverses this.
    ''' </summary>
    Private Sub lblDataProviderInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDataProviderInfo.TextChanged
        If lblDataProviderInfo.Text = "" Then
            lblDataProviderInfo.Visible = False
            SetVisibility(True)
        Else
            lblDataProviderInfo.Visible = True
            SetVisibility(False)
        End If
    End Sub

    Private Sub pcbTechnicalNames_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then : btnTechnicalNames_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' A new data provider refills the dimension list and reloads the target data provider display
    ''' from the item.
    ''' </summary>
    Private Sub pDataProviderDisplay_DataProviderChanged() Handles pDataProviderDisplay.DataProviderChanged
        SetDimension()
        pTargetDataProviderDisplay.SetProperties(pItem)
    End Sub

    Private Sub pRangeDisplay_RangeEntered(ByVal iCorrect As Boolean) Handles pRangeDisplay.RangeEntered
        ' OK is enabled only while the range display reports a valid range.
        btnOkay.Enabled = iCorrect
    End Sub

    Private Sub tbxItemName_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxItemName.MouseHover
        ttpCheckBoxProperty.SetToolTip(tbxItemName, tbxItemName.Text)
    End Sub

#End Region

End Class

#End Region
