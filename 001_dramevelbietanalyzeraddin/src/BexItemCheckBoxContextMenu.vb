' Context menu for a checkbox item that reuses the base item context menu, created with the window
' handle from BExConnect.HWND, and exposes its item as a BExItemCheckbox.
Option Explicit On
Option Strict On

Imports dramevel.bi.et.analyzer.api

<System.CLSCompliant(False)> _
Public Class BexItemCheckBoxContextMenu : Inherits BExItemContextMenu
    ''' <summary>
    ''' Shadows the base Item so callers get the checkbox type; the constructor hands the base a
    ''' BExItemCheckbox, which this cast expects.
    ''' </summary>
    Public Shadows ReadOnly Property Item As BExItemCheckbox
        Get
            Return DirectCast(CObj(MyBase.Item), BExItemCheckbox)
        End Get
    End Property
    Private Sub AddMenuItemCreateException(ByVal lException As BExException)
    End Sub

    Private Sub AddMenuItemDeleteException(ByVal lException As BExException)
    End Sub

    Protected Overrides Function BuildMenu(iAreas As Object) As Boolean
        If MyBase.BuildMenu(iAreas) Then
        End If
    End Function

    Friend Sub New(ByVal iItem As BExItemCheckbox)
        MyBase.New(iItem, BExConnect.HWND)
    End Sub
End Class
