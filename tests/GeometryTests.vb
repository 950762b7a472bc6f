' The line, arc and intersection geometry of FunctionsMath that the drawing tools compute with.
Public Class GeometryTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before each one.
    ''' </summary>
    Public Sub New()
        onerrflag = True
    End Sub

    <Fact>
    Public Sub LineDataGivesLengthAndAzimuthFromNorth()
        Dim distance, beta, azm, dx, dy, dz, slope, yint As Single
        Dim azimuth As String = ""
        ' A 3-4-5 triangle gives distance 5, azimuth atan(3/4) = 36.87 degrees from north toward
        ' east, and slope dy/dx = 4/3.
        CalcLineData(0, 0, 0, 3, 4, 0, distance, beta, azm, azimuth, dx, dy, dz, slope, yint)
        Assert.Equal(5.0!, distance, 4)
        Assert.Equal(36.87!, azm, 2)
        Assert.Equal(4.0! / 3.0!, slope, 4)
    End Sub

    <Fact>
    Public Sub CircleAngleRunsCounterclockwiseFromEast()
        Dim beta As Single
        CalcCircleAngle(-2, 0, 0, 0, beta)
        Assert.Equal(CSng(Math.PI), beta, 4)
        ' (1, -1) lies at -45 degrees, which is expected as 7π/4.
        CalcCircleAngle(1, -1, 0, 0, beta)
        Assert.Equal(CSng(7 * Math.PI / 4), beta, 4)
    End Sub

    <Fact>
    Public Sub SignedDistanceIsPositiveLeftOfTheLine()
        Dim d As Single
        ' (5, 2) lies left of the eastward line from (0, 0) to (10, 0).
        SignedDistance(5, 2, 0, 0, 10, 0, d)
        Assert.Equal(2.0!, d, 4)
        SignedDistance(5, -2, 0, 0, 10, 0, d)
        Assert.Equal(-2.0!, d, 4)
    End Sub

    <Fact>
    Public Sub TwoCirclesMeetInTwoPointsOrNone()
        Dim x1, y1, x2, y2 As Single
        Dim condition As Integer
        ' x = (100 + 36 - 64) / 20 = 3.6 and y = ±√(36 - 12.96) = ±4.8; the test does not fix
        ' which point comes first.
        Intersect2Circles(0, 0, 6, 10, 0, 8, x1, y1, x2, y2, condition)
        Assert.Equal(2, condition)
        Assert.Equal(3.6!, x1, 3)
        Assert.Equal(4.8!, Math.Abs(y1), 3)
        Assert.Equal(-y1, y2, 3)
        ' Two circles of radius 1 are far short of the 10 between their centres.
        Intersect2Circles(0, 0, 1, 10, 0, 1, x1, y1, x2, y2, condition)
        Assert.Equal(0, condition)
    End Sub

    <Fact>
    Public Sub LineCrossesCircleTwiceOrTouches()
        Dim x1, y1, x2, y2, a1, a2 As Single
        Dim condition As Integer
        IntersectLineCircle(-10, 0, 10, 0, 0, 0, 5, x1, y1, x2, y2, condition, a1, a2)
        Assert.Equal(2, condition)
        Assert.Equal(5.0!, Math.Abs(x1), 3)
        Assert.Equal(-x1, x2, 3)
        ' y = 7 lies beyond radius 5, so the line does not cross the circle.
        IntersectLineCircle(-10, 7, 10, 7, 0, 0, 5, x1, y1, x2, y2, condition, a1, a2)
        Assert.Equal(0, condition)
    End Sub
End Class
