''' <summary>
''' A short tour of the library: the overlap of two squares, a point turned in space and the
''' meeting point of two lines.
''' </summary>
Module Program

    Sub Main()
        Dim square1 As New List(Of PointF) From {New PointF(0, 0), New PointF(10, 0), New PointF(10, 10), New PointF(0, 10)}
        Dim square2 As New List(Of PointF) From {New PointF(5, 5), New PointF(15, 5), New PointF(15, 15), New PointF(5, 15)}
        Console.WriteLine("Overlap area of (0,0)-(10,10) and (5,5)-(15,15): {0}", PolygonIntersection.GetPolygonIntersectionArea(square1, square2))

        Dim p As New PointD(2, 1, 0)
        Geo.DrivePointXYZ_DEG(p, New PointD(1, 1, 0), 0, 0, 90)
        Console.WriteLine("(2,1,0) turned 90 degrees about Z through (1,1,0): {0}", p)

        Dim cut As PointD = Geo.CutLines(New PointD(0, 0), New PointD(4, 4), New PointD(0, 4), New PointD(4, 0), True, True)
        Console.WriteLine("Segments (0,0)-(4,4) and (0,4)-(4,0) meet at: {0}", cut)
    End Sub

End Module
