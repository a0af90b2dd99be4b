Namespace BEx

    Partial Public Class BExAPIEnumerations

        ''' <summary>The selection a characteristic (or its variable) stands on; ALL: no restriction.</summary>
        Public Enum BExVarSelOpt
            ALL = 0
        End Enum

    End Class

End Namespace
