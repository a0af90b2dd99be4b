Namespace RZX0

    ''' <summary>Installed software components.</summary>
    Public Class CVERSTable
        Inherits BExTable(Of CVERS)
    End Class

End Namespace
