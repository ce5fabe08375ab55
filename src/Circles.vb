''' <summary>
''' Geometry helpers for arcs on a circle. Angles are radians in [0, 2π), and a sweep runs from the
''' start point's angle down to the end point's angle, which is clockwise when Y grows upward. Every
''' radius is the distance from the start point to the centre. AngleForPoint underlies the angle,
''' arc-length and stepping methods, and CentreFromRadius chooses between the two possible centres.
''' </summary>
Friend Class Circles

    Public Shared Function AngleBetweenPoints(startPoint As Point2D, endPoint As Point2D, centrePoint As Point2D) As Double
        Dim angleStart = AngleForPoint(startPoint, centrePoint)
        Dim angleEnd = AngleForPoint(endPoint, centrePoint)

        ' Start minus end, wrapped: start π/2 and end 0 give π/2, start 0 and end π/2 give 3π/2,
        ' and equal points give 0, never 2π.
        Dim angle = angleStart - angleEnd
        Return IIf(angle < 0, (Math.PI * 2) + angle, angle)
    End Function

    Public Shared Function ArcLength(startPoint As Point2D, endPoint As Point2D, circleCentrePoint As Point2D) As Double
        ' diam holds the full circumference 2πr, so the sweep's share of a full turn times it
        ' gives the arc length.
        Dim diam = (Math.PI * 2) * startPoint.Distance(circleCentrePoint)
        Dim circleProportion = AngleBetweenPoints(startPoint, endPoint, circleCentrePoint) / (Math.PI * 2)
        Return (circleProportion * diam)
    End Function

    Public Shared Function AngleForPoint(point As Point2D, centre As Point2D) As Double
        Dim dX = point.X - centre.X
        Dim dY = point.Y - centre.Y
        Dim angle = Math.Atan2(dY, dX)
        Return IIf(angle < 0, (Math.PI * 2) + angle, angle)
    End Function

    Public Shared Function AngleForSegmentLength(startPoint As Point2D, centre As Point2D, segmentLength As Double) As Double
        Dim radians = (Math.PI * 2)

        Dim radius As Double = startPoint.Distance(centre)
        Dim arcDistance = radians * radius

        Dim angleStart = AngleForPoint(startPoint, centre)
        ' This reduces to segmentLength / radius; for example, radius 2, length π and start angle
        ' π/2 give π/2 - π/2 = 0.
        Dim arcAngle = (segmentLength / arcDistance) * radians
        Dim angle = angleStart - arcAngle
        Return IIf(angle < 0, (radians) + angle, IIf(angle >= radians, angle - radians, angle))
    End Function

    Public Shared Function PointOnCirumference(centre As Point2D, startPoint As Point2D, endPoint As Point2D, segmentLength As Double) As Point2D
        ' When the remaining arc is no longer than segmentLength, endPoint is returned, so
        ' stepping along an arc lands on its end instead of passing it.
        If ArcLength(startPoint, endPoint, centre) > segmentLength Then
            Dim radius As Double = startPoint.Distance(centre)
            Dim arcAngle = AngleForSegmentLength(startPoint, centre, segmentLength)

            Dim x As Double = radius * Math.Cos(arcAngle)
            Dim y As Double = radius * Math.Sin(arcAngle)

            Return New Point2D(centre.X + x, centre.Y + y)
        End If

        Return endPoint
    End Function

    Public Shared Function PointOnCirumference(startPoint As Point2D, centre As Point2D, angle As Double) As Point2D
        Dim radius As Double = startPoint.Distance(centre)


        Dim x As Double = radius * Math.Cos(angle)
        Dim y As Double = radius * Math.Sin(angle)

        Return New Point2D(centre.X + x, centre.Y + y)

    End Function

    Public Shared Function CentreFromRadius(startPoint As Point2D, endPoint As Point2D, clockwise As Boolean, radius As Double) As Point2D
        Dim chord = startPoint.Distance(endPoint)

        Dim midPoint As New Point2D((startPoint.X + endPoint.X) / 2, (startPoint.Y + endPoint.Y) / 2)

        ' d is the distance from the chord midpoint to either centre along the perpendicular
        ' bisector, and (xcm, ycm) is that offset. If |radius| is below half the chord, Sqrt gives
        ' NaN.
        Dim d = Math.Sqrt(radius ^ 2 - (chord / 2) ^ 2)
        Dim xcm = (d * (startPoint.Y - endPoint.Y)) / chord
        Dim ycm = (d * (endPoint.X - startPoint.X)) / chord

        Dim c1 As New Point2D(midPoint.X - xcm, midPoint.Y - ycm)
        Dim c2 As New Point2D(midPoint.X + xcm, midPoint.Y + ycm)

        ' Example: (0,0) to (2,0) clockwise with radius √2 gives c1 (1,-1) and c2 (1,1). The sweep
        ' about c1 is 3π/4 - π/4 = π/2, which is under π, so c1 is the centre of the shorter arc.
        Dim testAngle = IIf(clockwise, AngleBetweenPoints(startPoint, endPoint, c1), AngleBetweenPoints(endPoint, startPoint, c1))

        ' A negative radius squares to the same d, but it picks the other centre and so the arc
        ' longer than half a turn.
        If radius < 0 Then
            Return IIf(testAngle < Math.PI, c2, c1)
        End If

        Return IIf(testAngle < Math.PI, c1, c2)
    End Function

End Class
