Imports dramevel.bi.et.Communication

''' <summary>
''' Tests in the "backend" collection do not run in parallel with one another.
''' </summary>
<Collection("backend")>
Public Class ThemesTests

    Public Sub New()
        ' A fresh store for each test, so loading finds only the themes this test saved: exactly
        ' BEX_TEST first, then none.
        Environment.SetEnvironmentVariable("BWSERVER_STORE", IO.Path.Combine(IO.Path.GetTempPath(), "common-tests-" & Guid.NewGuid.ToString("N")))
    End Sub

    <Fact>
    Public Sub CheckNameAcceptsTheSuggestedNameOnly()
        ' The workbook properties suggest "BEX_" and a GUID, upper case and at most 30 characters.
        Dim lSuggested As String = "BEX_" & BExGUID.GetGuid25
        Assert.True(lSuggested.Length <= 30)
        ' CheckName returns an empty string for an acceptable name and a message otherwise; it
        ' refuses both the space and the umlaut.
        Assert.Equal("", BExThemes.CheckName(lSuggested))
        Assert.NotEqual("", BExThemes.CheckName("MY THEME"))
        Assert.NotEqual("", BExThemes.CheckName("ÄRGER"))
    End Sub

    <Fact>
    Public Sub AddedThemeIsSavedLoadedAndDeletedInTheBackend()
        Assert.True(CommunicationFactory.LogOnFromVBA(False, "DEMO", "welcome", "BWD", "localhost", 0, "001", "EN", "", ""))
        Try
            BExThemes.LoadFromBackend()
            Assert.True(BExThemes.Authorized)
            Dim lTheme As BExTheme = BExThemes.Add("BEX_TEST")
            lTheme.Styles(BExTheme.BExStyle.SAPBEXstdData).Font.FontName = "Courier"
            BExThemes.SaveToBackend()

            BExThemes.LoadFromBackend()
            Assert.Equal({"BEX_TEST"}, BExThemes.Themes)
            ' Written under SAPBEXstdData and read under stdData; the assertion needs both to
            ' reach the same style.
            Assert.Equal("Courier", BExThemes.Theme("BEX_TEST").Styles(BExTheme.BExStyle.stdData).Font.FontName)

            ' Delete takes the theme away locally at once, and the reload shows it is gone from
            ' the backend too, without a SaveToBackend.
            BExThemes.Delete("BEX_TEST")
            Assert.Null(BExThemes.Theme("BEX_TEST"))
            BExThemes.LoadFromBackend()
            Assert.Empty(BExThemes.Themes)
        Finally
            CommunicationFactory.LogOff()
        End Try
    End Sub

End Class
