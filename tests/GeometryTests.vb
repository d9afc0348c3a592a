Imports SyroTec
Imports Xunit

''' <summary>
''' Checks the arc, line and polyline geometry on hand-computed cases, each compared to 9 decimal
''' places unless a test passes another count.
''' </summary>
Public Class GeometryTests
    <Fact>
    Public Sub ArcThroughThreePointsFindsCentreRadiusAndDirection()
        ' All three points lie 5 from (1, 2): (6-1)² = 25, (7-2)² = 25, (-4-1)² = 25. The arc runs
        ' from the right, over the top, to the left, so it is counterclockwise and sweeps half a
        ' circle.
        Dim arc As New ClArc(New ClGearPoint(6, 2), New ClGearPoint(1, 7), New ClGearPoint(-4, 2))
        Assert.True(arc.isArc)
        Assert.Equal(1, arc.centerPoint.xCoord, 9)
        Assert.Equal(2, arc.centerPoint.yCoord, 9)
        Assert.Equal(5, arc.getRadius(), 9)
        Assert.True(arc.ccw)
        Assert.Equal(180, arc.getSweepAngle(), 9)

        ' The same points in reverse order run over the top from left to right, which is
        ' clockwise.
        Dim back As New ClArc(New ClGearPoint(-4, 2), New ClGearPoint(1, 7), New ClGearPoint(6, 2))
        Assert.False(back.ccw)

        ' The expected values are those of x negated with start and end swapped: centre 1 becomes
        ' -1, and the old end x of -4 becomes the start x of 4.
        Dim mirrored = arc.mirrorY()
        Assert.Equal(-1, mirrored.centerPoint.xCoord, 9)
        Assert.Equal(4, mirrored.startPoint.xCoord, 9)

        ' The chord from start to mid has the y axis as its bisector.
        Dim onAxis As New ClArc(New ClGearPoint(-3, 5), New ClGearPoint(3, 5), New ClGearPoint(4, -2))
        ' (0, 1) is 5 from every point: 3² + 4² = 25 for both upper points, 4² + 3² = 25 for (4,
        ' -2).
        Assert.Equal(0, onAxis.centerPoint.xCoord, 9)
        Assert.Equal(1, onAxis.centerPoint.yCoord, 9)
    End Sub

    <Fact>
    Public Sub PointsOnOneLineGiveNoArc()
        ' Three points on y = x have no circle through them.
        Dim arc As New ClArc(New ClGearPoint(0, 0), New ClGearPoint(1, 1), New ClGearPoint(2, 2))
        Assert.False(arc.isArc)
    End Sub

    <Fact>
    Public Sub ArcChainKeepsTheCentreOfATangentCircle()
        ' Four points on the radius-10 circle at 0°, 30°, 60° and 90°, one row each, with x in
        ' column 0 and y in column 1.
        Dim points(3, 1) As Double
        For i = 0 To 3
            points(i, 0) = 10 * Math.Cos(i * Math.PI / 6)
            points(i, 1) = 10 * Math.Sin(i * Math.PI / 6)
        Next
        Dim arcs As New ClArcs(points)
        Assert.Equal(2, arcs.Count)
        Assert.Equal(0, arcs(1).centerPoint.xCoord, 6)
        Assert.Equal(0, arcs(1).centerPoint.yCoord, 6)
        Assert.Equal(10, arcs(1).getRadius(), 6)

        ' (5, 5) lies on the tangent at (5, 0), so no circle goes on from there: the chain is empty.
        Assert.Empty(New ClArcs(New Double(,) {{0, 5}, {3, 4}, {5, 0}, {5, 5}}))
    End Sub

    <Fact>
    Public Sub LinesMeetWhereBothEquationsHold()
        ' x = 2 meets y = x + 1 at y = 3.
        Dim vertical As New ClLine(New ClGearPoint(2, 0), New ClGearPoint(2, 5))
        Dim sloped As New ClLine(New ClGearPoint(0, 1), New ClGearPoint(1, 2))
        Dim crossing = vertical.intersection(sloped)
        Assert.Equal(2, crossing.xCoord, 9)
        Assert.Equal(3, crossing.yCoord, 9)

        Dim horizontal As New ClLine(New ClGearPoint(0, 4), New ClGearPoint(5, 4))
        ' y = 4 meets y = 2x at x = 2.
        crossing = horizontal.intersection(New ClLine(New ClGearPoint(0, 0), New ClGearPoint(1, 2)))
        Assert.Equal(2, crossing.xCoord, 9)
        Assert.Equal(4, crossing.yCoord, 9)

        ' y = x + 5 is parallel to y = x + 1, so no point is returned.
        Assert.Null(sloped.intersection(New ClLine(New ClGearPoint(0, 5), New ClGearPoint(1, 6))))

        ' The y axis is a vertical line like x = 2, and two vertical lines never meet.
        Dim axis As New ClLine(New ClGearPoint(0, 0), New ClGearPoint(0, 5))
        crossing = axis.intersection(horizontal)
        Assert.Equal(0, crossing.xCoord, 9)
        Assert.Equal(4, crossing.yCoord, 9)
        ' At x = 0, y = x + 1 gives 1.
        Assert.Equal(1, sloped.intersection(axis).yCoord, 9)
        Assert.Null(vertical.intersection(axis))
    End Sub

    <Fact>
    Public Sub PolylinesThatCrossOrOverlapIntersect()
        Dim zigzag As New List(Of Point3D) From {New Point3D(0, 0, 0), New Point3D(1, 2, 0), New Point3D(2, 0, 0)}
        ' The second line is y = 1 + x/6. It crosses the rising leg y = 2x near (0.55, 1.09).
        Assert.True(IntersectionCheck.SearchIntersection(zigzag, New List(Of Point3D) From {New Point3D(0, 1, 0), New Point3D(3, 1.5, 0)}))
        ' y = 3 passes above the zigzag's peak at y = 2.
        Assert.False(IntersectionCheck.SearchIntersection(zigzag, New List(Of Point3D) From {New Point3D(0, 3, 0), New Point3D(3, 3, 0)}))

        ' Parallel segments: overlapping ones meet, ones side by side keep their distance.
        Dim base As New List(Of Point3D) From {New Point3D(0, 0, 0), New Point3D(2, 0, 0)}
        Assert.True(IntersectionCheck.SearchIntersection(base, New List(Of Point3D) From {New Point3D(1, 0, 0), New Point3D(3, 0, 0)}, 0.01))
        ' The segments are 0.5 apart, so the result turns on the last argument: 0.4 stays below
        ' that gap and 0.6 exceeds it.
        Assert.False(IntersectionCheck.SearchIntersection(base, New List(Of Point3D) From {New Point3D(1, 0.5, 0), New Point3D(3, 0.5, 0)}, 0.4))
        Assert.True(IntersectionCheck.SearchIntersection(base, New List(Of Point3D) From {New Point3D(1, 0.5, 0), New Point3D(3, 0.5, 0)}, 0.6))
    End Sub
End Class
