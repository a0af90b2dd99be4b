''' <summary>
''' The parameters of a command wizard item, one tab each.
''' </summary>
<CLSCompliant(False)>
Public Class BExCWItemParams
    Inherits List(Of BExCWItemParam)
End Class
