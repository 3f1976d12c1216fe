Imports Microsoft.Win32


Public Class StartTests
    <Fact>
    Public Sub StartWindowOpensWithDefaultSettingsWrittenOnFirstRun()
        ' firstRun is expected to write the defaults checked below, including defaultSettings
        ' reset to 0.
        Dim start = StartProgram(firstRun:=True)
        ' Starting must not have collected any error.
        Assert.Empty(Errors)
        Assert.Equal("Receive", OnUi(Function() start.btnReceive.Text))
        ' No companion program stands beside the test host's folder.
        Assert.False(OnUi(Function() start.btnOpenFile.Visible))
        ' Language 2 gives the English captions asserted above.
        Assert.Equal("2", LSettings.Language)
        Assert.Equal("38400", LSettings.LoadingSpeed)
        Assert.Equal("0", Registry.GetValue(SettingsKey, "defaultSettings", Nothing))
        Assert.Equal("9600", Registry.GetValue(SettingsKey, "ReceiveSpeed", Nothing))
        Assert.Equal("*.pdf", Registry.GetValue(SettingsKey, "Manual", Nothing))
    End Sub
End Class
