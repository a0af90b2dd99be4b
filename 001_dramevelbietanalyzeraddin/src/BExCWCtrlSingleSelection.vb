' Offers a drop-down of choices for a single-value or dimension-list parameter and records the
' picked entry's key as the selected value. At construction the list is filled from the
' parameter's given values. Broadcasts from the context are checked against ParentName. When the
' sender is the parent, the list is rebuilt from the dimensions of the data provider that the
' parent selected, and any earlier choice is cleared.
Imports dramevel.bi.et.analyzer.api
Imports dramevel.bi.et.selector.api
Imports dramevel.bi.et.selector.controller


Public Class BExCWCtrlSingleSelection
    Inherits BExCWBaseParamSelection


    Private pSelectedKey As String
    Private pSelectedValue As String

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Sub New(ByVal iItemParam As BExCWItemParam)
        Me.New()
        pItemParam = iItemParam
        lblParamName.Text = iItemParam.Description
        pSelectedKey = iItemParam.Name


        InitControls(iItemParam)

    End Sub

    ''' <summary>
    ''' Both handled categories start with the given values; any other category leaves the list
    ''' empty.
    ''' </summary>
    Private Sub InitControls(ByVal iItemParam As BExCWItemParam)
        Select Case iItemParam.ParamCategory
            Case CWTParamCategory.SingleValue
                FillGivenValues(iItemParam)
            Case CWTParamCategory.DimensionAndKeyFigureList
                FillGivenValues(iItemParam)
        End Select
    End Sub

    Private Sub FillGivenValues(ByVal iItemParam As BExCWItemParam)
        Dim entry As CWComboEntry

        cmbSingleSelection.Items.Clear()
        If Not iItemParam.Values Is Nothing Then
            For Each param As BExCWParamValue In iItemParam.Values
                entry = New CWComboEntry(param.Name, param.Name, param)
                cmbSingleSelection.Items.Add(entry)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The items are cleared before the value is reset, so a choice from the previous data provider
    ''' never survives a refill; an empty or missing provider name leaves both empty.
    ''' </summary>
    Private Sub FillDimKeyFigureList(ByVal iItemParam As BExCWItemParam, ByVal iDPName As String)
        Dim entry As CWComboEntry

        cmbSingleSelection.Items.Clear()
        pSelectedValue = Nothing
        If iDPName Is Nothing OrElse iDPName = "" Then
            Exit Sub
        End If

        ' Each dimension's InfoObject is used for both key and text, so an InfoObject becomes the
        ' selected value.
        If Not BExCWContext.Item.Application.DataProviders(iDPName).Request.Dimensions Is Nothing Then
            For Each [dim] As BExDimension In BExCWContext.Item.Application.DataProviders(iDPName).Request.Dimensions
                entry = New CWComboEntry([dim].InfoObject, [dim].InfoObject, [dim])
                cmbSingleSelection.Items.Add(entry)
            Next
        End If

    End Sub

    Friend Overrides Property SelectedKey() As String
        Get
            Return pSelectedKey
        End Get
        Set(ByVal Value As String)
            pSelectedKey = Value
        End Set
    End Property

    Friend Overrides Property SelectedValue() As String
        Get
            Return pSelectedValue
        End Get
        Set(ByVal Value As String)
            pSelectedValue = Value
        End Set
    End Property

    Friend Overrides Property ItemParam() As BExCWItemParam
        Get
            Return pItemParam
        End Get
        Set(ByVal Value As BExCWItemParam)
            pItemParam = Value
        End Set
    End Property

    Friend Overrides Sub HandleSelectionChanged(ByVal iSender As BExCWBaseParamSelection)

        ' Example: a parent parameter named P and this one with ParentName P; when P's control
        ' picks provider X, this list is rebuilt from X's dimensions, and other senders are
        ' ignored.
        If ItemParam.ParentName = iSender.ItemParam.Name Then
            FillDimKeyFigureList(ItemParam, iSender.SelectedValue)
        End If
    End Sub

    Private Sub cmbSingleSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSingleSelection.SelectedIndexChanged
        Dim entry As CWComboEntry
        entry = CType(cmbSingleSelection.SelectedItem, CWComboEntry)
        ' With nothing selected the cast yields Nothing and the previous value is kept.
        If Not entry Is Nothing Then
            pSelectedValue = entry.Key
        End If

    End Sub
End Class
