Imports dramevel.bi.et.analyzer.api

<CLSCompliant(False)> _
Public Class BExItemButtonContextMenu
	Inherits BExItemContextMenu

#Region " Properties"

	''' <summary>
	''' get the parent item of this ContextMenu
	''' </summary>
	''' <value>BExItemButton</value>
	Public Overloads ReadOnly Property Item() As BExItemButton
		Get
			' The constructor only accepts a BExItemButton, so the base item is expected to be
			' one; CType throws if it is not.
			Return CType(MyBase.Item, BExItemButton)
		End Get
	End Property

#End Region

#Region " Constructor"
	''' <summary>
	''' constructor
	''' </summary>
	''' <param name="iItem">Item</param>
	Friend Sub New(ByVal iItem As BExItemButton)
		' The button passes the shared BExConnect.HWND to the base menu rather than a handle of
		' its own.
		MyBase.New(iItem, BExConnect.HWND)
	End Sub
#End Region

	''' <summary>
	''' build the contenxt menu
	''' </summary>
	''' <param name="iAreas">BExItemAreas</param>
	''' <returns>true = build completed, false = build canceled</returns>
	Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean

		If MyBase.BuildMenu(iAreas) Then
		End If

	End Function

	Private Sub AddMenuItemDeleteException(ByVal lException As BExException)

	End Sub
	Private Sub AddMenuItemCreateException(ByVal lException As BExException)
	End Sub

End Class
