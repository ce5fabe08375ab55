Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets up the stand-in host, G-code files and the window for the tests, and pumps the window's
''' events while a test waits.
''' </summary>
Module TestHost

    Public Const RegistryKey As String = "HKEY_CURRENT_USER\Software\DASH\UCCNC_QuickView"

    Function NewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "qv" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function WriteFile(ByVal folder As String, ByVal name As String, ByVal text As String) As String
        Dim file As String = IO.Path.Combine(folder, name)
        IO.File.WriteAllText(file, text.Replace("|", vbCrLf))
        Return file
    End Function

    ''' <summary>
    ''' A host whose profile holds the sample state; each extra line ("[Section]" or "key=value")
    ''' is added after it and overrides it.
    ''' </summary>
    Function NewHost(ByVal ParamArray extra() As String) As Plugininterface.Entry
        Dim profile As String = IO.Path.Combine(NewFolder(), "host.profile")
        IO.File.WriteAllLines(profile, IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "host.profile")).Concat(extra))
        Return New Plugininterface.Entry(profile)
    End Function

    ''' <summary>
    ''' A plug-in started by the host as the host does, with its registry settings pointing at the
    ''' folder.
    ''' </summary>
    Function StartPlugin(ByVal UC As Plugininterface.Entry, ByVal folder As String, Optional ByVal lastfile As String = "") As UCCNCplugin
        Dim plugin As New UCCNCplugin
        UC.Plugins("UCCNC_QuickView.dll") = plugin
        Microsoft.Win32.Registry.SetValue(RegistryKey, "CurrentDir", folder)
        Microsoft.Win32.Registry.SetValue(RegistryKey, "LastOpenedFile", lastfile)
        plugin.Init_event(UC)
        Return plugin
    End Function

    Sub Pump(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim limit As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > limit Then Throw New TimeoutException("condition not met")
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Runs the test's actions on the window the plug-in shows once it is up. The window is closed
    ''' afterwards unless the actions closed it. Returns whether a window was shown.
    ''' </summary>
    Function WithWindow(ByVal show As Action, ByVal actions As Action(Of PluginForm)) As Boolean
        Dim shown As Boolean = False
        Dim failure As Exception = Nothing
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim form As PluginForm = Application.OpenForms.OfType(Of PluginForm).FirstOrDefault
                If form Is Nothing OrElse Not form.Visible Then Return
                timer.Stop()
                shown = True
                Try
                    If actions IsNot Nothing Then actions(form)
                Catch ex As Exception
                    failure = ex
                End Try
                If Not form.IsDisposed AndAlso form.Visible Then form.Close()
            End Sub
        timer.Start()
        show()
        timer.Dispose()
        If failure IsNot Nothing Then Throw New Exception("window test failed", failure)
        Return shown
    End Function

    ''' <summary>
    ''' Selects a list row as a user does and waits for the preview to finish.
    ''' </summary>
    Sub Preview(ByVal form As PluginForm, ByVal row As Integer)
        form.pbUCCompat.BackColor = SystemColors.Control
        form.lbFileSelect.SelectedIndex = row
        Pump(Function() form.pbUCCompat.BackColor <> SystemColors.Control)
    End Sub

    ''' <summary>
    ''' Does what opens a message window, and gives its text once it is up, closing it.
    ''' </summary>
    Function Message(ByVal open As Action) As String
        Dim text As String = Nothing
        Dim closed As Boolean = False
        ' Asks the window to close until it has: a request made while it is still opening is lost.
        Dim watcher As New Thread(
            Sub()
                While Not closed
                    Thread.Sleep(200)
                    Try
                        For Each window In Application.OpenForms.OfType(Of MsgWindow).Where(Function(w) w.Visible).ToList
                            window.BeginInvoke(Sub()
                                                   text = window.TextBox1.Text
                                                   window.Close()
                                               End Sub)
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                End While
            End Sub)
        watcher.Start()
        open()
        closed = True
        watcher.Join()
        Return text
    End Function

    ''' <summary>
    ''' Raises a control's event as the user's mouse or keyboard does, through its On... method.
    ''' </summary>
    Sub Raise(ByVal control As Control, ByVal method As String, ByVal args As EventArgs)
        control.GetType.GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(control, {args})
    End Sub

    Function PrivateField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>
    ''' Loads G-code text through the reader as the window does and waits for it to finish.
    ''' </summary>
    Function Load(ByVal code As String, Optional ByRef view As Collection = Nothing, Optional ByVal startup() As Double = Nothing) As GCode.GCodeLoader
        Dim status As New TextBox
        Dim handle As IntPtr = status.Handle
        Dim finished As Boolean = False
        view = New Collection
        Dim loader As New GCode.GCodeLoader(view, status, New UCCNC_QuickView.ProgressBar, Sub() finished = True)
        If startup IsNot Nothing Then loader.SetStartupMemory(startup)
        loader.LoadFile(WriteFile(NewFolder(), "test.nc", code))
        Pump(Function() finished)
        Return loader
    End Function

    ''' <summary>
    ''' The path's points as "X,Y,Z" texts with 3 decimals.
    ''' </summary>
    Function Points(ByVal view As Collection) As List(Of String)
        Dim list As New List(Of String)
        For Each element As GCode.ViewElement In view
            element.Coord.ToStringDecimals = 3
            list.Add(element.Coord.ToString("CO"))
        Next
        Return list
    End Function

End Module
