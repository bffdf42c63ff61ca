Public Class PolygonIntersectionTests

    Private Shared Function Square(ByVal x As Single, ByVal y As Single, ByVal size As Single) As List(Of PointF)
        Return New List(Of PointF) From {New PointF(x, y), New PointF(x + size, y), New PointF(x + size, y + size), New PointF(x, y + size)}
    End Function

    <Fact>
    Public Sub OverlapOfTwoSquaresIsTheSharedSquare()
        Assert.Equal(25.0, PolygonIntersection.GetPolygonIntersectionArea(Square(0, 0, 10), Square(5, 5, 10)), 3)

        Dim overlap As List(Of PointF) = PolygonIntersection.GetIntersectionPolygon(Square(0, 0, 10), Square(5, 5, 10))
        Dim corners As New HashSet(Of PointF)(overlap)
        Assert.Equal(New HashSet(Of PointF) From {New PointF(5, 5), New PointF(10, 5), New PointF(10, 10), New PointF(5, 10)}, corners)
    End Sub

End Class
