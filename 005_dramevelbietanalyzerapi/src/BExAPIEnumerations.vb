Namespace BEx

    ''' <summary>Enumerations of the engine's interface (the nested enums stand in their own files).</summary>
    Partial Public Class BExAPIEnumerations

        Private Sub New()
        End Sub

    End Class

End Namespace
