''' <summary>
''' Excel stand-in: a built-in dialog, shown as a plain Forms dialog: 5 Save As (saves the
''' active workbook), 161 the colour palette (changes one colour of the active workbook), 229
''' Style (gives the selected cells a style).
''' </summary>
Public Class Dialog
    Private ReadOnly pApplication As Application
    Private ReadOnly pIndex As Integer

    Friend Sub New(ByVal iApplication As Application, ByVal iIndex As Integer)
        pApplication = iApplication
        pIndex = iIndex
    End Sub

    ''' <summary>True when the user confirms the dialog, False when it is cancelled.</summary>
    Public Function Show() As Boolean
        Dim lBook As Workbook = pApplication.ActiveWorkbook
        If lBook Is Nothing Then Return False
        Select Case pIndex
            Case 5
                If pApplication.OnWorkbookBeforeSave(lBook, True) Then Return False
                Dim lFile As Object = pApplication.GetSaveAsFilename()
                If TypeOf lFile Is Boolean Then Return False
                lBook.SaveFile(CStr(lFile))
            Case 161
                Dim lIndex As Integer = Pick("Colors", Enumerable.Range(1, 56).Select(Function(i) i & ": " & CInt(lBook.Colors(i)).ToString("X6")))
                If lIndex < 0 Then Return False
                Using lColor As New ColorDialog()
                    Dim lBgr As Integer = CInt(lBook.Colors(lIndex + 1))
                    lColor.Color = System.Drawing.Color.FromArgb(lBgr And &HFF, (lBgr >> 8) And &HFF, (lBgr >> 16) And &HFF)
                    If lColor.ShowDialog(pApplication.Window) <> DialogResult.OK Then Return False
                    lBook.Colors(lIndex + 1) = lColor.Color.R Or (CInt(lColor.Color.G) << 8) Or (CInt(lColor.Color.B) << 16)
                End Using
            Case 229
                Dim lStyles As List(Of String) = lBook.Styles.Items.Select(Function(s) s.Name).ToList()
                Dim lIndex As Integer = Pick("Style", lStyles)
                If lIndex < 0 Then Return False
                Dim lSelection As Range = TryCast(pApplication.Selection, Range)
                If lSelection IsNot Nothing Then lSelection.Style = lStyles(lIndex)
        End Select
        Return True
    End Function

    ''' <summary>A modal list to choose one entry from; its index, or -1 when cancelled.</summary>
    Private Function Pick(ByVal iTitle As String, ByVal iEntries As IEnumerable(Of String)) As Integer
        Using lForm As New Form() With {.Text = iTitle, .Width = 260, .Height = 320, .FormBorderStyle = FormBorderStyle.FixedDialog}
            Dim lList As New ListBox() With {.Dock = DockStyle.Fill, .Name = "List"}
            lList.Items.AddRange(iEntries.Cast(Of Object).ToArray())
            Dim lButtons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 34}
            Dim lOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim lCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            lButtons.Controls.AddRange({lOk, lCancel})
            lForm.Controls.AddRange({lList, lButtons})
            lForm.AcceptButton = lOk
            lForm.CancelButton = lCancel
            If lForm.ShowDialog(pApplication.Window) <> DialogResult.OK Then Return -1
            Return lList.SelectedIndex
        End Using
    End Function
End Class
