''' <summary>
''' Excel stand-in: the main window: the owner of the add-in's dialogs, its handle is
''' Application.Hwnd. It shows the caption and the status bar text, nothing else.
''' </summary>
Friend Class MainWindow
    Inherits Form

    Private ReadOnly pStatus As New Label() With {.Dock = DockStyle.Bottom, .Height = 20}

    Friend Sub New(ByVal iApplication As Application)
        Text = "Excel"
        Width = 640
        Height = 480
        Controls.Add(pStatus)
        CreateHandle()
    End Sub

    Friend Sub ShowStatus(ByVal iText As String)
        pStatus.Text = iText
    End Sub
End Class
