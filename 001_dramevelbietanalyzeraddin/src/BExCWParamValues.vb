''' <summary>
''' The values a command wizard parameter offers.
''' </summary>
<CLSCompliant(False)>
Public Class BExCWParamValues
    Inherits List(Of BExCWParamValue)
End Class
