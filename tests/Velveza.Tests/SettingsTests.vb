Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above turns off xUnit parallelization for every test, since all of them
''' share the static state of the loader and Harness.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub MainSettingsComeBackThroughSettings()
        ' A fresh settings folder, so the read returns what this test wrote and not an earlier
        ' file.
        SettingsModule.SettingsPath = IO.Path.Combine(IO.Path.GetTempPath(), "VelvezaTests", Guid.NewGuid().ToString)
        Dim saved As New MainSettings With {.UserLogin = "user1", .UserPassword = "AQID", .SavePassword = False}
        saved.ConnectionSettings.Protocol = "HTTP"
        saved.ConnectionSettings.Host = "srv1 Основной"
        saved.ConnectionSettings.Hosts = "localhost;srv1 Основной"
        saved.ConnectionSettings.Port = "9000"
        saved.ConnectionSettings.Crypt = True

        ' Setting and then getting Settings.MainSettings is expected to save and reload each
        ' field, including Cyrillic host names and the Crypt flag.
        Settings.MainSettings = saved
        Dim loaded As MainSettings = Settings.MainSettings

        Assert.Equal("user1", loaded.UserLogin)
        Assert.Equal("AQID", loaded.UserPassword)
        Assert.False(loaded.SavePassword)
        Assert.Equal("HTTP", loaded.ConnectionSettings.Protocol)
        Assert.Equal("srv1 Основной", loaded.ConnectionSettings.Host)
        Assert.Equal("localhost;srv1 Основной", loaded.ConnectionSettings.Hosts)
        Assert.Equal("9000", loaded.ConnectionSettings.Port)
        Assert.True(loaded.ConnectionSettings.Crypt)
    End Sub
End Class
