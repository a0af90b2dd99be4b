''' <summary>
''' Arguments of IBExCWCollectionEntry.KeyChanged, raised when a wizard entry's key changes.
''' </summary>
Public Class BExCWKeyChangedEventArgs
    Inherits EventArgs
End Class
