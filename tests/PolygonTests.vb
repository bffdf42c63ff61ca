''' <summary>
''' Facts for Geo's polygon helpers on an L-shaped outline and plain squares: point containment
''' through each overload, area, a band around a segment, bounds, removal of near-duplicate points,
''' reversal, edge crossing, containment, union and difference. ToPointF turns a PointD list into
''' single-precision points. That way every PointF overload is checked against the same shape and
''' the same expected answer.
''' </summary>
Public Class PolygonTests

    ' An L-shaped outline: the square (0,0)-(4,4) without its upper right quarter.
    Private Shared Function LShape() As List(Of PointD)
        ' The outline runs counter-clockwise, and its area is 16 - 4 = 12.
        Return New List(Of PointD) From {New PointD(0, 0), New PointD(4, 0), New PointD(4, 2), New PointD(2, 2), New PointD(2, 4), New PointD(0, 4)}
    End Function

    Private Shared Function Square(ByVal x As Double, ByVal y As Double, ByVal size As Double) As List(Of PointD)
        ' Corners run counter-clockwise from (x,y), with the y axis up.
        Return New List(Of PointD) From {New PointD(x, y), New PointD(x + size, y), New PointD(x + size, y + size), New PointD(x, y + size)}
    End Function

    Private Shared Function ToPointF(ByVal points As List(Of PointD)) As List(Of PointF)
        ' CSng narrows each coordinate to Single. The whole numbers used here convert exactly.
        Return points.ConvertAll(Function(p) New PointF(CSng(p.X), CSng(p.Y)))
    End Function

    <Fact>
    Public Sub TellsWhetherAPointLiesInAPolygon()
        Dim outline As List(Of PointD) = LShape()
        ' (1,3) lies in the upper left arm, and (3,3) lies in the missing quarter.
        Dim inside As New PointD(1, 3)
        Dim notch As New PointD(3, 3)
        Assert.True(Geo.PointInPolygon(outline, inside))
        Assert.False(Geo.PointInPolygon(outline, notch))
        Assert.True(Geo.PointInPolygon(outline.ToArray(), inside))
        Assert.False(Geo.PointInPolygon(outline.ToArray(), notch))
        ' With False as the third argument a point well inside still counts. The flag only changes
        ' the answer for points on an edge.
        Assert.True(Geo.PointInPolygon(outline.ToArray(), inside, False))
        Assert.True(Geo.PointInPolygon(outline, inside, False))
        Assert.False(Geo.PointInPolygon(outline, notch, True))
        Assert.True(Geo.PointInPolygon(ToPointF(outline).ToArray(), New PointF(1, 3)))
        Assert.False(Geo.PointInPolygon(ToPointF(outline).ToArray(), New PointF(3, 3)))
        ' PointInPolygon2 and PunktInnerhalbPolygon are expected to agree with PointInPolygon on
        ' both points.
        Assert.True(Geo.PointInPolygon2(outline.ToArray(), inside))
        Assert.False(Geo.PointInPolygon2(outline.ToArray(), notch))
        Assert.True(Geo.PunktInnerhalbPolygon(outline, inside))
        Assert.False(Geo.PunktInnerhalbPolygon(outline, notch))
        Assert.True(Geo.PunktInnerhalbPolygon(ToPointF(outline), New PointF(1, 3)))
        Assert.False(Geo.PunktInnerhalbPolygon(ToPointF(outline), New PointF(3, 3)))
    End Sub

    <Fact>
    Public Sub PointInPolygonRulesForEdgesVerticesAndShortOutlines()
        Dim outline As List(Of PointD) = LShape()
        ' Within 0.01 of an edge a point counts as inside, unless the margin flag says otherwise.
        Assert.True(Geo.PointInPolygon(outline, New PointD(4.005, 1)))
        ' (4,1) lies exactly on the right edge and counts as inside by default.
        Assert.True(Geo.PointInPolygon(outline.ToArray(), New PointD(4, 1)))
        ' With the flag False, the same edge point is outside.
        Assert.False(Geo.PointInPolygon(outline.ToArray(), New PointD(4, 1), False))
        Assert.False(Geo.PointInPolygon(outline, New PointD(4, 1), False))
        Assert.True(Geo.PointInPolygon(ToPointF(outline).ToArray(), New PointF(4, 1)))
        Assert.True(Geo.PunktInnerhalbPolygon(outline, New PointD(4, 1)))
        ' A ray through a vertex is counted once.
        Dim diamond() As PointD = {New PointD(2, 0), New PointD(4, 2), New PointD(2, 4), New PointD(0, 2)}
        ' A horizontal ray from (1,2) passes through the vertex (4,2) or (0,2). Counting that
        ' vertex twice would make the point seem outside.
        Assert.True(Geo.PointInPolygon(diamond, New PointD(1, 2), True))
        Assert.True(Geo.PointInPolygon(New List(Of PointD)(diamond), New PointD(1, 2), True))
        Assert.True(Geo.PointInPolygon(New List(Of PointD)(diamond), New PointD(1, 2)))
        Assert.True(Geo.PointInPolygon(ToPointF(New List(Of PointD)(diamond)).ToArray(), New PointF(1, 2)))
        Assert.True(Geo.PointInPolygon2(diamond, New PointD(1, 2)))

        ' A two-point outline encloses nothing. Every overload gives False, even for a point on it
        ' with the flag True.
        Dim line As New List(Of PointD) From {New PointD(0, 0), New PointD(4, 0)}
        Assert.False(Geo.PointInPolygon(line, New PointD(2, 0)))
        Assert.False(Geo.PointInPolygon(line.ToArray(), New PointD(2, 0)))
        Assert.False(Geo.PointInPolygon(line, New PointD(2, 0), True))
        Assert.False(Geo.PointInPolygon({New PointF(0, 0), New PointF(4, 0)}, New PointF(2, 0)))
        ' An empty array gives False.
        Assert.False(Geo.PointInPolygon2(New PointD() {}, New PointD(2, 0)))
    End Sub

    <Fact>
    Public Sub MeasuresTheAreaOfAPolygon()
        Dim outline As List(Of PointD) = LShape()
        ' The list overloads close the outline themselves and return 12.
        Assert.Equal(12.0, Geo.GetPolygonArea(outline), 6)
        Assert.Equal(12.0, Geo.GetPolygonArea(ToPointF(outline)), 6)
        ' The array overloads need the first point repeated at the end.
        outline.Add(outline(0))
        Assert.Equal(12.0, Geo.GetPolygonArea(outline.ToArray()), 6)
        Assert.Equal(12.0, Geo.GetPolygonArea(ToPointF(outline).ToArray()), 6)
        ' Clockwise order gives a negative area.
        outline.Reverse()
        ' The area is signed, so the sign shows the winding.
        Assert.Equal(-12.0, Geo.GetPolygonArea(outline.ToArray()), 6)
    End Sub

    <Fact>
    Public Sub BuildsABandAroundASegment()
        ' The band lies 1 inside each end along the segment and 2 to each side. Its corners start
        ' below the first end and run counter-clockwise.
        Dim band As List(Of PointD) = Geo.GetPointsLineAround(New PointD(0, 0), New PointD(10, 0), 1, 2)
        Assert.Equal(4, band.Count)
        AssertPoint(1, -2, band(0))
        AssertPoint(9, -2, band(1))
        AssertPoint(9, 2, band(2))
        AssertPoint(1, 2, band(3))
    End Sub

    <Fact>
    Public Sub BoundsDuplicatesAndReversalOfAnOutline()
        ' x runs from 1 to 5 and y from 2 to 7, giving a rectangle at (1,2), 4 wide and 5 high.
        Dim bounds As RectangleF? = Geo.PolygonBounds(New List(Of PointD) From {New PointD(1, 2), New PointD(5, 3), New PointD(2, 7)})
        Assert.Equal(New RectangleF(1, 2, 4, 5), bounds.Value)
        ' An empty list and Nothing both give no value instead of a rectangle.
        Assert.False(Geo.PolygonBounds(New List(Of PointD)).HasValue)
        Assert.False(Geo.PolygonBounds(Nothing).HasValue)

        Dim a As New PointD(0, 0)
        Dim b As New PointD(1, 0)
        Dim c As New PointD(1, 1)
        ' Any point near an earlier one goes, not only a neighbour.
        Dim outline As New List(Of PointD) From {a, b, New PointD(0, 0.0005), c, New PointD(1.0005, 0)}
        ' The list is changed in place. The point 0.0005 from a and the point 0.0005 from b are
        ' dropped, while the first of each pair stays.
        Geo.PolygonClearIdenticalPoints(outline)
        Assert.Equal(New PointD() {a, b, c}, outline.ToArray())
        Dim outlineF As New List(Of PointF) From {New PointF(0, 0), New PointF(1, 0), New PointF(0.1F, 0)}
        ' A tolerance of 0.2 drops (0.1,0), since it lies 0.1 from (0,0).
        Geo.PolygonClearIdenticalPoints(outlineF, 0.2)
        Assert.Equal(New PointF() {New PointF(0, 0), New PointF(1, 0)}, outlineF.ToArray())

        outline = New List(Of PointD) From {a, b, c}
        ' The reversal happens in place on the same list.
        Geo.PointListReversing(outline)
        Assert.Equal(New PointD() {c, b, a}, outline.ToArray())
    End Sub

    <Fact>
    Public Sub TellsWhetherTwoPolygonsTouchOrOneHoldsTheOther()
        Dim big As List(Of PointD) = Square(0, 0, 10)
        Dim small As List(Of PointD) = Square(2, 2, 3)
        ' The edges of the overlapping squares cross, so the squares interpenetrate.
        Assert.True(Geo.PolygonInterpenetration(big, Square(5, 5, 10)))
        Assert.True(Geo.PolygonInterpenetration(ToPointF(big), ToPointF(Square(5, 5, 10))))
        Assert.False(Geo.PolygonInterpenetration(big, Square(20, 0, 10)))
        ' No edges cross when one lies wholly inside the other.
        Assert.False(Geo.PolygonInterpenetration(big, small))
        Assert.False(Geo.PolygonInterpenetration(big, New List(Of PointD)))

        ' The inner polygon itself comes back by reference, whichever argument it is.
        Assert.Same(small, Geo.PolygonInPolygon(big, small))
        Assert.Same(small, Geo.PolygonInPolygon(small, big))
        ' Partly overlapping squares give Nothing, and so does a missing polygon.
        Assert.Null(Geo.PolygonInPolygon(big, Square(5, 5, 10)))
        Assert.Null(Geo.PolygonInPolygon(big, Nothing))
    End Sub

    <Fact>
    Public Sub UnitesAndSubtractsTwoPolygons()
        ' The area is 100 + 100 - 25 = 175. The outline has six outer corners plus the two
        ' crossing points (10,5) and (5,10), eight in all.
        Dim union As List(Of PointD) = Geo.PolygonUnited(Square(0, 0, 10), Square(5, 5, 10))
        Assert.Equal(8, union.Count)
        Assert.Equal(175.0, System.Math.Abs(Geo.GetPolygonArea(union)), 6)
        ' The difference is 100 - 25 = 75. Its six corners are (0,0), (10,0), (10,5), (5,5),
        ' (5,10) and (0,10). Abs allows for either winding.
        Dim difference As List(Of PointD) = Geo.PolygonUnitedSub(Square(0, 0, 10), Square(5, 5, 10))
        Assert.Equal(6, difference.Count)
        Assert.Equal(75.0, System.Math.Abs(Geo.GetPolygonArea(difference)), 6)
    End Sub

    <Fact>
    Public Sub UnionRulesForContainedApartAndClockwiseOutlines()
        Dim big As List(Of PointD) = Square(0, 0, 10)
        ' Uniting with a contained square yields the big square's points.
        Dim united As List(Of PointD) = Geo.PolygonUnited(big, Square(2, 2, 3))
        Assert.Equal(big.ToArray(), united.ToArray())
        ' The result is a new list, not the argument itself.
        Assert.NotSame(big, united)
        Assert.Equal(big.ToArray(), Geo.PolygonUnited(Square(2, 2, 3), big).ToArray())
        ' Squares that are apart give Nothing, as does an empty outline.
        Assert.Null(Geo.PolygonUnited(big, Square(20, 20, 10)))
        Assert.Null(Geo.PolygonUnited(big, New List(Of PointD)))

        ' A clockwise second outline is turned to match the first before the union.
        Dim clockwise As List(Of PointD) = Square(5, 5, 10)
        clockwise.Reverse()
        Assert.Equal(175.0, System.Math.Abs(Geo.GetPolygonArea(Geo.PolygonUnited(Square(0, 0, 10), clockwise))), 6)
    End Sub

End Class
