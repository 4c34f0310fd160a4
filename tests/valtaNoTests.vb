Public Class AppSettingsTests
    <Fact>
    Public Sub OptionsAreStoredAndReadBack()
        Dim strFile As String = Path.GetTempFileName()
        AppSettings.Initialize(strFile & ".missing")
        AppSettings.SetOption("Language", "en")
        AppSettings.SetOption("kKeyCode", Keys.F8)
        AppSettings.Store(strFile)
        AppSettings.Initialize(strFile)
        Assert.Equal("en", AppSettings.GetOption("language"))
        Assert.Equal("F8", AppSettings.GetOption("kKeyCode", "0"))
        Assert.Equal("none", AppSettings.GetOption("absent", "none"))
    End Sub
End Class
