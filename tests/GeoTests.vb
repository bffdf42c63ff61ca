Public Class GeoTests

    <Fact>
    Public Sub PointOnSegmentDistanceFromLineAndPointAheadOnARay()
        Assert.True(Geo.IsPointOfLine(0, 0, 10, 0, 5, 0.005))
        Assert.False(Geo.IsPointOfLine(0, 0, 10, 0, 5, 0.5))
        Assert.Equal(3.0, Geo.MinDistancePointfromLine(New PointD(10, 3), New PointD(0, 0), New PointD(4, 0)), 6)
        Assert.Equal(3.0, Geo.MinDistancePointfromLine(New PointF(10, 3), New PointF(0, 0), New PointF(4, 0)), 6)

        Dim margin As New PointD(0, 0, 7)
        Assert.Equal(3.0, Geo.Get_MinL_PointLine(New PointD(0, 0, 0), New PointD(10, 0, 10), New PointD(5, 3, 5), margin), 6)
        AssertPoint(5, 0, margin, 5)
        ' Past the end the nearest point is that end.
        Assert.Equal(5.0, Geo.Get_MinL_PointLine(New PointD(0, 0, 0), New PointD(10, 0, 0), New PointD(13, 4, 0), margin), 6)
        AssertPoint(10, 0, margin, 0)

        Assert.True(Geo.IsPointInSameDirection(New PointD(0, 0, 0), New PointD(1, 1, 0), New PointD(3, 3, 0)))
        Assert.False(Geo.IsPointInSameDirection(New PointD(0, 0, 0), New PointD(1, 1, 0), New PointD(-1, -1, 0)))
    End Sub

End Class
