''' <summary>
''' The commands of a button, as the command wizard builds them.
''' </summary>
<CLSCompliant(False)>
Public Class BExCWCommands
    Inherits List(Of BExCWCommand)
End Class
