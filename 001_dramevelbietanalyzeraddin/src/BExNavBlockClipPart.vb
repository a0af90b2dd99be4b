''' <summary>
''' The rows of a navigation block that are shown: P1.Y to P2.Y, 1-based rows of the block, as a
''' message list's part holds its rows.
''' </summary>
<CLSCompliant(False)> Public Class BExNavBlockClipPart
    Inherits BExMessageListClipPart
End Class
