Imports System.Windows.Forms
Imports dramevel.bi.et.Communication

''' <summary>
''' The system information dialog: the front end's version and, while connected, the backend
''' system the connection reads (system, server, client, user, language, release) with the
''' user's logon settings; it can disconnect.
''' </summary>
Public Class BExSystemProperties
    Inherits Form

    ''' <summary>
    ''' Each row has two columns, the property name and its value. AddLine adds the rows in the
    ''' order the constructor calls it, so that call order is the order the dialog shows.
    ''' </summary>
    Private ReadOnly pList As New ListView
    Private ReadOnly pDisconnect As New Button
    Private ReadOnly pClose As New Button

    ''' <summary>
    ''' The constructor is private, so the dialog can only be built through ShowSystemInformation.
    ''' The layout is fixed: a 420 by 300 client area, with the list above the two buttons.
    ''' </summary>
    Private Sub New(ByVal iAllowDisconnect As Boolean, ByVal iLogOnWithGui As Boolean, ByVal iDebugLevel As BExSAPConnection.BExDebugLevel)
        Text = "System Information"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Drawing.Size(420, 300)
        pList.View = View.Details
        pList.FullRowSelect = True
        pList.SetBounds(8, 8, 404, 248)
        pList.Columns.Add("Property", 170)
        pList.Columns.Add("Value", 220)
        pDisconnect.Text = "Disconnect"
        pDisconnect.SetBounds(232, 266, 88, 26)
        pClose.Text = "Close"
        pClose.DialogResult = DialogResult.Cancel
        pClose.SetBounds(324, 266, 88, 26)
        ' Close returns Cancel and is also the CancelButton, so pressing Escape closes the dialog
        ' the same way.
        CancelButton = pClose
        Controls.AddRange(New Control() {pList, pDisconnect, pClose})
        AddHandler pDisconnect.Click, AddressOf Disconnect_Click

        AddLine("Front end version", common.BExTrace.GetEntryAssemblyFileVersion)
        ' While there is no connection, only the front end version and a "(not connected)" line
        ' are listed.
        If CommunicationFactory.Connected Then
            Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
            AddLine("System", lConnection.BWSystem)
            AddLine("Application server", lConnection.BWAppServer)
            AddLine("Host", lConnection.BWHost)
            AddLine("Client", lConnection.BWClient)
            AddLine("User", lConnection.BWUser)
            AddLine("Language", lConnection.BWLanguage)
            AddLine("Server version", lConnection.ServerVersion)
            AddLine("Release", lConnection.ServerRelease)
            ' The flag shows as "X" when true and as an empty cell when false.
            AddLine("Log on with front-end GUI", If(iLogOnWithGui, "X", ""))
            ' With eUndefined the debug level row is left out entirely.
            If iDebugLevel <> BExSAPConnection.BExDebugLevel.eUndefined Then AddLine("Debug level", iDebugLevel.ToString)
        Else
            AddLine("System", "(not connected)")
        End If
        ' This is set after the rows are filled. The button shows only when the caller allows it
        ' and a connection exists when the dialog is built.
        pDisconnect.Visible = iAllowDisconnect AndAlso CommunicationFactory.Connected
    End Sub

    Private Sub AddLine(ByVal iName As String, ByVal iValue As String)
        ' A Nothing value becomes an empty cell, so a missing connection property still gets its
        ' row.
        pList.Items.Add(New ListViewItem(New String() {iName, If(iValue, "")}))
    End Sub

    Private Sub Disconnect_Click(ByVal iSender As Object, ByVal iArgs As EventArgs)
        CommunicationFactory.LogOff()
        ' ShowDialog returns OK only after a disconnect; Close returns Cancel.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Shows the dialog; with iAllowDisconnect and a connection it offers to disconnect.</summary>
    Public Shared Sub ShowSystemInformation(ByVal iAllowDisconnect As Boolean, ByVal iLogOnWithGui As Boolean, _
                                            ByVal iDebugLevel As BExSAPConnection.BExDebugLevel)
        ' Using disposes the form once the modal dialog closes. The dialog result is not passed
        ' back to the caller.
        Using lDialog As New BExSystemProperties(iAllowDisconnect, iLogOnWithGui, iDebugLevel)
            lDialog.ShowDialog()
        End Using
    End Sub

End Class
