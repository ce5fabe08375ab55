' Turns a G-code program into a drawable tool path and a per-line debug trace.
' GCodeLoader.LoadFile reads the lines and starts ProcessFile on a worker thread. ProcessFile
' first finds O-word subroutines closed by M99, then walks the program with the line counter PC,
' splitting each line into words with GetCommandByRegEx2 and applying them to modal state: motion,
' plane, distance mode, offsets and canned-cycle parameters. Moves become ViewElement records in
' the caller's view collection and grow the XYZ and ABC work-area boxes, while each interpreted
' line leaves a CDebugElement snapshot in cDebug keyed by its running index. ResetReader clears
' all output before each load, and IsReady stays False from the start of a load until the worker
' finishes or aborts, or the file cannot be read.
Imports System.Text.RegularExpressions
Imports System.Threading

Class GCode

    ''' <summary>
    ''' Value-type form of one trace step: program counter, file line, last variable write and a
    ''' step-over target, without the modal state that CDebugElement carries.
    ''' </summary>
    Friend Structure TDebug
        Dim DebugPC As Integer
        Dim LineNo As Integer
        Dim VarChanged As Boolean
        Dim VarPtr As Integer
        Dim VarValue As Double
        Dim StepOverLine As Integer
        Dim Command As String
    End Structure

    ''' <summary>
    ''' One step of the debug trace plus the modal state in force after it. ProcessFile keeps one
    ''' running instance, changes it as words are applied, and stores copies made with the copy
    ''' constructor, so each stored entry keeps the state of its own line. The strings hold display
    ''' text such as "G17" or "M5-Off", not numeric codes.
    ''' </summary>
    Friend Class CDebugElement
        ''' <summary>
        ''' Running index of interpreted lines and the key of the entry in cDebug; LineNo is the
        ''' 1-based file line the entry came from.
        ''' </summary>
        Public DebugPC As Integer
        Public LineNo As Integer
        Public VarChanged As Boolean
        Public VarPtr As Integer
        Public VarValue As Double
        ''' <summary>
        ''' Set only on the entry of an M98 line, once the last repeat returns: it then holds the
        ''' DebugPC just after the M99 line, so a debugger can skip the subroutine body. Every other
        ''' entry keeps 0.
        ''' </summary>
        Public StepOverPC As Integer
        Public Command As String
        Public G5xMode As String
        ''' <summary>
        ''' Offsets and the current position are Point3D objects, so the copy constructor rebuilds
        ''' them instead of sharing them with the running record.
        ''' </summary>
        Public G5xOffset As Point3D
        Public G52Offset As Point3D
        Public G92Offset As Point3D
        Public CurrCoords As Point3D
        Public Plane As String
        Public Units As String
        Public Group1 As String
        Public AbsMode As String
        Public AbsArcCentre As String
        Public Feed As String
        Public SpindleS As String
        Public SpindleM As String
        Public M7 As String
        Public M8 As String

        ''' <summary>
        ''' Sums the program position with the work offset, the G52 shift and the G92 shift on a
        ''' fresh copy, so CurrCoords itself is not changed. With CurrCoords X=5 and a G52 shift of
        ''' X=5, the result has X=10.
        ''' </summary>
        Public ReadOnly Property MachCoords() As Point3D
            Get
                Dim mpos As New Point3D(CurrCoords)
                mpos.Add(G5xOffset)
                mpos.Add(G52Offset)
                mpos.Add(G92Offset)
                Return mpos
            End Get
        End Property

        ''' <summary>
        ''' Defaults describe the start of a run: G54, XY plane, metric, rapid motion, absolute
        ''' distances, incremental arc centres, spindle and coolant off. Feed and speed strings are
        ''' display placeholders until F or S words replace them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            DebugPC = 0
            LineNo = 0
            VarChanged = False
            VarPtr = 0
            VarValue = 0.0
            StepOverPC = 0
            Command = ""
            G5xMode = "G54"
            G5xOffset = New Point3D(0, 0, 0)
            G52Offset = New Point3D(0, 0, 0)
            G92Offset = New Point3D(0, 0, 0)
            CurrCoords = New Point3D(0, 0, 0)
            Plane = "G17"
            Units = "G21"
            Group1 = "G00"
            AbsMode = "G90"
            AbsArcCentre = "G91.1"
            Feed = "F100"
            SpindleS = "S10"
            SpindleM = "M5-Off"
            M7 = "M7-Off"
            M8 = "M8-Off"
        End Sub

        ''' <summary>
        ''' Copies every field; the Point3D fields are built anew so that later changes to the
        ''' running record, such as G52Offset.Update or CurrCoords.Update, do not reach entries
        ''' already stored.
        ''' </summary>
        Public Sub New(newitem As CDebugElement)
            DebugPC = newitem.DebugPC
            LineNo = newitem.LineNo
            VarChanged = newitem.VarChanged
            VarPtr = newitem.VarPtr
            VarValue = newitem.VarValue
            StepOverPC = newitem.StepOverPC
            Command = newitem.Command
            G5xMode = newitem.G5xMode
            G5xOffset = New Point3D(newitem.G5xOffset)
            G52Offset = New Point3D(newitem.G52Offset)
            G92Offset = New Point3D(newitem.G92Offset)
            CurrCoords = New Point3D(newitem.CurrCoords)
            Plane = newitem.Plane
            Units = newitem.Units
            Group1 = newitem.Group1
            AbsMode = newitem.AbsMode
            AbsArcCentre = newitem.AbsArcCentre
            Feed = newitem.Feed
            SpindleS = newitem.SpindleS
            SpindleM = newitem.SpindleM
            M7 = newitem.M7
            M8 = newitem.M8
        End Sub
    End Class

    ''' <summary>
    ''' One vertex of the drawn path. LineNo holds the DebugPC of the trace entry that made it, not
    ''' the file line. GCode tags the kind of move: 0 rapid, 1 feed, 2 arc segment, 31 probe, 33
    ''' thread, 3301 tapping, 76 threading cut, 83 canned-cycle move, 52 offset change. Coord
    ''' already includes the G52 and G92 shifts.
    ''' </summary>
    Structure ViewElement
        Dim LineNo As Integer
        Dim GCode As Integer
        Dim Coord As Point3D
        Dim Coord1 As Point3D
        Dim Coord2 As Point3D
        Dim Coord3 As Point3D
        Dim Double1 As Double
        Dim Double2 As Double
        Dim Double3 As Double
        Dim Flag1 As Boolean
        Dim Laser As Boolean
    End Structure


    ''' <summary>
    ''' Owns the program lines, the expression evaluator with its variable memory, and all outputs;
    ''' a single load runs at a time, guarded by ReaderIsReady.
    ''' </summary>
    Friend Class GCodeLoader

        ''' <summary>
        ''' Type of the finish callback, which ProcessFile runs through the status box's Invoke.
        ''' </summary>
        Public Delegate Sub ProcNoPars()

        ''' <summary>
        ''' Span of an O-word subroutine: ONum from the O word, StartLine on the O line itself and
        ''' EndLine on the M99 that closed it, both as 1-based file lines.
        ''' </summary>
        Private Class Subroutine
            Public ONum As Integer
            Public StartLine As Integer
            Public EndLine As Integer

            Public Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByRef value As Subroutine)
                ONum = value.ONum
                StartLine = value.StartLine
                EndLine = value.EndLine
            End Sub

            Public Sub New(_onum As Integer, _startline As Integer, _endline As Integer)
                ONum = _onum
                StartLine = _startline
                EndLine = _endline
            End Sub

            ''' <summary>
            ''' Linear search by number that returns a copy of the first match, or Nothing when no
            ''' span has that number, in which case M98 does nothing. With duplicate O numbers, only
            ''' the first one in the list is ever called.
            ''' </summary>
            Public Shared Function Find(ByRef slist As List(Of Subroutine), key As Integer) As Subroutine
                For Each sr As Subroutine In slist
                    If sr.ONum = key Then
                        Return New Subroutine(sr)
                    End If
                Next
                Return Nothing
            End Function

        End Class

        ''' <summary>
        ''' Entry in cWarning or cError. PC is the file line, 0 for problems in the ActiveModal
        ''' string. Errors use Code 0 with Str1 to Str3 holding the evaluator's error text, parsed
        ''' text and error marker; warnings hold an eWarning in Code and the word or message in
        ''' Str1, and MemUndef warnings the memory index in Int1.
        ''' </summary>
        Public Structure TDebugMessage
            Dim Code As Integer
            Dim PC As Integer
            Dim Int1 As Integer
            Dim Int2 As Integer
            Dim Int3 As Integer
            Dim Str1 As String
            Dim Str2 As String
            Dim Str3 As String
        End Structure

        Enum eWarning
            General
            MemUndef
            WordUndef
            NotSupported
        End Enum

        ''' <summary>
        ''' Result of splitting one line: axis and parameter values, a Has flag per address letter
        ''' taken from the evaluator's Completed state, and Command, the ordered list of G, M, N, O,
        ''' comment, macro and F/S marker words. Command stays Nothing for a line that has none of
        ''' these words.
        ''' </summary>
        Private Structure CNCMovement
            Public ABC As Point3D
            Public IJK As Point3D
            Public XYZ As Point3D
            Public Command() As String
            Public ParD As Double?        'WARNING!!! Unused/Unchecked
            Public ParE As Double?
            Public ParF As Double?
            Public ParH As Double?        'WARNING!!! Unused/Unchecked
            Public ParL As Double?
            Public ParP As Double?
            Public ParQ As Double?
            Public ParR As Double?
            Public ParS As Double?
            Public ParT As Double?        'WARNING!!! Unused/Unchecked
            Public HasA As Boolean
            Public HasB As Boolean
            Public HasC As Boolean
            Public HasD As Boolean       'WARNING!!! Unused/Unchecked
            Public HasE As Boolean
            Public HasF As Boolean
            Public HasH As Boolean       'WARNING!!! Unused/Unchecked
            Public HasI As Boolean
            Public HasJ As Boolean
            Public HasK As Boolean
            Public HasL As Boolean
            Public HasP As Boolean
            Public HasQ As Boolean
            Public HasR As Boolean
            Public HasS As Boolean
            Public HasT As Boolean
            Public HasX As Boolean
            Public HasY As Boolean
            Public HasZ As Boolean
        End Structure

        ''' <summary>
        ''' cDebug holds CDebugElement copies keyed by DebugPC as text; cDebugMemory holds each
        ''' variable index written by a # line once, keyed by the index text.
        ''' </summary>
        Public cDebug As New Collection
        Public cDebugMemory As New Collection
        Public cWarning As New Collection
        Public cError As New Collection
        ''' <summary>
        ''' Alternatives in order: an address letter with a plain number, a G code with optional
        ''' decimal parts, an M number opening a brace, a closing brace, M/N/O/T numbers, a letter
        ''' with # or ## and a variable number, a #n= assignment, the @ end marker, and a
        ''' parenthesised comment. The comment part is greedy and runs to the last closing
        ''' parenthesis on the line.
        ''' </summary>
        Private sControlsPattern As String = "(([abcdefhijklpqrsxyz]\s*[+-]?([0-9]+([\.,][0-9]*)?|[\.,][0-9]+)\s*)|([g]\s*\d+([\.][0-9])*\s*)|(m\s*\d+\s*{\s*)|(}\s*)|([mnot]\s*\d+\s*)|([abcdefhijklpqrstxyz]\s*#\s*\d+\s*)|([abcdefhijklpqrstxyz]\s*##\s*\d+\s*)|(#\s*\d+\s*=)|(@)|(\(.*\))\s*)"
        Private sAnalyzePattern As String = "(([om]\s*\d+\s*)|(\(.*\))\s*)" ' used to catch o-words, m99 (outside comments)
        ''' <summary>
        ''' Set True by the constructors and ResetReader and otherwise only cleared or ANDed down,
        ''' so one unsupported word anywhere makes the whole file count as incompatible.
        ''' </summary>
        Private bUCCNC As Boolean
        ''' <summary>
        ''' ReaderIsReady is False while a load runs; AbortReader asks the worker to stop at its
        ''' next check; Aborted tells Abort that the worker has stopped.
        ''' </summary>
        Private ReaderIsReady As Boolean
        Private AbortReader As Boolean
        Private Aborted As Boolean
        ''' <summary>
        ''' 6000 variable cells passed to the evaluator; after a # line, the trace reads the changed
        ''' cell straight from this array.
        ''' </summary>
        Private Memory(5999) As Double
        Private Evaluator As New cEval(Memory)
        ''' <summary>
        ''' When set, ResetReader seeds the evaluator from this array instead of a plain reset.
        ''' </summary>
        Private StartupMemory() As Double
        ''' <summary>
        ''' Bounding boxes of every drawn XYZ point and of the rotary ABC positions, both with
        ''' offsets added; ResetReader invalidates them.
        ''' </summary>
        Private WAreaXYZ As New Rectangle3D
        Private WAreaABC As New Rectangle3D
        ''' <summary>
        ''' Modal words assumed before the first line, separated by |. ProcessFile applies only
        ''' motion, plane, distance mode and retract mode from them; the other listed G words are
        ''' accepted without effect, and anything else gives a NotSupported warning.
        ''' </summary>
        Private ActiveModal As String = "G0|G17|G40|G50|G54|G69|G64|G90|G98"
        Private TabSize As Integer = 4

        ''' <summary>
        ''' Turns each undefined-memory read recorded by the evaluator into a MemUndef warning at
        ''' line ln; callers run it after every evaluation.
        ''' </summary>
        Private Sub CheckVarRead(ByRef ev As cEval, ln As Integer)
            If ev.IsMemReadWarning Then
                Dim w As cEval.TMemRead
                For Each w In ev.MemReadWarning
                    cWarning.Add(New TDebugMessage With {.Code = eWarning.MemUndef, .PC = ln, .Int1 = w.Index})
                Next
            End If
        End Sub

        ''' <summary>
        ''' Program lines as read, 0-based, while ProcessFile's PC is 1-based, so the line at PC is
        ''' aCodeFile(PC - 1).
        ''' </summary>
        Dim aCodeFile() As String

        ''' <summary>
        ''' 0-based access to the raw lines; after a reset the array is empty, so any index throws.
        ''' </summary>
        Default ReadOnly Property Line(ptr As Integer) As String
            Get
                Return aCodeFile(ptr)
            End Get
        End Property

        ''' <summary>
        ''' Returns the upper bound, one less than the line count: 0 for a one-line file and -1
        ''' after a reset.
        ''' </summary>
        ReadOnly Property Lines() As Integer
            Get
                Return UBound(aCodeFile)
            End Get
        End Property

        ''' <summary>
        ''' True only when at least two lines are loaded, since the upper bound must exceed 0; False
        ''' before any load.
        ''' </summary>
        ReadOnly Property IsTraceable() As Boolean
            Get
                If aCodeFile IsNot Nothing Then
                    If UBound(aCodeFile) > 0 Then Return True
                End If
                Return False
            End Get
        End Property

        Private cView As Collection
        Private tbStatusText As TextBox
        Private pbStatusBar As ProgressBar
        Private FinishProc As ProcNoPars = Nothing


        ReadOnly Property UCCNCCompatible() As Boolean
            Get
                Return bUCCNC
            End Get
        End Property

        ReadOnly Property IsReady() As Boolean
            Get
                Return ReaderIsReady
            End Get
        End Property

        ''' <summary>
        ''' Runs after a complete pass only; an aborted pass or a file that cannot be read never
        ''' calls it.
        ''' </summary>
        Property SetFinishProc() As ProcNoPars
            Get
                Return FinishProc
            End Get
            Set(value As ProcNoPars)
                FinishProc = value
            End Set
        End Property

        ReadOnly Property WorkArea() As Rectangle3D
            Get
                Return WAreaXYZ
            End Get
        End Property

        ReadOnly Property WorkAreaABC() As Rectangle3D
            Get
                Return WAreaABC
            End Get
        End Property

        ''' <summary>
        ''' ViewColl receives the path, StatusText the progress log and StatusBar the progress; all
        ''' three are kept for every later load.
        ''' </summary>
        Sub New(ByRef ViewColl As Collection, ByRef StatusText As TextBox, ByRef StatusBar As ProgressBar)
            cView = ViewColl
            tbStatusText = StatusText
            pbStatusBar = StatusBar
            bUCCNC = True
            ReaderIsReady = True
            AbortReader = False
            FinishProc = Nothing
        End Sub

        ''' <summary>
        ''' Same as the other constructor, with the finish callback set at once.
        ''' </summary>
        Sub New(ByRef ViewColl As Collection, ByRef StatusText As TextBox, ByRef StatusBar As ProgressBar, ByVal Finish As ProcNoPars)
            cView = ViewColl
            tbStatusText = StatusText
            pbStatusBar = StatusBar
            bUCCNC = True
            ReaderIsReady = True
            AbortReader = False
            FinishProc = Finish
        End Sub

        ''' <summary>
        ''' Clears every output, resets the evaluator memory, empties the program lines and restarts
        ''' the progress bar. LoadFile calls it before reading, and the worker calls it on abort; it
        ''' leaves ReaderIsReady to those callers.
        ''' </summary>
        Sub ResetReader()
            cView.Clear()
            cDebug.Clear()
            cDebugMemory.Clear()
            cWarning.Clear()
            cError.Clear()
            If StartupMemory IsNot Nothing Then
                Evaluator.Reset(StartupMemory)
            Else
                Evaluator.Reset()
            End If
            bUCCNC = True
            AbortReader = False
            ' ReDim to -1 leaves an empty array, so Lines returns -1 and IsTraceable returns
            ' False.
            ReDim aCodeFile(-1)
            pbStatusBar.Value = 0
            pbStatusBar.Maximum = 1
            WAreaXYZ.Invalidate()
            WAreaABC.Invalidate()
        End Sub

        ''' <summary>
        ''' Keeps a reference to the caller's array rather than a copy, so later changes to it are
        ''' used at the next reset.
        ''' </summary>
        Sub SetStartupMemory(ByRef MemoryArray() As Double)
            StartupMemory = MemoryArray
        End Sub

        Sub ClearStartupMemory()
            StartupMemory = Nothing
        End Sub

        Sub SetActiveModal(value As String)
            ActiveModal = value
        End Sub

        Function GetActiveModal() As String
            Return ActiveModal
        End Function

        ''' <summary>
        ''' Returns at once while another load is running. On success the lines are in place and
        ''' ProcessFile continues on a new thread; the caller learns of the end through IsReady or
        ''' the finish callback.
        ''' </summary>
        Sub LoadFile(sFileName As String)
            If Not ReaderIsReady Then Exit Sub
            ReaderIsReady = False
            ResetReader()
            tbStatusText.Clear()
            tbStatusText.AppendText("Reading file ... ")
            ' The file is read on the calling thread, and only the parsing runs on the new thread.
            ' A file that cannot be read leaves the reader ready for the next one.
            Try
                aCodeFile = IO.File.ReadAllLines(sFileName)
            Catch ex As Exception
                tbStatusText.AppendText(ex.Message & vbCrLf)
                ReaderIsReady = True
                Exit Sub
            End Try
            tbStatusText.AppendText("OK" & vbCrLf)
            Dim loader As New Thread(AddressOf ProcessFile)
            loader.Start()
        End Sub

        ''' <summary>
        ''' Does nothing when no load is running. Otherwise it raises AbortReader and pumps window
        ''' messages until DoAbort sees the worker stop; when called on the window's thread, this
        ''' pumping lets the worker's Invoke calls on the status box complete instead of waiting
        ''' forever.
        ''' </summary>
        Sub Abort()
            If ReaderIsReady Then Exit Sub
            AbortReader = True
            Aborted = False
            Dim aborter As New Thread(AddressOf DoAbort)
            aborter.Start()
            While Not Aborted
                Application.DoEvents()
            End While
            tbStatusText.AppendText("Aborted" & vbCrLf)
        End Sub

        ''' <summary>
        ''' Polls every 10 ms until the worker has set ReaderIsReady, then releases Abort through
        ''' Aborted.
        ''' </summary>
        Private Sub DoAbort()
            While Not ReaderIsReady
                Thread.Sleep(10)
            End While
            Aborted = True
        End Sub

        ''' <summary>
        ''' Splits one line into words with sControlsPattern and turns them into a CNCMovement.
        ''' Value words go through the shared evaluator, so # references use the memory as it stands
        ''' now; ssz is the file line recorded in every warning and error. Command keeps the words
        ''' in line order, which is the order ProcessFile applies them in.
        ''' </summary>
        Private Function GetCommandByRegEx2(sor As String, ssz As Integer) As CNCMovement
            Dim inmacro As Boolean
            Dim words As Collection
            Dim lastpos, pos As Integer
            Dim macro As String
            Dim result As New CNCMovement
            result.ABC = New Point3D
            result.IJK = New Point3D
            result.XYZ = New Point3D
            result.HasA = False
            result.HasB = False
            result.HasC = False
            result.HasD = False
            result.HasE = False
            result.HasF = False
            result.HasH = False
            result.HasI = False
            result.HasJ = False
            result.HasK = False
            result.HasL = False
            result.HasP = False
            result.HasQ = False
            result.HasR = False
            result.HasS = False
            result.HasT = False
            result.HasX = False
            result.HasY = False
            result.HasZ = False
            ' Tabs are removed before matching, so a tab inside a word joins its parts.
            Dim line As String = Trim(sor.Replace(vbTab, ""))
            Dim word As String = ""
            pos = 0
            lastpos = 0
            ' A line starting with % is rewritten as a comment so it comes out as one ignorable
            ' word.
            If Left(line, 1) = "%" Then line = "(" & Mid(line, 2) & ")"
            ' The @ sentinel always matches last, so unmatched text between the final real word
            ' and the end of the line is still cut out as a word; Case "@" then ignores the
            ' sentinel itself.
            line &= "@"
            words = New Collection
            Dim part As String = ""
            inmacro = False
            macro = ""
            Try
                Dim match As Match = Regex.Match(line, sControlsPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                While match.Success
                    word = match.Groups(1).Value
                    pos = match.Groups(1).Index
                    ' Text the pattern skipped between matches becomes its own word and is later
                    ' handled by its first letter like any other. For "X10 ?? Y2" the words are
                    ' X10, ??, Y2 and @, and ?? ends as a WordUndef warning. Match indexes are
                    ' 0-based and Mid is 1-based, hence lastpos + 1.
                    If pos <> lastpos Then
                        part = Mid(line, lastpos + 1, pos - lastpos)
                        part = Trim(part.ToUpper)
                        words.Add(part)
                    End If
                    lastpos = pos + match.Groups(1).Length
                    part = Trim(word.ToUpper)
                    words.Add(part)
                    match = match.NextMatch()
                End While
            Catch ex As TimeoutException
                tbStatusText.Invoke(Sub() tbStatusText.AppendText("Oops!" & vbCrLf))
            End Try
            For Each part In words
                ' Spaces inside a word are dropped, so "G 1" becomes G1 and then G01, and "X 10"
                ' becomes X10; comments keep their spacing.
                If Left(part, 1) <> "(" Then part = part.Replace(" ", "")
                ' Inside a macro brace every word is appended to the macro text without being
                ' applied, until the closing brace adds the whole macro, such as M100{X1}, as one
                ' Command entry.
                If inmacro Then
                    macro &= part
                    If part = "}" Then
                        inmacro = False
                        Utils.AddToArray(result.Command, macro)
                    End If
                Else
                    Select Case Left(part, 1)
                        Case "A"
                            ' Each value word evaluates the text after its letter. On success the
                            ' value is stored and the Has flag follows the evaluator's Completed
                            ' state; on failure an error is logged and the word is left out of the
                            ' result.
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ABC.X = Evaluator.Result
                                result.HasA = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "B"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ABC.Y = Evaluator.Result
                                result.HasB = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "C"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ABC.Z = Evaluator.Result
                                result.HasC = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "D"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParD = Evaluator.Result
                                result.HasD = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "E"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParE = Evaluator.Result
                                result.HasE = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "F"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParF = Evaluator.Result
                                result.HasF = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                                ' F also appends an "F" marker so the feed reaches the trace in
                                ' word order; S does the same further down.
                                Utils.AddToArray(result.Command, "F")
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "G"
                            ' Single-digit G codes are padded to two digits, so G0 becomes G00 and
                            ' G1 becomes G01, matching the Case labels in ProcessFile; G17 or
                            ' G33.1 pass unchanged.
                            If Len(part) = 2 Then
                                Utils.AddToArray(result.Command, "G0" & Right(part, 1))
                            Else
                                Utils.AddToArray(result.Command, part)
                            End If
                        Case "H"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParH = Evaluator.Result
                                result.HasH = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "I"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.IJK.X = Evaluator.Result
                                result.HasI = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "J"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.IJK.Y = Evaluator.Result
                                result.HasJ = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "K"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.IJK.Z = Evaluator.Result
                                result.HasK = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "L"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParL = Evaluator.Result
                                result.HasL = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "M"
                            ' An M with an opening brace starts macro collection; M words without
                            ' one are padded like G words, so M3 becomes M03.
                            If Right(part, 1) = "{" Then
                                If Len(part) = 2 Then
                                    macro = "M0" & Right(part, 1)
                                Else
                                    macro = part
                                End If
                                inmacro = True
                            ElseIf Len(part) = 2 Then
                                Utils.AddToArray(result.Command, "M0" & Right(part, 1))
                            Else
                                Utils.AddToArray(result.Command, part)
                            End If
                        ' N and O words are passed on unchanged; ProcessFile has no case for them,
                        ' so they have no effect there.
                        Case "N"
                            Utils.AddToArray(result.Command, part)
                        Case "O"
                            Utils.AddToArray(result.Command, part)
                        Case "P"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParP = Evaluator.Result
                                result.HasP = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "Q"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParQ = Evaluator.Result
                                result.HasQ = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "R"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParR = Evaluator.Result
                                result.HasR = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "S"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParS = Evaluator.Result
                                result.HasS = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                                Utils.AddToArray(result.Command, "S")
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "T"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.ParT = Evaluator.Result
                                result.HasT = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "X"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.XYZ.X = Evaluator.Result
                                result.HasX = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "Y"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.XYZ.Y = Evaluator.Result
                                result.HasY = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        Case "Z"
                            If Evaluator.Evaluate(Mid(part, 2)) Then
                                result.XYZ.Z = Evaluator.Result
                                result.HasZ = Evaluator.Completed
                                CheckVarRead(Evaluator, ssz)
                            Else
                                cError.Add(New TDebugMessage With {.Code = 0, .PC = ssz, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                            End If
                        ' Comments stay in Command, reach Case Else in ProcessFile and have no
                        ' effect.
                        Case "("
                            Utils.AddToArray(result.Command, part)
                        Case "@"
                        ' Any other leading character, including stray text cut out between words,
                        ' becomes a WordUndef warning.
                        Case Else
                            cWarning.Add(New TDebugMessage With {.Code = eWarning.WordUndef, .PC = ssz, .Str1 = part})
                    End Select
                    ' The evaluator's compatibility flags are folded in after every applied word,
                    ' so one incompatible expression clears bUCCNC for the whole file.
                    bUCCNC = bUCCNC And Evaluator.UCCNCCompatible And Evaluator.UCCNCWordCompatible
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Worker pass over the loaded lines in two phases: it first finds subroutine spans, then
        ''' applies the program from its first line, following M98 calls and M99 returns, until the
        ''' last line or an end-of-program word. It ends by marking the reader ready and running the
        ''' finish callback; an abort request seen at a check resets everything and returns without
        ''' the callback.
        ''' </summary>
        Private Sub ProcessFile()
            Dim P, Q, R As Nullable(Of Double)
            Dim firstpoint As Boolean = True
            Dim hascentre, isabsolute As Boolean
            Dim cmds() As String
            Dim circen As Point3D
            Dim stepangle, zstep, endangle, startangle, segments As Double
            Dim cmd As New CNCMovement
            Dim t As String
            Dim sr As List(Of Subroutine)
            Dim debug, dtmp As CDebugElement
            Dim target As Point3D
            Dim keep_retract, endofprog As Boolean
            Dim g52offsetABC, g52offset, g92offsetABC, g92offset As Point3D
            Dim nGroup1, lastmotion As String
            Dim ijk As Point3D
            Dim ln As Integer
            Dim laser_is_on, spindle_dir, laser_is_fired As Boolean
            Dim lastabc, cannedpt, startpoint, lastxyz As Point3D
            ' O words seen since the last M99; each M99 closes all of them at once.
            Dim m99subs As List(Of Subroutine)
            ' MDI Var's
            Dim msubs As New CNCMovement
            ln = 0
            ' Closed subroutine spans that M98 searches.
            sr = New List(Of Subroutine)
            Dim lastline As Integer
            Dim oregex As Match
            Dim tmp1, tmp, offsetabc, offsetxyz As Point3D
            Dim PC As Integer
            Dim ActivePlane As Point3D.Plane
            Dim PlaneName As String
            Dim drawpoint As Point3D
            Dim s, cmdstr As String
            Dim sr1 As Subroutine
            ' Call stack for M98 and M99: each active call holds four integers, pushed as caller
            ' DebugPC, caller line, remaining repeats and loop start line.
            Dim opstack As New IntStack
            Dim lpcnt, retpc As Integer
            Dim macro As String
            Dim cannedxyz As Point3D
            Dim sub1 As Subroutine
            Dim c As String
            Dim seg, startx, entrytaper, exittaper, cutstep, threaddepth As Double
            Dim newpoint2, newpoint As Point3D
            Dim depth, zshift As Double
            Dim i As Integer
            Dim word As String

            'Read Subprogs
            tbStatusText.Invoke(Sub() tbStatusText.AppendText("Analyzing ... "))
            m99subs = New List(Of Subroutine)
            'Part 1: Search and list all subroutines and their start and end position
            pbStatusBar.Maximum = UBound(aCodeFile)
            ln = 0
            ' Phase 1 counts lines from 1 in ln, the same numbering PC uses in phase 2.
            For Each cmdstr In aCodeFile
                ln += 1
                ' sAnalyzePattern matches O and M words and whole comments; a comment match starts
                ' with "(" and matches no case, so an O or M99 written inside a comment marks no
                ' subroutine.
                oregex = Regex.Match(cmdstr, sAnalyzePattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                While oregex.Success
                    s = oregex.Groups(1).Value
                    s = Trim(s.ToUpper)
                    Select Case Left(s, 1)
                        ' Each O word opens a span that starts on its own line; Val reads the
                        ' number after the O, so O100 gives ONum 100.
                        Case "O"
                            'Subroutine definition start
                            m99subs.Add(New Subroutine(Val(Mid(s, 2)), ln, ln)) 'This basically creates the subroutine
                        Case "M"
                            If s = "M99" Then
                                'Subroutine end, only if we are searching for
                                If m99subs.Count = 0 Then
                                    cWarning.Add(New TDebugMessage With {.Code = eWarning.General, .PC = ln, .Str1 = " M99"})
                                Else
                                    ' One M99 closes every open span, so O1 and O2 before the same
                                    ' M99 become two subroutines ending on that line. An O word
                                    ' with no later M99 never reaches sr and cannot be called.
                                    For Each sub1 In m99subs
                                        sub1.EndLine = ln
                                        sr.Add(New Subroutine(sub1))
                                    Next
                                    m99subs.Clear()
                                End If
                            End If
                    End Select
                    oregex = oregex.NextMatch()
                End While
                ' Progress and UI events are handled only every 100 lines. DoEvents pumps the calling
                ' thread's messages, so only the window's thread runs it, never the loader.
                If ln Mod 100 = 0 Then
                    pbStatusBar.Value = ln - 1
                    If Not pbStatusBar.InvokeRequired Then Application.DoEvents()
                End If
                ' An abort is honoured between scanned lines: everything is cleared and the reader
                ' made ready again, which DoAbort is waiting for.
                If AbortReader Then
                    ResetReader()
                    ReaderIsReady = True
                    Exit Sub
                End If
            Next
            tbStatusText.Invoke(Sub() tbStatusText.AppendText("OK" & vbCrLf))
            ' If any step has written "Err!" into the status text, the whole log is shown, on the
            ' window's thread.
            tbStatusText.Invoke(Sub() If InStr(tbStatusText.Text, "Err!") <> 0 Then MsgBox(tbStatusText.Text))


            tbStatusText.Invoke(Sub() tbStatusText.AppendText("Generating path ... "))
            'Part 2: Now generate the Path
            lastxyz = New Point3D(0, 0, 0)
            lastabc = New Point3D
            tmp = New Point3D
            tmp1 = New Point3D
            startpoint = New Point3D
            drawpoint = New Point3D
            g52offset = New Point3D(0, 0, 0)
            g92offset = New Point3D(0, 0, 0)
            offsetxyz = New Point3D(0, 0, 0)
            g52offsetABC = New Point3D(0, 0, 0)
            g92offsetABC = New Point3D(0, 0, 0)
            offsetabc = New Point3D(0, 0, 0)
            target = New Point3D
            cannedpt = New Point3D
            keep_retract = True
            circen = New Point3D
            ' nGroup1 is the active motion that axis-only lines repeat; lastmotion is the last
            ' plain motion, G00 to G03, that G80 restores after a canned cycle.
            nGroup1 = "G00"
            lastmotion = "G00"
            hascentre = False
            isabsolute = True
            PlaneName = "G17"
            ActivePlane = Point3D.Plane.XY
            endofprog = False
            ' PC is a 1-based file line, and lastline the line count, so the loop ends after the
            ' last line unless an end word stops it first.
            PC = 1
            lastline = UBound(aCodeFile) + 1
            debug = New CDebugElement
            dtmp = New CDebugElement
            spindle_dir = False
            laser_is_on = False
            laser_is_fired = False
            debug.DebugPC = 0
            pbStatusBar.Maximum = UBound(aCodeFile)
            ' Parse modal groups
            ' Modal Group 1- Motion, default value is G0
            cmds = ActiveModal.Split("|"c)
            For Each t In cmds
                Select Case t
                    Case "G0", "G00"
                        ' Kept in the padded form that the motion cases compare against.
                        nGroup1 = "G00"
                        lastmotion = nGroup1
                    Case "G1", "G01"
                        nGroup1 = "G01"
                        lastmotion = nGroup1

                    Case "G17"
                        PlaneName = t
                        ActivePlane = Point3D.Plane.XY
                        debug.Plane = t

                    Case "G18"
                        PlaneName = t
                        ActivePlane = Point3D.Plane.XZ
                        debug.Plane = t

                    Case "G19"
                        PlaneName = t
                        ActivePlane = Point3D.Plane.YZ
                        debug.Plane = t

                    Case "G40"
                    Case "G50"
                    Case "G54"
                    Case "G55"
                    Case "G56"
                    Case "G57"
                    Case "G58"
                    Case "G59"
                    Case "G61"
                    Case "G61.1"
                    Case "G64"
                    Case "G69"

                    Case "G90"
                        isabsolute = True
                        debug.AbsMode = t
                    Case "G91"
                        isabsolute = False
                        debug.AbsMode = t
                    Case "G98"
                        keep_retract = True
                    Case "G99"
                        keep_retract = False
                    Case Else
                        cWarning.Add(New TDebugMessage With {.Code = eWarning.NotSupported, .PC = 0, .Str1 = t})
                End Select
            Next
            'Generate Path for GCode file
            ln = 0
            ' Each pass applies file line PC. M98 and M99 set PC one line before their target,
            ' because the PC += 1 at the end of the pass always runs. ln counts processed lines,
            ' repeats included, and drives only the progress bar.
            While PC <= lastline And Not endofprog
                cmdstr = aCodeFile(PC - 1)
                ln += 1
                ' Lines starting with # are assignments: the whole line goes to the evaluator,
                ' which writes the variable memory, and the trace entry records which cell changed
                ' and its new value. They draw nothing.
                If Left(cmdstr.Trim, 1) = "#" Then
                    'Macro LineNo, don't display in dialog, add it only to debug table
                    With debug
                        .DebugPC += 1
                        .LineNo = PC
                        .StepOverPC = 0
                        .VarChanged = False
                        .VarPtr = 0
                        .VarValue = 0.0
                        .Command = cmdstr
                    End With
                    'REALise it, set memory value
                    If Not Evaluator.Evaluate(cmdstr) Then cError.Add(New TDebugMessage With {.Code = 0, .PC = PC, .Str1 = Evaluator.ErrorText, .Str2 = Evaluator.ParseText, .Str3 = Evaluator.ParseError})
                    CheckVarRead(Evaluator, PC)
                    bUCCNC = bUCCNC And Evaluator.UCCNCCompatible And Evaluator.UCCNCWordCompatible
                    ' Each written cell is listed once; the Contains test keeps a second write to
                    ' the same cell from adding a duplicate key, which Collection.Add rejects.
                    If Evaluator.IsMemWritten Then
                        If Not cDebugMemory.Contains(Evaluator.MemChanged.ToString) Then cDebugMemory.Add(Evaluator.MemChanged, Evaluator.MemChanged.ToString)
                    End If
                    ' The trace entry shows the changed cell and the value now held in Memory.
                    If Evaluator.IsMemChanged Then
                        debug.VarChanged = True
                        debug.VarPtr = Evaluator.MemChanged
                        debug.VarValue = Memory(Evaluator.MemChanged)
                    End If

                    ' A copy is stored so later changes to the running record do not alter this
                    ' entry.
                    cDebug.Add(New CDebugElement(debug), debug.DebugPC.ToString)
                    If ln Mod 100 = 0 Then
                        pbStatusBar.Value = ln - 1
                        If Not pbStatusBar.InvokeRequired Then Application.DoEvents()
                    End If
                    PC += 1

                Else
                    ' Other lines are split into words; value words are evaluated now, with the
                    ' memory as earlier # lines left it.
                    cmd = GetCommandByRegEx2(cmdstr, PC)

                    'Set nGroup1 only for recognized Group1 commands
                    t = ""
                    ' t ends as the last word on the line found in this group-1 list, or stays
                    ' empty when none is present.
                    If cmd.Command IsNot Nothing Then
                        For Each c In cmd.Command
                            If InStr("G00,G01,G02,G03,G31,G33,G33.1,G33.2,G38.2,G73,G76,G80,G81,G82,G83,G84,G85,G86,G87,G88,G89,G52,G92", c) <> 0 Then
                                t = c
                            End If
                        Next
                    End If
                    'Axis only line: repeat the active motion
                    If t = "" Then
                        ' A line with coordinates but no group-1 word repeats the modal motion:
                        ' "X5 Y5" after G01 is applied as if it ended with G01. The motion is
                        ' appended, so it runs after any other words on that line.
                        If cmd.XYZ.X.HasValue Or cmd.XYZ.Y.HasValue Or cmd.XYZ.Z.HasValue Or cmd.ABC.X.HasValue Or cmd.ABC.Y.HasValue Or cmd.ABC.Z.HasValue Then
                            t = nGroup1
                            Utils.AddToArray(cmd.Command, t)
                        End If
                    End If


                    ' A line that yields no Command entries, such as a blank line or a lone P5,
                    ' gets no trace entry and does not advance DebugPC.
                    If cmd.Command IsNot Nothing Then
                        With debug
                            .DebugPC += 1
                            .LineNo = PC
                            .StepOverPC = 0
                            .VarChanged = False
                            .VarPtr = 0
                            .VarValue = 0.0
                            .Command = cmdstr
                        End With
                        ' Commands run in line order, so a distance-mode or plane word placed
                        ' after a motion on the same line takes effect only from the next motion:
                        ' in "G01 X10 G91" the move is still absolute.
                        For Each t In cmd.Command
                            ' Offsets are recombined before every command, so a G52 or G92 earlier
                            ' on the same line already applies to later moves.
                            offsetxyz = New Point3D(g52offset, g92offset)
                            offsetabc = New Point3D(g52offsetABC, g92offsetABC)
                            Select Case t
                                Case "F"
                                    debug.Feed = "F" & cmd.ParF.ToString
                                Case "G00"
                                    ' The target starts as a copy of the last position and then
                                    ' takes the command's coordinates with Update in absolute mode
                                    ' or Add in relative mode. The drawn point adds the offsets,
                                    ' while lastxyz stays in program coordinates; ABC positions
                                    ' follow the same rule but only grow WorkAreaABC.
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 0, .Coord = New Point3D(tmp, offsetxyz), .Laser = laser_is_fired})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    lastxyz.Update(tmp)
                                    tmp1.SetTo(lastabc)
                                    If isabsolute Then
                                        tmp1.Update(cmd.ABC)
                                    Else
                                        tmp1.Add(cmd.ABC)
                                    End If
                                    WAreaABC.AddSafe(tmp1, offsetabc)
                                    lastabc.Update(tmp1)
                                    nGroup1 = t
                                    lastmotion = nGroup1
                                ' Same handling as G00; only the view tag 1 marks it as a feed
                                ' move.
                                Case "G01"
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 1, .Coord = New Point3D(tmp, offsetxyz), .Laser = laser_is_fired})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    lastxyz.Update(tmp)
                                    tmp1.SetTo(lastabc)
                                    If isabsolute Then
                                        tmp1.Update(cmd.ABC)
                                    Else
                                        tmp1.Add(cmd.ABC)
                                    End If
                                    WAreaABC.AddSafe(tmp1, offsetabc)
                                    lastabc.Update(tmp1)
                                    nGroup1 = t
                                    lastmotion = nGroup1
                                Case "G02", "G03"
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    startpoint.SetTo(lastxyz)
                                    ' Built with the Has flags so that a missing I, J or K carries
                                    ' no value and an arc without a full centre can be recognised
                                    ' below.
                                    ijk = New Point3D(cmd.IJK, cmd.HasI, cmd.HasJ, cmd.HasK)
                                    startpoint.FlipPlane(ActivePlane)
                                    tmp.FlipPlane(ActivePlane)
                                    ijk.FlipPlane(ActivePlane)
                                    ' With R, Circles.CentreFromRadius finds the centre from both
                                    ' end points, the direction and the radius; its third
                                    ' coordinate comes from the start point.
                                    If cmd.HasR Then
                                        'Calculate centre of radius
                                        circen = New Point3D(startpoint)
                                        circen.Update(Circles.CentreFromRadius(startpoint.ToPoint2D, tmp.ToPoint2D, t = "G02", cmd.ParR))
                                    Else
                                        If ijk.X.HasValue And ijk.Y.HasValue Then
                                            If hascentre Then
                                                circen = New Point3D(ijk.X, ijk.Y, startpoint.Z)
                                            Else
                                                circen = New Point3D(startpoint.X + ijk.X, startpoint.Y + ijk.Y, startpoint.Z)
                                            End If
                                        Else
                                            circen = New Point3D()
                                        End If
                                    End If
                                    If circen.IsOK Then
                                        startangle = Circles.AngleForPoint(startpoint.ToPoint2D, circen.ToPoint2D)
                                        endangle = Circles.AngleForPoint(tmp.ToPoint2D, circen.ToPoint2D)
                                        ' The angles are adjusted so the sweep runs the right way:
                                        ' G02 needs the start angle above the end and G03 the end
                                        ' above the start, adding a full turn where needed. Equal
                                        ' angles therefore give a full circle.
                                        If t = "G02" Then
                                            If startangle <= endangle Then startangle += 2 * Math.PI
                                        Else
                                            If endangle <= startangle Then endangle += 2 * Math.PI
                                        End If
                                        ' 64 segments per full turn, at least 3: a quarter arc
                                        ' gives 16 segments of pi/32 each, negative for G02.
                                        segments = System.Math.Max(System.Math.Round(System.Math.Abs(startangle - endangle) / (2 * Math.PI) * 64, 0), 3)
                                        stepangle = (endangle - startangle) / segments 'Step angle
                                        ' The change in the third axis is spread evenly over the
                                        ' segments, so a helical arc climbs or descends linearly.
                                        zstep = (startpoint.Z - tmp.Z) / segments

                                        ' Only the inner points are computed here; the end point
                                        ' is added from tmp afterwards so the arc ends exactly on
                                        ' the programmed target.
                                        For seg = 1 To segments - 1
                                            drawpoint.SetTo(Circles.PointOnCirumference(startpoint.ToPoint2D, circen.ToPoint2D, startangle + stepangle * seg))
                                            drawpoint.Z = startpoint.Z - zstep * seg
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 2, .Coord = New Point3D(drawpoint.GetFlippedTo(ActivePlane), offsetxyz), .Laser = laser_is_fired})
                                            WAreaXYZ.AddSafe(drawpoint.GetFlippedTo(ActivePlane), offsetxyz)
                                        Next
                                        ' tmp is flipped back to normal orientation before it is
                                        ' drawn and kept as the new position.
                                        tmp.FlipPlane(ActivePlane)
                                        cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 2, .Coord = New Point3D(tmp, offsetxyz), .Laser = laser_is_fired})
                                        WAreaXYZ.AddSafe(tmp, offsetxyz)
                                        lastxyz.Update(tmp)
                                    End If
                                    nGroup1 = t
                                    lastmotion = nGroup1
                                ' Dwell and the other empty cases below only need to be accepted;
                                ' they pass without a warning and draw nothing.
                                Case "G04"
                                Case "G07", "G08"
                                    cWarning.Add(New TDebugMessage With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t})
                                    bUCCNC = False
                                Case "G10"
                            'Planes
                                Case "G17"
                                    PlaneName = t
                                    ActivePlane = Point3D.Plane.XY
                                    debug.Plane = t
                                Case "G18"
                                    PlaneName = t
                                    ActivePlane = Point3D.Plane.XZ
                                    debug.Plane = t
                                Case "G19"
                                    PlaneName = t
                                    ActivePlane = Point3D.Plane.YZ
                                    debug.Plane = t
                            'Units
                                Case "G20", "G21"
                                    ' Only metric counts as supported: G20 gives a warning and
                                    ' clears bUCCNC, and coordinates are not scaled here.
                                    If t <> "G21" Then
                                        cWarning.Add(New TDebugMessage With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t})
                                        bUCCNC = False
                                    End If
                                    debug.Units = t
                                Case "G28"
                                Case "G28.1"
                                Case "G31"
                                    ' A probe move is drawn to the target and back to the start;
                                    ' the position and the work area stay unchanged.
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 31, .Coord = New Point3D(tmp, offsetxyz)})
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 31, .Coord = New Point3D(lastxyz, offsetxyz)})
                                Case "G33"
                                    ' Missing words only warn; the thread is drawn as one straight
                                    ' move to the target, which becomes the new position.
                                    If Not (cmd.HasX Or cmd.HasZ) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": at least X or Z required"})
                                    If Not cmd.HasK Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": K missing"})
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 33, .Coord = New Point3D(tmp, offsetxyz)})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    lastxyz.Update(tmp)
                                Case "G33.1", "G33.2"
                                    ' Tapping is drawn in and back out, so the position after
                                    ' G33.1 or G33.2 stays where it was.
                                    If Not cmd.HasZ Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": Z missing"})
                                    If Not cmd.HasK Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": K missing"})
                                    tmp.SetTo(lastxyz)
                                    If isabsolute Then
                                        tmp.Update(cmd.XYZ)
                                    Else
                                        tmp.Add(cmd.XYZ)
                                    End If
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 3301, .Coord = New Point3D(tmp, offsetxyz)})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 3301, .Coord = New Point3D(lastxyz, offsetxyz)})
                                    WAreaXYZ.AddSafe(lastxyz, offsetxyz)
                            'Cutter compensation
                                Case "G40", "G41", "G42"
                                    ' For each of these pairs only the cancel form is accepted
                                    ' quietly; the others warn and clear bUCCNC without changing
                                    ' the path.
                                    If t <> "G40" Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t}) : bUCCNC = False
                            'Tool length offset
                                Case "G43"
                                Case "G44"
                                Case "G49"
                            'Scaling
                                Case "G50", "G51"
                                    If t <> "G50" Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t}) : bUCCNC = False
                            'Coord Shift
                                Case "G52"
                                    ' G52 shifts the program origin and rewrites lastxyz so the
                                    ' machine position stays put: the old shift is added back and
                                    ' the new one subtracted. With lastxyz X=10 and no shift, G52
                                    ' X5 leaves lastxyz X=5, still drawn at 5+5=10.
                                    If Not (g92offset.IsAllZero And g92offsetABC.IsAllZero) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = "G52 used when G92 is active"})
                                    lastxyz.Add(g52offset)
                                    g52offset.Update(cmd.XYZ)
                                    offsetxyz = New Point3D(g52offset, g92offset)
                                    lastxyz.Subtract(cmd.XYZ)
                                    lastabc.Add(g52offsetABC)
                                    g52offsetABC.Update(cmd.ABC)
                                    offsetabc = New Point3D(g52offsetABC, g92offsetABC)
                                    lastabc.Subtract(cmd.ABC)
                                    debug.G52Offset.Update(g52offset)
                            'Machine coord
                                Case "G53"
                                Case "G54", "G55", "G56", "G57", "G58", "G59"
                            'Control modes
                                Case "G61", "G61.1", "G64"
                            'Coord rotations
                                Case "G68", "G69"
                                    If t <> "G69" Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t}) : bUCCNC = False
                                ' G70 and G71 are treated like G20 and G21 and set the displayed
                                ' units.
                                Case "G70", "G71"
                                    If t <> "G71" Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t}) : bUCCNC = False
                                    debug.Units = t
                                Case "G76"
                                    ' The thread cycle is only drawn, starting from the current
                                    ' position. I, which must be negative, places the crest
                                    ' relative to the start X; J is the depth per pass, K the full
                                    ' thread depth, Z the thread end, E the taper length and Q the
                                    ' compound angle.
                                    If Not (cmd.HasP And cmd.HasZ And cmd.HasI And cmd.HasJ And cmd.HasK) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": P, Z, I, J or K missing"})
                                    If cmd.HasL Then
                                        ' A fractional L is warned about and set to 0, which
                                        ' selects no taper below.
                                        If cmd.ParL <> Int(cmd.ParL) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": L must be integer"}) : cmd.ParL = 0
                                    End If
                                    ' Passes are drawn only with a positive depth step J and a
                                    ' depth K: J of 0 or less never reaches K.
                                    If cmd.IJK.X < 0 And cmd.IJK.Y > 0 And cmd.IJK.Z.HasValue Then
                                        startx = lastxyz.X
                                        cutstep = cmd.IJK.Y
                                        threaddepth = cmd.IJK.Z
                                        ' newpoint marks the thread start at the crest (start X
                                        ' plus I, current Z); newpoint2 marks the end at full
                                        ' depth (crest X minus K, programmed Z). Y plays no part.
                                        newpoint = New Point3D(startx + cmd.IJK.X, 0, lastxyz.Z)
                                        newpoint2 = New Point3D(newpoint.X - threaddepth, 0, cmd.XYZ.Z)
                                        depth = 0.0
                                        zshift = 0.0
                                        entrytaper = 0.0
                                        exittaper = 0.0
                                        ' L selects the E taper: 1 adds it at the entry, 2 at
                                        ' the exit, 3 at both. Without both E and L there is
                                        ' no taper.
                                        If cmd.HasE And cmd.HasL Then
                                            Select Case cmd.ParL
                                                Case 1
                                                    entrytaper = cmd.ParE
                                                Case 2
                                                    exittaper = cmd.ParE
                                                Case 3
                                                    entrytaper = cmd.ParE
                                                    exittaper = cmd.ParE
                                            End Select
                                        End If
                                        tmp.SetTo(lastxyz)
                                        ' The depth grows by J per pass, and the pass that would
                                        ' pass K is clamped to K. With K=1 and J=0.4, passes cut
                                        ' at 0.4, 0.8 and 1.0.
                                        While newpoint.X - depth > newpoint2.X
                                            depth += cutstep
                                            If newpoint.X - depth < newpoint2.X Then depth = threaddepth
                                            ' With an entry taper the pass starts K shallower, and
                                            ' the taper move then reaches the pass depth while Z
                                            ' advances by E.
                                            If entrytaper = 0 Then
                                                tmp.X = newpoint.X - depth
                                            Else
                                                tmp.X = newpoint.X - depth + threaddepth
                                            End If
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 1, .Coord = New Point3D(tmp, offsetxyz)})
                                            WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            If entrytaper <> 0 Then
                                                tmp.X = newpoint.X - depth
                                                tmp.Z = newpoint.Z - entrytaper - zshift
                                                cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 76, .Coord = New Point3D(tmp, offsetxyz)})
                                                WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            End If
                                            ' The cut runs to the thread end; with an exit taper
                                            ' it stops E short, then finishes with a move out by K
                                            ' at the end Z.
                                            If exittaper = 0 Then
                                                tmp.Z = newpoint2.Z - zshift
                                            Else
                                                tmp.Z = newpoint2.Z + exittaper - zshift
                                            End If
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 76, .Coord = New Point3D(tmp, offsetxyz)})
                                            WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            If exittaper <> 0 Then
                                                tmp.X = newpoint.X - depth + threaddepth
                                                tmp.Z = newpoint2.Z - zshift
                                                cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 76, .Coord = New Point3D(tmp, offsetxyz)})
                                                WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            End If
                                            ' Each pass ends with rapids: out in X to startx minus
                                            ' the depth, then, when another pass follows, back to
                                            ' the start Z shifted by zshift.
                                            tmp.X = startx - depth
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 0, .Coord = New Point3D(tmp, offsetxyz)})
                                            WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            If newpoint.X - depth > newpoint2.X Then
                                                ' Q shifts each pass's Z start by tan(Q°) times the
                                                ' depth. Q=30 at depth 0.4 gives a shift of about 0.23.
                                                If cmd.HasQ Then
                                                    ' Near the bottom the shift uses K minus J instead
                                                    ' of the depth: with K=1, J=0.4 and Q=30, the shift
                                                    ' after the second pass is tan 30° × 0.6, about
                                                    ' 0.35, instead of tan 30° × 0.8.
                                                    If depth + cutstep > threaddepth Then
                                                        zshift = Math.Tan(cmd.ParQ * Math.PI / 180.0) * (threaddepth - cutstep) 'ha majdem a lyuk aljan vagyunk, akkor csokentjuk a levetelt
                                                    Else
                                                        zshift = Math.Tan(cmd.ParQ * Math.PI / 180.0) * depth
                                                    End If
                                                End If
                                                tmp.Z = newpoint.Z - zshift
                                                cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 0, .Coord = New Point3D(tmp, offsetxyz)})
                                                WAreaXYZ.AddSafe(tmp, offsetxyz)
                                            End If
                                        End While
                                        ' The position ends where the last pass retracted, at the
                                        ' thread end Z.
                                        lastxyz.Update(tmp)
                                    End If
                                Case "G80"
                                    ' G80 leaves canned-cycle mode by restoring the last plain
                                    ' motion, so later axis-only lines move with G00 to G03 again
                                    ' instead of drilling.
                                    If InStr("G73,G76,G81,G82,G83,G84,G85,G86,G87,G88,G89", nGroup1) <> 0 Then
                                        nGroup1 = lastmotion
                                    End If
                                ' Canned drilling cycles. P, Q and R stay modal while the same
                                ' cycle repeats; switching to another cycle clears them and the
                                ' stored hole depth. G84, G85, G86, G88 and G89 clear bUCCNC.
                                Case "G73", "G81", "G82", "G83", "G84", "G85", "G86", "G88", "G89"
                                    If InStr("G84,G85,G86,G88,G89", t) <> 0 Then bUCCNC = False
                                    If nGroup1 <> t Then
                                        'changing canned moves, needs refreshening
                                        cannedpt.Invalidate()
                                        P = Nothing
                                        Q = Nothing
                                        R = Nothing
                                    End If
                                    If cmd.HasP Then P = cmd.ParP
                                    If cmd.HasQ Then Q = cmd.ParQ
                                    If cmd.HasR Then R = cmd.ParR

                                    'Sanity check
                                    If InStr("G82,G86,G88,G89", t) <> 0 AndAlso Not P.HasValue Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": P missing"})
                                    If InStr("G73,G83", t) <> 0 AndAlso Not Q.HasValue Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": Q missing"})
                                    ' A missing R is set to 1 with a warning so the cycle can
                                    ' still be drawn.
                                    If Not R.HasValue Then R = 1 : cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": R missing"})
                                    ' L repeats the cycle; a fractional L or one below 1 falls
                                    ' back to a single run with a warning, and any count other
                                    ' than 1 clears bUCCNC.
                                    If cmd.HasL Then
                                        If cmd.ParL <> Int(cmd.ParL) Then
                                            lpcnt = 1
                                            cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": L must be integer"})
                                        Else
                                            Select Case cmd.ParL
                                                Case Is < 1
                                                    lpcnt = 1
                                                    cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": L must be 1 or greater"})
                                                Case Else
                                                    lpcnt = CInt(cmd.ParL)
                                                    If lpcnt <> 1 Then
                                                        bUCCNC = False
                                                    End If
                                            End Select
                                        End If
                                    Else
                                        lpcnt = 1
                                    End If

                                    ' In relative mode each repeat adds the X/Y step again: G91
                                    ' G81 X10 Z-5 R1 L3 draws three holes 10 apart.
                                    For i = 1 To lpcnt ' Canned cycle + L count
                                        cannedxyz = New Point3D(cmd.XYZ, cmd.HasX, cmd.HasY, cmd.HasZ)
                                        startpoint.SetTo(lastxyz)
                                        target.SetTo(lastxyz)
                                        If isabsolute Then
                                            target.Update(cmd.XYZ)
                                        Else
                                            target.Add(cmd.XYZ)
                                        End If
                                        nGroup1 = t

                                        'Flip poins to active Plane
                                        cannedxyz.FlipPlane(ActivePlane)
                                        ' cannedpt lives between lines in normal orientation, so
                                        ' it is flipped with the other points here and flipped
                                        ' back at the end of each repeat.
                                        cannedpt.FlipPlane(ActivePlane)
                                        startpoint.FlipPlane(ActivePlane)
                                        target.FlipPlane(ActivePlane)
                                        ' The hole depth comes from this line's Z if given,
                                        ' otherwise from the previous line of the same cycle; with
                                        ' neither it is 0 plus a warning.
                                        If cannedxyz.Z.HasValue Then cannedpt.Z = cannedxyz.Z
                                        If Not cannedpt.Z.HasValue Then cannedpt.Z = 0 : cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & ": X/Y/Z missing"})
                                        'Current position is below R, lift it to R level first
                                        If startpoint.Z < R Then
                                            tmp.SetTo(startpoint)
                                            tmp.Z = R
                                            ' The point is flipped back and given the offsets
                                            ' before drawing, since the working points are in
                                            ' plane-local form here.
                                            drawpoint.SetTo(tmp.GetFlippedTo(ActivePlane), offsetxyz)
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 83, .Coord = New Point3D(drawpoint)})
                                            WAreaXYZ.AddSafe(drawpoint)
                                            startpoint.Update(tmp)
                                        End If

                                        If startpoint.X <> target.X Or startpoint.Y <> target.Y Then
                                            tmp.SetTo(startpoint)
                                            tmp.X = target.X
                                            tmp.Y = target.Y
                                            drawpoint.SetTo(tmp.GetFlippedTo(ActivePlane), offsetxyz)
                                            cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 83, .Coord = New Point3D(drawpoint)})
                                            WAreaXYZ.AddSafe(drawpoint)
                                            startpoint.Update(tmp)
                                        End If
                                        target.Z = cannedpt.Z
                                        drawpoint.SetTo(target.GetFlippedTo(ActivePlane), offsetxyz)
                                        cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 83, .Coord = New Point3D(drawpoint)})
                                        WAreaXYZ.AddSafe(drawpoint)
                                        ' G98 retracts to the height the cycle started from, after
                                        ' any lift to R; G99 retracts to R.
                                        If keep_retract And firstpoint Then
                                            target.Z = startpoint.Z
                                        Else
                                            target.Z = R
                                        End If
                                        drawpoint.SetTo(target.GetFlippedTo(ActivePlane), offsetxyz)
                                        cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 83, .Coord = New Point3D(drawpoint)})
                                        WAreaXYZ.AddSafe(drawpoint)

                                        cannedpt.FlipPlane(ActivePlane)
                                        ' The retract point, in normal orientation, becomes the
                                        ' position where the next repeat or line starts.
                                        lastxyz.Update(target.GetFlippedTo(ActivePlane))
                                    Next
                                Case "G90"
                                    isabsolute = True
                                    debug.AbsMode = t
                                Case "G90.1"
                                    hascentre = True
                                    debug.AbsArcCentre = t
                                    bUCCNC = False
                                Case "G91"
                                    isabsolute = False
                                    debug.AbsMode = t
                                Case "G91.1"
                                    hascentre = False
                                    debug.AbsArcCentre = t
                                ' G92 declares the current position to have the given coordinates
                                ' by moving the difference into the G92 offset. With lastxyz X=10
                                ' and no offset, G92 X0 sets the offset to 10 and lastxyz to 0, so
                                ' the drawn point stays at 10. Axes not on the line keep their
                                ' offset.
                                Case "G92"
                                    If Not (g52offset.IsAllZero And g52offsetABC.IsAllZero) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = "G92 used when G52 is active"})
                                    tmp.SetTo(lastxyz)
                                    tmp.Update(cmd.XYZ)
                                    If cmd.XYZ.X IsNot Nothing Then g92offset.X += lastxyz.X - cmd.XYZ.X
                                    If cmd.XYZ.Y IsNot Nothing Then g92offset.Y += lastxyz.Y - cmd.XYZ.Y
                                    If cmd.XYZ.Z IsNot Nothing Then g92offset.Z += lastxyz.Z - cmd.XYZ.Z
                                    offsetxyz = New Point3D(g52offset, g92offset)
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 52, .Coord = New Point3D(tmp, offsetxyz)})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    lastxyz.Update(tmp)
                                    debug.G92Offset.Update(g92offset)
                                    tmp1.SetTo(lastabc)
                                    tmp1.Update(cmd.ABC)

                                    If cmd.ABC.X IsNot Nothing Then g92offsetABC.X += lastabc.X - cmd.ABC.X
                                    If cmd.ABC.Y IsNot Nothing Then g92offsetABC.Y += lastabc.Y - cmd.ABC.Y
                                    If cmd.ABC.Z IsNot Nothing Then g92offsetABC.Z += lastabc.Z - cmd.ABC.Z
                                    offsetabc = New Point3D(g52offsetABC, g92offsetABC)
                                    WAreaABC.AddSafe(tmp1, offsetabc)
                                    lastabc.Update(tmp1)
                                ' G92.1 folds the G92 offset back into the position and zeroes it,
                                ' so the drawn point again stays in place.
                                Case "G92.1"
                                    If Not (g52offset.IsAllZero And g52offsetABC.IsAllZero) Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = "G92.1 used when G52 is active"})
                                    tmp.SetTo(lastxyz)
                                    tmp.Add(g92offset)
                                    g92offset.SetTo(0, 0, 0)
                                    offsetxyz = New Point3D(g52offset, g92offset)
                                    cView.Add(New ViewElement With {.LineNo = debug.DebugPC, .GCode = 52, .Coord = New Point3D(tmp, offsetxyz)})
                                    WAreaXYZ.AddSafe(tmp, offsetxyz)
                                    lastxyz.Update(tmp)
                                    debug.G92Offset.Update(g92offset)
                                    tmp1.SetTo(lastabc)
                                    tmp1.Add(g92offsetABC)
                                    g92offsetABC.SetTo(0, 0, 0)
                                    offsetabc = New Point3D(g52offsetABC, g92offsetABC)
                                    WAreaABC.AddSafe(tmp1, offsetabc)
                                    lastabc.Update(tmp1)
                                Case "G93", "G94"
                                    If t <> "G94" Then cWarning.Add(New TDebugMessage() With {.Code = eWarning.NotSupported, .PC = PC, .Str1 = t}) : bUCCNC = False
                                Case "G98"
                                    keep_retract = True
                                Case "G99"
                                    keep_retract = False
                                Case "M00"
                                Case "M01"
                                Case "M60"
                                ' spindle_dir is True while the spindle runs in either direction;
                                ' M10 switches the laser on only while it is True.
                                Case "M03"
                                    spindle_dir = True
                                    debug.SpindleM = "M3-CW"
                                Case "M04"
                                    spindle_dir = True
                                    debug.SpindleM = "M4-CCW"
                                Case "M05"
                                    spindle_dir = False
                                    debug.SpindleM = "M5-Off"
                            'UCCNC M6 does not send a tool change code, unlike LinuxCNC or other Fanuc compatible codes.
                                Case "M06"
                                Case "M07"
                                    debug.M7 = "M7-Mist"
                                Case "M08"
                                    debug.M8 = "M8-Cool"
                                Case "M09"
                                    debug.M7 = "M7-Off"
                                    debug.M8 = "M8-Off"
                                ' laser_is_fired marks later view elements as laser moves.
                                Case "M10"
                                    laser_is_on = spindle_dir
                                    laser_is_fired = spindle_dir And laser_is_on
                                Case "M11"
                                    laser_is_on = False
                                    laser_is_fired = spindle_dir And laser_is_on
                                ' End words switch spindle and coolant off in the trace and stop
                                ' the main loop once this line's remaining commands are done.
                                Case "M02", "M30", "M47"
                                    debug.SpindleM = "M5-Off"
                                    debug.M7 = "M7-Off"
                                    debug.M8 = "M8-Off"
                                    endofprog = True
                                ' M98 P<n> L<count> calls subroutine n count times; an unknown
                                ' number or a count below 1 is ignored. The caller's DebugPC and
                                ' line, the count and the loop start go on opstack, and PC is set
                                ' so the next pass starts on the O line itself.
                                Case "M98"
                                    If cmd.HasP Then
                                        sr1 = Subroutine.Find(sr, CInt(Int(cmd.ParP)))
                                        If sr1 IsNot Nothing Then
                                            If cmd.HasL Then
                                                lpcnt = CInt(Int(cmd.ParL))
                                            Else
                                                lpcnt = 1
                                            End If
                                            If lpcnt > 0 Then
                                                opstack.Push(debug.DebugPC)
                                                opstack.Push(PC)
                                                opstack.Push(lpcnt)
                                                PC = sr1.StartLine - 1
                                                opstack.Push(PC)
                                                ' The progress maximum grows by the span length
                                                ' times the count: a 10-line span called with L3
                                                ' adds 30.
                                                pbStatusBar.Maximum += (sr1.EndLine - sr1.StartLine + 1) * lpcnt 'No of lines + Subcall stack
                                            End If
                                        End If
                                    End If
                                ' M99 pops the loop start and the count. With repeats left it
                                ' pushes both back and jumps to the loop start again; after the
                                ' last repeat it pops the caller line and DebugPC, resumes after
                                ' the M98 line and gives the caller's trace entry a StepOverPC
                                ' just past this M99 line. With an empty stack it does nothing.
                                Case "M99"
                                    If Not opstack.IsEmpty Then
                                        retpc = opstack.Pop
                                        lpcnt = opstack.Pop - 1
                                        If lpcnt > 0 Then
                                            opstack.Push(lpcnt)
                                            opstack.Push(retpc)
                                            PC = retpc
                                        Else
                                            PC = opstack.Pop
                                            retpc = opstack.Pop
                                            ' cDebug is searched by the caller's DebugPC key;
                                            ' CDebugElement is a class, so setting StepOverPC
                                            ' changes the stored entry itself.
                                            dtmp = cDebug(retpc.ToString)
                                            dtmp.StepOverPC = debug.DebugPC + 1
                                        End If
                                    End If
                                Case "M106"
                                Case "M107"
                                Case "M205"
                                Case "M206"
                                Case "M207"
                                Case "M208"
                                Case "M209"
                                Case "M210"
                                Case "M211"
                                Case "M212"
                                Case "M213"
                                Case "M214"
                                Case "S"
                                    debug.SpindleS = "S" & cmd.ParS.ToString
                                ' Anything unlisted: braced M macros have their number and body
                                ' checked, other M words only their number, and unknown G words
                                ' mark the motion as unknown.
                                Case Else
                                    'MDI Region, code all macros
                                    If Left(t, 1) = "M" Then
                                        ' For a macro such as M100{X1} the body is parsed again,
                                        ' and any word in it that yields a Command entry is
                                        ' reported as invalid, so only value words such as X1 are
                                        ' accepted. A number below 1 is an error.
                                        If Right(t, 1) = "}" Then
                                            'Macro decl found
                                            macro = Trim(Left(t, InStr(t, "{") - 1))
                                            If Val(Mid(macro, 2)) < 1 Then cError.Add(New TDebugMessage() With {.Code = 0, .PC = PC, .Str1 = "Invalid macro number", .Str2 = macro, .Str3 = " ^"})
                                            macro = Mid(t, InStr(t, "{") + 1)
                                            macro = Left(macro, macro.Length - 1) ' now macro contains the macro body
                                            msubs = GetCommandByRegEx2(macro, PC)
                                            If msubs.Command IsNot Nothing Then
                                                For Each word In msubs.Command
                                                    cError.Add(New TDebugMessage() With {.Code = 0, .PC = PC, .Str1 = "Invalid word", .Str2 = word, .Str3 = "^"})
                                                Next
                                            End If
                                        Else
                                            If Val(Mid(t, 2)) < 1 Then cError.Add(New TDebugMessage() With {.Code = 0, .PC = PC, .Str1 = "Invalid macro number", .Str2 = t, .Str3 = " ^"})
                                        End If
                                    End If
                                    ' An unknown G word prefixes the motion with ?, so later
                                    ' axis-only lines carry a command that no case matches and
                                    ' draw nothing until a known motion is set.
                                    If Left(t, 1) = "G" Then
                                        nGroup1 = "?" & t
                                        cWarning.Add(New TDebugMessage() With {.Code = eWarning.General, .PC = PC, .Str1 = t & " -> group1"})
                                    End If
                            End Select
                        Next

                        'Path kimenet (nGroup1 = G0 G1 G2 G3 G33 ...), t = utolso GCode
                        debug.CurrCoords.Update(lastxyz)
                        ' After all commands the trace record takes the line's final position and
                        ' motion.
                        debug.Group1 = nGroup1

                        ' Stored as a copy under DebugPC, which is how an M99 later finds the
                        ' caller's entry by that key.
                        cDebug.Add(New CDebugElement(debug), debug.DebugPC.ToString)
                    End If
                    If ln Mod 100 = 0 Then
                        pbStatusBar.Value = ln - 1
                        If Not pbStatusBar.InvokeRequired Then Application.DoEvents()
                    End If
                    ' The abort check runs once per non-# line, after that line's trace entry is
                    ' stored.
                    If AbortReader Then
                        ResetReader()
                        ReaderIsReady = True
                        Exit Sub
                    End If
                    ' Moves to the next line; M98 and M99 have already set PC one line before
                    ' their target.
                    PC += 1
                End If
            End While
            ' On normal completion the bar is filled, the status line closed and the reader marked
            ' ready before the callback runs, so the callback already sees IsReady as True.
            pbStatusBar.Value = pbStatusBar.Maximum
            tbStatusText.Invoke(Sub() tbStatusText.AppendText("OK" & vbCrLf))
            ReaderIsReady = True
            ' The finish callback runs on the window's thread, like the status lines above.
            If FinishProc IsNot Nothing Then tbStatusText.Invoke(FinishProc)
        End Sub

    End Class

End Class
