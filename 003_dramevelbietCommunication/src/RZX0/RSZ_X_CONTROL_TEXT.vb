Namespace RZX0

    ''' <summary>A control text: its target id and its caption.</summary>
    Public Class RSZ_X_CONTROL_TEXT
        Public Property TARGETID As String
        Public Property CAPTION As String
    End Class

End Namespace
