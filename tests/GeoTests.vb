''' <summary>
''' xUnit facts that pin down the expected results of the Geo and VectorGeo helpers: distances,
''' angles, moves and turns, centroids, intersections of lines, circles and tangents, and distances
''' from a point to a segment. Inputs are small whole numbers, so each expected value can be worked
''' by hand. Many facts pair a normal case with degenerate input, such as coincident points,
''' parallel lines or a point inside a circle, where the expected outcome is 0, False or Nothing.
''' </summary>
Public Class GeoTests

    <Fact>
    Public Sub MeasuresDistanceAndMidpoint()
        ' √(2²+3²+6²) = √49 = 7 in space and √(3²+4²) = 5 in the plane. The number overloads take
        ' the first point's coordinates and then the second's, so (1,1)-(4,5) also gives 5.
        Assert.Equal(7.0, Geo.Distance(New PointD(0, 0, 0), New PointD(2, 3, 6)))
        Assert.Equal(5.0, Geo.Distance(New PointF(0, 0), New PointF(3, 4)))
        Assert.Equal(5.0, Geo.Distance(1, 1, 4, 5))
        Assert.Equal(7.0, Geo.Distance(0, 0, 0, 2, 3, 6))
        ' Each coordinate sum is halved, (0+2)/2, (0+4)/2 and (0+6)/2, giving (1,2,3). The z value
        ' is the last argument of AssertPoint.
        AssertPoint(1, 2, Geo.MidPoint(New PointD(0, 0, 0), New PointD(2, 4, 6)), 3)
        Assert.Equal(New PointF(1, 2), Geo.MidPoint(New PointF(0, 0), New PointF(2, 4)))
        Assert.Equal(5.0, VectorGeo.Distance(New Vector2D(1, 1), New Vector2D(4, 5)))
    End Sub

    <Fact>
    Public Sub MeasuresAnglesAndBisectors()
        ' The vertex is the first point: the rays (1,0) and (0,2) from it have a dot product of 0,
        ' which gives 90. Taken at either other point, the angle would be about 63.4 or 26.6
        ' degrees.
        Assert.Equal(90.0, Geo.AngleBetweenThreePoints_DEG(New PointD(0, 0), New PointD(1, 0), New PointD(0, 2)), 6)
        ' The lines meet at (1,0); the far ends (4,0) and (5,4) span 45 degrees there.
        Assert.Equal(45.0, Geo.AngleBetweenTwoLines_DEG(0, 0, 4, 0, 0, -1, 5, 4), 6)
        ' The dot product is -1 and the lengths are 1 and √2, so cos = -1/√2, which is 135
        ' degrees.
        Assert.Equal(135.0, VectorGeo.GetAngleBetweenTwoVectors(New Vector2D(1, 0), New Vector2D(-1, 1)), 6)
        ' (1,1) is the sum of the unit vectors (1,0) and (0,1). The lengths 2 and 3 therefore do
        ' not weigh on the result, and the result is not normalised.
        AssertVector(1, 1, VectorGeo.BisectorsOfAnAngle(New Vector2D(2, 0), New Vector2D(0, 3)))
    End Sub

    <Fact>
    Public Sub DegenerateAnglesGiveZeroOrNothing()
        ' The vertex and the second point coincide, so one ray has zero length and the angle falls
        ' back to 0.
        Assert.Equal(0.0, Geo.AngleBetweenThreePoints_DEG(New PointD(1, 1), New PointD(1, 1), New PointD(0, 2)))
        ' The lines y=0 and y=1 are parallel and never meet, which also gives 0.
        Assert.Equal(0.0, Geo.AngleBetweenTwoLines_DEG(0, 0, 4, 0, 0, 1, 4, 1))
        Assert.Equal(0.0, VectorGeo.GetAngleBetweenTwoVectors(New Vector2D(0, 0), New Vector2D(1, 1)))
        ' A zero vector has no direction, so there is no bisector.
        Assert.Null(VectorGeo.BisectorsOfAnAngle(New Vector2D(0, 0), New Vector2D(1, 1)))
    End Sub

    <Fact>
    Public Sub MovesAndTurnsPointsInThePlane()
        Dim p As New PointD(1, 2)
        ' The two-offset overload leaves Z untouched, so it stays 0.
        Geo.Move(p, 3, 4)
        AssertPoint(4, 6, p)
        p = New PointD(1, 2, 3)
        Geo.Move(p, 1, 1, 1)
        AssertPoint(2, 3, p, 4)

        Dim f As New PointF(1, 0)
        ' A quarter turn of (1,0) about the origin runs counter-clockwise to (0,1). The
        ' single-precision result is compared to five places.
        Geo.DrivePoint_RAD(f, New PointF(0, 0), System.Math.PI / 2)
        Assert.Equal(0.0F, f.X, 5)
        Assert.Equal(1.0F, f.Y, 5)
        f = New PointF(2, 1)
        ' The offset (1,0) from the base turns to (0,1), and adding the base (1,1) back gives
        ' (1,2).
        Geo.DrivePoint_DEG(f, New PointF(1, 1), 90)
        Assert.Equal(1.0F, f.X, 5)
        Assert.Equal(2.0F, f.Y, 5)
        p = New PointD(2, 1)
        ' A half turn sends the offset (1,0) to (-1,0), which gives (0,1).
        Geo.DrivePoint_RAD(p, New PointD(1, 1), System.Math.PI)
        AssertPoint(0, 1, p)
        p = New PointD(2, 1)
        ' A negative angle turns clockwise: the offset (1,0) goes to (0,-1), giving (1,0).
        Geo.DrivePoint_DEG(p, New PointD(1, 1), -90)
        AssertPoint(1, 0, p)
    End Sub

    <Fact>
    Public Sub FindsTheCentroidOfAnOutline()
        Dim xs, ys As Double
        ' The 4 by 2 rectangle has its centroid at its middle, (2,1).
        Geo.CentroidXY(New List(Of PointD) From {New PointD(0, 0), New PointD(4, 0), New PointD(4, 2), New PointD(0, 2)}, xs, ys)
        Assert.Equal(2.0, xs, 6)
        Assert.Equal(1.0, ys, 6)
        ' Clockwise order gives the same centroid.
        Geo.CentroidXY(New List(Of PointF) From {New PointF(0, 0), New PointF(0, 3), New PointF(6, 0)}, xs, ys)
        ' The triangle's centroid is the mean of its corners: (0+0+6)/3 = 2 and (0+3+0)/3 = 1.
        Assert.Equal(2.0, xs, 6)
        Assert.Equal(1.0, ys, 6)
        ' xs and ys still hold 2 and 1 here, so the zero results show that an empty list
        ' overwrites both outputs.
        Geo.CentroidXY(New List(Of PointD), xs, ys)
        Assert.Equal(0.0, xs)
        Assert.Equal(0.0, ys)
    End Sub

    <Fact>
    Public Sub IntersectsTwoLinesOrSegments()
        ' The diagonals of the square (0,0)-(4,4) cross at its middle.
        AssertPoint(2, 2, Geo.CutLines(New PointD(0, 0), New PointD(4, 4), New PointD(0, 4), New PointD(4, 0)))
        ' (2,2) lies past the end (1,1) of the first pair, yet it is still found, because without
        ' the segment flags both lines are unbounded.
        AssertPoint(2, 2, Geo.CutLines(0, 0, 1, 1, 0, 4, 4, 0))
        Dim xs, ys As Double
        ' The meeting point comes back through the two ByRef doubles, and the Boolean reports
        ' whether it exists.
        Assert.True(Geo.IsCutLines_Vector(0, 0, 4, 4, 0, 4, 4, 0, xs, ys))
        Assert.Equal(2.0, xs, 6)
        Assert.Equal(2.0, ys, 6)
        ' Parallel horizontal lines give False.
        Assert.False(Geo.IsCutLines_Vector(0, 0, 4, 0, 0, 1, 4, 1, xs, ys))
    End Sub

    <Fact>
    Public Sub CutLinesKeepsToTheSegmentsOnlyWhenAsked()
        ' The lines meet at (2,2): beyond the end (1,1) of the first segment and beyond (1,3) of the second.
        Assert.Null(Geo.CutLines(New PointD(0, 0), New PointD(1, 1), New PointD(0, 4), New PointD(4, 0), True, False))
        ' The second segment stops at (1,3), short of (2,2). Only its flag is set, and that alone
        ' rejects the point.
        Assert.Null(Geo.CutLines(New PointD(0, 0), New PointD(4, 4), New PointD(0, 4), New PointD(1, 3), False, True))
        ' (2,2) is the end of the first segment, so an end point counts as lying on the segment.
        AssertPoint(2, 2, Geo.CutLines(0, 0, 2, 2, 0, 4, 4, 0, True, True))
        Assert.Null(Geo.CutLines(New PointD(0, 0), New PointD(4, 0), New PointD(0, 1), New PointD(4, 1)))
    End Sub

    <Fact>
    Public Sub IntersectsTwoCircles()
        Dim c1 As PointD = Nothing
        Dim c2 As PointD = Nothing
        ' The centres are 4 apart and both radii are 3. The chord lies at x=2, and its half-height
        ' is √(3²-2²) = √5. The point with positive y comes first.
        Assert.True(Geo.CutTwoCircles(New PointD(0, 0), New PointD(4, 0), 3, 3, c1, c2))
        AssertPoint(2, System.Math.Sqrt(5), c1)
        AssertPoint(2, -System.Math.Sqrt(5), c2)
        ' Touching circles have one point.
        Assert.True(Geo.CutTwoCircles(New PointD(0, 0), New PointD(4, 0), 2, 2, c1, c2))
        AssertPoint(2, 0, c1)
        ' c2 still held (2,-√5) from the call before, so the call itself must reset it to Nothing.
        Assert.Null(c2)
        ' The centres are 10 apart, more than 3+3, so the circles do not meet.
        Assert.False(Geo.CutTwoCircles(New PointD(0, 0), New PointD(10, 0), 3, 3, c1, c2))
        ' With the same centre and different radii there is no meeting point, and c1 is cleared to
        ' Nothing.
        Assert.False(Geo.CutTwoCircles(New PointD(1, 1), New PointD(1, 1), 3, 2, c1, c2))
        Assert.Null(c1)
    End Sub

    <Fact>
    Public Sub PointOnSegmentDistanceFromLineAndPointAheadOnARay()
        ' The arguments are the segment's two ends and then the point. An offset of 0.005 lies
        ' within the default tolerance, 0.5 does not, and a point past the end (10,0) does not
        ' count.
        Assert.True(Geo.IsPointOfLine(0, 0, 10, 0, 5, 0.005))
        Assert.False(Geo.IsPointOfLine(0, 0, 10, 0, 5, 0.5))
        Assert.False(Geo.IsPointOfLine(0, 0, 10, 0, 10.5, 0))
        ' A tolerance of 1 as the last argument lets the 0.5 offset pass.
        Assert.True(Geo.IsPointOfLine(0, 0, 10, 0, 5, 0.5, 1))
        ' The expected 3 is the distance to the unbounded line y=0. The nearest segment end (4,0)
        ' would give √45, so the segment is extended.
        Assert.Equal(3.0, Geo.MinDistancePointfromLine(New PointD(10, 3), New PointD(0, 0), New PointD(4, 0)), 6)
        Assert.Equal(3.0, Geo.MinDistancePointfromLine(New PointF(10, 3), New PointF(0, 0), New PointF(4, 0)), 6)

        ' Z starts at 7 so the next check shows that margin is overwritten with the foot point.
        Dim margin As New PointD(0, 0, 7)
        ' The foot of (5,3,5) on the segment (0,0,0)-(10,0,10) lies halfway, at (5,0,5), which is
        ' 3 away.
        Assert.Equal(3.0, Geo.Get_MinL_PointLine(New PointD(0, 0, 0), New PointD(10, 0, 10), New PointD(5, 3, 5), margin), 6)
        AssertPoint(5, 0, margin, 5)
        ' Past either end the nearest point is that end.
        Assert.Equal(5.0, Geo.Get_MinL_PointLine(New PointD(0, 0, 0), New PointD(10, 0, 0), New PointD(13, 4, 0), margin), 6)
        AssertPoint(10, 0, margin, 0)
        ' Before the start the nearest point is (0,0,0), which is √(3²+4²) = 5 from (-3,0,4).
        Assert.Equal(5.0, Geo.Get_MinL_PointLine(New PointD(0, 0, 0), New PointD(10, 0, 0), New PointD(-3, 0, 4), margin), 6)
        AssertPoint(0, 0, margin, 0)

        ' Only a point on the ray from the first point through the second counts. (-1,-1) lies
        ' behind the start, and (3,2) lies off the line.
        Assert.True(Geo.IsPointInSameDirection(New PointD(0, 0, 0), New PointD(1, 1, 0), New PointD(3, 3, 0)))
        Assert.False(Geo.IsPointInSameDirection(New PointD(0, 0, 0), New PointD(1, 1, 0), New PointD(-1, -1, 0)))
        Assert.False(Geo.IsPointInSameDirection(New PointD(0, 0, 0), New PointD(1, 1, 0), New PointD(3, 2, 0)))
    End Sub

    <Fact>
    Public Sub DegenerateSegmentsGiveNoDistanceOrPoint()
        ' A zero-length segment never holds a point.
        Assert.False(Geo.IsPointOfLine(1, 1, 1, 1, 1, 1))
        Assert.Equal(0.0, Geo.MinDistancePointfromLine(New PointD(5, 5), New PointD(1, 1), New PointD(1, 1)))
        ' The 9s show that a zero-length segment leaves margin unchanged while returning 0.
        Dim margin As New PointD(9, 9, 9)
        Assert.Equal(0.0, Geo.Get_MinL_PointLine(New PointD(1, 1, 1), New PointD(1, 1, 1), New PointD(5, 5, 5), margin))
        AssertPoint(9, 9, margin, 9)
        Assert.Null(Geo.GetPointOnLineWithDistance(New PointD(1, 1), New PointD(1, 1), 3))
        Assert.Null(VectorGeo.GetPointOnLineWithDistance(New Vector2D(1, 1), New Vector2D(1, 1), 3))
    End Sub

    <Fact>
    Public Sub FindsAPointOnALineAtADistance()
        ' The direction (3,4) has length 5. Scaling it to 10 from the first point gives (6,8).
        AssertPoint(6, 8, Geo.GetPointOnLineWithDistance(New PointD(0, 0, 0), New PointD(3, 4, 0), 10))
        AssertVector(3, 0, VectorGeo.GetPointOnLineWithDistance(New Vector2D(0, 0), New Vector2D(10, 0), 3))
    End Sub

    <Fact>
    Public Sub ConvertsAColourToGrey()
        ' The input alpha of 128 is not kept. The result is opaque, with all three channels equal.
        Assert.Equal(Color.FromArgb(255, 150, 150, 150), Geo.ConvertColorToBlackWhite(Color.FromArgb(128, 0, 255, 0)))
    End Sub

    <Fact>
    Public Sub SwapsTwoValues()
        Dim a As Double = 1
        Dim b As Double = 2
        ' Both arguments are passed ByRef, so the swap shows in a and b.
        Geo.SwapValues(a, b)
        Assert.Equal(2.0, a)
        Assert.Equal(1.0, b)
    End Sub

    <Fact>
    Public Sub FindsTangentsToACircleAndARectangle()
        Dim b1 As PointD = Nothing
        Dim b2 As PointD = Nothing
        Dim h As Double = System.Math.Sqrt(0.75)
        ' From (2,0) the tangents touch the unit circle where cos = r/d = 1/2, at (0.5, ±√0.75).
        ' The point with positive y comes back in b1.
        Assert.True(Geo.TangentToCircle(New PointD(2, 0), New PointD(0, 0), 1, b1, b2))
        AssertPoint(0.5, h, b1)
        AssertPoint(0.5, -h, b2)
        Assert.True(Geo.TangentToCircle(New PointD(0, 2), New PointD(0, 0), 1, b1, b2))
        AssertPoint(h, 0.5, b1)
        AssertPoint(-h, 0.5, b2)
        ' A protrusion of 0.5 lengthens both tangents from √3.
        Assert.True(Geo.TangentToCircle(New PointD(2, 0), New PointD(0, 0), 1, 0.5, b1, b2))
        Assert.Equal(System.Math.Sqrt(3) + 0.5, Geo.Distance(New PointD(2, 0), b1), 6)
        Assert.Equal(System.Math.Sqrt(3) + 0.5, Geo.Distance(New PointD(2, 0), b2), 6)

        ' The touch points are the corners (2,0) and (2,2) of the side that faces (4,1).
        Assert.True(Geo.TangentToRectangle(New PointD(4, 1), 0, 0, 2, 2, b1, b2))
        AssertPoint(2, 0, b1)
        AssertPoint(2, 2, b2)
        ' The tangent to (2,0) runs along (-2,-1) and has length √5. Adding 1 moves the end point
        ' to (4,1) - (1+1/√5)·(2,1).
        Assert.True(Geo.TangentToRectangle(New PointD(4, 1), 0, 0, 2, 2, 1, b1, b2))
        AssertPoint(4 - 2 * (1 + 1 / System.Math.Sqrt(5)), 1 - (1 + 1 / System.Math.Sqrt(5)), b1)
    End Sub

    <Fact>
    Public Sub NoTangentsFromInsideOrWithTooShortALength()
        Dim b1 As PointD = Nothing
        Dim b2 As PointD = Nothing
        ' (0.5,0) lies inside the circle, so there are no tangents and b1 is cleared.
        Assert.False(Geo.TangentToCircle(New PointD(0.5, 0), New PointD(0, 0), 1, b1, b2))
        Assert.Null(b1)
        ' A protrusion of -2 would make the tangent shorter than zero, since √3 - 2 < 0, so the
        ' result is False.
        Assert.False(Geo.TangentToCircle(New PointD(2, 0), New PointD(0, 0), 1, -2, b1, b2))
        Assert.Null(b2)
        ' (2,1) lies on the rectangle's side x=2, which gives no tangents.
        Assert.False(Geo.TangentToRectangle(New PointD(2, 1), 0, 0, 2, 2, b1, b2))
        Assert.Null(b1)
        ' -3 takes more than the tangent length √5 ≈ 2.24, so the result is False.
        Assert.False(Geo.TangentToRectangle(New PointD(4, 1), 0, 0, 2, 2, -3, b1, b2))
        Assert.Null(b1)
    End Sub

End Class
