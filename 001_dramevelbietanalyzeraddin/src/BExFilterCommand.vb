' A wizard step that builds a filter command for one data provider: the user picks one of the
' provider's request dimensions, then either sets a filter to a typed or looked-up value or
' removes the filter on that dimension. The constructor fills the dimension drop-down from the
' provider's request. Changes to the selection, the radio buttons and the value text switch
' controls on or off and raise AdjustButtons, which lets the host re-evaluate SupportsFinish.
' Finish builds one of two name/value property lists, depending on which radio button is checked,
' and returns the matching caption through eText.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> Partial Public Class BExFilterCommand
    Inherits System.Windows.Forms.UserControl
    Implements BExWizStepControl

#Region " Control properties"

    ''' <summary>
    ''' Raised after every change that can alter the SupportsFinish result, so the wizard host can
    ''' refresh its buttons.
    ''' </summary>
    Private Event BExWizStepControl_AdjustButtons As BExWizStepControl.AdjustButtonsEventHandler Implements BExWizStepControl.AdjustButtons
    Public ReadOnly Property Application() As BExExcelApplication Implements BExWizStepControl.Application
        Get
            ' This depends on pParent, which only the Friend constructor assigns.
            Return pParent.Application
        End Get
    End Property

#End Region

    Private pParent As BExWizStepControl
    Private pDataProvider As BExDataProvider

    Private Const cColumnKey As String = "Key"
    Private Const cColumnText As String = "Text"

    ''' <summary>
    ''' This is private, so outside code must use the Friend overload that supplies the parent and
    ''' the provider. The designer setup runs before Init so that the controls already exist when
    ''' Init configures them.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        InitializeComponent()
        Init()
    End Sub

    Friend Sub New(ByVal iParent As BExWizStepControl, ByVal iDataProvider As BExDataProvider)
        Me.New()
        pParent = iParent
        pDataProvider = iDataProvider
        ' SetProperties assigns pDataProvider again and fills the dimension list, so the list
        ' reflects the provider passed here.
        SetProperties(iDataProvider)
    End Sub

    Public Function Control() As System.Windows.Forms.UserControl Implements BExWizStepControl.Control
        Return Me
    End Function

    ''' <summary>
    ''' If neither radio button is checked, this throws. That happens, for example, when both are
    ''' disabled because no dimension is selected. SupportsFinish returns False in that state.
    ''' </summary>
    Public Function Finish(ByRef eText As String) As BExDeSer_ItemProp() Implements BExWizStepControl.Finish
        If rbSetFilter.Checked Then
            eText = BExAddInTexts.SetFilter
            Return GetSetFilterCMD()
        ElseIf rbRemoveFilter.Checked Then
            eText = BExAddInTexts.RemoveFilter
            Return GetRemoveFilterCMD()
        Else
            Throw New Exception("Not Supported")
        End If
    End Function

    Public Function LastControl() As BExWizStepControl Implements BExWizStepControl.LastControl
        Return pParent
    End Function

    ''' <summary>
    ''' SupportsNext always returns False, so this step is terminal and Next only throws.
    ''' </summary>
    Public Function [Next]() As BExWizStepControl Implements BExWizStepControl.Next
        Throw New Exception("not supported")
    End Function

    Public Function SupportsBack() As Boolean Implements BExWizStepControl.SupportsBack
        Return True
    End Function

    ''' <summary>
    ''' Finish is allowed only when a dimension is selected and either Remove is checked or Set is
    ''' checked with non-empty value text. For example, Set checked with text "" yields False.
    ''' </summary>
    Public Function SupportsFinish() As Boolean Implements BExWizStepControl.SupportsFinish
        If drdnDimension.SelectedValue Is Nothing Then
            Return False
        ElseIf rbRemoveFilter.Checked Then
            Return True
        ElseIf rbSetFilter.Checked And tbxFilterValue.Text <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SupportsNext() As Boolean Implements BExWizStepControl.SupportsNext
        Return False
    End Function

    Private Sub Init()
        InitAccessibility()
        InitTexts()
        ' The value-help button starts disabled. The rbSetFilter handler enables it once Set is
        ' checked and a dimension is selected.
        InitProperties()
        btnF4FilterValue.Image = BExSharedImageList.Image(BExSharedImageList.BExImage.BExImage34)
    End Sub

    Private Sub InitAccessibility()
    End Sub

    Private Sub InitTexts()
        gbxFilterCommand.Text = BExAddInTexts.FilterCommand
        lblDimension.Text = BExAddInTexts.Dimension
        rbSetFilter.Text = BExAddInTexts.SetFilter
        rbRemoveFilter.Text = BExAddInTexts.RemoveFilter
    End Sub

    Private Sub InitTooltips()
        btnF4FilterValue_MouseHover(Me, Nothing)
    End Sub

    Private Sub InitProperties()
        btnF4FilterValue.Enabled = False
    End Sub

    Private Sub SetProperties(ByVal iDataProvider As BExDataProvider)
        pDataProvider = iDataProvider
        SetDimensions(iDataProvider)

    End Sub

    ''' <summary>
    ''' Key holds the BExDimension object itself, so SelectedValue can later be cast back to a
    ''' dimension to read InfoObject. Text is what the drop-down shows.
    ''' </summary>
    Private Sub SetDimensions(ByVal iDataProvider As BExDataProvider)
        Dim bTable As New DataTable

        bTable.Columns.Add(cColumnKey).DataType = GetType(BExDimension)
        bTable.Columns.Add(cColumnText).DataType = GetType(String)
        drdnDimension.ValueMember = cColumnKey
        drdnDimension.DisplayMember = cColumnText
        drdnDimension.DataSource = bTable

        Dim bDimension As BExDimension
        For Each bDimension In iDataProvider.Request.Dimensions
            Dim bRow As DataRow
            bRow = bTable.NewRow
            bRow.Item(cColumnKey) = bDimension
            bRow.Item(cColumnText) = bDimension.Text
            bTable.Rows.Add(bRow)
        Next bDimension
        ' If nothing ends up selected, for example when the request has no dimensions, both radio
        ' buttons stay disabled.
        If drdnDimension.SelectedValue Is Nothing Then
            rbSetFilter.Enabled = False
            rbRemoveFilter.Enabled = False
        Else
            rbSetFilter.Enabled = True
            rbRemoveFilter.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Builds DATA_PROVIDER, CMD=REMOVE_FILTER and FILTER_IOBJNM, taken from the selected
    ''' dimension's InfoObject, then converts the ArrayList into a typed array. A dimension must be
    ''' selected, or the InfoObject access fails.
    ''' </summary>
    Private Function GetRemoveFilterCMD() As BExDeSer_ItemProp()
        Dim bProp As New BExDeSer_ItemProp
        Dim bPropList As New ArrayList()

        bProp.Name = "DATA_PROVIDER"
        bProp.Value = pDataProvider.Name
        bPropList.Add(bProp)

        bProp.Name = "CMD"
        bProp.Value = "REMOVE_FILTER"
        bPropList.Add(bProp)

        bProp.Name = "FILTER_IOBJNM"
        bProp.Value = CType(drdnDimension.SelectedValue, BExDimension).InfoObject
        bPropList.Add(bProp)

        Return CType(bPropList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())

    End Function

    ''' <summary>
    ''' Same as the remove command, with CMD=SET_FILTER, plus FILTER_VALUE_EXT taken from the value
    ''' text and an empty FILTER_COLLAPS.
    ''' </summary>
    Private Function GetSetFilterCMD() As BExDeSer_ItemProp()
        Dim bProp As New BExDeSer_ItemProp
        Dim bPropList As New ArrayList()

        bProp.Name = "DATA_PROVIDER"
        bProp.Value = pDataProvider.Name
        bPropList.Add(bProp)

        bProp.Name = "CMD"
        bProp.Value = "SET_FILTER"
        bPropList.Add(bProp)

        bProp.Name = "FILTER_IOBJNM"
        bProp.Value = CType(drdnDimension.SelectedValue, BExDimension).InfoObject
        bPropList.Add(bProp)

        bProp.Name = "FILTER_VALUE_EXT"
        bProp.Value = tbxFilterValue.Text
        bPropList.Add(bProp)

        bProp.Name = "FILTER_COLLAPS"
        bProp.Value = ""
        bPropList.Add(bProp)

        Return CType(bPropList.ToArray(GetType(BExDeSer_ItemProp)), BExDeSer_ItemProp())
    End Function

    ''' <summary>
    ''' Opens the value help for the selected dimension and passes its structure flag. Only the
    ''' first returned value is used. A Nothing or empty result leaves the text unchanged. The wait
    ''' cursor covers the lookup.
    ''' </summary>
    Private Sub btnF4FilterValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF4FilterValue.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim bDimension As BExDimension = CType(drdnDimension.SelectedValue, BExDimension)
        Dim bIsStructure As Boolean = False
        If bDimension.IsStructure Then bIsStructure = True

        Dim bValues() As String = BExHelpWindows.ValueHelp(bDimension, True, bIsStructure, "")
        If Not bValues Is Nothing AndAlso Not bValues.Length < 1 Then
            tbxFilterValue.Text = bValues(0)
        End If

        RaiseEvent BExWizStepControl_AdjustButtons()

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnF4FilterValue_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnF4FilterValue.MouseHover
        ttpBExFilterCommand.SetToolTip(btnF4FilterValue, BExAddInTexts.SelectFilterValue)
    End Sub

    ''' <summary>
    ''' Only the radio buttons follow the selection here. The value-entry controls keep whatever
    ''' state the radio handlers last gave them.
    ''' </summary>
    Private Sub drdnDimension_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drdnDimension.SelectedIndexChanged
        If drdnDimension.SelectedValue Is Nothing Then
            rbSetFilter.Enabled = False
            rbRemoveFilter.Enabled = False
        Else
            rbSetFilter.Enabled = True
            rbRemoveFilter.Enabled = True
        End If
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    ''' <summary>
    ''' Removing a filter needs no value, so value entry is disabled. The text is kept but the
    ''' remove command ignores it.
    ''' </summary>
    Private Sub rbRemoveFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRemoveFilter.CheckedChanged
        If rbRemoveFilter.Checked Then
            btnF4FilterValue.Enabled = False
            tbxFilterValue.Enabled = False
        End If
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    ''' <summary>
    ''' Checking Set re-enables the drop-down and, if a dimension is selected, value entry.
    ''' Unchecking Set disables only the text box, because checking Remove disables the button.
    ''' </summary>
    Private Sub rbSetFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSetFilter.CheckedChanged
        If rbSetFilter.Checked Then
            drdnDimension.Enabled = True
            If Not drdnDimension.SelectedValue Is Nothing Then
                btnF4FilterValue.Enabled = True
                tbxFilterValue.Enabled = True
            End If
        Else
            tbxFilterValue.Enabled = False
        End If


        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub

    Private Sub tbxFilterValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxFilterValue.TextChanged
        ' Each keystroke can move SupportsFinish between an empty and a non-empty value, so the
        ' host is notified every time.
        RaiseEvent BExWizStepControl_AdjustButtons()
    End Sub
End Class
