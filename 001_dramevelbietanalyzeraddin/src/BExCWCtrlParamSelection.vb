''' <summary>
''' Hosts one concrete parameter selection control, chosen by the parameter's category, and exposes
''' that control's key and value. The constructor picks the child, places it at the host's origin at
''' the host's size, and subscribes to the context's SelectionChanged event. Every broadcast from
''' that event is forwarded to the child, so a dependent control can reload when its parent
''' parameter changes.
''' </summary>
Public Class BExCWCtrlParamSelection
    Inherits System.Windows.Forms.UserControl

    Private WithEvents pControl As BExCWBaseParamSelection

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend Sub New(ByVal iItemParam As BExCWItemParam)
        Me.New()
        ' DimensionAndKeyFigureList reuses the single selection combo, which later refills itself
        ' from the parent data provider; CharacteristicValues gets the value help drop-down.
        Select Case iItemParam.ParamCategory
            Case CWTParamCategory.SingleValue
                pControl = New BExCWCtrlSingleSelection(iItemParam)
            Case CWTParamCategory.MultipleValue
            Case CWTParamCategory.DataProvider
                pControl = New BExCWCtrlDPSelection(iItemParam)
            Case CWTParamCategory.DimensionAndKeyFigureList
                pControl = New BExCWCtrlSingleSelection(iItemParam)
            Case CWTParamCategory.CharacteristicValues
                pControl = New BExCWCtrlValueHelp(iItemParam)
        End Select

        pControl.Location = New System.Drawing.Point(0, 0)
        pControl.Size = Me.Size

        Me.Controls.Add(pControl)
        AddHandler BExCWContext.SelectionChanged, AddressOf Me.HandleSelectionChanged

    End Sub

    Friend Property SelectedKey() As String
        Get
            Return pControl.SelectedKey
        End Get
        Set(ByVal Value As String)
            pControl.SelectedKey = Value
        End Set
    End Property

    Friend Property SelectedValue() As String
        Get
            Return pControl.SelectedValue
        End Get
        Set(ByVal Value As String)
            pControl.SelectedValue = Value
        End Set
    End Property

    Private Sub HandleSelectionChanged(ByVal iSender As BExCWBaseParamSelection)
        pControl.HandleSelectionChanged(iSender)
    End Sub
End Class
