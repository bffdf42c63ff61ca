Public Class VectorGeoTests

    <Fact>
    Public Sub IntersectsTwoLinesAsVectors()
        AssertVector(1, 1, VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, 0), New Vector2D(1, 1), New Vector2D(0, 2), New Vector2D(1, -1)))
        Assert.Null(VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, 0), New Vector2D(1, 1), New Vector2D(0, 2), New Vector2D(2, 2)))

        AssertVector(2, 2, VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(4, 4), New Vector2D(0, 4), New Vector2D(4, 0), True, True))
        ' The lines meet at (3,3), past the end (2,2) of the first segment.
        Assert.Null(VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(2, 2), New Vector2D(0, 6), New Vector2D(4, 2), True, True))
        AssertVector(3, 3, VectorGeo.IntersectionLineLine(New Vector2D(0, 0), New Vector2D(2, 2), New Vector2D(0, 6), New Vector2D(4, 2)))
    End Sub

    <Fact>
    Public Sub IntersectsALineWithACircleOrAnArc()
        Dim cut1 As Vector2D = Nothing
        Dim cut2 As Vector2D = Nothing
        Assert.True(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 5), New Vector2D(1, 0), cut1, cut2))
        AssertVector(0, 5, cut1)
        Assert.Null(cut2)
        Assert.True(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 3), New Vector2D(1, 0), cut1, cut2))
        AssertVector(4, 3, cut1)
        AssertVector(-4, 3, cut2)
        Assert.False(VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 6), New Vector2D(1, 0), cut1, cut2))

        ' The arc from 90 to 180 degrees holds (-4,3) but not (4,3).
        AssertVector(-4, 3, VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 3), New Vector2D(10, 3), 90, 180, False))
        ' The tangent point is found through the perpendicular from the centre.
        AssertVector(0, 5, VectorGeo.IntersectionLineCircle(New Vector2D(0, 0), 5, New Vector2D(-10, 5), New Vector2D(10, 5), 0, 180, True))
        Assert.True(VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(350, 300, 30))
        Assert.False(VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(100, 300, 30))
    End Sub

    <Fact>
    Public Sub TellsWhetherAPointLiesInTheWedgeOfTwoVectors()
        Assert.True(VectorGeo.PointOnPlane2D(New Vector2D(1, 1), New Vector2D(0, 0), New Vector2D(2, 0), New Vector2D(0, 2)))
        Assert.False(VectorGeo.PointOnPlane2D(New Vector2D(-1, 1), New Vector2D(0, 0), New Vector2D(2, 0), New Vector2D(0, 2)))
        Assert.True(VectorGeo.PointOnPlane2D(New PointD(1, 1), New PointD(0, 0), New PointD(2, 0), New PointD(0, 2)))
        Assert.False(VectorGeo.PointOnPlane2D(New PointD(-1, 1), New PointD(0, 0), New PointD(2, 0), New PointD(0, 2)))
    End Sub

End Class
