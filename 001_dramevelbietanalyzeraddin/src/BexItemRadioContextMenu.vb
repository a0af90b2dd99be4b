Imports stdole
Imports dramevel.bi.et.analyzer.api

<System.CLSCompliant(False)>
Public Class BexItemRadioContextMenu
    Inherits BExItemContextMenu


    ''' <summary>
    ''' Narrows the base class's item to BExItemRadio; CType throws InvalidCastException if the
    ''' stored item is another type.
    ''' </summary>
    Public Overloads ReadOnly Property Item() As BExItemRadio
        Get
            Return CType(MyBase.Item, BExItemRadio)
        End Get
    End Property

    Private Sub AddMenuItemCreateException(ByVal lException As dramevel.bi.et.analyzer.api.BExException)

    End Sub

    Private Sub AddMenuItemDeleteException(ByVal lException As dramevel.bi.et.analyzer.api.BExException)


    End Sub


    Protected Overloads Overrides Function BuildMenu(ByVal iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then
        End If

    End Function


    ''' <summary>
    ''' Passes the radio item and the window handle from BExConnect to the base menu, so the Item
    ''' property's cast finds a BExItemRadio.
    ''' </summary>
    Friend Sub New(ByVal iItem As BExItemRadio)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub

End Class
