Namespace RSFEC

    ''' <summary>Front-end data rows to write; each row's public properties are its fields.</summary>
    Public Class RSFECTable
        Inherits BExTable(Of Object)
    End Class

End Namespace
