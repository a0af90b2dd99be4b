Namespace variables

    ''' <summary>A serialized variable: its name, text and characteristic.</summary>
    Public Class BExDeSer_VariableDefinition
        Public VNAM As String = ""
        Public VTXT As String = ""
        Public IOBJNM As String = ""
    End Class

End Namespace
