Imports System.Drawing
Imports System.Windows.Forms

''' <summary>The About box: a plain form with the product's name and file version.</summary>
Public Class BExSplashScreen
    Inherits Form

    Private Sub New(ByVal iText As String)
        Text = "About"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 140)
        Dim lLabel As New Label With {.Text = iText, .Location = New Point(12, 12), .Size = New Size(336, 80)}
        Dim lOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(273, 105)}
        Controls.Add(lLabel)
        Controls.Add(lOk)
        AcceptButton = lOk
        CancelButton = lOk
    End Sub

    ''' <summary>
    ''' Shows the About box of iApp for the given file version (Nothing when unknown) and the
    ''' extra text iInfo. The remaining arguments are not used by this plain box.
    ''' </summary>
    Public Shared Sub ShowAboutBox(ByVal iApp As BExApps, ByVal iVersion As FileVersionInfo, ByVal iInfo As String, ByVal iUnused1 As Object, ByVal iUnused2 As Object, ByVal iUnused3 As Object)
        Dim lText As String = iApp.ToString
        If iVersion IsNot Nothing Then
            If iVersion.ProductName <> "" Then lText = iVersion.ProductName
            lText &= vbCrLf & "Version " & iVersion.FileVersion
        End If
        If iInfo <> "" Then lText &= vbCrLf & iInfo
        Using lBox As New BExSplashScreen(lText)
            lBox.ShowDialog()
        End Using
    End Sub

End Class
