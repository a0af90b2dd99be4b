''' <summary>Enumerations the engine shares with the add-in.</summary>
Public NotInheritable Class BExEnumerations

    ''' <summary>The modal dialogs of other tools that the add-in starts (their time is measured apart).</summary>
    Public Enum BExAddInProcessDialogs
        QUERY_DESIGNER
    End Enum

    Private Sub New()
    End Sub

End Class
