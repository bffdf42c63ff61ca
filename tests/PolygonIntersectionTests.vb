''' <summary>
''' Facts for the overlap area and overlap outline of two PointF polygons. The Square helper builds
''' counter-clockwise squares from a lower-left corner and a side length.
''' </summary>
Public Class PolygonIntersectionTests

    Private Shared Function Square(ByVal x As Single, ByVal y As Single, ByVal size As Single) As List(Of PointF)
        Return New List(Of PointF) From {New PointF(x, y), New PointF(x + size, y), New PointF(x + size, y + size), New PointF(x, y + size)}
    End Function

    <Fact>
    Public Sub OverlapOfTwoSquaresIsTheSharedSquare()
        ' The overlap is the square (5,5)-(10,10) with side 5, so its area is 25.
        Assert.Equal(25.0, PolygonIntersection.GetPolygonIntersectionArea(Square(0, 0, 10), Square(5, 5, 10)), 3)

        Dim overlap As List(Of PointF) = PolygonIntersection.GetIntersectionPolygon(Square(0, 0, 10), Square(5, 5, 10))
        ' A set ignores the order and starting corner of the returned outline.
        Dim corners As New HashSet(Of PointF)(overlap)
        Assert.Equal(New HashSet(Of PointF) From {New PointF(5, 5), New PointF(10, 5), New PointF(10, 10), New PointF(5, 10)}, corners)
        ' Fractional corners: the overlap is 0.6 wide and 2 high.
        Assert.Equal(1.2, PolygonIntersection.GetPolygonIntersectionArea(Square(0, 0, 10.9), Square(10.3, 4, 2)), 3)
    End Sub

    <Fact>
    Public Sub ApartOrContainedOutlines()
        Assert.Equal(0.0, PolygonIntersection.GetPolygonIntersectionArea(Square(0, 0, 10), Square(20, 0, 10)))
        ' Polygons that do not meet give no outline.
        Assert.Null(PolygonIntersection.GetIntersectionPolygon(Square(0, 0, 10), Square(20, 0, 10)))
        ' A square wholly inside the other, given clockwise, is the overlap itself.
        Dim inner As List(Of PointF) = Square(2, 2, 3)
        inner.Reverse()
        Assert.Equal(9.0, PolygonIntersection.GetPolygonIntersectionArea(Square(0, 0, 10), inner), 3)
        ' The contained square given first and counter-clockwise also yields 3·3 = 9.
        Assert.Equal(9.0, PolygonIntersection.GetPolygonIntersectionArea(Square(2, 2, 3), Square(0, 0, 10)), 3)
    End Sub

End Class
