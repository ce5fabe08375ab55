''' <summary>
''' The G-code reader as the window runs it: a file loaded by GCodeLoader on its own thread.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' Joins each element's G-code kind with blanks, for example "0 1 1" for a rapid move followed
    ''' by two feed moves.
    ''' </summary>
    Private Function Kinds(ByVal view As Collection) As String
        Return String.Join(" ", view.Cast(Of GCode.ViewElement).Select(Function(e) e.GCode.ToString))
    End Function

    <Fact>
    Public Sub Parameters_are_assigned_and_read_into_the_path()
        Dim view As Collection = Nothing
        ' The "|" separators become line breaks. #2 = 2*3 + (1-2)/4 = 6 - 0.25 = 5.75. ##3 reads
        ' cell 3, which holds 1, so it takes #1 = 2. "-1,5" uses the comma as decimal sign. The
        ' round-bracket comment is allowed only because it ends the line.
        Dim code = Load("#1=2|#2=#1*3+[1-2]/4 (comment)|#3=1|G1 X#2 Y##3 Z-1,5 F100", view)
        Assert.Equal("5.750,2.000,-1.500", Points(view).Last)
        Assert.Empty(code.cWarning)
        Assert.Empty(code.cError)
    End Sub

    <Fact>
    Public Sub Undefined_variables_and_unknown_words_give_warnings()
        Dim code = Load("G1 X#50 W3", , {0, 7})
        Dim warnings = code.cWarning.Cast(Of GCode.GCodeLoader.TDebugMessage).ToList
        Assert.Equal(2, warnings.Count)
        Assert.Equal({1, 1, 50}, {warnings(0).Code, warnings(0).PC, warnings(0).Int1})
        Assert.Equal({"2", "W3"}, {warnings(1).Code.ToString, warnings(1).Str1})
    End Sub

    <Fact>
    Public Sub Startup_variables_count_as_defined()
        Dim view As Collection = Nothing
        ' Startup {0, 7} defines cells 0 and 1, so #1 is 7. #2 is undefined, reads as 0 and gives
        ' the only warning, naming cell 2.
        Dim code = Load("G1 X#1 Y#2", view, {0, 7})
        Assert.Equal("7.000,0.000,0.000", Points(view).Last)
        Assert.Equal(2, code.cWarning.Cast(Of GCode.GCodeLoader.TDebugMessage).Single.Int1)
    End Sub

    <Fact>
    Public Sub Faults_give_errors_with_a_caret_under_the_fault()
        ' Each caret is as many blanks as the fault's position in the text. "2+" fails at its end
        ' (5). "#7000" points back to the cell digits (1) because 7000 is above the last cell.
        ' "/0" points at the divisor (5). The missing "]" is found at the end (7). The G1 line
        ' adds no error.
        Dim code = Load("#1=2+|#7000=1|#3=1/0|#4=[1+2|G1 X#1 Y5")
        Dim errors = code.cError.Cast(Of GCode.GCodeLoader.TDebugMessage).ToList
        Assert.Equal(4, errors.Count)
        Assert.Equal({"#1=2+", "     ^"}, {errors(0).Str2, errors(0).Str3})
        Assert.Equal({"#7000=1", " ^"}, {errors(1).Str2, errors(1).Str3})
        Assert.Equal({"#3=1/0", "     ^"}, {errors(2).Str2, errors(2).Str3})
        Assert.Equal("       ^", errors(3).Str3)
        Assert.Equal({1, 2, 3, 4}, errors.Select(Function(e) e.PC))
        Assert.Equal("Division by zero", errors(2).Str1)
    End Sub

    <Fact>
    Public Sub Compatibility_is_lost_by_unsupported_codes_and_computed_values()
        ' A plain assigned number keeps compatibility. In the second list, "*" and the square
        ' brackets each clear it in the evaluator. "##" clears the word flag, and for every one of
        ' these texts the loader's overall flag is expected to be False.
        For Each plain In {"#1=5|G1 X#1 Y-2.5 F100", "G0 X1|G81 X1 Y1 Z-1 R1 L1|G80", "G17 G21 G40 G50 G69 G71 G90 G91.1 G94"}
            Assert.True(Load(plain).UCCNCCompatible, plain)
        Next
        For Each unsupported In {"G20", "G41", "G42", "G51", "G68", "G70", "G90.1", "G93", "G7", "G8",
                "G84 X1 Z-1 R1", "G85 X1 Z-1 R1", "G86 X1 Z-1 R1 P1", "G88 X1 Z-1 R1 P1", "G89 X1 Z-1 R1 P1",
                "G81 X1 Z-1 R1 L2", "#1=5*2", "#1=[5]", "#1=1|G1 X##1"}
            Assert.False(Load(unsupported).UCCNCCompatible, unsupported)
        Next
    End Sub

    <Fact>
    Public Sub A_file_that_cannot_be_read_leaves_the_reader_ready()
        Dim status As New TextBox
        Dim code As New GCode.GCodeLoader(New Collection, status, New UCCNC_QuickView.ProgressBar)
        ' The status text is expected to carry the exception's message after the reading prefix,
        ' and the loader must still report itself ready.
        code.LoadFile(IO.Path.Combine(NewFolder(), "missing.nc"))
        Assert.True(code.IsReady)
        Assert.StartsWith("Reading file ... Could not find", status.Text)
    End Sub

    <Fact>
    Public Sub Points_are_equal_to_themselves_and_by_their_set_axes()
        ' A point with only X set equals itself and its copy. It does not equal one built with all
        ' three axes, even though the X values match.
        Dim point As New Point3D With {.X = 1}
        Assert.True(point.Equals(point) And point.Equals(New Point3D(point)))
        Assert.False(point.Equals(New Point3D(1, 0, 0)))
        Dim cnc As New Point3DCNC(1, Nothing, "Z")
        Assert.True(cnc.Equals(cnc) And cnc.Equals(New Point3DCNC(cnc)))
    End Sub

    <Fact>
    Public Sub Motion_words_draw_the_path()
        Dim view As Collection = Nothing
        ' G91 makes X10 Y5 relative. G31 gives two elements: the probe to Z-10 and a return to
        ' Z-1. After M10 the G1 element has Laser set; after M11 the next element does not.
        Load("G0 X0 Y0 Z5|G1 Z-1 F100|G91 G1 X10 Y5|G90 G31 Z-10|M3 M10 G1 X20|M11 G0 X0", view)
        Assert.Equal({"0.000,0.000,5.000", "0.000,0.000,-1.000", "10.000,5.000,-1.000", "10.000,5.000,-10.000",
                      "10.000,5.000,-1.000", "20.000,5.000,-1.000", "0.000,5.000,-1.000"}, Points(view))
        Assert.Equal("0 1 1 31 31 1 0", Kinds(view))
        Assert.Equal({False, False, False, False, False, True, False}, view.Cast(Of GCode.ViewElement).Select(Function(e) e.Laser))
    End Sub

    <Fact>
    Public Sub Threading_moves_and_passes()
        Dim view As Collection = Nothing
        ' G33.1 gives a move down to Z-15 and one back up to Z-10. For G76, each pass cuts J=0.4
        ' deeper below X = 10 + I = 9, until the depth reaches K=1: 8.6, then 8.2, and the last
        ' pass is held at 10 - 1 - 1 = 8.0.
        Load("G0 X10 Z2|G33 Z-10 K1.5|G33.1 Z-15 K1|G0 X10 Z2|G76 P1 Z-10 I-1 J0.4 K1", view)
        Dim path = Points(view)
        Assert.Equal("0 33 3301 3301 0 1 76 0 0 1 76 0 0 1 76 0", Kinds(view))
        Assert.Equal({"10.000,0.000,-15.000", "10.000,0.000,-10.000"}, path.GetRange(2, 2))
        Assert.Equal({"8.600,0.000,-10.000", "8.200,0.000,-10.000", "8.000,0.000,-10.000"}, {path(6), path(10), path(14)})
        ' Without a positive depth step J there are no passes.
        Load("G0 X10 Z2|G76 P1 Z-10 I-1 J0 K1|G76 P1 Z-10 I-1 K1", view)
        Assert.Equal("0", Kinds(view))
    End Sub

    ''' <summary>
    ''' R takes the short arc when positive and the long one when negative, in the plane chosen.
    ''' </summary>
    <Fact>
    Public Sub Arcs_by_centre_or_radius_in_each_plane()
        Dim view As Collection = Nothing
        Dim area As Rectangle3D
        ' G17 by I/J: G3 turns the quarter counter-clockwise, G2 the three quarters the other way.
        area = Load("G0 X10 Y0 Z0|G3 X0 Y10 I-10 J0", view).WorkArea
        Assert.Equal({0.0, 0.0, 10.0, 10.0}, {area.dX1, area.dY1, area.dX2, area.dY2})
        Assert.Equal("7.071,7.071,0.000", Points(view)(8))
        ' G2 between the same end points runs clockwise through three quarters, so the area
        ' reaches -10 on both X and Y.
        area = Load("G0 X10 Y0 Z0|G2 X0 Y10 I-10 J0", view).WorkArea
        Assert.Equal({-10.0, -10.0, 10.0, 10.0}, {area.dX1, area.dY1, area.dX2, area.dY2})
        area = Load("G0 X10 Y0 Z0|G90.1 G3 X0 Y10 I0 J0", view).WorkArea
        Assert.Equal({0.0, 0.0, 10.0, 10.0}, {area.dX1, area.dY1, area.dX2, area.dY2})
        ' G19 works in Y-Z, so its start moves along Y rather than X. In each plane, the axis
        ' outside the plane keeps a size of 0.
        For Each plane In {"G17 G2 X0 Y10", "G18 G2 X0 Z10", "G19 G3 Y0 Z10"}
            Dim start = If(plane.StartsWith("G19"), "G0 X0 Y10 Z0", "G0 X10 Y0 Z0")
            ' R10 takes the quarter, so the two in-plane sizes are 10 and 10. R-10 takes three
            ' quarters, giving 20 and 20, which sum to 40.
            area = Load(start & "|" & plane & " R10", view).WorkArea
            Dim sizes = {area.dX2 - area.dX1, area.dY2 - area.dY1, area.dZ2 - area.dZ1}
            Assert.Equal(10.0, sizes.Max, 3)
            Assert.Equal(0.0, sizes.Min, 3)
            area = Load(start & "|" & plane & " R-10", view).WorkArea
            sizes = {area.dX2 - area.dX1, area.dY2 - area.dY1, area.dZ2 - area.dZ1}
            Assert.Equal(20.0, sizes.Max, 3)
            Assert.Equal(0.0, sizes.Min, 3)
            Assert.Equal(40.0, sizes.Sum, 3)
        Next
    End Sub

    <Fact>
    Public Sub Canned_cycles_retract_and_repeat()
        Dim view As Collection = Nothing
        ' The first point, the G0, is skipped. G98 retracts each hole to the starting Z10. The
        ' bare "X10" repeats the cycle. After G80, "X0" is a rapid move of kind 0.
        Load("G0 X0 Y0 Z10|G98 G81 X5 Y5 Z-2 R1|X10|G80|X0", view)
        Assert.Equal({"5.000,5.000,10.000", "5.000,5.000,-2.000", "5.000,5.000,10.000", "10.000,5.000,10.000",
                      "10.000,5.000,-2.000", "10.000,5.000,10.000", "0.000,5.000,10.000"}, Points(view).Skip(1))
        Assert.Equal("83 83 83 83 83 83 0", String.Join(" ", Kinds(view).Split(" "c).Skip(1)))
        ' G99 retracts to the R level, Z1, instead of Z10.
        Load("G0 X0 Y0 Z10|G99 G81 X5 Y5 Z-2 R1|X10", view)
        Assert.Equal({"5.000,5.000,10.000", "5.000,5.000,-2.000", "5.000,5.000,1.000", "10.000,5.000,1.000",
                      "10.000,5.000,-2.000", "10.000,5.000,1.000"}, Points(view).Skip(1))
        ' Under G91, L3 repeats the hole three times, stepping X by 5 each time, so the hole
        ' bottoms are at X 5, 10 and 15.
        Load("G0 X0 Y0 Z10|G91 G99 G81 X5 Z-2 R1 L3", view)
        Assert.Equal({"5.000,0.000,-2.000", "10.000,0.000,-2.000", "15.000,0.000,-2.000"}, Points(view).Where(Function(p) p.EndsWith(",-2.000")))
    End Sub

    <Fact>
    Public Sub Offsets_shift_the_following_moves()
        Dim view As Collection = Nothing
        ' G52 X5 sends G1 X0 to 5, and G52 X0 clears that shift. G92 X0 at 10 makes X5 land at 15,
        ' and G92.1 clears it. G52 adds no element of its own, but G92 and G92.1 each add one of
        ' kind 52 at the current position.
        Load("G0 X10 Y0 Z0|G52 X5|G1 X0|G52 X0|G1 X0|G0 X10|G92 X0|G1 X5|G92.1|G1 X5", view)
        Assert.Equal({"10.000,0.000,0.000", "5.000,0.000,0.000", "0.000,0.000,0.000", "10.000,0.000,0.000",
                      "10.000,0.000,0.000", "15.000,0.000,0.000", "15.000,0.000,0.000", "5.000,0.000,0.000"}, Points(view))
        Assert.Equal("0 1 1 0 52 1 52 1", Kinds(view))
    End Sub

    <Fact>
    Public Sub Subroutines_repeat_and_the_program_ends()
        Dim view As Collection = Nothing
        ' The subroutine moves X up by 1 on each of its two runs. M30 stops the main program
        ' before O100 is read as main code.
        Load("G0 X0 Y0 Z0|M98 P100 L2|G0 X20|M30|O100|G91 G1 X1|G90|M99", view)
        Assert.Equal({"0.000,0.000,0.000", "1.000,0.000,0.000", "2.000,0.000,0.000", "20.000,0.000,0.000"}, Points(view))
    End Sub

    <Fact>
    Public Sub Nested_calls_are_stepped_over_and_macros_checked()
        Dim view As Collection = Nothing
        Dim code = Load("M98 P100 L2|G0 X20|M47|O100|M98 P200|G91 G1 X1|G90|M99|O200|G91 G1 Y1|G90|M99", view)
        Assert.Equal({"0.000,1.000,0.000", "1.000,1.000,0.000", "1.000,2.000,0.000", "2.000,2.000,0.000", "20.000,2.000,0.000"}, Points(view))
        Dim call1 As GCode.CDebugElement = code.cDebug("1")
        Dim after As GCode.CDebugElement = code.cDebug(call1.StepOverPC.ToString)
        Assert.Equal(2, after.LineNo)
        ' These three macro lines are expected to give exactly two errors, in this order.
        code = Load("M100 {X1}|M101 {G0 X1}|M0 {X1}")
        Assert.Equal({"Invalid word", "Invalid macro number"}, code.cError.Cast(Of GCode.GCodeLoader.TDebugMessage).Select(Function(e) e.Str1))
    End Sub

End Class
