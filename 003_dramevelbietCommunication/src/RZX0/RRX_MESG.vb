Namespace RZX0

    ''' <summary>A collected backend message: class, number, type and text.</summary>
    Public Class RRX_MESG
        Public Property ARBGB As String
        Public Property TXTNR As String
        Public Property MSGTY As String
        Public Property TEXT As String
    End Class

End Namespace
