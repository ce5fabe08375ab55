''' <summary>
''' Stand-in for the host's plug-in interface (the CNC control program, which cannot be had here).
''' It keeps the host's state in a plain profile file of [section] and key=value lines: the host's
''' keys under their own section names, and the sections Fields, Checkboxes, LEDs, Variables,
''' Positions and Machine. What the plug-in asks the host to do is printed and kept in Requests.
''' </summary>
Public Class Entry

    Public Class Pluginproperties
        Public author As String
        Public pluginname As String
        Public pluginversion As String
    End Class

    ''' <summary>
    ''' Plug-ins the host has loaded, by file name, as Pluginshowup names them.
    ''' </summary>
    Public Plugins As New Dictionary(Of String, Object)
    Public Requests As New List(Of String)

    Private ProfileFile As String
    Private Profile As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal profilefile As String)
        Me.ProfileFile = profilefile
        Dim section As String = ""
        For Each line As String In IO.File.ReadAllLines(profilefile)
            line = line.Trim
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                section = line.Substring(1, line.Length - 2)
            ElseIf line.Contains("=") AndAlso Not line.StartsWith(";") Then
                SetValue(section, Left(line, InStr(line, "=") - 1).Trim, Mid(line, InStr(line, "=") + 1).Trim)
            End If
        Next
    End Sub

    Private Function GetValue(ByVal section As String, ByVal key As String, ByVal defaultvalue As String) As String
        If Profile.ContainsKey(section) AndAlso Profile(section).ContainsKey(key) Then Return Profile(section)(key)
        Return defaultvalue
    End Function

    Private Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As String)
        If Not Profile.ContainsKey(section) Then Profile(section) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Profile(section)(key) = value
    End Sub

    Private Sub Save()
        Dim text As New Text.StringBuilder
        For Each section In Profile
            text.AppendLine("[" & section.Key & "]")
            For Each item In section.Value
                text.AppendLine(item.Key & "=" & item.Value)
            Next
        Next
        IO.File.WriteAllText(ProfileFile, text.ToString)
    End Sub

    Private Sub Request(ByVal text As String)
        Requests.Add(text)
        Console.WriteLine("Host: " & text)
    End Sub

    Private Function GetDouble(ByVal section As String, ByVal key As String) As Double
        Return Double.Parse(GetValue(section, key, "0"), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Readkey(ByVal section As String, ByVal key As String, ByVal defaultvalue As String) As String
        Return GetValue(section, key, defaultvalue)
    End Function

    Public Sub Writekey(ByVal section As String, ByVal key As String, ByVal value As String)
        SetValue(section, key, value)
        Save()
        Request("Writekey " & section & " " & key & "=" & value)
    End Sub

    Public Function Getfield(ByVal isMainscreen As Boolean, ByVal fieldnumber As Integer) As String
        Return GetValue("Fields", fieldnumber.ToString, "")
    End Function

    Public Function Getfielddouble(ByVal isMainscreen As Boolean, ByVal fieldnumber As Integer) As Double
        Return GetDouble("Fields", fieldnumber.ToString)
    End Function

    Public Function Getcheckboxstate(ByVal isMainscreen As Boolean, ByVal checkboxnumber As Integer) As Boolean
        Return GetValue("Checkboxes", checkboxnumber.ToString, "False") = "True"
    End Function

    Public Function GetLED(ByVal lednumber As Integer) As Boolean
        Return GetValue("LEDs", lednumber.ToString, "False") = "True"
    End Function

    Public Sub SetLED(ByVal state As Boolean, ByVal lednumber As Integer)
        SetValue("LEDs", lednumber.ToString, state.ToString)
        Save()
        Request("SetLED " & lednumber & "=" & state.ToString)
    End Sub

    Public Function IsMoving() As Boolean
        Return GetValue("Machine", "Moving", "False") = "True"
    End Function

    ''' <summary>
    ''' Only records the request in this stub; the host actually turns jogging off or on.
    ''' </summary>
    Public Sub Disablejog(ByVal disable As Boolean)
        Request("Disablejog " & disable.ToString)
    End Sub

    Public Sub Pluginshowup(ByVal pluginfilename As String)
        If Plugins.ContainsKey(pluginfilename) Then Plugins(pluginfilename).Showup_event()
    End Sub

    Public Function GetMaxVar() As Integer
        Return CInt(GetDouble("Machine", "MaxVar"))
    End Function

    Public Function Getvar(ByVal varnumber As Integer) As Double
        Return GetDouble("Variables", varnumber.ToString)
    End Function

    ''' <summary>
    ''' Only records the request in this stub; the host opens the named file.
    ''' </summary>
    Public Sub Loadfile(ByVal filename As String)
        Request("Loadfile " & filename)
    End Sub

    ''' <summary>
    ''' Always False in this stub, so a caller never sees a load in progress; the host reports True
    ''' while a G-code file is still being loaded.
    ''' </summary>
    Public Function IsLoading() As Boolean
        Return False
    End Function

    Public Sub Callbutton(ByVal buttonnumber As Integer)
        Request("Callbutton " & buttonnumber)
    End Sub

    ''' <summary>
    ''' Gives the primary screen's bounds in this stub, not the position and size of the host's main
    ''' window.
    ''' </summary>
    Public Sub Getmainwindowproperties(ByRef location As Point, ByRef size As Size)
        location = Windows.Forms.Screen.PrimaryScreen.Bounds.Location
        size = Windows.Forms.Screen.PrimaryScreen.Bounds.Size
    End Sub

    Public Function GetXpos() As Double
        Return GetDouble("Positions", "X")
    End Function

    Public Function GetYpos() As Double
        Return GetDouble("Positions", "Y")
    End Function

    Public Function GetZpos() As Double
        Return GetDouble("Positions", "Z")
    End Function

    Public Function GetApos() As Double
        Return GetDouble("Positions", "A")
    End Function

    Public Function GetBpos() As Double
        Return GetDouble("Positions", "B")
    End Function

    Public Function GetCpos() As Double
        Return GetDouble("Positions", "C")
    End Function

    Public Function GetXmachpos() As Double
        Return GetDouble("Positions", "MachX")
    End Function

    Public Function GetYmachpos() As Double
        Return GetDouble("Positions", "MachY")
    End Function

    Public Function GetZmachpos() As Double
        Return GetDouble("Positions", "MachZ")
    End Function

    Public Function GetAmachpos() As Double
        Return GetDouble("Positions", "MachA")
    End Function

    Public Function GetBmachpos() As Double
        Return GetDouble("Positions", "MachB")
    End Function

    Public Function GetCmachpos() As Double
        Return GetDouble("Positions", "MachC")
    End Function

End Class
