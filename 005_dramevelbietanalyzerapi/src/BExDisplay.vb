''' <summary>The display an application renders on; the host creates it for its application.</summary>
Public Class BExDisplay

    Private ReadOnly pApplication As BExApplication

    Public Sub New(ByVal iApplication As BExApplication)
        pApplication = iApplication
    End Sub

End Class
