Option Explicit On
Option Strict Off

''' <summary>
''' Provides the context menu for exception list items in BEx Analyzer 7.00
''' </summary>
<CLSCompliant(False)> _
Partial Public Class BExItemExceptionListContextMenu

    Inherits BExItemContextMenu

#Region " Properties "

    ''' <summary>
    ''' exception list item on which the menu is invoked
    ''' </summary>
    Public Shadows ReadOnly Property Item() As BExItemExceptionList
        Get
            Return CType(MyBase.Item, BExItemExceptionList)
        End Get
    End Property

#End Region

#Region " Private methods "

    Private Sub AddMenuItemCreateException(ByVal lException As api.BExException)

    End Sub

    Private Sub AddMenuItemDeleteException(ByVal lException As api.BExException)

    End Sub

    ''' <summary>
    ''' builds menu for item
    ''' </summary>
    ''' <param name="iAreas">areas of selection</param>
    ''' <returns>building successful</returns>
    Protected Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        ' When the base menu reports it has handled the selection, no exception entries are
        ' added here.
        If MyBase.BuildMenu(iAreas) = True Then
            Exit Function
        End If

        ' Only the first area of the selection is used, and its sheet column and row are
        ' turned into a position relative to this item.
        Dim lPosition = CType(Item, BExItemExceptionList).GetItemCoordinates(CInt(iAreas.item(1).Column), CInt(iAreas.item(1).Row))
        ' The exception index is one-based against the row offset: offset Y = 0 reads
        ' exception 1, Y = 2 reads exception 3.
        Dim lException = CType(Item, BExItemExceptionList).Exception(lPosition.Y + 1)
        ' Rows with no exception behind them get no toggle entry.
        If Not lException Is Nothing Then
            Me.AddMenuItemToggleExceptionState(lException)
        End If

    End Function

#End Region

#Region " Construction "

    ''' <summary>
    ''' a new exception list context menu
    ''' </summary>
    ''' <param name="iItem">item on which the menu may be invoked</param>
    Friend Sub New(ByVal iItem As BExItemExceptionList)

        MyBase.New(iItem, BExConnect.HWND)

    End Sub

#End Region

End Class
