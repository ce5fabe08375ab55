''' <summary>
''' Host entry point. The host calls the *_event members. Every event does nothing while
''' PluginEnabled is False, which happens when the host version is below MinimumVersion.
''' </summary>
Public Class UCCNCplugin
    Friend UC As Plugininterface.Entry
    Friend LoopStop As Boolean
    Friend LoopWorking As Boolean

    Private PluginEnabled As Boolean = True
    Private FirstRun As Boolean = True
    Private MyForm As PluginForm
    Friend Const MinimumVersion As Double = 1.2116
    Friend UCCNCVersion As Double = 0
    Private _beta As Boolean = False
    Friend _pluginname As String = "QuickView"
    Friend _verstr As String = "?"
    Friend _debug As Boolean = False
    Private _debugname As String = "QuickView"
    Private _debugtofile As Boolean = False
    Private _debugfile As String = ""
    Friend sStatus As String = ""
    Private HotKey As Integer = -1
    Private IsMovingFlag As Boolean = False

    Public Sub New()
        ' sStatus collects a timestamped trace of each event.
        sStatus &= DateTime.Now.ToString & " New plugin start" & vbNewLine
        sStatus &= DateTime.Now.ToString & " New plugin end" & vbNewLine
    End Sub

    'This subrutine will run imediatly after the plugin is loaded
    'The UC parameter is a reference to the UCcontrol, which is used to communicate with UCCNC
    Public Sub Init_event(ByVal UC As Plugininterface.Entry) 'Mandatory
        'Initialize the communication
        sStatus &= DateTime.Now.ToString & " Init start" & vbNewLine
        Me.UC = UC
        sStatus &= DateTime.Now.ToString & " Init end" & vbNewLine
        ' A missing or non-numeric HotKey setting becomes -1.
        If Not Integer.TryParse(UC.Readkey("UCCNC_QuickView_config", "HotKey", "-1"), HotKey) Then
            HotKey = -1
        End If
        PluginEnabled = CheckUCCNCVersion()
    End Sub

    'This subroutine can be used to pass in the properties of the plugin
    Public Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) As Plugininterface.Entry.Pluginproperties 'Mandatory
        sStatus &= DateTime.Now.ToString & " Properties" & vbNewLine
        _verstr = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        While Right(_verstr, 2) = ".0"
            _verstr = Left(_verstr, _verstr.Length - 2)
        End While
        If InStr(_verstr, ".") < 1 Then _verstr &= ".0"
        If _beta Then _verstr &= " beta"
        Properties.author = "Dalriria Torvomex"
        Properties.pluginname = _pluginname
        Properties.pluginversion = _verstr
        Return Properties
    End Function

    'This subroutine runs when the plugin is cofigured in the Plugin manager
    Public Sub Configure_event() 'Optional
        If Not PluginEnabled Then
            Return
        End If
        sStatus &= DateTime.Now.ToString & " Configure start" & vbNewLine
        sStatus &= DateTime.Now.ToString & " Configure end" & vbNewLine
    End Sub

    'This subroutine is launched right after the Init_event ended. Usually used to start background activities
    Public Sub Startup_event() 'Optional
        If Not PluginEnabled Then
            Return
        End If
        sStatus &= DateTime.Now.ToString & " Startup start" & vbNewLine
        UC.Writekey("Plugins_callstartup", "UCCNC_QuickView.dll", "False")
        sStatus &= DateTime.Now.ToString & " Startup end" & vbNewLine
    End Sub

    'This subroutine launches when the user clicks on it's button or presses the assigned key
    Public Sub Showup_event() 'Optional
        If Not PluginEnabled Then
            Return
        End If
        Try
            sStatus &= DateTime.Now.ToString & " Showup start" & vbNewLine
            If Screen.PrimaryScreen.Bounds.Width < 1024 Or Screen.PrimaryScreen.Bounds.Height < 720 Then
                MsgBox("Cannot run under 1024x720 screen resolution!")
            Else
                If MyForm Is Nothing Then
                    sStatus &= DateTime.Now.ToString & " Nothing -> New" & vbNewLine
                    MyForm = New PluginForm(Me)
                End If
                If MyForm.IsDisposed Then
                    sStatus &= DateTime.Now.ToString & " IsDisposed -> New" & vbNewLine
                    MyForm = New PluginForm(Me)
                End If
                ' ShowDialog blocks until the window is closed, and Dispose runs only after that.
                MyForm.ShowDialog()
                MyForm.Dispose()
            End If
            sStatus &= DateTime.Now.ToString & " Showup end" & vbNewLine
        Catch ex As Exception
            DebugInfo(ex.Message)
        End Try
    End Sub

    'This subroutine runs when the program cloes. Everithing should be cleaned up here
    Public Sub Shutdown_event() 'Optional
        If Not PluginEnabled Then
            Return
        End If
        Try
            ' MyForm may be Nothing or already disposed. The exception is swallowed so shutdown
            ' continues.
            MyForm.Close()
        Catch ex As Exception
        End Try
    End Sub

    'This subroutine nms in every 100ms, used to run periodic tasks
    'Use the LoopWorking flag as a semaphor, so the loop won't run again until the current iteration isn't completed
    'Set the  LoopSTOP to True to permanently disable the loop
    Public Sub Loop_event() 'Optional
        If Not PluginEnabled Then
            Return
        End If
        If LoopStop Then
            Return
        End If
        LoopWorking = True
        ' Does nothing while there is no live form.
        If MyForm Is Nothing OrElse MyForm.IsDisposed Then Return
        If FirstRun Then
            FirstRun = False
        End If
        Try
        Catch ex As Exception
        End Try
        LoopWorking = False
    End Sub

    'This function can accept strings and return strings to receive information from the main program, or from other plugins
    'By sending "dosomestuff" to the "pluginname.dll" plugin, we can trigger an action, or get an answer
    Public Function Informplugin_event(ByVal Message) As Object 'Optional
        ' A Nothing message asks whether the plugin is enabled. Any other message gets Nothing.
        If Message Is Nothing Then Return PluginEnabled 'standard call
        Return Nothing
    End Function

    'The system or the other plugins can send And receive multiple messages as strings
    Public Sub Informplugins_event(ByVal Message) 'Optional
    End Sub

    'This sub receives the step number or db25 pin number of a pressed button as a number.
    Public Sub Buttonpress_event(ByVal ButtonNumber As Integer, ByVal OnScreen As Boolean) 'Mandatory
        If Not PluginEnabled Then Return
        ' Opens the window only when the pressed button matches HotKey, the machine is not moving
        ' and LED 54 is off. Or evaluates both checks, so IsMoving always runs when the button
        ' matches.
        If ButtonNumber = HotKey AndAlso
            Not (IsMoving() Or UC.GetLED(54)) Then
            UC.Pluginshowup("UCCNC_QuickView.dll") 'IMPORTANT, include the extension
        End If
    End Sub

    'This sub is triggered when and empty field is clicked
    'Use a single textfield with numeric number and doubleclick to allow mouse control
    Public Sub Textfieldclick_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean) 'Optional
    End Sub

    'If the user types something, it will be sent here
    'The user can type the data and send a value to the calling plugin
    Public Sub Textfieldtexttyped_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean, ByVal text As String) 'Optional
    End Sub

    ''' <summary>
    ''' Reads UC.IsMoving on a separate thread. The caller spins on IsAlive, so IsMovingFlag is read
    ''' only after that thread has finished. The result is the same as a direct call, but this
    ''' thread stays busy while waiting.
    ''' </summary>
    Private Function IsMoving() As Boolean
        'create and start the thread to check
        Dim checkThread As Threading.Thread = New Threading.Thread(AddressOf CheckIsMoving)
        ' Copies the caller's culture so the check runs with the same formatting rules.
        checkThread.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture 'set the culture to that of the main thread
        checkThread.Start()

        'block the current thread until the background thread has finished
        Do
        Loop Until checkThread.IsAlive = False

        'return the result
        Return IsMovingFlag
    End Function

    'this method will be called from a back ground thread
    Private Sub CheckIsMoving()
        IsMovingFlag = UC.IsMoving()
    End Sub

#If True Then
    'This is the debug console for your plugin
    'You should disable this structure for release
    'Including such debug information will cause run-time overhead
    'This version excutes the debug information outside the Init_event subroutine due to need of initialisation!

    Friend Sub DebugInfo(ByVal str As String)
        ' StackFrame(1) is the calling method, whose name goes into the header.
        Dim parent = New StackFrame(1)
        Dim header As String = "<" + _debugname + "> [" + parent.GetMethod().Name + "] "

        If _debug Then
            WriteLines(header, str)
        End If

        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(header, str) + vbNewLine)
        End If

    End Sub

    Friend Sub DebugCodeSync(ByVal str As String)
        Dim parent = New StackFrame(1)
        Dim header As String = "<" + _debugname + "> [" + parent.GetMethod().Name + "] "

        If _debug Then
            WriteLines(header, "CodeSync")
            WriteLines(header, "  '" + str + "'")
        End If

        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(header, "CodeSync") + vbNewLine)
            System.IO.File.AppendAllText(_debugfile, SplitLines(header, "  '" + str + "'") + vbNewLine)
        End If

    End Sub

    Friend Sub DebugCodeListSync(ByVal codelist As List(Of String))
        Dim parent = New StackFrame(1)
        Dim header As String = "<" + _debugname + "> [" + parent.GetMethod().Name + "] "

        If _debug Then
            WriteLines(header, "CodeListSync")
            For Each str As String In codelist
                WriteLines(header, "  '" + str + "'")
            Next
        End If

        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(header, "CodeListSync") + vbNewLine)
            For Each str As String In codelist
                System.IO.File.AppendAllText(_debugfile, SplitLines(header, "  '" + str + "'") + vbNewLine)
            Next
        End If

    End Sub

    Private Sub WriteLines(ByVal header As String, ByVal str As String)
        ' Splits only on vbNewLine (CR LF) and writes each piece with the header in front. "a" CR
        ' LF "b" prints two lines.
        Dim pos As Integer = InStr(str, vbNewLine)
        While pos > 0
            Console.WriteLine(header + Microsoft.VisualBasic.Left(str, pos - 1))
            str = Microsoft.VisualBasic.Mid(str, pos + vbNewLine.Length)
            pos = InStr(str, vbNewLine)
        End While

        Console.WriteLine(header + str)
    End Sub

    Private Function SplitLines(ByVal header As String, ByVal str As String) As String
        Dim pos As Integer = InStr(str, vbNewLine)
        Dim ret As String = ""

        While pos > 0
            ret = ret + header + Microsoft.VisualBasic.Left(str, pos - 1)
            str = Microsoft.VisualBasic.Mid(str, pos + vbNewLine.Length)
            pos = InStr(str, vbNewLine)
        End While

        ret = ret + header + str
        Return (ret)
    End Function
#End If

    Private Function GetUCCNCVersion() As Double
        Try
            Dim value As Double
            ' Takes the text of field 902 from character 19 on (Mid is 1-based) and parses it with
            ' a dot as the decimal point, whatever the culture. A failed parse leaves 0.
            Dim str As String = Trim(UC.Getfield(True, 902))
            str = Mid(str, 19)
            Double.TryParse(str, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
            Return value
        Catch ex As Exception
            DebugInfo(ex.Message)
            Return 0
        End Try
    End Function

    Private Function CheckUCCNCVersion() As Boolean
        Try
            Dim ver As Double = GetUCCNCVersion()
            UCCNCVersion = ver
            DebugInfo("Running on UCCNC version " + ver.ToString())
            ' Versions are compared as Doubles: 1.2115 disables the plugin and 1.2116 passes. A
            ' version of 0 from a failed read also disables it.
            If ver < MinimumVersion Then
                DebugInfo("*** This version of QuickView plugin requires UCCNC " + MinimumVersion.ToString() + " or later")
                Return False
            End If
            Return True
        Catch ex As Exception
            DebugInfo(ex.Message)
            Return False
        End Try
    End Function

End Class
