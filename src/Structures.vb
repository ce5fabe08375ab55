''' <summary>
''' Holds the point and bounding-box types used for CNC coordinates. Point3DCNC carries optional X
''' and Y values plus a free-text Z, compares points row by row within a tolerance, and writes
''' itself as G-code style words or CSV fields. Rectangle2D and Rectangle3D are bounding boxes that
''' start empty and grow through Add or AddSafe. Each axis is seeded by its first value and then
''' widened only outward, and Invalidate makes the box empty again. Width, height and depth are
''' worked out from the stored edges each time they are read, not stored.
''' </summary>
Class Point3DCNC
    ''' <summary>
    ''' Nothing means the coordinate is unknown. IsOK is false until both X and Y hold a value.
    ''' </summary>
    Private _dX As Double?
    Private _dY As Double?
    ''' <summary>
    ''' Z is kept as text and written out exactly as given, so it is never rounded or reformatted.
    ''' </summary>
    Private _sZ As String = ""
    ''' <summary>
    ''' Format code used by the parameterless ToString. The default "GCO" writes all three axes as
    ''' G-code words.
    ''' </summary>
    Private _ToStringFormat As String = "GCO"
    Private _ToStringDecimals As Integer = 4
    ''' <summary>
    ''' Half-width of the band inside which CompareTo treats two coordinates as equal. It is not
    ''' used by Equals.
    ''' </summary>
    Public Tolerance As Double = 0.02
    Public Sub New()
        _dX = Nothing
        _dY = Nothing
        _sZ = ""
    End Sub
    ''' <summary>
    ''' Copies the coordinates only. The format, decimals and Tolerance of the new point keep their
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal point As Point3DCNC)
        _dX = point.X
        _dY = point.Y
        _sZ = point.Z
    End Sub
    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal Z As String)
        _dX = X
        _dY = Y
        _sZ = Z
    End Sub
    ''' <summary>
    ''' A 2D source has no Z, so Z becomes an empty string rather than Nothing.
    ''' </summary>
    Public Sub New(ByVal point As Point2D)
        _dX = point.X
        _dY = point.Y
        _sZ = ""
    End Sub
    Public Property X As Double?
        Get
            Return _dX
        End Get
        Set(value As Double?)
            _dX = value
        End Set
    End Property
    Public Property Y As Double?
        Get
            Return _dY
        End Get
        Set(value As Double?)
            _dY = value
        End Set
    End Property
    Public Property Z As String
        Get
            Return _sZ
        End Get
        Set(value As String)
            _sZ = value
        End Set
    End Property
    Public Property ToStringFormat As String
        Get
            Return _ToStringFormat
        End Get
        Set(value As String)
            _ToStringFormat = value
        End Set
    End Property
    Public Property ToStringDecimals As Integer
        Get
            Return _ToStringDecimals
        End Get
        Set(value As Integer)
            _ToStringDecimals = value
        End Set
    End Property
    Public ReadOnly Property Get2DPoint(X As Integer, Y As Integer) As Point2D
        Get
            Return New Point2D(_dX, _dY)
        End Get
    End Property

    Public Function IsOK() As Boolean
        Return (_dX.HasValue And _dY.HasValue)
    End Function
    ''' <summary>
    ''' Equality is exact: it compares the nullable X and Y values and the Z text. Two points with
    ''' no X and no Y are equal when their Z text matches. Tolerance is ignored, so points that
    ''' CompareTo ranks as 0 can still be unequal here.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        End If
        If (obj Is Me) Then
            Return True
        End If
        ' Requires the exact same runtime type, so a subclass instance never equals a base
        ' instance.
        If (Me.GetType() IsNot obj.GetType()) Then
            Return False
        End If

        Dim p As Point3DCNC = DirectCast(obj, Point3DCNC)
        Return (_dX.Equals(p.X)) And (_dY.Equals(p.Y)) And (_sZ.Equals(p.Z))
    End Function
    ''' <summary>
    ''' Orders points by Y first and uses X only to break a tie. This gives row-by-row ordering. For
    ''' example, with Tolerance 0.02, Y values 1.00 and 1.01 count as the same row, so X decides.
    ''' </summary>
    Function CompareTo(ByVal p3dcnc As Point3DCNC) As Integer
        Dim ciresult As Integer

        ciresult = Compare(_dY, p3dcnc.Y)

        Return IIf(ciresult <> 0, ciresult, Compare(_dX, p3dcnc.X))
    End Function
    ''' <summary>
    ''' Returns 0 when Utils.IsBetween accepts Num2 for the band from Num1 - Tolerance to Num1 +
    ''' Tolerance. Otherwise it returns 1 if Num1 is larger and -1 if it is not.
    ''' </summary>
    Private Function Compare(Num1 As Double, Num2 As Double) As Integer
        Return IIf(Utils.IsBetween(Num1 + Tolerance, Num1 - Tolerance, Num2), 0, IIf(Num1 > Num2, 1, -1))
    End Function
    Public Function ToPoint2D() As Point2D
        Return New Point2D(_dX, _dY)
    End Function
    Public Overrides Function ToString() As String
        Return ToString(_ToStringFormat)
    End Function
    ''' <summary>
    ''' The format code is upper-cased first, so "gxy" and "GXY" select the same case. The
    ''' G-prefixed codes put a leading space before each axis letter, so the results can be joined
    ''' straight onto a command word.
    ''' </summary>
    Public Overloads Function ToString(format As String) As String
        Dim result As String = ""
        Select Case format.ToUpper
            Case "X"
                result = d2s(_dX)
            Case "Y"
                result = d2s(_dY)
            Case "Z"
                result = _sZ
            Case "GX"
                result = " X" & d2s(_dX)
            Case "GY"
                result = " Y" & d2s(_dY)
            Case "GZ"
                result = " Z" & _sZ
            Case "GXY"
                result = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "GCO"
                result = " X" & d2s(_dX) & " Y" & d2s(_dY) & " Z" & _sZ
            ' Comma-separated X,Y,Z with no spaces. A missing coordinate shows up as "(null)" in
            ' its field.
            Case "CO"
                result = d2s(_dX) & "," & d2s(_dY) & "," & _sZ
            ' Any unknown code returns a fixed marker string instead of raising an error.
            Case Else
                result = "WTF?!"
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Builds a fresh en-US NumberFormatInfo with user overrides off on every call. This keeps the
    ''' output the same whatever the machine culture is. For example, 1234.5 with 4 decimals gives
    ''' "1234.5000".
    ''' </summary>
    Private Function d2s(ByRef value As Double?) As String
        Dim nfi As System.Globalization.NumberFormatInfo = (New System.Globalization.CultureInfo("en-US", False)).NumberFormat
        nfi.NumberDecimalDigits = _ToStringDecimals
        nfi.NumberDecimalSeparator = "."
        ' An empty group-size array stops the "N" format from inserting thousands separators.
        nfi.NumberGroupSizes = New Integer() {}
        If Not value.HasValue Then Return "(null)"
        Return value.Value.ToString("N", nfi)
    End Function
End Class
''' <summary>
''' Axis-aligned 2D box stored as its four edges. The box is empty until the first Add.
''' </summary>
Class Rectangle2D
    Private _dLeft As Double?
    Private _dBottom As Double?
    Private _dRight As Double?
    Private _dTop As Double?
    Public Sub New()
        _dLeft = Nothing
        _dBottom = Nothing
        _dRight = Nothing
        _dTop = Nothing
    End Sub
    Public Sub New(ByVal rect As Rectangle2D)
        _dLeft = rect.Left
        _dBottom = rect.Bottom
        _dRight = rect.Right
        _dTop = rect.Top
    End Sub
    ''' <summary>
    ''' Converts origin plus size into edges. For example, (10, 5, 20, 4) gives Left 10, Right 30,
    ''' Bottom 5 and Top 9. If any argument is Nothing, the nullable sums are also Nothing.
    ''' </summary>
    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal W As Double?, ByVal H As Double?)
        _dLeft = X
        _dBottom = Y
        _dRight = X + W
        _dTop = Y + H
    End Sub
    Public ReadOnly Property X As Double?
        Get
            Return _dLeft
        End Get
    End Property
    Public ReadOnly Property Y As Double?
        Get
            Return _dBottom
        End Get
    End Property
    ''' <summary>
    ''' Computed from the edges on each read. It is Nothing whenever either edge is Nothing.
    ''' </summary>
    Public ReadOnly Property W As Double?
        Get
            Return _dRight - _dLeft
        End Get
    End Property
    Public ReadOnly Property H As Double?
        Get
            Return _dTop - _dBottom
        End Get
    End Property
    Public ReadOnly Property Left As Double?
        Get
            Return _dLeft
        End Get
    End Property
    Public ReadOnly Property Bottom As Double?
        Get
            Return _dBottom
        End Get
    End Property
    Public ReadOnly Property Right As Double?
        Get
            Return _dRight
        End Get
    End Property
    Public ReadOnly Property Top As Double?
        Get
            Return _dTop
        End Get
    End Property
    ''' <summary>
    ''' The first value seeds both edges. After that, a value only pushes the nearer edge outward.
    ''' When a box already has edges, a Nothing argument leaves them unchanged, because nullable
    ''' comparisons with Nothing are not True.
    ''' </summary>
    Private Sub _insX(X As Double?)
        If _dLeft.HasValue Then
            If (X < _dLeft) Then
                _dLeft = X
            ElseIf (X > _dRight) Then
                _dRight = X
            End If
        Else
            _dLeft = X
            _dRight = X
        End If
    End Sub
    Private Sub _insY(Y As Double?)
        If _dBottom.HasValue Then
            If (Y < _dBottom) Then
                _dBottom = Y
            ElseIf (Y > _dTop) Then
                _dTop = Y
            End If
        Else
            _dBottom = Y
            _dTop = Y
        End If
    End Sub
    Public Sub Add(ByVal X As Double?, ByVal Y As Double?)
        _insX(X)
        _insY(Y)
    End Sub
    Public Sub Add(ByVal point As Point2D)
        _insX(point.X)
        _insY(point.Y)
    End Sub
    Public Sub Add(ByVal point As Point3D)
        _insX(point.X)
        _insY(point.Y)
    End Sub
    ''' <summary>
    ''' Feeding in both corners of the other box grows this box to cover it.
    ''' </summary>
    Public Sub Add(ByVal rect As Rectangle2D)
        _insX(rect.Left)
        _insY(rect.Bottom)
        _insX(rect.Right)
        _insY(rect.Top)
    End Sub
    Public Function IsOK() As Boolean
        Return (_dLeft.HasValue And _dBottom.HasValue And _dRight.HasValue And _dTop.HasValue)
    End Function
    ''' <summary>
    ''' Empties the box, so the next Add seeds the edges again instead of widening them.
    ''' </summary>
    Public Sub Invalidate()
        _dLeft = Nothing
        _dBottom = Nothing
        _dRight = Nothing
        _dTop = Nothing
    End Sub
End Class
''' <summary>
''' Axis-aligned 3D box stored as a min and max per axis. Each axis is seeded and widened on its
''' own, so one axis can be set while another is still empty.
''' </summary>
Class Rectangle3D
    Private _X1 As Double?
    Private _X2 As Double?
    Private _Y1 As Double?
    Private _Y2 As Double?
    Private _Z1 As Double?
    Private _Z2 As Double?
    Public Sub New()
        _X1 = Nothing
        _X2 = Nothing
        _Y1 = Nothing
        _Y2 = Nothing
        _Z1 = Nothing
        _Z2 = Nothing
    End Sub
    Public Sub New(ByVal rect As Rectangle3D)
        _X1 = rect.X1
        _X2 = rect.X2
        _Y1 = rect.Y1
        _Y2 = rect.Y2
        _Z1 = rect.Z1
        _Z2 = rect.Z2
    End Sub
    ''' <summary>
    ''' Sets only X and Y from origin plus size. Z stays Nothing, so IsOK and HasDepth remain false
    ''' until a Z value is added.
    ''' </summary>
    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal W As Double?, ByVal H As Double?)
        _X1 = X
        _Y1 = Y
        _X2 = X + W
        _Y2 = Y + H
    End Sub
    Public ReadOnly Property X1 As Double?
        Get
            Return _X1
        End Get
    End Property
    Public ReadOnly Property Y1 As Double?
        Get
            Return _Y1
        End Get
    End Property
    Public ReadOnly Property Z1 As Double?
        Get
            Return _Z1
        End Get
    End Property
    Public ReadOnly Property X2 As Double?
        Get
            Return _X2
        End Get
    End Property
    Public ReadOnly Property Y2 As Double?
        Get
            Return _Y2
        End Get
    End Property
    Public ReadOnly Property Z2 As Double?
        Get
            Return _Z2
        End Get
    End Property
    Public ReadOnly Property W As Double?
        Get
            Return _X2 - _X1
        End Get
    End Property
    Public ReadOnly Property H As Double?
        Get
            Return _Y2 - _Y1
        End Get
    End Property
    Public ReadOnly Property D As Double?
        Get
            Return _Z2 - _Z1
        End Get
    End Property
    ''' <summary>
    ''' The d-prefixed getters return 0 instead of Nothing for an empty axis. This lets callers do
    ''' plain Double arithmetic without checking for Nothing first.
    ''' </summary>
    Public ReadOnly Property dX1 As Double
        Get
            If _X1.HasValue Then dX1 = _X1 Else dX1 = 0
        End Get
    End Property
    Public ReadOnly Property dY1 As Double
        Get
            If _Y1.HasValue Then dY1 = _Y1 Else dY1 = 0
        End Get
    End Property
    Public ReadOnly Property dZ1 As Double
        Get
            If _Z1.HasValue Then dZ1 = _Z1 Else dZ1 = 0
        End Get
    End Property
    Public ReadOnly Property dX2 As Double
        Get
            If _X2.HasValue Then dX2 = _X2 Else dX2 = 0
        End Get
    End Property
    Public ReadOnly Property dY2 As Double
        Get
            If _Y2.HasValue Then dY2 = _Y2 Else dY2 = 0
        End Get
    End Property
    Public ReadOnly Property dZ2 As Double
        Get
            If _Z2.HasValue Then dZ2 = _Z2 Else dZ2 = 0
        End Get
    End Property
    ''' <summary>
    ''' Same seed-then-widen rule as Rectangle2D: the first value sets both X1 and X2, and later
    ''' values only move one of them outward.
    ''' </summary>
    Private Sub _insX(ByVal X As Double?)
        If _X1.HasValue Then
            If (X < _X1) Then
                _X1 = X
            ElseIf (X > _X2) Then
                _X2 = X
            End If
        Else
            _X1 = X
            _X2 = X
        End If
    End Sub
    Private Sub _insY(ByVal Y As Double?)
        If _Y1.HasValue Then
            If (Y < _Y1) Then
                _Y1 = Y
            ElseIf (Y > _Y2) Then
                _Y2 = Y
            End If
        Else
            _Y1 = Y
            _Y2 = Y
        End If
    End Sub
    Private Sub _insZ(ByVal Z As Double?)
        If _Z1.HasValue Then
            If (Z < _Z1) Then
                _Z1 = Z
            ElseIf (Z > _Z2) Then
                _Z2 = Z
            End If
        Else
            _Z1 = Z
            _Z2 = Z
        End If
    End Sub
    Public Sub Add(ByVal X As Double?, ByVal Y As Double?, ByVal Z As Double?)
        _insX(X)
        _insY(Y)
        _insZ(Z)
    End Sub
    ''' <summary>
    ''' Grows only X and Y. The Z range is left as it was.
    ''' </summary>
    Public Sub Add(ByVal point As Point2D)
        _insX(point.X)
        _insY(point.Y)
    End Sub
    Public Sub Add(ByVal point As Point3D)
        _insX(point.X)
        _insY(point.Y)
        _insZ(point.Z)
    End Sub
    Public Sub Add(ByVal rect As Rectangle2D)
        _insX(rect.Left)
        _insY(rect.Bottom)
        _insX(rect.Right)
        _insY(rect.Top)
    End Sub
    ''' <summary>
    ''' Adds both ends of each axis of the other box. This covers the case where the other box has
    ''' an axis set that this one does not have yet.
    ''' </summary>
    Public Sub Add(ByVal rect As Rectangle3D)
        _insX(rect.X1)
        _insX(rect.X2)
        _insY(rect.Y1)
        _insY(rect.Y2)
        _insZ(rect.Z1)
        _insZ(rect.Z2)
    End Sub
    ''' <summary>
    ''' Skips each missing coordinate instead of passing Nothing on. This way an empty axis is never
    ''' seeded with Nothing.
    ''' </summary>
    Public Sub AddSafe(ByVal point As Point3D)
        If point.X.HasValue Then _insX(point.X)
        If point.Y.HasValue Then _insY(point.Y)
        If point.Z.HasValue Then _insZ(point.Z)
    End Sub
    ''' <summary>
    ''' Adds point plus offset on each axis where both have a value. If only the offset is missing,
    ''' the raw point value is added. If the point value is missing, that axis is skipped. For
    ''' example, X 5 with offset X 2 adds 7, and X 5 with no offset X adds 5.
    ''' </summary>
    Public Sub AddSafe(ByVal point As Point3D, offset As Point3D)
        If point.X.HasValue AndAlso offset.X.HasValue Then
            _insX(point.X + offset.X)
        Else
            If point.X.HasValue Then _insX(point.X)
        End If
        If point.Y.HasValue AndAlso offset.Y.HasValue Then
            _insY(point.Y + offset.Y)
        Else
            If point.Y.HasValue Then _insY(point.Y)
        End If
        If point.Z.HasValue AndAlso offset.Z.HasValue Then
            _insZ(point.Z + offset.Z)
        Else
            If point.Z.HasValue Then _insZ(point.Z)
        End If
    End Sub
    ''' <summary>
    ''' Needs all six bounds. Use HasWidth, HasHeight or HasDepth to check one axis at a time.
    ''' </summary>
    Public Function IsOK() As Boolean
        Return (_X1.HasValue And _Y1.HasValue And _Z1.HasValue And _X2.HasValue And _Y2.HasValue And _Z2.HasValue)
    End Function
    Public Function HasWidth() As Boolean
        Return (_X1.HasValue And _X2.HasValue)
    End Function
    Public Function HasHeight() As Boolean
        Return (_Y1.HasValue And _Y2.HasValue)
    End Function
    Public Function HasDepth() As Boolean
        Return (_Z1.HasValue And _Z2.HasValue)
    End Function
    Public Sub Invalidate()
        _X1 = Nothing
        _X2 = Nothing
        _Y1 = Nothing
        _Y2 = Nothing
        _Z1 = Nothing
        _Z2 = Nothing
    End Sub
End Class
