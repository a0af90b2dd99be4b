''' <summary>
''' Meta items of the command wizard (item groups or items) in the order they are shown.
''' </summary>
<CLSCompliant(False)>
Public Class BExCWMetaItems
    Inherits List(Of BExCWMetaItem)
End Class
