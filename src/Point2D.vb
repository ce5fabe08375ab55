''' <summary>
''' Class to define a 2-dimensional point
''' </summary>
''' <remarks></remarks>
Friend Class Point2D

    ''' <summary>
    ''' Nothing marks an unset coordinate. IsOK, Distance and the text output treat it as unset
    ''' instead of as zero.
    ''' </summary>
    Private _dX As Double?
    Private _dY As Double?

    Public Sub New()
        MyBase.New()
        _dX = Nothing
        _dY = Nothing
    End Sub

#Region "constructors"
    ''' <summary>
    ''' Create a copy
    ''' </summary>
    ''' <param name="point">Point2D to be copied</param>
    ''' <remarks></remarks>
    Public Sub New(point As Point2D)
        _dX = point.X
        _dY = point.Y

    End Sub

    ''' <summary>
    ''' Create point from parameters
    ''' </summary>
    ''' <param name="X">X coordinate to be set</param>
    ''' <param name="Y">Y coordinate to be set</param>
    ''' <remarks></remarks>
    Public Sub New(X As Double?, Y As Double?)
        _dX = X
        _dY = Y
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

#Region "Distance between two points"
    ''' <summary>
    ''' Get Distance between two points
    ''' </summary>
    ''' <param name="other">Point2D: end of line</param>
    ''' <returns>Double: length of line</returns>
    ''' <remarks></remarks>
    Public Function Distance(other As Point2D) As Double?
        ' Returns Nothing unless both points have X and Y set. The result is rounded to 6
        ' decimals, so (0,0) to (1,1) gives 1.414214. other must not be Nothing, because And
        ' evaluates both calls.
        If Me.IsOK() And other.IsOK() Then
            Return Math.Round(Math.Sqrt(Math.Pow((other.X - _dX), 2) + Math.Pow((other.Y - _dY), 2)), 6)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Get Distance between two points
    ''' </summary>
    ''' <param name="otherX">X coordinate of end of line</param>
    ''' <param name="otherY">Y coordinate of end of line</param>
    ''' <returns>Double: length of line</returns>
    ''' <remarks></remarks>
    Public Function Distance(otherX As Double?, otherY As Double?) As Double?
        ' Unlike the Point2D overload, this result is not rounded. It is Nothing when this point
        ' or either argument is unset.
        If Me.IsOK() And otherX.HasValue And otherY.HasValue Then
            Return Math.Sqrt(Math.Pow((otherX - _dX), 2) + Math.Pow((otherY - _dY), 2))
        End If

        Return Nothing

    End Function
#End Region

#Region "Ckeck validity"
    ''' <summary>
    ''' Check all coordinates are set
    ''' </summary>
    ''' <returns>true if all coordinate values are assigned</returns>
    ''' <remarks></remarks>
    Public Function IsOK() As Boolean
        Return _dX.HasValue And _dY.HasValue
    End Function
#End Region

#Region "ToString function"
    ''' <summary>
    ''' By default ToString() gives the G-code style " X... Y..." text with 4 decimals.
    ''' </summary>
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

    Public Overrides Function ToString() As String
        Return ToString(_ToStringFormat)
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
        Dim sReturn As String = ""

        ' Format codes match case-insensitively, and an unknown code returns a fixed marker string
        ' rather than throwing. The G forms start with a space so they can be appended to a
        ' command line. GXY and GCO give the same text for a 2D point.
        Select Case format.ToUpper
            Case "X" : sReturn = d2s(_dX)
            Case "Y" : sReturn = d2s(_dY)
            Case "GX" : sReturn = " X" & d2s(_dX)
            Case "GY" : sReturn = " Y" & d2s(_dY)
            Case "GXY" : sReturn = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "GCO" : sReturn = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "CO" : sReturn = d2s(_dX) & "," & d2s(_dY)
            Case Else
                sReturn = "WTF?!"
        End Select
        Return sReturn
    End Function

    ''' <summary>
    ''' Number text does not depend on the user's culture: en-US without user overrides, "." as the
    ''' separator, and empty group sizes so no thousands separators appear. With 4 decimals, 1234.5
    ''' gives "1234.5000", and an unset value gives "(null)".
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

End Class
