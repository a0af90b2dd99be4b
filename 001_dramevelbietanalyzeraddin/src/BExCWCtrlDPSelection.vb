' Lets the user pick a data provider for one wizard parameter and broadcasts each change to
' sibling parameter controls. The constructor records the parameter's name as the key. It then
' gives the display control the application and the DATA_PROVIDER parameter definition. When the
' chosen provider name changes, that name becomes the selected value and BExCWContext raises
' SelectionChanged, so that controls whose ParentName equals this parameter's name can reload.
Imports dramevel.bi.et.analyzer.api
Public Class BExCWCtrlDPSelection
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
        ' The key is the parameter's own name; the value stays Nothing until a provider is chosen.
        pSelectedKey = iItemParam.Name


        InitControls(iItemParam)

    End Sub

    Private Sub InitControls(ByVal iItemParam As BExCWItemParam)

        Dim prm As New BExParameter()

        utlDataProviderDisplay.SetProperties(BExCWContext.Item.Application, prm.Item("DATA_PROVIDER"))
    End Sub

    Private Sub utlDataProviderDisplay_DataProviderChanged() Handles utlDataProviderDisplay.DataProviderChanged
        ' VB string comparison treats Nothing as "", so an empty provider name on the first event
        ' raises nothing; only a real change is broadcast.
        If pSelectedValue <> utlDataProviderDisplay.DataProviderName Then
            pSelectedValue = utlDataProviderDisplay.DataProviderName
            BExCWContext.RaiseSelectionChanged(Me)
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

    ''' <summary>
    ''' Left empty: this control drives dependents and reacts to no broadcast, including its own.
    ''' </summary>
    Friend Overrides Sub HandleSelectionChanged(ByVal iSender As BExCWBaseParamSelection)
    End Sub
End Class
