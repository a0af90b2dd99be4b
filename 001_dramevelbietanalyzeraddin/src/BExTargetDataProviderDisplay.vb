' Shows, as a checked list, which of the application's data providers are targets of an item.
' SetProperties wraps each provider in a BExTargetDataProvider, keyed by name, and checks the ones
' the item already targets. GetProperties writes the checked rows back as parameters. Each
' wrapper's Changed event keeps the list rows in step with its Selected and Visible state.
Option Explicit On 
Option Strict On

<CLSCompliant(False)> Public Class BExTargetDataProviderDisplay
	Inherits System.Windows.Forms.UserControl

#Region "Fields"
	Private pTargetDataProviders As IDictionary = New Hashtable
#End Region 'Fields

#Region "Enumerations"

#End Region 'Enumerations

#Region "Properties"
	Public ReadOnly Property TargetDataProviders() As ICollection
		Get
			' The wrappers built by the last SetProperties call, one for each data provider.
			Return pTargetDataProviders.Values
		End Get
	End Property

	Default Public ReadOnly Property TargetDataProvider(ByVal iDataProviderName As String) As BExTargetDataProvider
		Get
			' Looks up by data provider name; an unknown name gives Nothing.
			Return CType(pTargetDataProviders.Item(iDataProviderName), BExTargetDataProvider)
		End Get
	End Property
#End Region 'Properties

#Region "Constructors"
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		Me.InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Init()
	End Sub 'New
#End Region 'Constructors

#Region "Destructors"

#End Region 'Destructors

#Region "Methods"
	Friend Sub GetProperties(ByVal iParameter As dramevel.bi.et.analyzer.api.BExParameter)
		' Checked rows are numbered from 1 without gaps. For example, with rows A, B, C where A
		' and C are checked, the output is (TARGET_DATA_PROVIDER, 1, A) and (TARGET_DATA_PROVIDER,
		' 2, C).
		Dim i As Integer = 1

		For Each lItem As ListViewItem In listDataProviders.Items
			If lItem.Checked Then
				iParameter.Add("TARGET_DATA_PROVIDER", i, lItem.Text)
				i = i + 1
			End If
		Next
	End Sub 'GetProperties

	Friend Sub SetProperties(ByVal iItem As BExExcelItem)
		If listDataProviders Is Nothing Then Exit Sub

		' Handlers come off the old wrappers before the dictionary is emptied, so replaced
		' wrappers no longer update this list.
		UnRegisterToEvents()

		pTargetDataProviders.Clear()
		listDataProviders.Items.Clear()

		Dim lDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider
		For Each lDataProvider In iItem.Application.DataProviders
			Dim lTargetDataProvider As New BExTargetDataProvider(lDataProvider)
            ' A provider counts as selected when the item returns a target for its name. Selected
            ' is set before the handlers are attached, so no Changed event fires here. Duplicate
            ' provider names would make Hashtable.Add throw.
            lTargetDataProvider.Selected = CBool(IIf(iItem.TargetDataProvider(lDataProvider.Name) Is Nothing, False, True))
			pTargetDataProviders.Add(lDataProvider.Name, lTargetDataProvider)

			Dim lItemDataProvider As ListViewItem = listDataProviders.Items.Add(lDataProvider.Name)
			lItemDataProvider.Text = lDataProvider.Name
			lItemDataProvider.Checked = lTargetDataProvider.Selected
		Next

		RegisterToEvents()
	End Sub 'SetProperties

#Region "private Methods"
	Private Sub Init()
		InitAccessibility()
		InitTexts()
	End Sub 'Init

	Private Sub InitAccessibility()

	End Sub 'InitAccessibility

	Private Sub InitTexts()
		colTargetDataProviders.Text = BExAddInTexts.DataProviderName
	End Sub 'InitTexts

	Private Sub RegisterToEvents()
		Dim lTargetDataProvider As BExTargetDataProvider

		For Each lTargetDataProvider In pTargetDataProviders.Values
			AddHandler lTargetDataProvider.Changed, AddressOf pTargetDataProvider_Changed
		Next
	End Sub 'RegisterToEvents

	Private Sub UnRegisterToEvents()
		Dim lTargetDataProvider As BExTargetDataProvider

		For Each lTargetDataProvider In pTargetDataProviders.Values
			RemoveHandler lTargetDataProvider.Changed, AddressOf pTargetDataProvider_Changed
		Next
	End Sub 'UnRegisterToEvents
#End Region 'private Methods

#Region "Handles"
	Private Sub pTargetDataProvider_Changed(ByVal iTargetDataProvider As BExTargetDataProvider)
		Dim lItem As ListViewItem
		For Each lItem In listDataProviders.Items
			' Rows are matched by provider name. A hidden provider's row is removed after its
			' check state is updated. A provider that becomes visible and has no row gets a new
			' one.
			If lItem.Text = iTargetDataProvider.DataProvider.Name Then

				lItem.Checked = iTargetDataProvider.Selected

				If Not iTargetDataProvider.Visible Then
					lItem.Remove()
				End If
				Exit Sub
			End If

		Next lItem

		If iTargetDataProvider.Visible Then
			Dim lItemNew As ListViewItem = listDataProviders.Items.Add(iTargetDataProvider.DataProvider.Name)
			lItemNew.Text = iTargetDataProvider.DataProvider.Name
			lItemNew.Checked = iTargetDataProvider.Selected
		End If
	End Sub
#End Region 'Handles
#End Region 'Methods

#Region "Nested Types"
	Public Class BExTargetDataProvider

#Region "Fields"
		Private pDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider
		Private pSelected As Boolean = False
		Private pVisible As Boolean = True
#End Region 'Fields

#Region "Events"
		Public Event Changed(ByVal iTargetDataProvider As BExTargetDataProvider)

#End Region 'Events

#Region "Enumerations"

#End Region 'Enumerations

#Region "Properties"
		Public ReadOnly Property DataProvider() As dramevel.bi.et.analyzer.api.BExDataProvider
			Get
				Return pDataProvider
			End Get
		End Property

		Public Property Selected() As Boolean
			Get
				Return pSelected
			End Get
			Set(ByVal Value As Boolean)
				' Setting the current value again raises no event.
				If Value = pSelected Then Exit Property

				pSelected = Value

				RaiseEvent Changed(Me)
			End Set
		End Property

		Public Property Visible() As Boolean
			Get
				Return pVisible
			End Get
			Set(ByVal Value As Boolean)
				' Changed fires before Selected is reset. For example, a hidden, selected provider
				' that becomes visible raises Changed with Selected still True, which adds a
				' checked row; then Selected = False raises a second Changed that unchecks it.
				If Value = pVisible Then Exit Property

				pVisible = Value
				RaiseEvent Changed(Me)
				If pVisible Then
					Selected = False
				End If
			End Set
		End Property
#End Region 'Properties

#Region "Constructors"
		Public Sub New(ByVal iDataProvider As dramevel.bi.et.analyzer.api.BExDataProvider)
			MyBase.New()

			pDataProvider = iDataProvider
		End Sub 'New
#End Region 'Constructors

#Region "Destructors"

#End Region 'Destructors

#Region "Methods"

#End Region 'Methods

	End Class 'BExTargetDataProvider
#End Region 'Nested Types

End Class 'BExTargetDataProviderDisplay
