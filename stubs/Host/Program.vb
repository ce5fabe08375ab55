''' <summary>
''' Stand-in for the CNC control program's start: it loads the plug-in and calls its events as the
''' host does. Arguments: [profile file] [button number]. Without a button number the window is
''' shown directly; with one, the button press goes through the plug-in's hot-key check.
''' </summary>
Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim profile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "host.profile")
        If args.Length > 0 Then profile = args(0)
        Dim UC As New Plugininterface.Entry(profile)
        Dim plugin As New UCCNC_QuickView.UCCNCplugin
        UC.Plugins("UCCNC_QuickView.dll") = plugin

        Dim properties = plugin.Getproperties_event(New Plugininterface.Entry.Pluginproperties)
        Console.WriteLine("Plugin: " & properties.pluginname & " " & properties.pluginversion & " by " & properties.author)
        plugin.Init_event(UC)
        plugin.Startup_event()
        If args.Length > 1 Then
            plugin.Buttonpress_event(CInt(args(1)), True)
        Else
            plugin.Showup_event()
        End If
        plugin.Shutdown_event()
    End Sub

End Module
