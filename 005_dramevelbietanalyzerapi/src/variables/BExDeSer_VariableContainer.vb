Namespace variables

    ''' <summary>The variables of a workbook page as it is serialized: their definitions and values.</summary>
    Public Class BExDeSer_VariableContainer
        Public Definitions As BExDeSer_VariableDefinition() = New BExDeSer_VariableDefinition() {}
        Public Values As BExDeSer_VariableValues() = New BExDeSer_VariableValues() {}
    End Class

End Namespace
