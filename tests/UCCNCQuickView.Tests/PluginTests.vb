''' <summary>
''' The plug-in's events as the stand-in host calls them.
''' </summary>
Public Class PluginTests

    <Fact>
    Public Sub Properties_give_author_name_and_short_version()
        Dim properties = New UCCNCplugin().Getproperties_event(New Plugininterface.Entry.Pluginproperties)
        Assert.Equal({"Dalriria Torvomex", "QuickView", "1.0"}, {properties.author, properties.pluginname, properties.pluginversion})
    End Sub

    <Fact>
    Public Sub Startup_enables_the_plugin_and_writes_its_key()
        ' With no extra lines, the host holds just the sample profile copied from the test output
        ' folder.
        Dim UC = NewHost()
        Dim plugin = StartPlugin(UC, NewFolder())
        ' Readkey reads the profile kept in memory, so it sees what the plug-in wrote through
        ' Writekey during Startup_event.
        Assert.True(plugin.Informplugin_event(Nothing))
        plugin.Startup_event()
        Assert.Equal("False", UC.Readkey("Plugins_callstartup", "UCCNC_QuickView.dll", ""))
    End Sub

    <Fact>
    Public Sub Host_below_the_minimum_version_disables_every_event()
        ' Field 902 is appended after the sample profile, and the later value replaces the earlier
        ' one. The second version text holds no number at all. An empty Requests list means no
        ' event reached the host with a Writekey, SetLED, Disablejog, Loadfile or Callbutton.
        For Each version In {"1.2115", "unknown"}
            Dim UC = NewHost("[Fields]", "902=Host stand-in ver " & version)
            Dim plugin = StartPlugin(UC, NewFolder())
            Assert.False(plugin.Informplugin_event(Nothing))
            plugin.Startup_event()
            plugin.Buttonpress_event(100, True)
            Assert.False(WithWindow(Sub() plugin.Showup_event(), Nothing))
            plugin.Shutdown_event()
            Assert.Empty(UC.Requests)
        Next
        ' A culture with a decimal comma reads the version the same way.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The version text uses a dot, and under de-DE the decimal sign is a comma, yet the test
        ' still expects the same refusal.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.False(StartPlugin(NewHost("[Fields]", "902=Host stand-in ver 1.2115"), NewFolder()).Informplugin_event(Nothing))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Hot_key_shows_the_window_only_while_the_machine_is_idle()
        Dim idle = NewHost()
        Dim plugin = StartPlugin(idle, NewFolder())
        ' WithWindow returns True only if a PluginForm became visible. In the sample profile,
        ' button 100 is expected to be the hot key and 101 is not.
        Assert.True(WithWindow(Sub() plugin.Buttonpress_event(100, True), Nothing))
        Assert.Contains("Showup start", plugin.sStatus)
        Assert.False(WithWindow(Sub() plugin.Buttonpress_event(101, True), Nothing))
        ' SetLED saves LED 54 into the profile as True, and from then on the same hot key is
        ' expected to show no window.
        idle.SetLED(True, 54)
        Assert.False(WithWindow(Sub() plugin.Buttonpress_event(100, True), Nothing))
        Dim moving = NewHost("[Machine]", "Moving=True")
        plugin = StartPlugin(moving, NewFolder())
        Assert.False(WithWindow(Sub() plugin.Buttonpress_event(100, True), Nothing))
        ' A hot key that is not a number is -1.
        Dim nokey = NewHost("[UCCNC_QuickView_config]", "HotKey=F5")
        plugin = StartPlugin(nokey, NewFolder())
        Assert.False(WithWindow(Sub() plugin.Buttonpress_event(100, True), Nothing))
        Assert.True(WithWindow(Sub() plugin.Buttonpress_event(-1, True), Nothing))
    End Sub

    <Fact>
    Public Sub Shutdown_closes_the_open_window()
        Dim UC = NewHost()
        Dim plugin = StartPlugin(UC, NewFolder())
        Assert.True(WithWindow(Sub() plugin.Showup_event(),
                               Sub(form)
                                   ' The window is up, so jogging must already be disabled. Pump
                                   ' keeps handling window messages while it waits for the
                                   ' re-enable request, and after 20 seconds it throws
                                   ' TimeoutException.
                                   Assert.Contains("Disablejog True", UC.Requests)
                                   plugin.Shutdown_event()
                                   Pump(Function() UC.Requests.Contains("Disablejog False"))
                               End Sub))
    End Sub

End Class
