''' <summary>
''' Context menu for a drop-down box item; it narrows the inherited Item to the drop-down type and
''' leaves building the menu to the base class.
''' </summary>
<CLSCompliant(False)> _
Public Class BexItemDropDownBoxContextMenu
    Inherits BExItemContextMenu

    ''' <summary>
    ''' The cast holds because the constructor only accepts a BExItemDropDownBox.
    ''' </summary>
    Public ReadOnly Shadows Property Item() As BExItemDropDownBox
        Get
            Return CType(MyBase.Item, BExItemDropDownBox)
        End Get
    End Property

#Region "Constructors"

    Friend Sub New(ByVal iItem As BExItemDropDownBox)
        ' Passes the item and the window handle from BExConnect to the base context menu.
        MyBase.New(iItem, BExConnect.HWND)
    End Sub

#End Region

#Region "IBExUIContextMenu.Build"
    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then

        End If
    End Function
#End Region


End Class
