''' <summary>
''' Facts for MathPlus rounding, linear interpolation and compact number formatting. Each expected
''' value is worked from small decimal inputs.
''' </summary>
Public Class MathPlusTests

    <Fact>
    Public Sub RoundsUpDownAndToNearest()
        ' The second argument is the number of decimals. A negative count rounds to tens, so -2
        ' rounds to hundreds.
        Assert.Equal(2.4, MathPlus.RoundUp(2.31, 1))
        Assert.Equal(2.3, MathPlus.RoundDown(2.37, 1))
        Assert.Equal(2.4, MathPlus.Round(2.36, 1))
        Assert.Equal(2700.0, MathPlus.RoundUp(2633, -2))
        Assert.Equal(2600.0, MathPlus.RoundDown(2677, -2))
        Assert.Equal(2700.0, MathPlus.Round(2677, -2))
        ' The generic overloads return the type argument and round to whole numbers.
        Assert.Equal(3, MathPlus.RoundUp(Of Integer)(2.1))
        Assert.Equal(2, MathPlus.RoundDown(Of Integer)(2.9))
        Assert.Equal(3, MathPlus.Round(Of Integer)(2.6))
        Assert.Equal(1.25, MathPlus.Round(Of Double)(1.2491, 2))
        ' RoundUp drops a scaled fraction of 0.0001 or less as noise.
        Assert.Equal(2.3, MathPlus.RoundUp(2.30001, 1))
    End Sub

    <Fact>
    Public Sub RoundsToACommonFactorOfTheLastDigit()
        ' The result is a multiple of the factor: 2633 rounds to the nearest 2600, down 2677 goes
        ' to 2600, and up 2633 goes to 2700.
        Assert.Equal(2600, MathPlus.RoundCommonFactor(Of Integer)(2633, 100))
        Assert.Equal(2600, MathPlus.RoundDownCommonFactor(Of Integer)(2677, 100))
        Assert.Equal(2700, MathPlus.RoundUpCommonFactor(Of Integer)(2633, 100))
    End Sub

    <Fact>
    Public Sub InterpolatesLinearly()
        ' Between (0,10) and (4,30), x=1 gives 10 + 20·1/4 = 15.
        Assert.Equal(15.0, MathPlus.Interpolation(0, 10, 4, 30, 1))
        Assert.Equal(15.0, Geo.Interpolation(0, 10, 4, 30, 1))
        ' A zero span gives 0.
        Assert.Equal(0.0, MathPlus.Interpolation(3, 10, 3, 20, 3))
        Assert.Equal(0.0, Geo.Interpolation(3, 10, 3, 20, 3))
    End Sub

    <Fact>
    Public Sub FormatsNumbersCompactly()
        ' The invariant culture fixes the decimal point as '.', and Finally restores the thread's
        ' culture so later tests are unaffected.
        Dim culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        Try
            ' 1234.4 loses its fraction, 0.0123 keeps its significant digits, and "2.50" shows the
            ' fixed two decimals.
            Assert.Equal("1234", MathPlus.FormatString(1234.4))
            Assert.Equal("0.0123", MathPlus.FormatString(0.0123))
            Assert.Equal("2.50", MathPlus.FormatString(2.5, 1, 2))
            Assert.Equal("0", MathPlus.FormatString(0))
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
