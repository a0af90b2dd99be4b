Imports System.Reflection

''' <summary>
''' Answers the modal dialogs that a call opens on the test's thread: a timer looks at the open forms
''' and hands each newly shown one to the answer, which fills it in and closes it. What every form
''' showed is kept, so that a test can check it.
''' </summary>
Friend Class DialogAnswerer
    Implements IDisposable

    Private ReadOnly mTimer As New Timer With {.Interval = 100}
    Private ReadOnly mAnswered As New HashSet(Of Form)
    Public ReadOnly Shown As New List(Of String)

    Public Sub New(ByVal iAnswer As Action(Of Form))
        AddHandler mTimer.Tick, Sub() Answer(iAnswer)
        mTimer.Start()
    End Sub

    ''' <summary>Picks the system in the system list and logs on as the user; closes every other dialog.</summary>
    Public Shared Function LogonAs(ByVal iUser As String, ByVal iPassword As String) As Action(Of Form)
        Return Sub(iForm)
                   If iForm.Name = "SystemList" Then
                       Click(iForm, "OK")
                   ElseIf iForm.GetType.Name = "LogonCredentialDlg" Then
                       iForm.Controls.Find("txtClient", True)(0).Text = "001"
                       iForm.Controls.Find("txtUser", True)(0).Text = iUser
                       iForm.Controls.Find("txtPassword", True)(0).Text = iPassword
                       CType(iForm.Controls.Find("butOk", True)(0), Button).PerformClick()
                   Else
                       iForm.Close()
                   End If
               End Sub
    End Function

    Private Shared Sub Click(ByVal iForm As Form, ByVal iText As String)
        For Each lButton As Button In AllControls(iForm).OfType(Of Button)()
            If lButton.Text = iText Then lButton.PerformClick()
        Next
    End Sub

    Private Shared Function AllControls(ByVal iParent As Control) As IEnumerable(Of Control)
        Return iParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>The form's title, the texts of its controls and, for a message box, its message.</summary>
    Private Shared Function Describe(ByVal iForm As Form) As String
        Dim lTexts As New List(Of String) From {iForm.GetType.Name, iForm.Text}
        Dim lMessage As FieldInfo = iForm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If lMessage IsNot Nothing Then lTexts.Add(CStr(lMessage.GetValue(iForm)))
        lTexts.AddRange(AllControls(iForm).Select(Function(c) c.Text))
        Return String.Join(" | ", lTexts)
    End Function

    Private Sub Answer(ByVal iAnswer As Action(Of Form))
        mAnswered.RemoveWhere(Function(f) Not f.Visible)
        For Each lForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
            If lForm.Visible AndAlso mAnswered.Add(lForm) Then
                Shown.Add(Describe(lForm))
                ' A call that keeps asking is cancelled.
                If Shown.Count > 10 Then lForm.Close() Else iAnswer(lForm)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

End Class
