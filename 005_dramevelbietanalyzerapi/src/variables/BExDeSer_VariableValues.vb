Namespace variables

    ''' <summary>A serialized value line of a variable (sign I/E, option EQ/BT/..., low, high).</summary>
    Public Class BExDeSer_VariableValues
        Public VNAM As String = ""
        Public SIGN As String = "I"
        Public OPT As String = "EQ"
        Public LOW As String = ""
        Public HIGH As String = ""
    End Class

End Namespace
