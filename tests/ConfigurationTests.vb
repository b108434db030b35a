''' <summary>
''' Saves and reloads the engine's configuration file. A profile that is edited and made current
''' comes back with every field set, as the current profile, next to an untouched first profile that
''' keeps Form_BigButtons, and Dirty is false after loading. A handwritten file whose CurrentProfile
''' names no listed profile makes the first profile current. In that file, a profile element without
''' ServerPort gets 12346, while a given value such as 99 is kept.
''' </summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub SavedProfilesComeBackWithAllFieldsAndTheCurrentProfile()
        Dim eng As New Engine()
        Dim p As CfgProfile = eng.Profiles(1)
        p.ServerAddress = "127.0.0.1"
        p.ServerPort = 2345
        p.BusNumber_GL = 7
        p.IgnoreLocGLInfoFromServer_InSeconds = 9
        p.UIForm = CfgProfile.UIForms.Form_List
        eng.CurrentProfile = p
        eng.SaveConfiguration()
        Assert.True(Engine.IsConfFilePresent())

        Dim loaded As New Engine()
        loaded.LoadConfiguration()
        Assert.Equal({"VelvatorKolejka", "DDW serwer"}, loaded.Profiles.Select(Function(x) x.Name))
        Dim q As CfgProfile = loaded.CurrentProfile
        Assert.Same(loaded.Profiles(1), q)
        Assert.Equal("127.0.0.1 2345 7 9 Form_List", String.Join(" ", q.ServerAddress, q.ServerPort, q.BusNumber_GL, q.IgnoreLocGLInfoFromServer_InSeconds, q.UIForm))
        Assert.Equal(CfgProfile.UIForms.Form_BigButtons, loaded.Profiles(0).UIForm)
        Assert.False(loaded.Dirty)
    End Sub

    <Fact>
    Public Sub AFileWhoseCurrentProfileIsGoneMakesTheFirstProfileCurrent()
        IO.File.WriteAllText(Engine.GetConfigurationFileName(),
            "<Configuration CurrentProfile=""Gone""><Profiles><Profile Name=""A"" /><Profile Name=""B"" ServerPort=""99"" /></Profiles></Configuration>")
        Dim eng As New Engine()
        eng.LoadConfiguration()
        Assert.Equal({"A", "B"}, eng.Profiles.Select(Function(x) x.Name))
        Assert.Same(eng.Profiles(0), eng.CurrentProfile)
        Assert.Equal(12346, eng.Profiles(0).ServerPort)
        Assert.Equal(99, eng.Profiles(1).ServerPort)
    End Sub

End Class
