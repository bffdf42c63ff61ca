''' <summary>
''' Helpers for the test classes: each first asserts the point or vector is not Nothing, then
''' compares every coordinate rounded to four decimal places.
''' </summary>
Friend Module Assertions

    Friend Sub AssertPoint(ByVal x As Double, ByVal y As Double, ByVal actual As PointD, Optional ByVal z As Double = 0)
        Assert.NotNull(actual)
        Assert.Equal(x, actual.X, 4)
        Assert.Equal(y, actual.Y, 4)
        Assert.Equal(z, actual.Z, 4)
    End Sub

    Friend Sub AssertVector(ByVal x As Double, ByVal y As Double, ByVal actual As Vector2D)
        Assert.NotNull(actual)
        Assert.Equal(x, actual.X, 4)
        Assert.Equal(y, actual.Y, 4)
    End Sub

End Module
