''' <summary>
''' Evaluates a word's value or a whole "#" line of G-code against the reader's memory cells.
''' Grammar: an optional target "#n =" or "##n =", then an expression of numbers (dot or comma as
''' decimal sign), #n, ##n, unary + and -, + - * / and square brackets. Blanks are ignored, and so is
''' a trailing comment in round brackets. Every flag, list and text is set afresh by Evaluate.
''' </summary>
Friend Class cEval

    Public Structure TMemRead
        Dim Index As Integer
    End Structure

    Private Memory() As Double
    Private MemDefined() As Boolean
    ''' <summary>
    ''' The text without blanks, and for each of its characters the position in ParseText.
    ''' </summary>
    Private sExpr As String
    Private aPos() As Integer
    Private iPtr As Integer

    Public Result As Double
    Public Completed As Boolean
    Public ErrorText As String = ""
    Public ParseText As String = ""
    Public ParseError As String = ""
    Public IsMemWritten As Boolean
    Public IsMemChanged As Boolean
    Public MemChanged As Integer
    Public IsMemReadWarning As Boolean
    Public MemReadWarning As New List(Of TMemRead)
    ''' <summary>
    ''' False when the text computes: a binary operator or brackets.
    ''' </summary>
    Public UCCNCCompatible As Boolean = True
    ''' <summary>
    ''' False when the text uses ## indirection.
    ''' </summary>
    Public UCCNCWordCompatible As Boolean = True

    ''' <summary>
    ''' Works on the caller's array, not on a copy.
    ''' </summary>
    Public Sub New(ByVal memory() As Double)
        Me.Memory = memory
        ReDim MemDefined(UBound(memory))
    End Sub

    ''' <summary>
    ''' Every cell 0 and undefined, and the compatibility flags set again: the reader ANDs them
    ''' after words that are not evaluated, so a new file must not take them from the last one.
    ''' </summary>
    Public Sub Reset()
        Array.Clear(Memory, 0, Memory.Length)
        Array.Clear(MemDefined, 0, MemDefined.Length)
        UCCNCCompatible = True
        UCCNCWordCompatible = True
    End Sub

    ''' <summary>
    ''' The cells take the startup values, as many as both arrays hold, and count as defined.
    ''' </summary>
    Public Sub Reset(ByVal startup() As Double)
        Reset()
        For i As Integer = 0 To Math.Min(UBound(startup), UBound(Memory))
            Memory(i) = startup(i)
            MemDefined(i) = True
        Next
    End Sub

    Public Function Evaluate(ByVal text As String) As Boolean
        Dim target As Integer = -1

        Result = 0
        Completed = True
        ErrorText = ""
        ParseText = text
        ParseError = ""
        IsMemWritten = False
        IsMemChanged = False
        MemChanged = 0
        IsMemReadWarning = False
        MemReadWarning.Clear()
        UCCNCCompatible = True
        UCCNCWordCompatible = True

        sExpr = ""
        ReDim aPos(Len(text))
        For i As Integer = 0 To Len(text) - 1
            If text(i) <> " "c And text(i) <> vbTab Then
                aPos(sExpr.Length) = i
                sExpr &= text(i)
            End If
        Next
        aPos(sExpr.Length) = Len(text)
        iPtr = 0

        Try
            ' A target is "#n" or "##n" followed by "=".
            If System.Text.RegularExpressions.Regex.IsMatch(sExpr, "^##?[0-9]+=") Then
                target = ReadCell()
                iPtr += 1
            End If
            Result = ParseSum()
            ' Only a trailing comment may follow the expression.
            If iPtr < sExpr.Length AndAlso Not (Peek() = "(" AndAlso Right(sExpr, 1) = ")") Then Fail("Syntax error")
        Catch ex As ArgumentException
            ErrorText = ex.Message
            ParseError = Space(aPos(iPtr)) & "^"
            Return False
        End Try

        If target >= 0 Then
            IsMemWritten = True
            MemChanged = target
            IsMemChanged = Not MemDefined(target) OrElse Memory(target) <> Result
            Memory(target) = Result
            MemDefined(target) = True
        End If
        Return True
    End Function

    Private Function Peek() As Char
        If iPtr < sExpr.Length Then Return sExpr(iPtr)
        Return ChrW(0)
    End Function

    Private Sub Fail(ByVal message As String)
        Throw New ArgumentException(message)
    End Sub

    Private Function ParseSum() As Double
        Dim value As Double = ParseProduct()
        While Peek() = "+" Or Peek() = "-"
            UCCNCCompatible = False
            iPtr += 1
            If sExpr(iPtr - 1) = "+" Then
                value += ParseProduct()
            Else
                value -= ParseProduct()
            End If
        End While
        Return value
    End Function

    Private Function ParseProduct() As Double
        Dim value As Double = ParseFactor()
        Dim divisor As Double
        Dim start As Integer
        While Peek() = "*" Or Peek() = "/"
            UCCNCCompatible = False
            iPtr += 1
            If sExpr(iPtr - 1) = "*" Then
                value *= ParseFactor()
            Else
                start = iPtr
                divisor = ParseFactor()
                If divisor = 0 Then iPtr = start : Fail("Division by zero")
                value /= divisor
            End If
        End While
        Return value
    End Function

    Private Function ParseFactor() As Double
        Dim value As Double
        Dim start As Integer = iPtr
        Select Case Peek()
            Case "+"c
                iPtr += 1
                Return ParseFactor()
            Case "-"c
                iPtr += 1
                Return -ParseFactor()
            Case "["c
                UCCNCCompatible = False
                iPtr += 1
                value = ParseSum()
                If Peek() <> "]" Then Fail("Missing ]")
                iPtr += 1
                Return value
            Case "#"c
                Return ReadMemory(ReadCell())
            Case "0"c To "9"c, "."c, ","c
                While Char.IsDigit(Peek())
                    iPtr += 1
                End While
                If Peek() = "." Or Peek() = "," Then iPtr += 1
                While Char.IsDigit(Peek())
                    iPtr += 1
                End While
                If Not Double.TryParse(sExpr.Substring(start, iPtr - start).Replace(",", "."), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, value) Then
                    iPtr = start
                    Fail("Invalid number")
                End If
                Return value
            Case Else
                Fail("Syntax error")
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Reads "#n" or "##n" at the pointer and gives the cell number it names.
    ''' </summary>
    Private Function ReadCell() As Integer
        Dim indirect As Boolean = False
        Dim start As Integer
        Dim cell As Double
        iPtr += 1
        If Peek() = "#" Then
            indirect = True
            UCCNCWordCompatible = False
            iPtr += 1
        End If
        start = iPtr
        While Char.IsDigit(Peek())
            iPtr += 1
        End While
        If iPtr = start Then Fail("Variable number expected")
        If Not Double.TryParse(sExpr.Substring(start, iPtr - start), cell) OrElse cell > UBound(Memory) Then
            iPtr = start
            Fail("Variable number out of range")
        End If
        If indirect Then
            cell = Int(ReadMemory(CInt(cell)))
            If cell < 0 Or cell > UBound(Memory) Then
                iPtr = start
                Fail("Variable number out of range")
            End If
        End If
        Return CInt(cell)
    End Function

    ''' <summary>
    ''' An undefined cell reads as 0, adds a warning and leaves the result incomplete.
    ''' </summary>
    Private Function ReadMemory(ByVal cell As Integer) As Double
        If Not MemDefined(cell) Then
            MemReadWarning.Add(New TMemRead With {.Index = cell})
            IsMemReadWarning = True
            Completed = False
        End If
        Return Memory(cell)
    End Function

End Class
