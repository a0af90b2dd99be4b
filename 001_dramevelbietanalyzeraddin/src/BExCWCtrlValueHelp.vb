' Lets the user pick one characteristic value through a selector drop-down whose context depends
' on a parent parameter. Nothing is set up at construction. When the context broadcasts a change
' from the control named by ParentName, the parent's selected value is taken as a characteristic
' name and a fresh selector context is built for it. Once the user has exactly one value picked,
' its low value becomes this control's selected value.
Imports dramevel.bi.et.selector.api
Public Class BExCWCtrlValueHelp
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
        pSelectedKey = iItemParam.Name


        InitControls(iItemParam)

    End Sub

    Private Sub InitControls(ByVal iItemParam As BExCWItemParam)

    End Sub

    ''' <summary>
    ''' An empty or missing name keeps the current context. Otherwise a default context is built for
    ''' the characteristic and variables are disallowed. The metadata flag is cleared, and range,
    ''' hierarchy and value multiplicity are each restricted to single before the context is handed
    ''' to the drop-down.
    ''' </summary>
    Private Sub ChangeContext(ByVal iCharName As String)
        Dim cntxt As ISelContext

        If iCharName Is Nothing OrElse iCharName = "" Then
            Exit Sub
        End If

        cntxt = SELContextFactory.GetDefaultContext(CType(SELTCaller.SELCRestSelector, dramevel.bi.et.selector.api.SELTCaller), iCharName)
        cntxt.SelectionObject.AllowVariables = False
        CType(cntxt.SelectionObject, dramevel.bi.et.selector.api.ISelAttribute).MetaDataLoaded = False
        cntxt.SelectionObject.RangeMultiplicity = CType(dramevel.bi.et.selector.api.SELTMultiplicity.SELRestrictedSingle, dramevel.bi.et.selector.api.SELTMultiplicity)
        cntxt.SelectionObject.HierMultiplicity = CType(dramevel.bi.et.selector.api.SELTMultiplicity.SELRestrictedSingle, dramevel.bi.et.selector.api.SELTMultiplicity)
        cntxt.SelectionObject.ValueMultiplicity = CType(dramevel.bi.et.selector.api.SELTMultiplicity.SELRestrictedSingle, dramevel.bi.et.selector.api.SELTMultiplicity)
        cntxt.SelectorType = SELTSelectorType.SELSelectionReportingDefault
        utlValueHelpDD.SelectorContext = cntxt
    End Sub


    Private Sub utlValueHelpDD_SelectionChanged(ByVal iSender As Object) Handles utlValueHelpDD.SelectionChanged
        Dim selVals As ISelFullSelectedValues
        Dim selVal As ISelFullSelectedValue

        selVals = utlValueHelpDD.Selections
        ' Count is read through ICollection; zero or several selections leave the previous value
        ' untouched.
        If Not selVals Is Nothing AndAlso CType(selVals, System.Collections.ICollection).Count = 1 Then
            selVal = selVals.Item(0)
            pSelectedValue = CType(selVal, ISelSelectedValue).ValueLowInt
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
    ''' Only the parent's broadcast matters, and its selected value is treated as the characteristic
    ''' name.
    ''' </summary>
    Friend Overrides Sub HandleSelectionChanged(ByVal iSender As BExCWBaseParamSelection)
        If ItemParam.ParentName = iSender.ItemParam.Name Then
            ChangeContext(iSender.SelectedValue)
        End If
    End Sub
End Class
