''' <summary>
''' Some utility functions
''' </summary>
''' <remarks></remarks>
Friend Class Utils

    ''' <summary>
    ''' Both ends are inclusive and the bounds may come in either order, so IsBetween(5, 1, 1) is
    ''' True.
    ''' </summary>
    Public Shared Function IsBetween(Num1 As Double, Num2 As Double, ToTest As Double) As Boolean
        Return (Math.Min(Num1, Num2) <= ToTest) And (ToTest <= Math.Max(Num1, Num2))
    End Function

    ''' <summary>
    ''' Uses fixed decimals, a "." separator and no grouping whatever the user's culture, so
    ''' d2s(1234.5, 2) gives "1234.50".
    ''' </summary>
    Public Shared Function d2s(value As Double, Decimals As Integer) As String
        Dim NumberFormatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        NumberFormatInfo.NumberDecimalDigits = Decimals
        NumberFormatInfo.NumberDecimalSeparator = "."
        NumberFormatInfo.NumberGroupSizes = New Integer() {}
        Return value.ToString("N", NumberFormatInfo)
    End Function

    ''' <summary>
    ''' Right-aligns the text in Length characters by padding spaces on the left, so d2s(3.14159, 2,
    ''' 6) gives "  3.14". Text longer than Length loses its leftmost characters.
    ''' </summary>
    Public Shared Function d2s(value As Double, Decimals As Integer, Length As Integer) As String
        Dim NumberFormatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        NumberFormatInfo.NumberDecimalDigits = Decimals
        NumberFormatInfo.NumberDecimalSeparator = "."
        NumberFormatInfo.NumberGroupSizes = New Integer() {}
        Return Right(Space(Length) & value.ToString("N", NumberFormatInfo), Length)
    End Function

#Region "Array functions"
    ''' <summary>
    ''' Array: Add element to existing array (array can be empty)
    ''' </summary>
    ''' <param name="AnyArray">Rerefence to array var</param>
    ''' <param name="ToAdd">string to be added</param>
    ''' <remarks></remarks>
    Public Shared Sub AddToArray(ByRef AnyArray() As String, ByRef ToAdd As String)
        ' A Nothing array becomes empty, so UBound is -1 and the first element lands at index 0.
        If AnyArray Is Nothing Then ReDim AnyArray(-1)
        Dim i As Integer = UBound(AnyArray) + 1
        ' ReDim Preserve copies the whole array on each call.
        ReDim Preserve AnyArray(i)
        AnyArray(i) = ToAdd
    End Sub

    ''' <summary>
    ''' overload: Array: Add element to existing array (array can be empty)
    ''' </summary>
    ''' <param name="AnyArray">Rerefence to array var</param>
    ''' <param name="ToAdd">Point3D to be added</param>
    ''' <remarks></remarks>
    Public Shared Sub AddToArray(ByRef AnyArray() As Point3D, ByRef ToAdd As Point3D)
        ' The array must not be Nothing. Pass an empty array instead.
        Dim i As Integer = UBound(AnyArray) + 1
        ReDim Preserve AnyArray(i)
        AnyArray(i) = ToAdd
    End Sub

    ''' <summary>
    ''' overload: Array: Add element to existing array (array can be empty)
    ''' </summary>
    ''' <param name="AnyArray">Rerefence to array var</param>
    ''' <param name="ToAdd">Integer to be added</param>
    ''' <remarks></remarks>
    Public Shared Sub AddToArray(ByRef AnyArray() As Integer, ByRef ToAdd As Integer)
        ' The array must not be Nothing, as in the Point3D overload.
        Dim i As Integer = UBound(AnyArray) + 1
        ReDim Preserve AnyArray(i)
        AnyArray(i) = ToAdd
    End Sub
#End Region

End Class
