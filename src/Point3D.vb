''' <summary>
''' Class to define a 3-dimensional point
''' </summary>
''' <remarks></remarks>
Friend Class Point3D

    ''' <summary>
    ''' Selects which axes GetFlippedTo and FlipPlane swap. XY leaves the axes in place.
    ''' </summary>
    Public Enum Plane
        XY = 0
        XZ = 1
        YZ = 2
    End Enum

    Private _dX As Double?
    Private _dY As Double?
    Private _dZ As Double?

    Public Sub New()
        MyBase.New()
        _dX = Nothing
        _dY = Nothing
        _dZ = Nothing
    End Sub

#Region "constructors"
    ''' <summary>
    ''' Create a copy
    ''' </summary>
    ''' <param name="point">Point3D to be copied</param>
    ''' <remarks></remarks>
    Public Sub New(point As Point3D)
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
    End Sub

    ''' <summary>
    ''' Copies only the flagged axes. The others are left unset, not zero.
    ''' </summary>
    Public Sub New(point As Point3D, HasX As Boolean, HasY As Boolean, HasZ As Boolean)
        _dX = Nothing
        _dY = Nothing
        _dZ = Nothing
        If HasX Then _dX = point.X
        If HasY Then _dY = point.Y
        If HasZ Then _dZ = point.Z
    End Sub

    ''' <summary>
    ''' The offset is added only on axes set in both points. An axis unset in point stays unset, and
    ''' an axis unset in offset keeps point's value. For example, (1, 2, unset) with offset (10,
    ''' unset, 5) gives (11, 2, unset).
    ''' </summary>
    Public Sub New(point As Point3D, offset As Point3D)
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
        If _dX.HasValue And offset.X.HasValue Then Me._dX = _dX + offset.X
        If _dY.HasValue And offset.Y.HasValue Then Me._dY = _dY + offset.Y
        If _dZ.HasValue And offset.Z.HasValue Then Me._dZ = _dZ + offset.Z
    End Sub

    ''' <summary>
    ''' Create point from parameters
    ''' </summary>
    ''' <param name="X">X coordinate to be set</param>
    ''' <param name="Y">Y coordinate to be set</param>
    ''' <remarks></remarks>
    Public Sub New(X As Double?, Y As Double?, Z As Double?)
        _dX = X
        _dY = Y
        _dZ = Z
    End Sub

    ''' <summary>
    ''' Z is left unset, so IsOK is False until Z is assigned.
    ''' </summary>
    Public Sub New(point As Point2D)
        _dX = point.X
        _dY = point.Y
        _dZ = Nothing
    End Sub

#End Region

#Region " property - X   - Double? (nullable)"
    ''' <summary>
    ''' get or set X coordinate value
    ''' </summary>
    ''' <value>Double? (nullable)</value>
    ''' <returns>Double? (nullable)</returns>
    ''' <remarks></remarks>
    Public Property X As Double?
        Get
            Return _dX
        End Get
        Set(ByVal value As Double?)
            _dX = value
        End Set
    End Property
#End Region

#Region " property - Y   - Double? (nullable)"
    ''' <summary>
    ''' get or set Y coordinate value
    ''' </summary>
    ''' <value>Double? (nullable)</value>
    ''' <returns>Double? (nullable)</returns>
    ''' <remarks></remarks>
    Public Property Y As Double?
        Get
            Return _dY
        End Get
        Set(ByVal value As Double?)
            _dY = value
        End Set
    End Property
#End Region

#Region " property - Z   - Double? (nullable)"
    ''' <summary>
    ''' get or set Z coordinate value
    ''' </summary>
    ''' <value>Double? (nullable)</value>
    ''' <returns>Double? (nullable)</returns>
    ''' <remarks></remarks>
    Public Property Z As Double?
        Get
            Return _dZ
        End Get
        Set(ByVal value As Double?)
            _dZ = value
        End Set
    End Property
#End Region

#Region " property - dX  - Double (non-nullable)"
    ''' <summary>
    ''' get X coordinate value
    ''' </summary>
    ''' <value>(none, read-only property)</value>
    ''' <returns>Double: value of X if not null, otherwise 0</returns>
    ''' <remarks>for when Nothing implies Zero</remarks>
    Public ReadOnly Property dX() As Double
        Get
            ' An unset axis reads as 0 here, so callers cannot tell it from a real zero. Use X and
            ' HasValue for that.
            If _dX.HasValue Then
                Return _dX
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region " property - dY  - Double (non-nullable)"
    ''' <summary>
    ''' get Y coordinate value
    ''' </summary>
    ''' <value>(none, read-only property)</value>
    ''' <returns>Double: value of Y if not null, otherwise 0</returns>
    ''' <remarks>for when Nothing implies Zero</remarks>
    Public ReadOnly Property dY() As Double
        Get
            If _dY.HasValue Then
                Return _dY
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region " property - dZ  - Double (non-nullable)"
    ''' <summary>
    ''' get Z coordinate value
    ''' </summary>
    ''' <value>(none, read-only property)</value>
    ''' <returns>Double: value of Z if not null, otherwise 0</returns>
    ''' <remarks>for when Nothing implies Zero</remarks>
    Public ReadOnly Property dZ() As Double
        Get
            If _dZ.HasValue Then
                Return _dZ
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region " method - Invalidate()"
    ''' <summary>
    ''' set X, Y, Z coordinates to "nothing"
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Invalidate()
        _dX = Nothing
        _dY = Nothing
        _dZ = Nothing
    End Sub
#End Region

#Region "copy from another Point3D"
    ''' <summary>
    ''' copy X, Y and Z from another Point3D
    ''' </summary>
    ''' <param name="point">Point3D to reference for values</param>
    ''' <remarks></remarks>
    Public Sub SetTo(point As Point3D)
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
    End Sub

    ''' <summary>
    ''' Unlike the matching constructor, axes whose flag is False keep their current values instead
    ''' of becoming unset.
    ''' </summary>
    Public Sub SetTo(point As Point3D, HasX As Boolean, HasY As Boolean, HasZ As Boolean)
        If HasX Then _dX = point.X
        If HasY Then _dY = point.Y
        If HasZ Then _dZ = point.Z
    End Sub

    ''' <summary>
    ''' Z keeps its current value.
    ''' </summary>
    Public Sub SetTo(point As Point2D)
        _dX = point.X
        _dY = point.Y
    End Sub
#End Region

#Region "set coordinates to supplied values"
    ''' <summary>
    ''' copy X, Y and Z from provided parameters
    ''' </summary>
    ''' <param name="X">Double?: value for X</param>
    ''' <param name="Y">Double?: value for Y</param>
    ''' <param name="Z">Double?: value for Z</param>
    ''' <remarks></remarks>
    Public Sub SetTo(X As Double?, Y As Double?, Z As Double?)
        _dX = X
        _dY = Y
        _dZ = Z
    End Sub
#End Region

#Region "copy X, Y and Z from another Point3D plus offset"
    ''' <summary>
    ''' copy X, Y and Z from another Point3D plus offset
    ''' </summary>
    ''' <param name="point">Point3D to reference for values</param>
    ''' <param name="offset">Point3D to add to reference values</param>
    ''' <remarks></remarks>
    Public Sub SetTo(point As Point3D, offset As Point3D)
        ' Same rules as the offset constructor: the offset applies only where both axes are set.
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
        If _dX.HasValue And offset.X.HasValue Then Me._dX = _dX + offset.X
        If _dY.HasValue And offset.Y.HasValue Then Me._dY = _dY + offset.Y
        If _dZ.HasValue And offset.Z.HasValue Then Me._dZ = _dZ + offset.Z
    End Sub
#End Region

#Region "ToString function"
    Private _ToStringFormat As String = "GCO"
    Private _ToStringDecimals As Integer = 4

    Public Property ToStringFormat As String
        Get
            Return _ToStringFormat
        End Get
        Set(ByVal value As String)
            _ToStringFormat = value
        End Set
    End Property

    Public Property ToStringDecimals As Integer
        Get
            Return _ToStringDecimals
        End Get
        Set(ByVal value As Integer)
            _ToStringDecimals = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' check for all-zero coordinates
    ''' </summary>
    ''' <value>(none): read-only property</value>
    ''' <returns>Boolean: Is every axis value set to exactly zero?</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property IsAllZero() As Boolean
        Get
            ' Any unset axis makes this False. AndAlso stops before any Nothing value is compared.
            Return (Me.IsOK() AndAlso (_dX = 0) AndAlso (_dY = 0) AndAlso (_dZ = 0))
        End Get
    End Property

#Region "return absolute distance between points"
    ''' <summary>
    ''' Only X and Y count, and Z is ignored. Both points need X and Y set, because the nullable
    ''' differences are passed to Math.Pow as Double. For example, (0,0,9) to (3,4,-2) gives 5.
    ''' </summary>
    Public Function DistanceXY(_other As Point3D) As Double
        Return Math.Sqrt(Math.Pow((_other.X - _dX), 2) +
                         Math.Pow((_other.Y - _dY), 2))
    End Function
#End Region

#Region "Check point is valid"
    Public Function IsOK() As Boolean
        Return _dX.HasValue And _dY.HasValue And _dZ.HasValue
    End Function
#End Region

#Region "Convert to Point3DCNC"
    ''' <summary>
    ''' Z is handed over as text formatted with this point's ToStringDecimals. An unset Z therefore
    ''' arrives as "(null)", and Z keeps only that many decimals.
    ''' </summary>
    Public Function ToPoint3DCNC() As Point3DCNC
        Return New Point3DCNC(_dX, _dY, d2s(_dZ))
    End Function

    Public Function ToPoint2D() As Point2D
        Return New Point2D(_dX, _dY)
    End Function
#End Region

#Region "ToString essentials"
    Public Overrides Function ToString() As String
        Return ToString(_ToStringFormat)
    End Function

    ''' <summary>
    ''' Same codes as Point2D.ToString, plus Z and GZ. GCO and CO include Z, GXY does not. Unknown
    ''' codes return the fixed marker string.
    ''' </summary>
    Public Overloads Function ToString(ByVal format As String) As String
        Dim sReturn As String = ""

        Select Case format.ToUpper
            Case "X" : sReturn = d2s(_dX)
            Case "Y" : sReturn = d2s(_dY)
            Case "Z" : sReturn = d2s(_dZ)
            Case "GX" : sReturn = " X" & d2s(_dX)
            Case "GY" : sReturn = " Y" & d2s(_dY)
            Case "GZ" : sReturn = " Z" & d2s(_dZ)
            Case "GXY" : sReturn = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "GCO" : sReturn = " X" & d2s(_dX) & " Y" & d2s(_dY) & " Z" & d2s(_dZ)
            Case "CO" : sReturn = d2s(_dX) & "," & d2s(_dY) & "," & d2s(_dZ)
            Case Else
                sReturn = "WTF?!"
        End Select
        Return sReturn
    End Function

    ''' <summary>
    ''' Uses en-US rules, a "." separator and no digit grouping. With 2 decimals, -1234.567 becomes
    ''' "-1234.57". An unset value gives "(null)".
    ''' </summary>
    Private Function d2s(ByRef value As Double?) As String
        Dim NumberFormatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        NumberFormatInfo.NumberDecimalDigits = _ToStringDecimals
        NumberFormatInfo.NumberDecimalSeparator = "."
        NumberFormatInfo.NumberGroupSizes = New Integer() {}

        If value Is Nothing Then Return "(null)"
        Return value.Value.ToString("N", NumberFormatInfo)
    End Function

#End Region

#Region "override Equals"
    Public Overrides Function Equals(other As Object) As Boolean

        If other Is Nothing Then Return False
        If other Is Me Then Return True
        If Not (TypeOf (other) Is Point3D) Then Return False

        Dim point As Point3D = CType(other, Point3D)

        ' Nullable Equals: two unset axes are equal, an unset and a set one are not.
        Return _dX.Equals(point.X) And _dY.Equals(point.Y) And _dZ.Equals(point.Z)

    End Function
#End Region

#Region "update"
    ''' <summary>
    ''' Merges in another point. Only its set axes overwrite this one, so (unset, 5, unset) changes
    ''' only Y. Unset axes never clear values here.
    ''' </summary>
    Public Sub Update(other As Point3D)
        If other.X.HasValue Then _dX = other.X
        If other.Y.HasValue Then _dY = other.Y
        If other.Z.HasValue Then _dZ = other.Z
    End Sub

    Public Sub Update(other As Point2D)
        If other.X.HasValue Then _dX = other.X
        If other.Y.HasValue Then _dY = other.Y
    End Sub
#End Region

#Region "math ops"
    ''' <summary>
    ''' Only axes set in other change. An axis unset here stays unset, because adding to Nothing
    ''' yields Nothing. For example, (unset, 2, 3) plus (1, 1, unset) gives (unset, 3, 3).
    ''' </summary>
    Public Sub Add(other As Point3D)
        If other.X.HasValue Then Me._dX = _dX + other.X
        If other.Y.HasValue Then Me._dY = _dY + other.Y
        If other.Z.HasValue Then Me._dZ = _dZ + other.Z
    End Sub

    ''' <summary>
    ''' Same rules as Add: only axes set in other change, and an axis unset here stays unset.
    ''' </summary>
    Public Sub Subtract(other As Point3D)
        If other.X.HasValue Then Me._dX = _dX - other.X
        If other.Y.HasValue Then Me._dY = _dY - other.Y
        If other.Z.HasValue Then Me._dZ = _dZ - other.Z
    End Sub
#End Region

#Region "return flipped point"
    ''' <summary>
    ''' Returns a new point with the axes swapped for the plane. XZ swaps Y and Z, YZ swaps X and Z,
    ''' and XY copies. (1, 2, 3) flipped to XZ gives (1, 3, 2). A value outside the enum gives
    ''' Nothing.
    ''' </summary>
    Public Function GetFlippedTo(plane As Point3D.Plane) As Point3D

        Select Case plane
            Case Plane.XY : Return New Point3D(_dX, _dY, _dZ)
            Case Plane.XZ : Return New Point3D(_dX, _dZ, _dY)
            Case Plane.YZ : Return New Point3D(_dZ, _dY, _dX)

            Case Else
                Return Nothing
        End Select

    End Function
#End Region

    ''' <summary>
    ''' In-place version of GetFlippedTo with the same swaps, so flipping twice with the same plane
    ''' restores the point. XY and values outside the enum leave it unchanged.
    ''' </summary>
    Public Sub FlipPlane(plane As Point3D.Plane)

        Select Case plane
            Case Plane.XZ
                Dim i As Double? = _dZ : _dZ = _dY : _dY = i
            Case Plane.YZ
                Dim i As Double? = _dZ : _dZ = _dX : _dX = i
        End Select

    End Sub

End Class
