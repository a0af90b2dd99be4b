Namespace RSBOLAP_BICS

    ''' <summary>A data manager statistics row.</summary>
    Public Class RSDDSTATDM
    End Class

End Namespace
