''' <summary>Message severities, from none to the worst.</summary>
Public Class BExMessageProvider

    Public Enum BExMessageType
        None = 0
        Success = 1
        Information = 2
        Warning = 3
        [Error] = 4
        Termination = 5
    End Enum

End Class
