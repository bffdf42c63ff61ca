''' <summary>
''' Facts for VectorGeo and Vector2D: intersections of lines and segments, cuts of a line with a
''' circle or an arc, wedge and side tests, feet of perpendiculars, and the vector operators and
''' conversions. The expected values show which methods take a point and a direction and which take
''' two points.
''' </summary>
Public Class VectorGeoTests

    <Fact>
    Public Sub IntersectsTwoLinesAsVectors()
        ' The lines are given as point and direction: y=x and the line from (0,2) along (1,-1),
        ' which is y=2-x. They meet at (1,1). Read as two points, the answer would be (0.5,0.5).
        AssertVector(1, 1, VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, 0), New Vector2D(1, 1), New Vector2D(0, 2), New Vector2D(1, -1)))
        ' The directions (1,1) and (2,2) are parallel, so there is no intersection.
        Assert.Null(VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, 0), New Vector2D(1, 1), New Vector2D(0, 2), New Vector2D(2, 2)))

        ' Each line is given by two points here, and the diagonals meet at (2,2).
        AssertVector(2, 2, VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(4, 4), New Vector2D(0, 4), New Vector2D(4, 0), True, True))
        ' The lines meet at (3,3), past the end (2,2) of the first segment.
        Assert.Null(VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(2, 2), New Vector2D(0, 6), New Vector2D(4, 2), True, True))
        ' Without the segment flags, the line y=x meets y=6-x at (3,3).
        AssertVector(3, 3, VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(2, 2), New Vector2D(0, 6), New Vector2D(4, 2)))
    End Sub

    <Fact>
    Public Sub IntersectsALineWithACircleOrAnArc()
        Dim cut1 As Vector2D = Nothing
        Dim cut2 As Vector2D = Nothing
        ' The line y=5 only touches the radius-5 circle, so it yields one point and cut2 is
        ' Nothing.
        Assert.True(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 5), New Vector2D(1, 0), cut1, cut2))
        AssertVector(0, 5, cut1)
        Assert.Null(cut2)
        ' y=3 cuts the circle at x = ±√(25-9) = ±4. The positive x comes first.
        Assert.True(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 3), New Vector2D(1, 0), cut1, cut2))
        AssertVector(4, 3, cut1)
        AssertVector(-4, 3, cut2)
        ' y=6 passes above the circle.
        Assert.False(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 6), New Vector2D(1, 0), cut1, cut2))

        ' The arc from 90 to 180 degrees holds (-4,3) but not (4,3).
        AssertVector(-4, 3, VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 3), New Vector2D(10, 3), 90, 180, False))
        ' The arc from 0 to 360 degrees is the whole circle.
        AssertVector(4, 3, VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 3), New Vector2D(10, 3), 0, 360, False))
        ' The tangent point is found through the perpendicular from the centre.
        AssertVector(0, 5, VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 5), New Vector2D(10, 5), 0, 180, True))
        ' The span from 300 runs through 0 to 30, so it holds 350 but not 100.
        Assert.True(VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(350, 300, 30))
        Assert.False(VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(100, 300, 30))
    End Sub

    <Fact>
    Public Sub TellsWhetherAPointLiesInTheWedgeOfTwoVectors()
        ' (1,1) lies in the quarter that (2,0) and (0,2) span from (0,0), while (-1,1) lies
        ' outside it.
        Assert.True(VectorGeo.PointOnPlane2D(New Vector2D(1, 1), New Vector2D(0, 0), New Vector2D(2, 0), New Vector2D(0, 2)))
        Assert.False(VectorGeo.PointOnPlane2D(New Vector2D(-1, 1), New Vector2D(0, 0), New Vector2D(2, 0), New Vector2D(0, 2)))
        Assert.True(VectorGeo.PointOnPlane2D(New PointD(1, 1), New PointD(0, 0), New PointD(2, 0), New PointD(0, 2)))
        Assert.False(VectorGeo.PointOnPlane2D(New PointD(-1, 1), New PointD(0, 0), New PointD(2, 0), New PointD(0, 2)))
    End Sub

    <Fact>
    Public Sub DoesVectorArithmetic()
        Dim a As New Vector2D(1, 2)
        Dim b As New Vector2D(3, 4)
        AssertVector(4, 6, a + b)
        AssertVector(-2, -2, a - b)
        ' * between two vectors is the dot product, 1·3 + 2·4 = 11.
        Assert.Equal(11.0, a * b)
        AssertVector(2, 4, a * 2)
        AssertVector(3, 6, 3 * a)
        AssertVector(1.5, 2, b / 2)
        ' Abs and Length both give √(3²+4²) = 5.
        Assert.Equal(5.0, b.Abs)
        Assert.Equal(5.0, b.Length)
        ' The normal is the unit vector turned clockwise, so (3,0) gives (0,-1).
        AssertVector(0, -1, New Vector2D(3, 0).Normal)
        AssertVector(0.6, 0.8, b.Direction)
        ' The angle is in degrees, counter-clockwise from the +x axis, within 0 to 360, so (0,-1)
        ' gives 270.
        Assert.Equal(270.0, New Vector2D(0, -1).Angle, 6)
        Assert.Equal(45.0, New Vector2D(2, 2).Angle, 6)
        ' UnitVector2D normalises, whether it is built from a vector or from coordinates.
        AssertVector(0.6, 0.8, New UnitVector2D(b))
        AssertVector(0, 1, New UnitVector2D(0, 5))

        Dim v As New Vector2D(1, 0)
        ' Rotate works in degrees, counter-clockwise, and changes v itself.
        v.Rotate(90)
        AssertVector(0, 1, v)
        v = New Vector2D(2, 1)
        ' The offset (1,0) from (1,1) turns to (0,1), giving (1,2).
        v.RotateAt(90, New Vector2D(1, 1))
        AssertVector(1, 2, v)
        v = New Vector2D(1, 2)
        ' Each component is scaled by its own factor.
        v.ScaleTransform(2, 3)
        AssertVector(2, 6, v)
        v = New Vector2D(3, 4)
        v.Normalize()
        AssertVector(0.6, 0.8, v)
        v.Negate()
        AssertVector(-0.6, -0.8, v)

        ' ToPoint rounds to the nearest integer: 2.6 gives 3 and 3.4 gives 3.
        Assert.Equal(New Point(3, 3), New Vector2D(2.6, 3.4).ToPoint())
        Assert.Equal(New PointF(2.5F, 3.5F), New Vector2D(2.5, 3.5).ToPointF())
        AssertPoint(2.5, 3.5, New Vector2D(2.5, 3.5).ToPointD())
        ' Equals allows a difference of 1e-11 but not 1e-9.
        Assert.True(New Vector2D(1, 2).Equals(New Vector2D(1 + 0.00000000001, 2)))
        Assert.False(New Vector2D(1, 2).Equals(New Vector2D(1.000000001, 2)))
        Assert.True(a = New Vector2D(1, 2))
        Assert.True(a <> b)
        Assert.Equal("(1, 2)", a.ToString())
        ' The format string is applied to each coordinate.
        Assert.Equal("(01, 02)", a.ToString("00"))
    End Sub

    <Fact>
    Public Sub FindsTheFootOfThePerpendicularAndTheSideOfALine()
        Dim p1 As New Vector2D(0, 0)
        Dim p2 As New Vector2D(4, 0)
        ' The foot lies on the unbounded line, so (-2,3), before the start, still gives (-2,0).
        AssertVector(1, 0, VectorGeo.GetPlumbPointOnLine(p1, p2, New Vector2D(1, 3)))
        AssertVector(-2, 0, VectorGeo.GetPlumbPointOnLine(p1, p2, New Vector2D(-2, 3)))
        ' The section version returns Nothing when the foot falls outside (0,0)-(4,0).
        AssertVector(1, 0, VectorGeo.GetPlumbPointOnSection(p1, p2, New Vector2D(1, 3)))
        Assert.Null(VectorGeo.GetPlumbPointOnSection(p1, p2, New Vector2D(6, 3)))
        Assert.Null(VectorGeo.GetPlumbPointOnSection(p1, p2, New Vector2D(-2, 3)))
        ' A zero-length line has no direction, so neither version returns a foot.
        Assert.Null(VectorGeo.GetPlumbPointOnLine(p1, p1, New Vector2D(1, 3)))
        Assert.Null(VectorGeo.GetPlumbPointOnSection(p1, p1, New Vector2D(1, 3)))

        ' Right of the direction of travel with the y axis up; a point on the line counts as right.
        Assert.True(VectorGeo.IsPointOnRightSide(p1, p2, New Vector2D(1, -1)))
        Assert.False(VectorGeo.IsPointOnRightSide(p1, p2, New Vector2D(1, 1)))
        Assert.True(VectorGeo.IsPointOnRightSide(p1, p2, New Vector2D(1, 0)))
        ' Travelling up the y axis, +x lies to the right.
        Assert.True(VectorGeo.IsPointOnRightSide(p1, New Vector2D(0, 4), New Vector2D(1, 1)))
        Assert.False(VectorGeo.IsPointOnRightSide(p1, New Vector2D(0, 4), New Vector2D(-1, 1)))
        ' A zero-length line gives False for any point.
        Assert.False(VectorGeo.IsPointOnRightSide(p1, p1, New Vector2D(1, 1)))
    End Sub

End Class
