''' <summary>
''' Rounding, interpolation and compact formatting helpers for Double values.
''' </summary>
Public Class MathPlus
    ''' <summary>
    ''' Round a value up.
    ''' </summary>
    ''' <param name="value">Value to round up.</param>
    ''' <returns>Rounded up value.</returns>
    Public Shared Function RoundUp(ByVal value As Double) As Double
        Return RoundUp(value, 0)
    End Function
    ''' <summary>
    ''' Round a value up.
    ''' </summary>
    ''' <param name="value">Value to round up.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded up value.</returns>
    Public Shared Function RoundUp(ByVal value As Double, ByVal digits As Integer) As Double
        Dim ret As Double = value
        ret *= System.Math.Pow(10, digits)
        ' A scaled fraction of 0.0001 or less is treated as noise and dropped. So 2.30001 with
        ' 1 digit gives 2.3, while 2.31 gives 2.4. For negative values this moves toward zero:
        ' -2.31 gives -2.3.
        If ret - System.Math.Truncate(ret) > 0.0001 Then
            ret = System.Math.Truncate(ret) + 1
        End If
        ' Negative digits round to tens, hundreds and so on. For example, 2633 with -2 gives
        ' 26.33, then 27, then 2700.
        Return System.Math.Round(ret / System.Math.Pow(10, digits), System.Math.Max(0, digits))
    End Function
    ''' <summary>
    ''' Round a value up.
    ''' </summary>
    ''' <param name="value">Value to round up.</param>
    ''' <returns>Rounded up value.</returns>
    Public Shared Function RoundUp(Of T)(ByVal value As Double) As T
        Return RoundUp(Of T)(value, 0)
    End Function
    ''' <summary>
    ''' Round a value up.
    ''' </summary>
    ''' <param name="value">Value to round up.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded up value.</returns>
    Public Shared Function RoundUp(Of T)(ByVal value As Double, ByVal digits As Integer) As T
        Return CType(CObj(RoundUp(value, digits)), T)
    End Function

    ''' <summary>
    ''' Round a value down.
    ''' </summary>
    ''' <param name="value">Value to round down.</param>
    ''' <returns>Rounded down value.</returns>
    Public Shared Function RoundDown(ByVal value As Double) As Double
        Return RoundDown(value, 0)
    End Function
    ''' <summary>
    ''' Round a value down.
    ''' </summary>
    ''' <param name="value">Value to round down.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded down value.</returns>
    Public Shared Function RoundDown(ByVal value As Double, ByVal digits As Integer) As Double
        Dim ret As Double = value
        ret *= System.Math.Pow(10, digits)
        ' Truncation moves toward zero, so -2.37 with 1 digit gives -2.3. Unlike RoundUp, no
        ' noise tolerance is applied.
        Return System.Math.Round(System.Math.Truncate(ret) / System.Math.Pow(10, digits), System.Math.Max(0, digits))
    End Function
    ''' <summary>
    ''' Round a value down.
    ''' </summary>
    ''' <param name="value">Value to round down.</param>
    ''' <returns>Rounded down value.</returns>
    Public Shared Function RoundDown(Of T)(ByVal value As Double) As T
        Return RoundDown(Of T)(value, 0)
    End Function
    ''' <summary>
    ''' Round a value down.
    ''' </summary>
    ''' <param name="value">Value to round down.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded down value.</returns>
    Public Shared Function RoundDown(Of T)(ByVal value As Double, ByVal digits As Integer) As T
        Return CType(CObj(RoundDown(value, digits)), T)
    End Function

    ''' <summary>
    ''' Round a value.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function Round(ByVal value As Double) As Double
        Return Round(value, 0)
    End Function
    ''' <summary>
    ''' Round a value.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function Round(ByVal value As Double, ByVal digits As Integer) As Double
        ' Non-negative digits use System.Math.Round, which rounds midpoints to even, so 2.5
        ' gives 2.
        If digits >= 0 Then
            Return System.Math.Round(value, digits)
        End If
        Dim ret As Double = value
        ' Negative digits: 2633 with -2 gives 26.33, then 26, then 2600.
        ret *= System.Math.Pow(10, digits)
        Return System.Math.Round(System.Math.Round(ret) / System.Math.Pow(10, digits), 0)
    End Function
    ''' <summary>
    ''' Round a value.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function Round(Of T)(ByVal value As Double) As T
        Return Round(Of T)(value, 0)
    End Function
    ''' <summary>
    ''' Round a value.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="digits">Number of fractional digits in the return value.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function Round(Of T)(ByVal value As Double, ByVal digits As Integer) As T
        Return CType(CObj(Round(value, digits)), T)
    End Function
    ''' <summary>
    ''' Round a value to a common factor of the last digit.
    ''' For example a value of 2633 rounded to common factor of 100 would be 2600.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="lastNumberFactor">Common factor of the rounded value's last digit.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function RoundCommonFactor(Of T)(ByVal value As Double, ByVal lastNumberFactor As Integer) As T
        ' Midpoints round to even, so 250 with factor 100 gives 2.5, then 2, then 200.
        Return CType(CObj(System.Math.Round(value / lastNumberFactor) * lastNumberFactor), T)
    End Function
    ''' <summary>
    ''' Round a value down to a common factor of the last digit.
    ''' For example a value of 2633 rounded down to common factor of 100 would be 2600.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="lastNumberFactor">Common factor of the rounded value's last digit.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function RoundDownCommonFactor(Of T)(ByVal value As Double, ByVal lastNumberFactor As Integer) As T
        ' Truncates toward zero, so -2633 with factor 100 gives -2600.
        Return CType(CObj(RoundDown(value / lastNumberFactor) * lastNumberFactor), T)
    End Function
    ''' <summary>
    ''' Round a value up to a common factor of the last digit.
    ''' For example a value of 2633 rounded up to common factor of 100 would be 2700.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="lastNumberFactor">Common factor of the rounded value's last digit.</param>
    ''' <returns>Rounded value.</returns>
    Public Shared Function RoundUpCommonFactor(Of T)(ByVal value As Double, ByVal lastNumberFactor As Integer) As T
        ' 2633 with factor 100 gives 26.33, then 27, then 2700.
        Return CType(CObj(RoundUp(value / lastNumberFactor) * lastNumberFactor), T)
    End Function

    ''' <summary>
    ''' Interpolaziona lineare.
    ''' </summary>
    ''' <param name="X1">X iniziale.</param>
    ''' <param name="Y1">Y iniziale.</param>
    ''' <param name="X2">X finale.</param>
    ''' <param name="Y2">Y finale.</param>
    ''' <param name="X">X cercata.</param>
    ''' <returns>Y cercata.</returns>
    ''' <remarks>La X passata può essere interna al range iniziale-finale o esterno: in quest'ultimo caso 
    ''' il risultato verrà calcolato comunque come se fosse interna</remarks>
    Public Shared Function Interpolation(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X As Double) As Double
        ' A zero X span returns 0, not Y1. X outside the range is extrapolated: (0,10) to
        ' (10,20) at X = 20 gives 30.
        If (X2 - X1) = 0 Then
            Return 0
        Else
            Return (Y2 - Y1) * (X - X1) / (X2 - X1) + Y1
        End If
    End Function

    ''' <summary>
    ''' Return a nicely formatted string (chop extra decimals)
    ''' </summary>
    ''' <param name="value">the value</param>
    ''' <returns>the string of the correctly formatted value</returns>
    Public Shared Function FormatString(ByVal value As Double) As String
        Return FormatString(value, 3)
    End Function

    ''' <summary>
    ''' Return a nicely formatted string (chop extra decimals)
    ''' </summary>
    ''' <param name="value">the value</param>
    ''' <param name="mainDigits">roughly the desired total number of digits (with integral part)</param>
    ''' <returns>the string of the correctly formatted value</returns>
    Public Shared Function FormatString(ByVal value As Double, ByVal mainDigits As Integer) As String
        Return FormatString(value, mainDigits, 0)
    End Function

    ''' <summary>
    ''' Return a nicely formatted string (chop extra decimals)
    ''' </summary>
    ''' <param name="value">the value</param>
    ''' <param name="mainDigits">roughly the desired total number of digits (with integral part)</param>
    ''' <param name="decimalDigits">the minimum number of decimal digits</param>
    ''' <returns>the string of the correctly formatted value</returns>
    Public Shared Function FormatString(ByVal value As Double, ByVal mainDigits As Integer, ByVal decimalDigits As Integer) As String
        ' Handled first because Log10(0) is negative infinity.
        If value = 0 Then
            Return "0"
        End If
        ' Exponent of the leading digit: 1234.5 gives 3, and 0.0123 gives -2.
        Dim msd As Integer = CInt(System.Math.Floor(System.Math.Log10(System.Math.Abs(value))))
        ' With mainDigits 3, 1234.5 gets 0 decimals and 0.0123 gets 4, giving "0.0123".
        Dim decimals As Integer = System.Math.Max(mainDigits - msd - 1, decimalDigits)
        Dim format As String = "0"
        If decimals > 0 Then
            format += "."
            ' decimalDigits places are always shown, and the remaining places only when
            ' non-zero.
            For i As Integer = 1 To decimalDigits
                format += "0"
            Next
            For i As Integer = decimalDigits + 1 To decimals
                format += "#"
            Next
        End If
        ' Uses the current culture's decimal separator.
        Return value.ToString(format)
    End Function
End Class
