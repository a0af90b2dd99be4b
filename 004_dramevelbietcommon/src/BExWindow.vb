''' <summary>
''' A window of the host program that the add-in watches, known by its handle. Double-clicks on
''' the host's status bar are reported through StatusBarDoubleClick.
''' </summary>
Public Class BExWindow
    Implements IDisposable

    Private Shared ReadOnly mWindows As New Dictionary(Of Integer, BExWindow)
    Private ReadOnly mHandle As Integer

    Public Enum BExWinMessage
        WM_NULL = 0
    End Enum

    Public Shared Event StatusBarDoubleClick()

    Public Sub New(ByVal iHandle As Integer)
        mHandle = iHandle
        SyncLock mWindows
            mWindows(iHandle) = Me
        End SyncLock
    End Sub

    ''' <summary>The watched window with this handle; Nothing when there is none.</summary>
    Public Shared Function GetWindow(ByVal iHandle As Integer) As BExWindow
        Dim lWindow As BExWindow = Nothing
        SyncLock mWindows
            mWindows.TryGetValue(iHandle, lWindow)
        End SyncLock
        Return lWindow
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock mWindows
            mWindows.Remove(mHandle)
        End SyncLock
    End Sub

End Class
