''' <summary>
''' The preview window as the plug-in shows it, driven the way a user drives it.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Linear scan that returns the index of the first list row whose text begins with the prefix,
    ''' or -1 when no row does. Callers pass a trailing space after file names, such as "a " or "big
    ''' ", so one name cannot match another name that starts the same way.
    ''' </summary>
    Private Function Row(ByVal form As PluginForm, ByVal start As String) As Integer
        For i As Integer = 0 To form.lbFileSelect.Items.Count - 1
            If form.lbFileSelect.Items(i).ToString.StartsWith(start) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Reduces each row to its first space-separated word and sorts the results, so the tests
    ''' compare which rows exist regardless of list order. For example, the rows "[..]", "[sub]", "a
    ''' ..." and "d ..." become "[..]|[sub]|a|d".
    ''' </summary>
    Private Function Rows(ByVal form As PluginForm) As String
        Return String.Join("|", form.lbFileSelect.Items.Cast(Of String).Select(Function(item) Split(item.Trim)(0)).OrderBy(Function(item) item))
    End Function

    ''' <summary>
    ''' When the prefix matches no row, Row gives -1, so Open clears the selection before it clicks
    ''' the button.
    ''' </summary>
    Private Sub Open(ByVal form As PluginForm, ByVal start As String)
        form.lbFileSelect.SelectedIndex = Row(form, start)
        form.btnOpen.PerformClick()
    End Sub

    <Fact>
    Public Sub File_browser_lists_the_remembered_folder_and_selects_the_last_file()
        ' The sub folder and five files with different extensions let the test see which
        ' extensions the default type filter shows.
        Dim folder = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub"))
        For Each name In {"a.nc", "b.txt", "c.dat", "d.tap", "e.ngc"}
            WriteFile(folder, name, "G0 X1")
        Next
        ' The third argument is the remembered last file, which the list must select when the
        ' window opens.
        Dim plugin = StartPlugin(NewHost(), folder, IO.Path.Combine(folder, "d.tap"))
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Assert.Equal(folder, form.lFolder.Text)
                       ' Rows sorts the rows, so this line checks separately that the up row comes
                       ' first.
                       Assert.Equal("[..]", Split(form.lbFileSelect.Items(0))(0))
                       ' With the default filter, c.dat is not listed.
                       Assert.Equal("[..]|[sub]|a|b|d|e", Rows(form))
                       Assert.StartsWith("d ", form.lbFileSelect.SelectedItem)
                       ' After switching to the second filter entry, c.dat is listed too.
                       form.cbFileTypes.SelectedIndex = 1
                       Assert.Equal("[..]|[sub]|a|b|c|d|e", Rows(form))
                       ' f.txt is created after the listing was built, so it only appears once
                       ' Refresh is clicked.
                       WriteFile(folder, "f.txt", "")
                       form.btnRefresh.PerformClick()
                       Assert.Equal("[..]|[sub]|a|b|c|d|e|f", Rows(form))
                   End Sub)
    End Sub

    <Fact>
    Public Sub Folder_rows_open_with_and_without_the_up_row()
        Dim folder = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub1"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub2"))
        WriteFile(folder, "a.nc", "G0 X1")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       ' Opening a folder row enters that folder, and opening "[..]" returns to
                       ' the parent.
                       Open(form, "[sub2]")
                       Assert.EndsWith("/sub2", form.lFolder.Text)
                       Open(form, "[..]")
                       Assert.Equal(folder, form.lFolder.Text)
                       ' After going up, the folder just left is selected again.
                       Assert.StartsWith("[sub2]", form.lbFileSelect.SelectedItem)
                       form.btnRoot.PerformClick()
                       Assert.Equal("/", form.lFolder.Text)
                       ' The root folder lists no up row.
                       Assert.Equal(-1, Row(form, "[..]"))
                       Open(form, "[usr]")
                       Assert.Equal("/usr", form.lFolder.Text)
                       form.btnDrives.PerformClick()
                       Assert.Equal("Select drive", form.lFolder.Text)
                       ' In the drive list, the root row begins with "[/ ", which is why the
                       ' prefix includes the space.
                       Open(form, "[/ ")
                       Assert.Equal("/", form.lFolder.Text)
                       ' A folder that may not be read opens empty.
                       Open(form, "[proc]")
                       ' Opening this folder must still succeed, and the label must show the path
                       ' even though the folder cannot be listed.
                       Open(form, "[1]")
                       Open(form, "[map_files]")
                       Assert.Equal("/proc/1/map_files", form.lFolder.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Preview_fills_the_work_area_and_a_folder_row_clears_it()
        Dim folder = NewFolder()
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "sub"))
        ' Each "|" separates one program line. Here X runs from 0 to 30 and Y from 0 to 20. Z runs
        ' from -1 to 5, so the Z size is 5 - (-1) = 6.
        Dim file = WriteFile(folder, "a.nc", "G0 X0 Y0 Z5|G1 Z-1 F100|G1 X30 Y20")
        WriteFile(folder, "b.nc", "X10 Y5|X20")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       Assert.Equal("QuickView - [" & file & "]", form.Text)
                       ' The A axis is never moved, so it shows "n/a". The C size reads 0.0000.
                       Assert.Equal({"0.0000", "30.0000", "30.0000", "20.0000", "-1.0000", "6.0000", "n/a", "0.0000"},
                                    {form.lMinX.Text.Trim, form.lMaxX.Text.Trim, form.lSizeX.Text.Trim, form.lMaxY.Text.Trim,
                                     form.lMinZ.Text.Trim, form.lSizeZ.Text.Trim, form.lMinA.Text.Trim, form.lSizeC.Text.Trim})
                       Assert.EndsWith("Generating path ... OK" & vbCrLf, form.tbStatusBox.Text)
                       Assert.True(form.glcPathView.Enabled)
                       ' Axis words alone repeat the host's active modal motion.
                       Preview(form, Row(form, "b "))
                       Assert.Equal({"10.0000", "20.0000"}, {form.lMinX.Text.Trim, form.lMaxX.Text.Trim})
                       ' Selecting a folder row, rather than a file row, resets the title to plain
                       ' "QuickView" and the extents to "n/a". The test pumps until the title
                       ' changes.
                       form.lbFileSelect.SelectedIndex = Row(form, "[sub]")
                       Pump(Function() form.Text = "QuickView")
                       Assert.Equal("n/a", form.lMaxX.Text.Trim)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Selecting_another_file_aborts_the_load()
        Dim folder = NewFolder()
        ' 40000 lines keep the load running long enough to interrupt it. X takes the values i Mod
        ' 7 = 0..6 and Y takes i Mod 5 = 0..4.
        WriteFile(folder, "big.nc", String.Join("|", Enumerable.Range(1, 40000).Select(Function(i) "G1 X" & i Mod 7 & " Y" & i Mod 5)))
        Dim small = WriteFile(folder, "small.nc", "G1 X3 Y4")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       form.lbFileSelect.SelectedIndex = Row(form, "big ")
                       ' The load has started but is not yet ready when the next file is chosen.
                       Pump(Function() Not form.Code.IsReady)
                       Preview(form, Row(form, "small "))
                       Assert.Equal("QuickView - [" & small & "]", form.Text)
                       ' A max X of 3 rather than 6 shows that no value from the aborted big file
                       ' reached the work area.
                       Assert.Equal({"3.0000", "4.0000"}, {form.lMaxX.Text.Trim, form.lMaxY.Text.Trim})
                   End Sub)
    End Sub

    <Fact>
    Public Sub Compatibility_light_shows_whether_the_host_runs_the_file()
        Dim folder = NewFolder()
        WriteFile(folder, "plain.nc", "G0 X1 Y1|G1 X2")
        ' The parameter assignment "#1=1+1" is what turns the light red.
        WriteFile(folder, "calc.nc", "G0 X1 Y1|#1=1+1")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "plain "))
                       Assert.Equal(Color.Lime, form.pbUCCompat.BackColor)
                       Preview(form, Row(form, "calc "))
                       Assert.Equal(Color.Red, form.pbUCCompat.BackColor)
                       ' The light is the next file's own, whatever the last file ended with.
                       Preview(form, Row(form, "plain "))
                       Assert.Equal(Color.Lime, form.pbUCCompat.BackColor)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Soft_limits_mark_the_extent_that_reaches_them()
        Dim folder = NewFolder()
        WriteFile(folder, "a.nc", "G0 X0 Y0 Z0|G1 X30 Y10 Z-5")
        ' Only two machine positions are given. From them, the file's max X and min Z get marked,
        ' while the other four extent labels keep the default colour.
        Dim plugin = StartPlugin(NewHost("[Positions]", "MachX=480", "MachZ=-95"), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       Assert.Equal({Color.Orange, Control.DefaultBackColor, Control.DefaultBackColor, Control.DefaultBackColor, Color.Orange, Control.DefaultBackColor},
                                    {form.lMaxX.BackColor, form.lMinX.BackColor, form.lMinY.BackColor, form.lMaxY.BackColor, form.lMinZ.BackColor, form.lMaxZ.BackColor})
                   End Sub)
    End Sub

    <Fact>
    Public Sub Soft_limits_are_checked_only_with_the_led_and_the_axis_checkbox()
        Dim folder = NewFolder()
        WriteFile(folder, "a.nc", "G0 X0 Y0 Z0|G1 X30 Y10 Z-5")
        ' Each host setting is switched off in turn, and each one alone is enough to stop the
        ' marking.
        For Each off In {"[LEDs]|67=False", "[Checkboxes]|1=False"}
            Dim plugin = StartPlugin(NewHost(("[Positions]|MachX=480|" & off).Split("|"c)), folder)
            WithWindow(Sub() plugin.Showup_event(),
                       Sub(form)
                           Preview(form, Row(form, "a "))
                           Assert.Equal(Control.DefaultBackColor, form.lMaxX.BackColor)
                       End Sub)
        Next
        ' An extent that only touches a limit is marked too.
        Dim touching = StartPlugin(NewHost("[Fields]", "11=0", "12=30"), folder)
        WithWindow(Sub() touching.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       Assert.Equal({Color.Orange, Color.Orange}, {form.lMinX.BackColor, form.lMaxX.BackColor})
                   End Sub)
    End Sub

    <Fact>
    Public Sub Warnings_and_errors_are_listed_with_their_lines()
        Dim folder = NewFolder()
        WriteFile(folder, "a.nc", "G1 X#1500 W3|#1=2+")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       Assert.True(form.btnWarning.Enabled And form.btnError.Enabled)
                       Assert.Equal("Variable #1500 not initialized in line 1: G1 X#1500 W3" & vbCrLf & "Unknown word 'W3' in line 1: G1 X#1500 W3" & vbCrLf,
                                    Message(Sub() form.btnWarning.PerformClick()))
                       ' The error entry repeats the line and puts a caret five spaces in, right
                       ' after the last character of "#1=2+", followed by a blank line.
                       Assert.Equal("Syntax error in line 2: #1=2+" & vbCrLf & "#1=2+" & vbCrLf & "     ^" & vbCrLf & vbCrLf,
                                    Message(Sub() form.btnError.PerformClick()))
                   End Sub)
    End Sub

    <Fact>
    Public Sub Message_windows_list_at_most_100_warnings_and_50_errors()
        Dim folder = NewFolder()
        ' 120 warning lines and 60 error lines exceed the caps of 100 warnings and 50 errors.
        WriteFile(folder, "a.nc", String.Join("|", Enumerable.Repeat("W1", 120).Concat(Enumerable.Repeat("#1=2+", 60))))
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       Dim warnings = Message(Sub() form.btnWarning.PerformClick())
                       ' Splitting the text on the phrase gives one more piece than the number of
                       ' times it occurs, so subtracting 1 counts the messages.
                       Assert.Equal(100, Split(warnings, "Unknown word").Length - 1)
                       Assert.EndsWith("Too many warnings, only first 100 displayed." & vbCrLf, warnings)
                       Dim errors = Message(Sub() form.btnError.PerformClick())
                       Assert.Equal(50, Split(errors, "Syntax error").Length - 1)
                       Assert.EndsWith("Too many errors, only first 50 displayed." & vbCrLf, errors)
                   End Sub)
    End Sub

    <Fact>
    Public Sub View_buttons_mouse_and_saved_user_view()
        Dim folder = NewFolder()
        WriteFile(folder, "a.nc", "G0 X0 Y0 Z0|G1 X30 Y10 Z-5")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "a "))
                       ' The button label shows the current rotation and the slot that Save writes
                       ' to.
                       Assert.Equal("25°/20° to 3", form.btnRotSave.Text)
                       ' A right-button drag of 30 pixels left and 10 up turns 25°/20° into
                       ' 35°/50°.
                       Raise(form.glcPathView, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 100, 100, 0))
                       Raise(form.glcPathView, "OnMouseMove", New MouseEventArgs(MouseButtons.Right, 0, 70, 90, 0))
                       Raise(form.glcPathView, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 70, 90, 0))
                       Assert.Equal("35°/50° to 3", form.btnRotSave.Text)
                       ' Saving stores 35°/50° in slot 3. The value is recalled further down and
                       ' also in the next window.
                       form.btnRotSave.PerformClick()
                       ' One wheel notch with a delta of 120 raises the zoom from 100 to 110
                       ' percent.
                       Raise(form.glcPathView, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
                       Assert.Equal(110, PrivateField(form, "ZoomPercent"))
                       ' Double-click resets both the rotation (to 0°/0°) and the zoom (to 100).
                       Raise(form.glcPathView, "OnDoubleClick", EventArgs.Empty)
                       Assert.Equal({"0°/0° to 3", "100"}, {form.btnRotSave.Text, PrivateField(form, "ZoomPercent").ToString})
                       form.btnISOView.PerformClick()
                       Assert.Equal("25°/20° to 3", form.btnRotSave.Text)
                       ' The User button restores the rotation that was saved in slot 3.
                       form.btnUser.PerformClick()
                       Assert.Equal("35°/50° to 3", form.btnRotSave.Text)
                       form.rbOpen3.Checked = True
                   End Sub)
        ' The window is opened a second time to check that the saved view and the chosen radio
        ' button persist.
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Assert.Equal("&3 35°/50°", form.btnUser.Text)
                       Assert.True(form.rbOpen3.Checked)
                       form.rbOpen2.Checked = True
                   End Sub)
    End Sub

    <Fact>
    Public Sub Lathe_files_are_shown_in_the_xz_plane()
        Dim folder = NewFolder()
        ' turn.nc and thread.nc are shown as lathe files, and mill.nc is not. Only mill.nc and
        ' thread.nc give a Y word.
        WriteFile(folder, "turn.nc", "G0 X10 Z2|G1 Z-20 F50|X20")
        WriteFile(folder, "thread.nc", "G0 X10 Y1 Z2|G33 Z-10 K1.5")
        WriteFile(folder, "mill.nc", "G0 X10 Y5 Z2|G1 Z-1")
        Dim plugin = StartPlugin(NewHost(), folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "turn "))
                       Assert.True(form.LatheMode)
                       ' The isometric view and the first open option are disabled in lathe mode.
                       Assert.False(form.btnISOView.Enabled Or form.rbOpen1.Enabled)
                       Dim first As GCode.ViewElement = CType(PrivateField(form, "cView"), Collection)(1)
                       ' The first view element for X10 Z2 has Z in its first component and -10 in
                       ' its second.
                       Assert.Equal("2.0000,-10.0000,0.0000", first.Coord.ToString("CO"))
                       Preview(form, Row(form, "mill "))
                       Assert.False(form.LatheMode)
                       Assert.True(form.btnISOView.Enabled)
                       ' thread.nc contains Y1 and G33, and it still switches lathe mode back on.
                       Preview(form, Row(form, "thread "))
                       Assert.True(form.LatheMode)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Open_loads_the_file_into_the_host_and_cancel_forgets_it()
        Dim folder = NewFolder()
        Dim turn = WriteFile(folder, "turn.nc", "G0 X10 Z2|G1 Z-20 F50|X20")
        Dim mill = WriteFile(folder, "mill.nc", "G0 X10 Y5 Z2|G1 Z-1")
        Dim UC = NewHost()
        Dim plugin = StartPlugin(UC, folder)
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "turn "))
                       form.btnOpen.PerformClick()
                       ' The test pumps until the host has received "Disablejog False".
                       Pump(Function() UC.Requests.Contains("Disablejog False"))
                   End Sub)
        ' Opening the lathe file sends Loadfile together with LED 300 set to True and button 1015.
        ' The path is also stored as LastOpenedFile in the registry.
        Assert.Superset({"Loadfile " & turn, "SetLED 300=True", "Callbutton 1015"}.ToHashSet, UC.Requests.ToHashSet)
        Assert.Equal(turn, Microsoft.Win32.Registry.GetValue(RegistryKey, "LastOpenedFile", ""))
        UC.Requests.Clear()
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       ' The next time the window opens, it reselects the last opened file.
                       Assert.StartsWith("turn ", form.lbFileSelect.SelectedItem)
                       Preview(form, Row(form, "mill "))
                       form.btnOpen.PerformClick()
                       Pump(Function() UC.Requests.Contains("Disablejog False"))
                   End Sub)
        ' For the mill file, LED 300 is set to False and no button call is sent.
        Assert.Superset({"Loadfile " & mill, "SetLED 300=False"}.ToHashSet, UC.Requests.ToHashSet)
        Assert.DoesNotContain(UC.Requests, Function(r) r.StartsWith("Callbutton"))
        UC.Requests.Clear()
        ' A file opened before its preview has finished leaves the lathe LED and button alone.
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       Preview(form, Row(form, "turn "))
                       ' Open selects mill.nc and clicks at once, so mill.nc's preview has not
                       ' finished when the host loads it.
                       Open(form, "mill ")
                       Pump(Function() UC.Requests.Contains("Disablejog False"))
                   End Sub)
        Assert.Contains("Loadfile " & mill, UC.Requests)
        Assert.DoesNotContain(UC.Requests, Function(r) r.StartsWith("SetLED") Or r.StartsWith("Callbutton"))
        UC.Requests.Clear()
        ' Cancel sends no Loadfile and leaves LastOpenedFile as an empty string.
        WithWindow(Sub() plugin.Showup_event(), Sub(form) form.btnCancel.PerformClick())
        Assert.DoesNotContain(UC.Requests, Function(r) r.StartsWith("Loadfile"))
        Assert.Equal("", Microsoft.Win32.Registry.GetValue(RegistryKey, "LastOpenedFile", Nothing))
    End Sub

    <Fact>
    Public Sub Status_box_double_click_shows_the_event_trace()
        Dim plugin = StartPlugin(NewHost(), NewFolder())
        WithWindow(Sub() plugin.Showup_event(),
                   Sub(form)
                       ' Double-clicking the status box shows the event trace, which must contain
                       ' entries from the window's start-up.
                       Dim trace = Message(Sub() Raise(form.tbStatusBox, "OnDoubleClick", EventArgs.Empty))
                       Assert.Contains("Init start", trace)
                       Assert.Contains("Form Shown end", trace)
                   End Sub)
    End Sub

End Class
