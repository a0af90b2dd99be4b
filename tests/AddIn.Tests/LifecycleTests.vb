Imports dramevel.bi.et.Communication

''' <summary>
''' The add-in's life in Excel: Excel (the stand-in) starts with
''' the macro workbook, which loads the add-in; the user works the menu and its dialogs as the
''' action lines of the stand-in do; Excel quits at the end of each test.
''' </summary>
Public Class LifecycleTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own AtExcel,
    ''' and Dispose ends it.
    ''' </summary>
    Private ReadOnly pAt As New AtExcel()

    ''' <summary>
    ''' Disposing pAt is the only cleanup here, so anything a test changes outside it, such as a
    ''' user setting, has to be put back by the test itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        pAt.Dispose()
    End Sub

    ''' <summary>The menu or toolbar entry that runs the macro, by its tag.</summary>
    Private Function Entry(ByVal iTag As String) As Excel.CommandBarControl
        ' Recursive:=True also searches inside popups, not just top-level controls; FindControl
        ' yields Nothing when no control has the tag, so a missing entry fails at its first member
        ' access, not in an assertion.
        Return pAt.Excel.CommandBars.FindControl(Tag:=iTag, Recursive:=True)
    End Function

    <Fact>
    Public Sub Start_LoadsTheAddIn_BuildsItsMenuAndToolbars()
        ' The tag and the OnAction are the same string for Connect, while BExOpen below has a tag
        ' that differs from its macro name.
        Dim lConnect As Excel.CommandBarControl = Entry("BExAnalyzer.xla!MenuConnectionConnect")
        Assert.True(lConnect.Visible)
        Assert.NotNull(lConnect.Picture)
        Assert.Equal("BExAnalyzer.xla!MenuConnectionConnect", lConnect.OnAction)
        ' Pins the exact number of toolbox controls, so adding or removing a toolbox button
        ' changes this count.
        Assert.Equal(13, pAt.Excel.CommandBars("BEx Design Toolbox").Controls.Count)
        Assert.Equal("BExAnalyzer.xla!MenuOpen", Entry("BExOpen").OnAction)
    End Sub

    <Fact>
    Public Sub Connect_AnswersTheLogonDialog_LogsOnAsTheUser()
        ' Connect returns text about what it saw; the assertions search it and pass it to
        ' Assert.True as the failure message.
        Dim lAnswer As String = pAt.Connect()
        Assert.Contains("dialog 'Logon BWD' waits", lAnswer)
        Assert.True(CommunicationFactory.Connected, lAnswer)
        Assert.Equal("DEMO", CommunicationFactory.SAPConnection.BWUser)
    End Sub

    <Fact>
    Public Sub SystemInformation_ShowsTheConnection_DisconnectLogsOff()
        pAt.Connect()
        ' "form" prints the open dialog, which is how the user name shown in System Information is
        ' checked.
        Assert.Contains("dialog 'System Information' waits", pAt.Perform("menu BEx Analyzer/System Information"))
        Assert.Contains("User: DEMO", pAt.Perform("form"))
        ' Pressing Disconnect inside the dialog logs off, and the Connect entry becomes visible
        ' again.
        pAt.Perform("press Disconnect")
        Assert.False(CommunicationFactory.Connected)
        Assert.True(Entry("BExAnalyzer.xla!MenuConnectionConnect").Visible)
    End Sub

    <Fact>
    Public Sub Quit_UnloadsTheAddIn_AndLogsOff()
        pAt.Connect()
        pAt.Perform("quit")
        Assert.False(CommunicationFactory.Connected)
        ' CommandBars(1) is the top-level menu bar; the caption has to include the ampersand of
        ' its access key, and FirstOrDefault gives Nothing when no control matches.
        Assert.Null(pAt.Excel.CommandBars(1).Controls.Cast(Of Excel.CommandBarControl).FirstOrDefault(Function(c) c.Caption = "&BEx Analyzer"))
    End Sub

    <Fact>
    Public Sub MenuAndToolbars_FollowTheConnectionAndDesignMode()
        ' The control is fetched once, before connecting, and the same object is read after each
        ' design-mode switch.
        Dim lOpen As Excel.CommandBarControl = Entry("BExOpen")
        pAt.Connect()
        Assert.False(Entry("BExAnalyzer.xla!MenuConnectionConnect").Visible)
        Assert.True(Entry("BExAnalyzer.xla!MenuConnectionDisconnect").Visible)
        pAt.Perform("button BEx Design Toolbox Design Mode")
        Assert.False(lOpen.Enabled)
        pAt.Perform("button BEx Design Toolbox Exit Design Mode")
        Assert.True(lOpen.Enabled)
    End Sub

    <Fact>
    Public Sub GlobalSettings_OK_SavesTheSettings()
        Dim lOld As Integer = BExUserSettings.MaximumHistoryEntries
        ' Always differs from lOld and stays below 50: 10 becomes 11, 49 wraps to 0.
        Dim lNew As Integer = (lOld + 1) Mod 50
        Assert.Contains("dialog 'Global Settings' waits", pAt.Perform("menu BEx Analyzer/Global Settings"))
        pAt.Perform("fill nudMaxNumberOfObjects " & lNew, "press btnOkay")
        Assert.Equal(lNew, BExUserSettings.MaximumHistoryEntries)
        ' BExUserSettings is not part of pAt, so the old value is written back.
        BExUserSettings.MaximumHistoryEntries = lOld
    End Sub

    <Fact>
    Public Sub About_ShowsTheVersion()
        ' The menu path is built from the About entry's own caption rather than written out;
        ' "form" then adds the dialog to the same answer.
        Dim lAnswer As String = pAt.Perform("menu BEx Analyzer/" & Entry("BExAnalyzer.xla!MenuDisplayAboutInfo").Caption, "form")
        Assert.Contains("dialog 'About' waits", lAnswer)
        Assert.Contains("Version ", lAnswer)
        ' After OK, form reports that no dialog remains, so OK closed About.
        Assert.Contains("no dialog is open", pAt.Perform("press OK", "form"))
    End Sub

End Class
