''' <summary>
''' Facts for turning and mirroring points and vectors about a base point, checked against rotations
''' and reflections worked by hand.
''' </summary>
Public Class TransformationTests

    <Fact>
    Public Sub TurnsAPointInSpaceAboutABasePoint()
        Dim origin As New PointD(0, 0, 0)
        Dim p As New PointD(1, 0, 0)
        ' The angles are given in X, Y, Z order and turn right-handed: about Z, x goes to y; about
        ' X, y goes to z; about Y, z goes to x.
        Geo.DrivePointXYZ_DEG(p, origin, 0, 0, 90)
        AssertPoint(0, 1, p, 0)
        p = New PointD(0, 1, 0)
        Geo.DrivePointXYZ_DEG(p, origin, 90, 0, 0)
        AssertPoint(0, 0, p, 1)
        p = New PointD(0, 0, 1)
        Geo.DrivePointXYZ_DEG(p, origin, 0, 90, 0)
        AssertPoint(1, 0, p, 0)

        p = New PointD(2, 1, 0)
        ' The offset (1,0,0) from the base turns to (0,1,0), and adding the base back gives
        ' (1,2,0).
        Geo.DrivePointXYZ_DEG(p, New PointD(1, 1, 0), 0, 0, 90)
        AssertPoint(1, 2, p, 0)
        p = New PointD(2, 1, 0)
        Geo.DrivePointXYZ_RAD(p, New PointD(1, 1, 0), 0, 0, System.Math.PI / 2)
        AssertPoint(1, 2, p, 0)
    End Sub

    <Fact>
    Public Sub MirrorsAPointAcrossALineThroughABasePoint()
        Dim p As New PointD(3, 1)
        ' The mirror line passes through (1,1) at 45 degrees. The offset (2,0) reflects to (0,2),
        ' giving (1,3).
        Geo.Mirror(p, New PointD(1, 1), 45)
        AssertPoint(1, 3, p)
        p = New PointD(3, 1)
        Geo.Mirror2(p, New PointD(1, 1), 45)
        AssertPoint(1, 3, p)
        Dim v As New Vector2D(3, 1)
        VectorGeo.Mirror(v, New PointD(1, 1), 45)
        AssertVector(1, 3, v)
    End Sub

    <Fact>
    Public Sub MirrorsAcrossTheAxesWithoutATransformation()
        Dim p As New PointD(1, 2)
        ' At 0 degrees the line is y=5, so (1,2), 3 below it, goes to 3 above: (1,8).
        Geo.Mirror(p, New PointD(0, 5), 0)
        AssertPoint(1, 8, p)
        p = New PointD(1, 2)
        ' At 90 degrees the line is x=3, so (1,2) goes to (5,2).
        Geo.Mirror(p, New PointD(3, 0), 90)
        AssertPoint(5, 2, p)
        Dim v As New Vector2D(1, 2)
        VectorGeo.Mirror(v, New PointD(0, 5), 0)
        AssertVector(1, 8, v)
        v = New Vector2D(1, 2)
        VectorGeo.Mirror(v, New PointD(3, 0), 90)
        AssertVector(5, 2, v)
    End Sub

End Class
