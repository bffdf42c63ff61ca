''' <summary>
''' Shared 2D and 3D geometry helpers for PointD and System.Drawing.PointF: distances, angles,
''' rotations and reflections about a base point, centroids, segment and circle intersections,
''' point-on-segment and point-in-polygon tests, polygon areas, and tangents from a point to a
''' circle or rectangle. The lower-level routines feed the higher ones. CutLines underlies the angle
''' between two lines, the ray-casting polygon tests and the polygon overlap and merge code, while
''' IsPointOfLine supplies their on-edge checks. PolygonUnited chains bounding boxes, winding-angle
''' containment, signed areas, edge crossings and list reversal to build a merged or cut outline,
''' and it changes the caller's input lists in place. The class holds no mutable state, and every
''' member is Shared.
''' </summary>
Public Class Geo
#Region "Definitionen"


    ''' <summary>
    ''' Private class constant; inside PolygonClearIdenticalPoints a parameter with the same name
    ''' hides it.
    ''' </summary>
    Private Const eps As Double = 0.0000001

#End Region
#Region "Allgemeine Winkelberechnungen"
    ''' <summary>
    ''' Euclidean distance in three dimensions; the PointF and four-argument overloads that follow
    ''' leave Z out.
    ''' </summary>
    Public Shared Function Distance(ByVal P1 As PointD, ByVal P2 As PointD) As Double
        Distance = System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2 + (P2.Z - P1.Z) ^ 2)
    End Function
    Public Shared Function Distance(ByVal P1 As System.Drawing.PointF, ByVal P2 As System.Drawing.PointF) As Double
        Distance = System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Function
    Public Shared Function Distance(ByVal X1 As Double, _
                                ByVal Y1 As Double, _
                                ByVal X2 As Double, _
                                ByVal Y2 As Double) As Double
        Distance = System.Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
    End Function
    Public Shared Function Distance(ByVal X1 As Double, _
                                ByVal Y1 As Double, _
                                ByVal Z1 As Double, _
                                ByVal X2 As Double, _
                                ByVal Y2 As Double, _
                                ByVal Z2 As Double) As Double
        Distance = System.Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2 + (Z2 - Z1) ^ 2)
    End Function
    ''' <summary>
    ''' Measures the unsigned angle at P0 via the dot product, acos(V1·V2 / (|V1|·|V2|)), converted
    ''' to degrees, so results lie between 0 and 180 and the turning direction is lost. Only X and Y
    ''' are used; Z is ignored. Example: P0 = (0,0), P1 = (1,0), P2 = (0,2) give Scalar 0, Divisor 2
    ''' and 90 degrees.
    ''' </summary>
    Public Shared Function AngleBetweenThreePoints_DEG(ByVal P0 As PointD, ByVal P1 As PointD, ByVal P2 As PointD) As Double
        ' Winkel in Grad zwischen Linie von Vektor P0 nach P1 und P0 nach P2
        Dim V1 As PointD
        Dim V2 As PointD
        Dim Scalar As Double
        Dim Divisor As Double
        V1 = New PointD(P1.X - P0.X, P1.Y - P0.Y)
        V2 = New PointD(P2.X - P0.X, P2.Y - P0.Y)
        ' The product of both vector lengths is zero exactly when P1 or P2 coincides with P0, and
        ' that case returns 0 instead of dividing.
        Divisor = System.Math.Sqrt(V1.X ^ 2 + V1.Y ^ 2) * System.Math.Sqrt(V2.X ^ 2 + V2.Y ^ 2)
        If Divisor = 0 Then ' Erzeugt die beiden Punkte einen Nullvektor?
            AngleBetweenThreePoints_DEG = 0
        Else
            Scalar = V1.X * V2.X + V1.Y * V2.Y
            AngleBetweenThreePoints_DEG = System.Math.Acos(Scalar / Divisor) / System.Math.PI * 180
        End If
    End Function ' ANGLE
    ''' <summary>
    ''' Intersects the two infinite lines (CutLines without the segment flags) and measures the
    ''' angle at that point, so the segments need not actually meet. When CutLines finds no point
    ''' because the lines are parallel or nearly so, the result is 0.
    ''' </summary>
    Public Shared Function AngleBetweenTwoLines_DEG(ByVal P11x As Double, ByVal P11y As Double, ByVal P12x As Double, ByVal P12y As Double, _
                                                ByVal P21x As Double, ByVal P21y As Double, ByVal P22x As Double, ByVal P22y As Double) As Double
        '--> Berechnet den Winkel zwischen den Linien P11P12 und P21p22
        '       Die Linien werden an ihrem Schnittpunkt zueinander geschoben -->
        Dim SP As PointD
        Dim P0 As PointD
        Dim P1 As PointD
        SP = CutLines(P11x, P11y, P12x, P12y, P21x, P21y, P22x, P22y)
        If SP Is Nothing Then
            AngleBetweenTwoLines_DEG = 0
        Else
            '--> Längeren Vektor bestimmen
            P1 = Nothing
            If Geo.Distance(SP.X, SP.Y, P11x, P11y) > Geo.Distance(SP.X, SP.Y, P12x, P12y) Then
                P1 = New PointD(P11x, P11y)
            Else
                P1 = New PointD(P12x, P12y)
            End If
            P0 = Nothing
            If Geo.Distance(SP.X, SP.Y, P21x, P21y) > Geo.Distance(SP.X, SP.Y, P22x, P22y) Then
                P0 = New PointD(P21x, P21y)
            Else
                P0 = New PointD(P22x, P22y)
            End If
            AngleBetweenTwoLines_DEG = AngleBetweenThreePoints_DEG(SP, P1, P0)
        End If
    End Function
    ''' <summary>
    ''' Shifts P in place by dx and dy; Z stays unchanged.
    ''' </summary>
    Public Shared Sub Move(ByRef P As PointD, ByVal dx As Double, ByVal dy As Double)
        P.X += dx
        P.Y += dy
    End Sub
    Public Shared Sub Move(ByRef P As PointD, ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        P.X += dx
        P.Y += dy
        P.Z += dz
    End Sub
    ''' <summary>
    ''' Rotates P about P_Basis by Angle radians with the formulas above; a positive angle turns
    ''' counterclockwise when Y points up. Example: P = (1,0), P_Basis = (0,0) and Angle = π/2 give
    ''' (0,1), within Single rounding since PointF stores Single.
    ''' </summary>
    Public Shared Sub DrivePoint_RAD(ByRef P As System.Drawing.PointF, ByVal P_Basis As System.Drawing.PointF, ByVal Angle As Double)
        'xn = (x - xb) cos(a) - (y - yb) sin(a) + xb
        'yn = (x - xb) sin(a) + (y - yb) cos(a) + yb

        Dim tmp As Double

        ' The original X is kept because P.X is overwritten before the Y formula, which needs the
        ' unrotated value.
        tmp = P.X
        P.X = P_Basis.X + (P.X - P_Basis.X) * System.Math.Cos(Angle) - (P.Y - P_Basis.Y) * System.Math.Sin(Angle)
        P.Y = P_Basis.Y + (tmp - P_Basis.X) * System.Math.Sin(Angle) + (P.Y - P_Basis.Y) * System.Math.Cos(Angle)

    End Sub
    ''' <summary>
    ''' Same rotation for PointD. P is passed ByVal, but PointD is a reference type (the code tests
    ''' it with Is Nothing), so the caller's object receives the new coordinates.
    ''' </summary>
    Public Shared Sub DrivePoint_RAD(ByVal P As PointD, ByVal P_Basis As PointD, ByVal Angle As Double)
        Dim tmp As Double

        tmp = P.X
        P.X = P_Basis.X + (P.X - P_Basis.X) * System.Math.Cos(Angle) - (P.Y - P_Basis.Y) * System.Math.Sin(Angle)
        P.Y = P_Basis.Y + (tmp - P_Basis.X) * System.Math.Sin(Angle) + (P.Y - P_Basis.Y) * System.Math.Cos(Angle)

    End Sub

    'DrivePointXY Drebt einen Punkt um einen anderen(P_Basis), der als Mittelpunkt für diese Drehung dient

    Public Shared Sub DrivePointXYZ_DEG(ByVal P As PointD, ByVal P_Basis As PointD, ByVal angleX As Double, ByVal angleY As Double, ByVal angleZ As Double)
        ' Builds a Zoom.Transformation from a move by P_Basis, rotations about X, Y and Z in
        ' degrees and the reverse move, then hands P's three coordinates to SetPoint; how the
        ' steps combine and what is written back is decided by Zoom.Transformation.
        Dim TR As Zoom.Transformation

        TR = New Zoom.Transformation()
        TR.Move(P_Basis.X, P_Basis.Y, P_Basis.Z)
        TR.RotX(angleX)
        TR.RotY(angleY)
        TR.RotZ(angleZ)
        TR.Move(-P_Basis.X, -P_Basis.Y, -P_Basis.Z)
        TR.SetPoint(P.X, P.Y, P.Z)

    End Sub
    ''' <summary>
    ''' Converts each radian angle to degrees by multiplying by 180/π and delegates to
    ''' DrivePointXYZ_DEG.
    ''' </summary>
    Public Shared Sub DrivePointXYZ_RAD(ByVal P As PointD, ByVal P_Basis As PointD, ByVal angleX As Double, ByVal angleY As Double, ByVal angleZ As Double)
        DrivePointXYZ_DEG(P, P_Basis, angleX / System.Math.PI * 180, angleY / System.Math.PI * 180, angleZ / System.Math.PI * 180)
    End Sub
    ''' <summary>
    ''' Degree wrapper that converts to radians and calls DrivePoint_RAD. P is ByRef because PointF
    ''' is a structure, and a ByVal copy would lose the result.
    ''' </summary>
    Public Shared Sub DrivePoint_DEG(ByRef P As System.Drawing.PointF, ByVal P_Basis As System.Drawing.PointF, ByVal Angle As Double)
        DrivePoint_RAD(P, P_Basis, Angle * System.Math.PI / 180)
    End Sub
    Public Shared Sub DrivePoint_DEG(ByVal P As PointD, ByVal P_Basis As PointD, ByVal Angle As Double)
        DrivePoint_RAD(P, P_Basis, Angle * System.Math.PI / 180)
    End Sub
    ''' <summary>
    ''' Reflects P across the line through P_Basis at Angle degrees from the X axis, changing only X
    ''' and Y. Angles within 0.001 of 0 or 90 take the direct branches, which negate the offset from
    ''' P_Basis in one coordinate. Every other angle goes through a Zoom.Transformation built from
    ''' move, rotate, mirror, rotate back and move back. Example: P = (3,5), P_Basis = (0,2) and
    ''' Angle 0 turn the Y offset of 3 into −3, giving (3,−1).
    ''' </summary>
    Public Shared Sub Mirror(ByRef P As PointD, ByVal P_Basis As PointD, ByVal Angle As Double)
        Dim tmp As Double
        Dim tmp_P As System.Drawing.PointF
        Dim TR As Zoom.Transformation

        Select Case Angle
            Case -0.001 To 0.001 'Spiegelung an der X-Achse
                tmp = P.Y - P_Basis.Y
                tmp = -tmp + P_Basis.Y
                P.Y = tmp
            Case 89.999 To 90.001 'Spiegelung an der Y-Achse
                tmp = P.X - P_Basis.X
                tmp = -tmp + P_Basis.X
                P.X = tmp
            Case Else
                ' The general case passes the point as a PointF, so its coordinates go through
                ' Single precision.
                TR = New Zoom.Transformation()
                TR.Move(P_Basis.X, P_Basis.Y)
                TR.RotZ(Angle)
                TR.Mirror(1, -1, 1)
                TR.RotZ(-Angle)
                TR.Move(-P_Basis.X, -P_Basis.Y)
                TR.SetPoint(New System.Drawing.PointF(P.X, P.Y), tmp_P)
                P.X = tmp_P.X
                P.Y = tmp_P.Y
        End Select
    End Sub
    ''' <summary>
    ''' Performs the same reflection with a GDI+ Matrix. Matrix operations prepend by default, so a
    ''' point is first moved by −P_Basis, rotated by −Angle degrees, mirrored at the X axis by the
    ''' (1,0,0,−1) matrix, rotated back and moved back. Example: Angle 90 with P_Basis (0,0) turns
    ''' (2,3) into (−2,3), a reflection across the Y axis.
    ''' </summary>
    Public Shared Sub Mirror2(ByRef P As PointD, ByVal P_Basis As PointD, ByVal Angle As Double)
        Dim matrix As New System.Drawing.Drawing2D.Matrix

        Dim points() As System.Drawing.PointF

        matrix.Translate(P_Basis.X, P_Basis.Y)
        matrix.Rotate(Angle)

        matrix.Multiply(New System.Drawing.Drawing2D.Matrix(1, 0, _
                0, -1, 0, 0))

        matrix.Rotate(-Angle)
        matrix.Translate(-P_Basis.X, -P_Basis.Y)

        ' A one-element array is built because TransformPoints transforms an array of PointF in
        ' place.
        ReDim points(0)
        points(0) = New System.Drawing.PointF(P.X, P.Y)

        matrix.TransformPoints(points)

        P.X = points(0).X
        P.Y = points(0).Y
    End Sub
    ''' <summary>
    ''' Computes the area centroid of the closed polygon p with the shoelace formulas. Each edge
    ''' contributes its cross product a; A1 sums a/2 into the signed area, and the other two sums
    ''' weight the edge's coordinate sums by a/6. The edge from the last point back to the first is
    ''' seeded before the loop, so the list need not repeat its first point; a repeated one only
    ''' adds a zero term. xs1 collects Y terms and ys1 collects X terms, which is why xs comes from
    ''' ys1. Example: (0,0),(10,0),(10,10),(0,10) give A1 = 100 and (5,5); clockwise order flips
    ''' every sign and yields the same point.
    ''' </summary>
    Public Shared Sub CentroidXY(ByVal p As System.Collections.Generic.List(Of PointD), ByRef xs As Double, ByRef ys As Double)
        Dim i As Integer
        Dim j As Integer
        Dim a As Double
        Dim A1 As Double
        Dim xs1 As Double
        Dim ys1 As Double

        Try
            ' An empty list makes p(j) fail with j = −1, and the Catch reports (0,0). A zero area
            ' divides Doubles by zero, which throws nothing, so that case yields NaN or infinity
            ' instead.
            j = p.Count - 1
            a = p(j).X * p(0).Y - p(0).X * p(j).Y
            A1 = a / 2
            xs1 = a * (p(j).Y + p(0).Y) / 6
            ys1 = a * (p(j).X + p(0).X) / 6
            For i = 1 To j
                a = p(i - 1).X * p(i).Y - p(i).X * p(i - 1).Y
                A1 += a / 2
                xs1 += a * (p(i - 1).Y + p(i).Y) / 6
                ys1 += a * (p(i - 1).X + p(i).X) / 6
            Next
            xs = ys1 / A1
            ys = xs1 / A1
        Catch ex As Exception
            xs = 0
            ys = 0
        End Try
    End Sub
    ''' <summary>
    ''' Same centroid computation for PointF input, with the same empty-list and zero-area
    ''' behaviour.
    ''' </summary>
    Public Shared Sub CentroidXY(ByVal p As System.Collections.Generic.List(Of System.Drawing.PointF), ByRef xs As Double, ByRef ys As Double)
        Dim i As Integer
        Dim j As Integer
        Dim a As Double
        Dim A1 As Double
        Dim xs1 As Double
        Dim ys1 As Double

        Try
            j = p.Count - 1
            a = p(j).X * p(0).Y - p(0).X * p(j).Y
            A1 = a / 2
            xs1 = a * (p(j).Y + p(0).Y) / 6
            ys1 = a * (p(j).X + p(0).X) / 6
            For i = 1 To j
                a = p(i - 1).X * p(i).Y - p(i).X * p(i - 1).Y
                A1 += a / 2
                xs1 += a * (p(i - 1).Y + p(i).Y) / 6
                ys1 += a * (p(i - 1).X + p(i).X) / 6
            Next
            xs = ys1 / A1
            ys = xs1 / A1
        Catch ex As Exception
            xs = 0
            ys = 0
        End Try
    End Sub
#End Region
#Region "Schnittpunktberechnungen"

    ''' <summary>
    ''' These overloads forward to the coordinate version; without the flags the result is the
    ''' crossing of the two infinite lines.
    ''' </summary>
    Public Shared Function CutLines(ByVal PA1 As PointD, ByVal PE1 As PointD, ByVal PA2 As PointD, ByVal PE2 As PointD) As PointD
        Return CutLines(PA1.X, PA1.Y, PE1.X, PE1.Y, PA2.X, PA2.Y, PE2.X, PE2.Y, False, False)
    End Function
    Public Shared Function CutLines(ByVal PA1 As PointD, ByVal PE1 As PointD, ByVal PA2 As PointD, ByVal PE2 As PointD, ByVal CutPointOnLine1 As Boolean, ByVal CutPointOnLine2 As Boolean) As PointD
        Return CutLines(PA1.X, PA1.Y, PE1.X, PE1.Y, PA2.X, PA2.Y, PE2.X, PE2.Y, CutPointOnLine1, CutPointOnLine2)
    End Function
    Public Shared Function CutLines(ByVal X11 As Double, ByVal Y11 As Double, ByVal X12 As Double, ByVal Y12 As Double, ByVal X21 As Double, ByVal Y21 As Double, ByVal X22 As Double, ByVal Y22 As Double) As PointD
        Return CutLines(X11, Y11, X12, Y12, X21, Y21, X22, Y22, False, False)
    End Function
    ''' <summary>
    ''' Berechnet den Schnittpunkt zwischen zwei Strecken
    ''' </summary>
    ''' <param name="X11">Startpunkt X Strecken 1</param>
    ''' <param name="Y11">Startpunkt Y Strecken 1</param>
    ''' <param name="X12">Endpunkt X Strecken 1</param>
    ''' <param name="Y12">Endpunkt Y Strecken 1</param>
    ''' <param name="X21">Startpunkt X Strecken 2</param>
    ''' <param name="Y21">Startpunkt Y Strecken 2</param>
    ''' <param name="X22">Endpunkt X Strecken 2</param>
    ''' <param name="Y22">Endpunkt Y Strecken 2</param>
    ''' <param name="CutPointOnLine1">Liegt auf einer der beiden Strecken kein Schnittpunkt vor, so wird ohne Schnittpunkt ein "Nullpointer" zurück gegeben.</param>
    ''' <param name="CutPointOnLine2">Liegt auf einer der beiden Strecken kein Schnittpunkt vor, so wird ohne Schnittpunkt ein "Nullpointer" zurück gegeben.</param>
    ''' <returns>Schnittpunkt der beiden Strecken</returns>
    Public Shared Function CutLines(ByVal X11 As Double, ByVal Y11 As Double, ByVal X12 As Double, ByVal Y12 As Double, ByVal X21 As Double, ByVal Y21 As Double, ByVal X22 As Double, ByVal Y22 As Double, ByVal CutPointOnLine1 As Boolean, ByVal CutPointOnLine2 As Boolean) As PointD
        ' Lets R and S reach slightly above 1, so a crossing exactly at a segment's end point
        ' survives rounding; values below 0 get no such margin.
        Const CutPointDistanceFrom As Double = 1.00000000001
        Dim Divisor As Double
        Dim Dividend As Double
        Dim R As Double
        Dim X_S As Double
        Dim Y_S As Double
        ' Solves P11 + R·(P12 − P11) = P21 + S·(P22 − P21). Divisor is the 2D cross product of the
        ' two direction vectors, and Dividend is the cross product of (P11 − P21) with the second
        ' direction, so R = Dividend / Divisor. Example: (0,0)-(10,0) against (5,−5)-(5,5) give
        ' Divisor −100, Dividend −50, R = 0.5 and the point (5,0).
        Try
            ' Divisor und Dividend bestimmen
            Dim X22dX21 As Double
            Dim Y22dY21 As Double
            X22dX21 = X22 - X21
            Y22dY21 = Y22 - Y21
            ' Strecke 1: Line_1 X=X_1+R(X_2-X_1) Y=Y_1+R(Y_2-Y_1)
            ' Strecke 2: Line_2 X=X_3+S(X_4-X_3) Y=Y_3+S(Y_4-Y_3)
            Divisor = X22dX21 * (Y12 - Y11) - Y22dY21 * (X12 - X11)
            ' The parallel test is absolute. Segments of lengths L1 and L2 count as parallel when
            ' L1·L2·|sin θ| ≤ 0.0001, so two perpendicular segments of length 0.005 each
            ' (0.000025) also give no point.
            If System.Math.Abs(Divisor) > 0.0001 Then ' Ist eine gemeinsame Punktmenge möglich?
                ' Anzahl der Schnittpunkte möglich
                Dividend = Y22dY21 * (X11 - X21) - X22dX21 * (Y11 - Y21)
                R = Dividend / Divisor
                '       X_(1,2)=x_1+R(x_2-x_1)
                '       X_(1,2)=x_3+S(x_4-x_3)
                '       mit S=(y_2-y_1)/(x_2-x_1)
                X_S = X11 + R * (X12 - X11)
                Y_S = Y11 + R * (Y12 - Y11)
                ' Berechnung von X_s und y_s
                If CutPointOnLine1 And (R < 0 Or R > CutPointDistanceFrom) Then
                    ' With CutPointOnLine1 set, an R outside 0..1 (plus the small margin) places
                    ' the crossing off the first segment, so no point is returned.
                    CutLines = Nothing
                    Exit Function
                End If
                ' For the second segment, S is recovered from whichever direction component
                ' exceeds 0.0001, X first. If the second segment is shorter than that in both
                ' axes, the result is Nothing whenever this flag is set.
                If CutPointOnLine2 Then
                    Dim tmp As Double
                    If System.Math.Abs(X22 - X21) > 0.0001 Then
                        tmp = (X_S - X21) / (X22 - X21)
                    ElseIf System.Math.Abs(Y22 - Y21) > 0.0001 Then
                        tmp = (Y_S - Y21) / (Y22 - Y21)
                    Else
                        CutLines = Nothing
                        Exit Function
                    End If
                    If tmp < 0 Or tmp > CutPointDistanceFrom Then
                        CutLines = Nothing
                        Exit Function
                    End If
                End If

            Else ' Anzahl der Schnittpunkte kann 0 sein
                ' Es gibt keinen Schnittpunkt.
                CutLines = Nothing
                Exit Function
            End If
        Catch e As Exception
            ' Es gibt keinen Schnittpunkt.
            CutLines = Nothing
            Exit Function
        End Try
        ' Reached only when every requested check passed; the point is built from X and Y alone.
        CutLines = New PointD(X_S, Y_S)
    End Function
    ''' <summary>
    ''' Uses the same line-crossing solution as CutLines, but for infinite lines with no segment
    ''' limits and no tolerance on the divisor: any non-zero divisor, however small, writes xs and
    ''' ys and returns True. On False, xs and ys keep whatever the caller passed in.
    ''' </summary>
    Public Shared Function IsCutLines_Vector(ByVal X11 As Double, ByVal Y11 As Double, ByVal X12 As Double, ByVal Y12 As Double, ByVal X21 As Double, ByVal Y21 As Double, ByVal X22 As Double, ByVal Y22 As Double, ByRef xs As Double, ByRef ys As Double) As Boolean
        Dim Divisor As Double
        Dim Dividend As Double
        Dim R As Double
        Try
            ' Divisor und Dividend bestimmen
            Dim X22dX21 As Double
            Dim Y22dY21 As Double
            X22dX21 = X22 - X21
            Y22dY21 = Y22 - Y21
            ' Strecke 1: Line_1 X=X_1+R(X_2-X_1) Y=Y_1+R(Y_2-Y_1)
            ' Strecke 2: Line_2 X=X_3+S(X_4-X_3) Y=Y_3+S(Y_4-Y_3)
            Dividend = Y22dY21 * (X11 - X21) - X22dX21 * (Y11 - Y21)
            Divisor = X22dX21 * (Y12 - Y11) - Y22dY21 * (X12 - X11)
            ' Parallel lines give a divisor of 0, which Double division does not throw on.
            If Divisor = 0 Then Return False
            R = Dividend / Divisor
            '       X_(1,2)=x_1+R(x_2-x_1)
            '       X_(1,2)=x_3+S(x_4-x_3)
            '       mit S=(y_2-y_1)/(x_2-x_1)
            ' Berechnung von X_s und y_s
            xs = X11 + R * (X12 - X11)
            ys = Y11 + R * (Y12 - Y11)

        Catch ex As Exception
            ' Es gibt keinen Schnittpunkt.
            IsCutLines_Vector = False
            Exit Function
        End Try
        IsCutLines_Vector = True
    End Function
    ''' <summary>
    ''' Intersects two circles. T is the distance from m1 along the centre line to the chord through
    ''' the crossings, from r1² − T² = r2² − (D − T)². U = r1² − T² is the squared half-chord
    ''' length. Example: m1 = (0,0), m2 = (6,0) and r1 = r2 = 5 give D = 6, T = 3, U = 16, Ds = 4
    ''' and the points (3,4) and (3,−4).
    ''' </summary>
    Public Shared Function CutTwoCircles(ByVal m1 As PointD, ByVal m2 As PointD, ByVal r1 As Double, ByVal r2 As Double, ByRef cutPoint1 As PointD, ByRef cutPoint2 As PointD) As Boolean
        cutPoint1 = Nothing
        cutPoint2 = Nothing

        Dim T As Double
        Dim U As Double
        Dim V As Double
        Dim D As Double
        Dim Ds As Double

        D = Geo.Distance(m1, m2)
        ' Concentric circles, identical ones included, return False with both outputs Nothing.
        If D = 0 Then Return False

        T = (r1 ^ 2 - r2 ^ 2 + D ^ 2) / (2 * D)
        U = r1 ^ 2 - T ^ 2
        V = U
        ' A negative U means the circles are apart or one lies inside the other. Exactly zero
        ' means they touch: only cutPoint1 is set and cutPoint2 stays Nothing.
        If V < 0 Then
            Return False
        ElseIf V = 0 Then
            cutPoint1 = New PointD(m1.X + T / D * (m2.X - m1.X), _
                                   m1.Y + T / D * (m2.Y - m1.Y))

            Return True
        Else
            ' Ds / D scales the perpendicular (−(m2.Y − m1.Y), m2.X − m1.X) of the centre vector
            ' to length Ds; cutPoint1 lies on its positive side and cutPoint2 on the other.
            Ds = System.Math.Sqrt(r1 ^ 2 - T ^ 2)
            cutPoint1 = New PointD(m1.X + T / D * (m2.X - m1.X) + Ds / D * (-m2.Y + m1.Y), _
                                 m1.Y + T / D * (m2.Y - m1.Y) + Ds / D * (m2.X - m1.X))
            cutPoint2 = New PointD(m1.X + T / D * (m2.X - m1.X) - Ds / D * (-m2.Y + m1.Y), _
                                 m1.Y + T / D * (m2.Y - m1.Y) - Ds / D * (m2.X - m1.X))
            Return True
        End If
    End Function
    ''' <summary>
    ''' Uses a default tolerance of 0.01 in coordinate units.
    ''' </summary>
    Public Shared Function IsPointOfLine(ByVal lX1 As Double, _
                                ByVal lY1 As Double, _
                                ByVal lX2 As Double, _
                                ByVal lY2 As Double, _
                                ByVal Px As Double, _
                                ByVal Py As Double) As Boolean
        Return IsPointOfLine(lX1, lY1, lX2, lY2, Px, Py, 0.01)
    End Function
    ''' <summary>
    ''' Decides by the law of cosines whether (Px,Py) lies on the segment within Distancetolerance.
    ''' n is the projection of P onto the segment measured from its first point, and b = √(m² − n²)
    ''' is its distance from the line. Projections more than the tolerance before the start or past
    ''' the end are rejected. Example: segment (0,0)-(10,0) and P = (4,0.005) give n = 4 and b =
    ''' 0.005, so True with the default 0.01.
    ''' </summary>
    Public Shared Function IsPointOfLine(ByVal lX1 As Double, _
                                ByVal lY1 As Double, _
                                ByVal lX2 As Double, _
                                ByVal lY2 As Double, _
                                ByVal Px As Double, _
                                ByVal Py As Double, _
                                ByVal Distancetolerance As Double) As Boolean
        Dim m As Double
        Dim n As Double
        Dim o As Double
        Dim a As Double
        Dim b As Double
        Try
            a = Distance(lX1, lY1, lX2, lY2)
            m = Distance(lX1, lY1, Px, Py)
            o = Distance(lX2, lY2, Px, Py)
            ' A zero-length segment makes this 0/0, which is NaN in Double arithmetic; every later
            ' comparison is then false, and the method returns False without throwing.
            n = (m ^ 2 - o ^ 2 + a ^ 2) / (2 * a)
            If n + Distancetolerance < 0 Or n > a + Distancetolerance Then
                Return False
            End If

            ' Rounding can push m² − n² slightly below zero for points on the line; that case
            ' counts as on the line instead of taking the root of a negative number.
            If m ^ 2 - n ^ 2 < 0 Then Return True
            b = System.Math.Sqrt(m ^ 2 - n ^ 2)
            If b < Distancetolerance Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Perpendicular distance from P to the infinite line through P1 and P2, not clamped to the
    ''' segment: the squared distance to P1 minus the squared projection on the line direction.
    ''' Example: P1 = (0,0), P2 = (10,0) and P = (20,3) give 409 − 400 and so 3, although the
    ''' segment ends at x = 10. Coincident P1 and P2 give 0, as does a slightly negative t from
    ''' rounding.
    ''' </summary>
    Public Shared Function MinDistancePointfromLine(ByVal P As System.Drawing.PointF, ByVal P1 As System.Drawing.PointF, ByVal P2 As System.Drawing.PointF) As Double
        '       ' Parameter:
        '    '   P         =  zuvermessende Punkt
        '    '   P1/2      =  Lotbildender Vektor der zweiten Lotstütze

        Dim a As Double
        Dim ret As Double
        Dim t As Double

        Try
            a = System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
            If a = 0 Then
                ret = 0
                Exit Try
            End If
            t = (P.X - P1.X) ^ 2 + (P.Y - P1.Y) ^ 2 - (((P2.X - P1.X) * (P.X - P1.X) + (P2.Y - P1.Y) * (P.Y - P1.Y)) / a) ^ 2
            If t < 0 Then
                ret = 0
                Exit Try
            End If
            ret = System.Math.Sqrt(t)
        Catch ex As Exception
            ret = 0
        End Try
        MinDistancePointfromLine = ret
    End Function
    ''' <summary>
    ''' Same computation for PointD; Z is ignored.
    ''' </summary>
    Public Shared Function MinDistancePointfromLine(ByVal P As PointD, ByVal P1 As PointD, ByVal P2 As PointD) As Double
        '       ' Parameter:
        '    '   P         =  zuvermessende Punkt
        '    '   P1/2      =  Lotbildender Vektor der zweiten Lotstütze

        Dim a As Double
        Dim ret As Double
        Dim t As Double

        Try
            a = System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
            If a = 0 Then
                ret = 0
                Exit Try
            End If
            t = (P.X - P1.X) ^ 2 + (P.Y - P1.Y) ^ 2 - (((P2.X - P1.X) * (P.X - P1.X) + (P2.Y - P1.Y) * (P.Y - P1.Y)) / a) ^ 2
            If t < 0 Then
                ret = 0
                Exit Try
            End If
            ret = System.Math.Sqrt(t)
        Catch ex As Exception
            ret = 0
        End Try
        MinDistancePointfromLine = ret
    End Function
    '/* Ermitteln der Kollinearität zweier Vektoren */
    Public Shared Function IsPointInSameDirection(ByVal basePoint As PointD, ByVal directionPoint As PointD, ByVal p As PointD) As Boolean
        ' Tests whether p lies on the ray from basePoint through directionPoint, strictly ahead of
        ' basePoint. The scale factor is read from the first axis whose direction component
        ' exceeds 0.00001 and whose factor is non-zero. All three coordinates are then checked
        ' against basePoint + factor·direction within 0.0001. Example: base (0,0,0) and direction
        ' (2,0,0) give factor 2.5 and True for p = (5,0,0), but −0.5 and False for p = (−1,0,0). A
        ' p equal to basePoint leaves factor at 0 and returns False.
        Dim factorX As Double = 0
        Dim factorY As Double = 0
        Dim factorZ As Double = 0
        Dim factor As Double = 0
        Dim err As Double = 0.00001

        If System.Math.Abs(directionPoint.X - basePoint.X) > err Then factorX = (p.X - basePoint.X) / (directionPoint.X - basePoint.X)
        If System.Math.Abs(directionPoint.Y - basePoint.Y) > err Then factorY = (p.Y - basePoint.Y) / (directionPoint.Y - basePoint.Y)
        If System.Math.Abs(directionPoint.Z - basePoint.Z) > err Then factorZ = (p.Z - basePoint.Z) / (directionPoint.Z - basePoint.Z)
        ' A factor of 0 on one axis can simply mean p is level with basePoint there, so the next
        ' axis is tried.
        If factorX <> 0 Then
            factor = factorX
        ElseIf factorY <> 0 Then
            factor = factorY
        ElseIf factorZ <> 0 Then
            factor = factorZ
        End If
        err = 0.0001
        If System.Math.Abs(basePoint.X + factor * (directionPoint.X - basePoint.X) - p.X) < err And System.Math.Abs(basePoint.Y + factor * (directionPoint.Y - basePoint.Y) - p.Y) < err And System.Math.Abs(basePoint.Z + factor * (directionPoint.Z - basePoint.Z) - p.Z) < err Then
            Return factor > 0
        Else
            Return False
        End If
    End Function

#End Region
#Region "Mittelpunktberechnung"

    Public Shared Function MidPoint(ByVal p1 As System.Drawing.PointF, ByVal p2 As System.Drawing.PointF) As System.Drawing.PointF
        Return New System.Drawing.PointF(p1.X + 0.5 * (p2.X - p1.X), _
                                         p1.Y + 0.5 * (p2.Y - p1.Y))
    End Function
    ''' <summary>
    ''' Unlike the PointF overload, this one also averages Z.
    ''' </summary>
    Public Shared Function MidPoint(ByVal p1 As PointD, ByVal p2 As PointD) As PointD
        Return New PointD(p1.X + 0.5 * (p2.X - p1.X), _
                          p1.Y + 0.5 * (p2.Y - p1.Y), _
                          p1.Z + 0.5 * (p2.Z - p1.Z))
    End Function
#End Region
#Region "Andere mathematische Berechnung"

    ''' <summary>
    ''' Linear interpolation or extrapolation through (X1,Y1) and (X2,Y2). Example: (0,10) and
    ''' (10,20) at X = 2.5 give 12.5. Equal X1 and X2 return 0 instead of dividing by zero.
    ''' </summary>
    Public Shared Function Interpolation(ByVal X1 As Double, _
                             ByVal Y1 As Double, _
                             ByVal X2 As Double, _
                             ByVal Y2 As Double, _
                             ByVal X As Double) As Double
        '/*
        '*   Funktion gibt den Y-Wert zu einem X-Wert bei gegebenen anderen 2
        '*   XY-Wertepaaren zurück, d.h. es wird linear interpoliert.
        '*/
        If X2 - X1 <> 0 Then
            Interpolation = (Y2 - Y1) * (X - X1) / (X2 - X1) + Y1
        Else
            Interpolation = 0
        End If
    End Function
    ''' <summary>
    ''' Grey value from the weighted channels 0.3·R + 0.59·G + 0.11·B. The weights sum to 1, so the
    ''' value stays within 0..255 and equal channels keep roughly their value, e.g. (100,100,100)
    ''' stays 100. Storing the Double in an Integer rounds it to the nearest whole number. The input
    ''' alpha is dropped, and the result is opaque.
    ''' </summary>
    Public Shared Function ConvertColorToBlackWhite(ByVal CurrentColor As System.Drawing.Color) As System.Drawing.Color
        Dim lng As Integer
        lng = CurrentColor.R * 0.3 + CurrentColor.G * 0.59 + CurrentColor.B * 0.11
        ConvertColorToBlackWhite = System.Drawing.Color.FromArgb(255, lng, lng, lng)
    End Function

    Public Shared Sub SwapValues(ByRef Value1 As Double, _
                                 ByRef Value2 As Double)

        'Diese prozedur tauscht die Werte aus
        Dim sngTMP As Double

        sngTMP = Value1
        Value1 = Value2
        Value2 = sngTMP
    End Sub


    ''' <summary>
    ''' Ray-casting test. A point within 0.01 of any edge counts as inside. Otherwise a horizontal
    ''' segment from the point to beyond the largest X is intersected with every edge, and an odd
    ''' number of crossings means inside. Lists with fewer than three points always report outside.
    ''' The closing edge from the last point to the first is tested after each loop, since the loops
    ''' stop at max − 1.
    ''' </summary>
    Public Shared Function PointInPolygon(ByVal points As System.Collections.Generic.List(Of PointD), _
                                          ByVal point As PointD) As Boolean

        Dim antal As Integer = 0
        Dim max As Integer = points.Count - 1

        Dim i As Integer

        Dim maxX As Double
        Dim tmp As PointD

        If points.Count < 3 Then
            Return False ' Fläche wird als ungültig für die Berechnung betrachtet
        End If
        For i = 0 To max - 1

            If IsPointOfLine(points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, point.X, point.Y) Then
                Return True
            End If
        Next i

        If IsPointOfLine(points(max).X, points(max).Y, points(0).X, points(0).Y, point.X, point.Y) Then
            Return True
        End If

        'finden des höchsten X-Wertes
        maxX = points(0).X
        For i = 1 To points.Count - 1
            If points(i).X > maxX Then
                maxX = points(i).X
            End If
        Next i

        ' The ray ends 10 units past the rightmost vertex, so it spans every edge to the right of
        ' the point. With both CutLines flags set, only crossings lying on both the ray and the
        ' edge count.
        maxX += 10

        ' Obiger höchster X-Wert wird etwas erhöht, um auch bei mehreren
        ' übereinander liegenden Stützpunkten als Punkt ausserhalb der Fläche bewertet zu werden.

        ' Feststellen wieviele gleichlaufende Kanten die Linie von
        ' dem Punkt nach "ausserhalb(rechts)" überqueren
        For i = 0 To max - 1
            ' Edges parallel to the ray give a CutLines divisor of at most 0.0001 and are
            ' never counted. A crossing within 0.001 of an edge's second point is not counted
            ' for that edge, as in the overloads with the margin flag.
            tmp = CutLines(point.X, point.Y, maxX, point.Y, points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, True, True)
            If Not tmp Is Nothing AndAlso Geo.Distance(points(i + 1), tmp) > 0.001 Then
                antal += 1
            End If

        Next i
        tmp = CutLines(point.X, point.Y, maxX, point.Y, points(0).X, points(0).Y, points(max).X, points(max).Y, True, True)
        If Not tmp Is Nothing AndAlso Geo.Distance(points(max), tmp) > 0.001 Then
            antal += 1
        End If

        ' Stellt fest ob es eine "Gerade" oder "Ungerade" Anzahl gab.
        ' Ungerade=Innerhalb / Gerade=Ausserhalb.
        If System.Math.Abs(Int(antal / 2) - antal / 2) > 0.000001 And antal > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Forwards with inclusiveMargin True, so a point on an edge counts as inside.
    ''' </summary>
    Public Shared Function PointInPolygon(ByVal points() As PointD, _
                                          ByVal point As PointD) As Boolean
        Return PointInPolygon(points, point, True)
    End Function
    ''' <summary>
    ''' Same ray-casting test for arrays. inclusiveMargin is what a point within 0.01 of an edge
    ''' returns: True counts the boundary as inside, False as outside.
    ''' </summary>
    Public Shared Function PointInPolygon(ByVal points() As PointD, _
                                          ByVal point As PointD, ByVal inclusiveMargin As Boolean) As Boolean

        Dim antal As Integer = 0
        Dim max As Integer = points.Length - 1

        Dim i As Integer

        Dim maxX As Double
        Dim tmp As PointD


        If points.Length < 3 Then
            Return False ' Fläche wird als ungültig für die Berechnung betrachtet
        End If
        For i = 0 To max - 1

            If IsPointOfLine(points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, point.X, point.Y) Then
                Return inclusiveMargin
            End If
        Next i

        If IsPointOfLine(points(max).X, points(max).Y, points(0).X, points(0).Y, point.X, point.Y) Then
            Return inclusiveMargin
        End If

        'finden des höchsten X-Wertes
        maxX = points(0).X
        For i = 1 To points.Length - 1
            If points(i).X > maxX Then
                maxX = points(i).X
            End If
        Next i

        maxX += 10

        ' Obiger höchster X-Wert wird etwas erhöht, um auch bei mehreren
        ' übereinander liegenden Stützpunkten als Punkt ausserhalb der Fläche bewertet zu werden.

        ' Feststellen wieviele gleichlaufende Kanten die Linie von
        ' dem Punkt nach "ausserhalb(rechts)" überqueren
        For i = 0 To max - 1

            tmp = CutLines(point.X, point.Y, maxX, point.Y, points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, True, True)
            If Not tmp Is Nothing AndAlso Geo.Distance(points(i + 1), tmp) > 0.001 Then
                antal += 1
            End If

        Next i

        tmp = CutLines(point.X, point.Y, maxX, point.Y, points(0).X, points(0).Y, points(max).X, points(max).Y, True, True)
        If Not tmp Is Nothing AndAlso Geo.Distance(points(max), tmp) > 0.001 Then
            antal += 1
        End If

        ' Stellt fest ob es eine "Gerade" oder "Ungerade" Anzahl gab.
        ' Ungerade=Innerhalb / Gerade=Ausserhalb.

        If System.Math.Abs(Int(antal / 2) - antal / 2) > 0.000001 And antal > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' List version of the margin overload with identical steps, using Count in place of Length.
    ''' </summary>
    Public Shared Function PointInPolygon(ByVal points As System.Collections.Generic.List(Of PointD), _
                                      ByVal point As PointD, ByVal inclusiveMargin As Boolean) As Boolean

        Dim antal As Integer = 0
        Dim max As Integer = points.Count - 1

        Dim i As Integer

        Dim maxX As Double
        Dim tmp As PointD


        If points.Count < 3 Then
            Return False ' Fläche wird als ungültig für die Berechnung betrachtet
        End If
        For i = 0 To max - 1

            If IsPointOfLine(points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, point.X, point.Y) Then
                Return inclusiveMargin
            End If
        Next i

        If IsPointOfLine(points(max).X, points(max).Y, points(0).X, points(0).Y, point.X, point.Y) Then
            Return inclusiveMargin
        End If

        'finden des höchsten X-Wertes
        maxX = points(0).X
        For i = 1 To points.Count - 1
            If points(i).X > maxX Then
                maxX = points(i).X
            End If
        Next i

        maxX += 10

        ' Obiger höchster X-Wert wird etwas erhöht, um auch bei mehreren
        ' übereinander liegenden Stützpunkten als Punkt ausserhalb der Fläche bewertet zu werden.

        ' Feststellen wieviele gleichlaufende Kanten die Linie von
        ' dem Punkt nach "ausserhalb(rechts)" überqueren
        For i = 0 To max - 1

            tmp = CutLines(point.X, point.Y, maxX, point.Y, points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, True, True)
            If Not tmp Is Nothing AndAlso Geo.Distance(points(i + 1), tmp) > 0.001 Then
                antal += 1
            End If

        Next i

        tmp = CutLines(point.X, point.Y, maxX, point.Y, points(0).X, points(0).Y, points(max).X, points(max).Y, True, True)
        If Not tmp Is Nothing AndAlso Geo.Distance(points(max), tmp) > 0.001 Then
            antal += 1
        End If

        ' Stellt fest ob es eine "Gerade" oder "Ungerade" Anzahl gab.
        ' Ungerade=Innerhalb / Gerade=Ausserhalb.

        If System.Math.Abs(Int(antal / 2) - antal / 2) > 0.000001 And antal > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The PointF version has no margin flag. Points within 0.01 of an edge always count as
    ''' inside, and a ray through a vertex is counted once, as in the PointD overloads.
    ''' </summary>
    Public Shared Function PointInPolygon(ByVal points() As System.Drawing.PointF, _
                                          ByVal point As System.Drawing.PointF) As Boolean
        ' The PointF coordinates are passed into the Double parameters of IsPointOfLine and
        ' CutLines. CutLines returns a PointD, so the end-vertex distance is measured with the
        ' four-coordinate Distance overload.
        Dim antal As Integer = 0
        Dim max As Integer = points.Length - 1
        Dim i As Integer
        Dim maxX As Double
        Dim tmp As PointD

        If points.Length < 3 Then
            Return False ' Fläche wird als ungültig für die Berechnung betrachtet
        End If
        For i = 0 To max - 1

            If IsPointOfLine(points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, point.X, point.Y) Then
                Return True
            End If
        Next i

        If IsPointOfLine(points(max).X, points(max).Y, points(0).X, points(0).Y, point.X, point.Y) Then
            Return True
        End If

        'finden des höchsten X-Wertes
        maxX = points(0).X
        For i = 1 To points.Length - 1
            If points(i).X > maxX Then
                maxX = points(i).X
            End If
        Next i

        maxX += 10

        ' Obiger höchster X-Wert wird etwas erhöht, um auch bei mehreren
        ' übereinander liegenden Stützpunkten als Punkt ausserhalb der Fläche bewertet zu werden.

        ' Feststellen wieviele gleichlaufende Kanten die Linie von
        ' dem Punkt nach "ausserhalb(rechts)" überqueren
        For i = 0 To max - 1
            tmp = CutLines(point.X, point.Y, maxX, point.Y, points(i).X, points(i).Y, points(i + 1).X, points(i + 1).Y, True, True)
            If Not tmp Is Nothing AndAlso Geo.Distance(points(i + 1).X, points(i + 1).Y, tmp.X, tmp.Y) > 0.001 Then
                antal += 1
            End If

        Next i
        tmp = CutLines(point.X, point.Y, maxX, point.Y, points(0).X, points(0).Y, points(max).X, points(max).Y, True, True)
        If Not tmp Is Nothing AndAlso Geo.Distance(points(max).X, points(max).Y, tmp.X, tmp.Y) > 0.001 Then
            antal += 1
        End If

        ' Stellt fest ob es eine "Gerade" oder "Ungerade" Anzahl gab.
        ' Ungerade=Innerhalb / Gerade=Ausserhalb.
        Return System.Math.Abs(Int(antal / 2) - antal / 2) > 0.000001
    End Function

    ''' <summary>
    ''' Counts edges crossed by a vertical ray from the test point toward increasing Y. An edge
    ''' counts when testx lies in its half-open range (xmin, xmax] and the edge's line at testx is
    ''' not below testy. An odd count means inside. The half-open range lets a ray through a shared
    ''' vertex count once when the two edges leave it to opposite sides. Example: square
    ''' (0,0),(10,0),(10,10),(0,10) and (5,5): only edge (10,10)-(0,10) qualifies, with y = 10 ≥ 5,
    ''' so c = 1 and the point is inside. Vertical edges have xmin = xmax and never pass the range
    ''' test.
    ''' </summary>
    Public Shared Function PointInPolygon2(ByVal points As PointD(), ByVal point As PointD) As Boolean
        Dim testx As Double = point.X
        Dim testy As Double = point.Y
        Dim i As Integer = 0
        Dim c As Integer = 0
        Dim nvert As Integer

        nvert = points.Length

        For i = 0 To nvert - 1
            Dim xmin As Double
            Dim xmax As Double
            If points(i).X < points((i + 1) Mod nvert).X Then
                xmin = points(i).X
                xmax = points((i + 1) Mod nvert).X
            Else
                xmin = points((i + 1) Mod nvert).X
                xmax = points(i).X
            End If

            ' Edges whose end points both lie below testy cannot be above the point and are
            ' skipped before a slope is computed.
            If testx > xmin AndAlso testx <= xmax AndAlso (testy < points(i).Y OrElse testy <= points((i + 1) Mod nvert).Y) Then
                Dim dx, dy, tk, c2, y As Double

                dx = points((i + 1) Mod nvert).X - points(i).X
                dy = points((i + 1) Mod nvert).Y - points(i).Y

                If System.Math.Abs(dx) < 0.000001F Then
                    tk = Double.MaxValue
                Else
                    tk = dy / dx
                End If

                c2 = points(i).Y - tk * points(i).X

                y = tk * testx + c2

                If testy <= y Then
                    c += 1
                End If
            End If
        Next

        Return ((c Mod 2) = 1)
    End Function

#End Region
#Region "Getter/Setting Punkte"

    ''' <summary>
    ''' Point at distanceOfP1 along the direction from p1 to p2 in 3D, with fraction = distance /
    ''' |p2 − p1|. Values larger than the segment length extrapolate past p2, and negative ones go
    ''' behind p1. Example: p1 = (0,0,0), p2 = (3,4,0) and distance 10 give fraction 2 and (6,8,0).
    ''' Coincident points return Nothing.
    ''' </summary>
    Public Shared Function GetPointOnLineWithDistance(ByVal p1 As PointD, ByVal p2 As PointD, ByVal distanceOfP1 As Double) As PointD
        Dim dist As Double

        dist = Distance(p1, p2)

        If dist <> 0 Then
            Dim fraction As Double = distanceOfP1 / Distance(p1, p2)
            Return New PointD(p1.X + fraction * (p2.X - p1.X), _
                              p1.Y + fraction * (p2.Y - p1.Y), _
                              p1.Z + fraction * (p2.Z - p1.Z))
        Else
            Return Nothing
        End If
    End Function
#End Region
#Region "Flächenberechnung"

    ''' <summary>
    ''' Signed shoelace area over consecutive pairs only. No closing edge from the last point to the
    ''' first is added, so the array has to repeat its first point at the end to give the enclosed
    ''' area, as the List overloads arrange. Counterclockwise order with Y up gives a positive
    ''' value. Example: (0,0),(10,0),(10,10),(0,10),(0,0) give (0 + 100 + 100 + 0) / 2 = 100.
    ''' </summary>
    Public Shared Function GetPolygonArea(ByVal points() As PointD) As Double
        Dim A As Double = 0
        Dim A1 As Double
        Dim i As Integer

        For i = 1 To points.Length - 1
            A1 = points(i - 1).X * points(i).Y - points(i).X * points(i - 1).Y
            A += A1 / 2
        Next i

        Return A
    End Function

    ''' <summary>
    ''' PointF version with the same rule about the repeated closing point.
    ''' </summary>
    Public Shared Function GetPolygonArea(ByVal points() As System.Drawing.PointF) As Double
        Dim A As Double = 0
        Dim A1 As Double
        Dim i As Integer

        For i = 1 To points.Length - 1
            A1 = points(i - 1).X * points(i).Y - points(i).X * points(i - 1).Y
            A += A1 / 2
        Next i

        Return A
    End Function
#End Region
#Region "Pointenliste"

    ''' <summary>
    ''' Builds four corners around the segment p1-p2. Both ends are first moved toward each other by
    ''' startEndDistance, or apart if it is negative. They are then shifted to both sides along
    ''' v1.Normal times upDownDistance. The points come back in ring order start+offset, end+offset,
    ''' end−offset, start−offset, outlining a band around the line. Coincident p1 and p2 make
    ''' GetPointOnLineWithDistance return Nothing before the vectors are built.
    ''' </summary>
    Public Shared Function GetPointsLineAround(ByVal p1 As PointD, ByVal p2 As PointD, ByVal startEndDistance As Double, ByVal upDownDistance As Double) As System.Collections.Generic.List(Of PointD)
        Dim s1 As PointD
        Dim e1 As PointD

        Dim ret As New System.Collections.Generic.List(Of PointD)

        s1 = GetPointOnLineWithDistance(p1, p2, startEndDistance)
        e1 = GetPointOnLineWithDistance(p2, p1, startEndDistance)

        Dim pSub As Vector2D = New Vector2D(s1)
        Dim pSub1 As Vector2D = New Vector2D(e1)

        Dim v1 As Vector2D
        Dim v2 As Vector2D
        Dim v3 As Vector2D
        Dim v4 As Vector2D

        v1 = pSub1 - pSub
        v2 = v1.Normal
        v2 *= upDownDistance

        v3 = pSub + v2
        v4 = pSub1 + v2
        Dim v5 = pSub1 + v2 * -1
        Dim v6 = pSub + v2 * -1

        ret.Add(New PointD(v3.X, v3.Y))
        ret.Add(New PointD(v4.X, v4.Y))
        ret.Add(New PointD(v5.X, v5.Y))
        ret.Add(New PointD(v6.X, v6.Y))

        Return ret
    End Function
#End Region
#Region "Abstand eines Punktes von einer Linie"

    ''' <summary>
    ''' Finds the nearest point on the 3D segment LP1-LP2 to P0 and its distance. r is the
    ''' projection of P0 − LP1 on the segment direction, in length units. Below 0 the nearest point
    ''' is LP1, beyond the length l it is LP2, and otherwise it is the foot of the perpendicular.
    ''' Only the fields of Margin_Point are written, so it has to exist beforehand.
    ''' </summary>
    Public Shared Function Get_MinL_PointLine(ByVal LP1 As PointD, ByVal LP2 As PointD, ByVal P0 As PointD, ByRef Margin_Point As PointD) As Double

        '======================================================================
        ' 
        ' Funktion ermittelt den minimalen Abstand von Punkt0 auf
        ' eine Strecke bestimmt aus den beiden Punkten LP1 und LP2.
        '                    LP1, LP2: Linienbeschreibende Punkte
        '                    P0: Punkt, dessen Abstand zur Linie ermittelt werden
        ' soll
        '                    Margin_Point: Return-Parameter, der den nächsten Linienpunkt zu P0 enthält
        '               Get_MinL_PointLine: Return-Wert, der den Abstand enthält
        '======================================================================
        On Error Resume Next
        ' On Error Resume Next is active, so a failing statement is skipped silently. With
        ' Margin_Point set to Nothing, the field writes fail that way and only the distance is
        ' returned.
        Dim l, r, s As Double
        l = System.Math.Sqrt(((LP2.X - LP1.X) ^ 2) + ((LP2.Y - LP1.Y) ^ 2) + ((LP2.Z - LP1.Z) ^ 2))
        ' A segment shorter than 0.0001 exits with the default return value 0 and leaves
        ' Margin_Point unchanged.
        If l < 0.0001 Then
            Exit Function
        End If
        r = ((LP2.X - LP1.X) * (P0.X - LP1.X) + (LP2.Y - LP1.Y) * (P0.Y - LP1.Y) + (LP2.Z - LP1.Z) * (P0.Z - LP1.Z)) / l
        Select Case r
            Case Is < 0
                Get_MinL_PointLine = System.Math.Sqrt((P0.X - LP1.X) ^ 2 + (P0.Y - LP1.Y) ^ 2 + (P0.Z - LP1.Z) ^ 2)
                Margin_Point.X = LP1.X
                Margin_Point.Y = LP1.Y
                Margin_Point.Z = LP1.Z
            Case Is > l
                Get_MinL_PointLine = System.Math.Sqrt((P0.X - LP2.X) ^ 2 + (P0.Y - LP2.Y) ^ 2 + (P0.Z - LP2.Z) ^ 2)
                Margin_Point.X = LP2.X
                Margin_Point.Y = LP2.Y
                Margin_Point.Z = LP2.Z
            Case Else
                ' s is the squared perpendicular distance: the squared distance to LP1 minus r².
                ' Rounding can make it slightly negative, which is reported as 0.
                s = (P0.X - LP1.X) ^ 2 + (P0.Y - LP1.Y) ^ 2 + (P0.Z - LP1.Z) ^ 2 - r ^ 2
                If s >= 0 Then 'Fehler kann auftreten
                    Get_MinL_PointLine = System.Math.Sqrt(s)
                Else
                    Get_MinL_PointLine = 0
                End If

                ' s is reused as the fraction r / l of the segment. Example: LP1 = (0,0,0),
                ' LP2 = (10,0,0), P0 = (4,3,0) give l = 10, r = 4, a distance of √(25 - 16) =
                ' 3, a fraction of 0.4 and the nearest point (4,0,0).
                s = System.Math.Sqrt(r ^ 2 / ((LP2.X - LP1.X) ^ 2 + (LP2.Y - LP1.Y) ^ 2 + (LP2.Z - LP1.Z) ^ 2))
                Margin_Point.X = (LP2.X - LP1.X) * s + LP1.X
                Margin_Point.Y = (LP2.Y - LP1.Y) * s + LP1.Y
                Margin_Point.Z = (LP2.Z - LP1.Z) * s + LP1.Z
        End Select

    End Function
#End Region
#Region "Punkt auf Fläche ?"

    ''' <summary>
    ''' Winding-angle test. A point within 0.00001 of an edge counts as inside; the closing edge is
    ''' included through Mod. Otherwise the signed angles seen from the point between consecutive
    ''' vertices are summed. Around an enclosed point they total about ±2π, around an outside point
    ''' about 0, so any sum beyond 1e−12 counts as inside. Example: a square around the point gives
    ''' four angles of ±π/2. An empty list throws when points(−1) is read.
    ''' </summary>
    Public Shared Function PunktInnerhalbPolygon(ByVal points As System.Collections.Generic.List(Of PointD), _
                                                  ByVal point As PointD) As Boolean

        Dim tol As Double = 0.000000000001
        Dim angle As Double
        Dim i As Integer

        For i = 0 To points.Count - 1
            If IsPointOfLine(points(i).X, points(i).Y, points((i + 1) Mod points.Count).X, points((i + 1) Mod points.Count).Y, point.X, point.Y, 0.00001) Then
                Return True
            End If
        Next

        ' The pair from the last vertex to the first seeds the sum; the loop adds the remaining
        ' pairs.
        angle = GetAngle(points(points.Count - 1).X, points(points.Count - 1).Y, point.X, point.Y, points(0).X, points(0).Y)

        For i = 0 To points.Count - 2
            angle += GetAngle(points(i).X, points(i).Y, point.X, point.Y, points(i + 1).X, points(i + 1).Y)
        Next

        Return System.Math.Abs(angle) > tol
    End Function
    ''' <summary>
    ''' PointF version with the same tolerances and the same empty-list behaviour.
    ''' </summary>
    Public Shared Function PunktInnerhalbPolygon(ByVal points As System.Collections.Generic.List(Of System.Drawing.PointF), _
                                                  ByVal point As System.Drawing.PointF) As Boolean

        Dim tol As Double = 0.000000000001
        Dim angle As Double
        Dim i As Integer

        For i = 0 To points.Count - 1
            If IsPointOfLine(points(i).X, points(i).Y, points((i + 1) Mod points.Count).X, points((i + 1) Mod points.Count).Y, point.X, point.Y, 0.00001) Then
                Return True
            End If
        Next

        angle = GetAngle(points(points.Count - 1).X, points(points.Count - 1).Y, point.X, point.Y, points(0).X, points(0).Y)

        For i = 0 To points.Count - 2
            angle += GetAngle(points(i).X, points(i).Y, point.X, point.Y, points(i + 1).X, points(i + 1).Y)
        Next

        Return System.Math.Abs(angle) > tol
    End Function

    ''' <summary>
    ''' Signed angle at B from BA to BC in radians, from Atan2(cross, dot), in the range −π..π; the
    ''' sign gives the turning direction.
    ''' </summary>
    Private Shared Function GetAngle(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        ' Berechnet den Winkel zwischen den Punkten A,B,C
        Dim Skalar As Double
        Dim Kreuz As Double
        Skalar = Skalarprodukt(Ax, Ay, Bx, By, Cx, Cy)
        Kreuz = KreuzProduktLaenge(Ax, Ay, Bx, By, Cx, Cy)
        Return System.Math.Atan2(Kreuz, Skalar)
    End Function

    Private Shared Function Skalarprodukt(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        ' Liefert das Skalarprodukt von 2 Vektoren BA und BC. Dabei wird
        ' => Skalarprodukt = BA * BC
        '  =          |BA|*|BC|*cos(Alpha)
        Dim BAx As Double = 0
        Dim BAy As Double = 0
        Dim BCx As Double = 0
        Dim BCy As Double = 0
        BAx = Ax - Bx
        BAy = Ay - By
        BCx = Cx - Bx
        BCy = Cy - By
        Return BAx * BCx + BAy * BCy
    End Function
    ''' <summary>
    ''' Returns the signed Z component of BA × BC rather than an absolute length; GetAngle needs
    ''' that sign for the orientation.
    ''' </summary>
    Private Shared Function KreuzProduktLaenge(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        ' Liefert die Laenge des Kreuzprodukts von 2 Vektoren BA und BC.
        Dim BAx As Double
        Dim BAy As Double
        Dim BCx As Double
        Dim BCy As Double
        BAx = Ax - Bx
        BAy = Ay - By
        BCx = Cx - Bx
        BCy = Cy - By
        ' die eigentliche Berechnung
        Return BAx * BCy - BAy * BCx
    End Function
#End Region
#Region "Flächeninteraktion"

    ''' <summary>
    ''' Axis-aligned bounding box of the polygon as a RectangleF, or no value for a null or empty
    ''' list; the coordinates are narrowed to Single. Width and height are zero when all points
    ''' coincide.
    ''' </summary>
    Public Shared Function PolygonBounds(ByVal polygon As System.Collections.Generic.List(Of PointD)) As System.Nullable(Of System.Drawing.RectangleF)
        If polygon Is Nothing OrElse polygon.Count = 0 Then
            Return Nothing
        End If

        Dim p1 As New System.Drawing.PointF
        Dim p2 As New System.Drawing.PointF

        p1.X = polygon(0).X
        p1.Y = polygon(0).Y

        p2.X = polygon(0).X
        p2.Y = polygon(0).Y

        For i As Integer = 1 To polygon.Count - 1
            p1.X = System.Math.Min(p1.X, polygon(i).X)
            p2.X = System.Math.Max(p2.X, polygon(i).X)
            p1.Y = System.Math.Min(p1.Y, polygon(i).Y)
            p2.Y = System.Math.Max(p2.Y, polygon(i).Y)
        Next

        Dim r As New System.Drawing.RectangleF

        r.X = p1.X
        r.Y = p1.Y

        r.Width = p2.X - p1.X
        r.Height = p2.Y - p1.Y

        Return r
    End Function
    ''' <summary>
    ''' Uses a default tolerance of 0.001 for both overloads.
    ''' </summary>
    Public Shared Sub PolygonClearIdenticalPoints(ByVal polygon As System.Collections.Generic.List(Of PointD))
        PolygonClearIdenticalPoints(polygon, 0.001)
    End Sub
    Public Shared Sub PolygonClearIdenticalPoints(ByVal polygon As System.Collections.Generic.List(Of System.Drawing.PointF))
        PolygonClearIdenticalPoints(polygon, 0.001)
    End Sub
    ''' <summary>
    ''' Removes every point closer than eps to an earlier point, keeping the first occurrence. The
    ''' scan runs from the end, so removals do not shift indices still to be visited. All earlier
    ''' points are compared, not just neighbours, so a closing point equal to the first one is
    ''' removed too. Example: [A, B, A'] with A' 0.0005 from A leaves [A, B].
    ''' </summary>
    Public Shared Sub PolygonClearIdenticalPoints(ByVal polygon As System.Collections.Generic.List(Of PointD), ByVal eps As Double)
        For i As Integer = polygon.Count - 1 To 0 Step -1
            For j As Integer = 0 To i - 1
                If Distance(polygon(i), polygon(j)) < eps Then
                    polygon.RemoveAt(i)
                    Exit For
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' PointF version with the same rule.
    ''' </summary>
    Public Shared Sub PolygonClearIdenticalPoints(ByVal polygon As System.Collections.Generic.List(Of System.Drawing.PointF), ByVal eps As Double)
        For i As Integer = polygon.Count - 1 To 0 Step -1
            For j As Integer = 0 To i - 1
                If Distance(polygon(i), polygon(j)) < eps Then
                    polygon.RemoveAt(i)
                    Exit For
                End If
            Next

        Next
    End Sub
#End Region
#Region "Flächenberechnung"

    ''' <summary>
    ''' Copies the list into an array one element longer and repeats the first point at the end,
    ''' closing the ring for the array shoelace. An empty list throws when polygon(0) is read.
    ''' </summary>
    Public Shared Function GetPolygonArea(ByVal polygon As System.Collections.Generic.List(Of PointD)) As Double
        Dim points(polygon.Count) As PointD
        For i As Integer = 0 To polygon.Count - 1
            points(i) = polygon(i)
        Next
        points(points.Length - 1) = polygon(0)
        Return GetPolygonArea(points)
    End Function
    ''' <summary>
    ''' PointF version with the same closing step and empty-list behaviour.
    ''' </summary>
    Public Shared Function GetPolygonArea(ByVal polygon As System.Collections.Generic.List(Of System.Drawing.PointF)) As Double
        Dim points(polygon.Count) As System.Drawing.PointF
        For i As Integer = 0 To polygon.Count - 1
            points(i) = polygon(i)
        Next
        points(points.Length - 1) = polygon(0)
        Return GetPolygonArea(points)
    End Function
    ''' <summary>
    ''' Copies both PointF lists into new PointD lists and delegates; the input lists are not
    ''' modified.
    ''' </summary>
    Public Shared Function PolygonInterpenetration(ByVal poly1 As System.Collections.Generic.List(Of System.Drawing.PointF), ByVal poly2 As System.Collections.Generic.List(Of System.Drawing.PointF)) As Boolean
        Dim p1 As New System.Collections.Generic.List(Of PointD)

        For Each pi As System.Drawing.PointF In poly1
            p1.Add(New PointD(pi.X, pi.Y))
        Next
        Dim p2 As New System.Collections.Generic.List(Of PointD)
        For Each pi As System.Drawing.PointF In poly2
            p2.Add(New PointD(pi.X, pi.Y))
        Next

        Return PolygonInterpenetration(p1, p2)
    End Function
    ''' <summary>
    ''' Reports whether any edge of poly1 crosses or touches any edge of poly2; both polygons are
    ''' closed through Mod. A quick reject treats each bounding box as a circle with half its
    ''' diagonal as radius: centres farther apart than the sum of the radii cannot meet. Only edge
    ''' crossings count, so a polygon lying wholly inside the other with no edge contact returns
    ''' False. Empty input returns False.
    ''' </summary>
    Public Shared Function PolygonInterpenetration(ByVal poly1 As System.Collections.Generic.List(Of PointD), ByVal poly2 As System.Collections.Generic.List(Of PointD)) As Boolean
        Dim r1 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly1)
        Dim r2 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly2)
        If Not r1.HasValue Or Not r2.HasValue Then
            Return False
        End If

        'Erste Korrektur, ob die Flächen angeordnet sind
        Dim d As Double = Distance(New PointD(r1.Value.X + r1.Value.Width / 2, r1.Value.Y + r1.Value.Height / 2), New PointD(r2.Value.X + r2.Value.Width / 2, r2.Value.Y + r2.Value.Height / 2))
        If d > (System.Math.Sqrt(r1.Value.Width ^ 2 + r1.Value.Height ^ 2) + System.Math.Sqrt(r2.Value.Width ^ 2 + r2.Value.Height ^ 2)) / 2 Then
            Return False
        End If


        'tiefere Korrektur, ob sich die Flächen berühren:
        Dim checkPoly1 As New System.Collections.Generic.List(Of PointD)

        For i As Integer = 0 To poly1.Count - 1
            Dim p1Start As PointD = poly1(i)
            Dim p1End As PointD = poly1((i + 1) Mod (poly1.Count))

            For j As Integer = 0 To poly2.Count - 1
                Dim p2Start As PointD = poly2(j)
                Dim p2End As PointD = poly2((j + 1) Mod (poly2.Count))

                Dim cp As PointD = CutLines(p1Start, p1End, p2Start, p2End, True, True)
                If Not cp Is Nothing Then
                    'Es gibt einen Schnittpunkt
                    Return True
                End If
            Next
        Next

        Return False
    End Function
    ''' <summary>
    ''' Compares bounding boxes only. It returns the list whose box lies strictly inside the other's
    ''' box, checking poly2 first, and Nothing otherwise. Vertices are not tested, and boxes sharing
    ''' a border count as not contained.
    ''' </summary>
    Public Shared Function PolygonInPolygon(ByVal poly1 As System.Collections.Generic.List(Of PointD), ByVal poly2 As System.Collections.Generic.List(Of PointD)) As System.Collections.Generic.List(Of PointD)
        Dim r1 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly1)
        Dim r2 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly2)
        If Not r1.HasValue Or Not r2.HasValue Then
            Return Nothing
        End If

        'Erste Korrektur, ob die Flächen angeordnet sind
        If r1.Value.X < r2.Value.X And r1.Value.Y < r2.Value.Y And r1.Value.X + r1.Value.Width > r2.Value.X + r2.Value.Width And r1.Value.Y + r1.Value.Height > r2.Value.Y + r2.Value.Height Then
            'Fläche 2 ist innerhalb:
            Return poly2

        ElseIf r2.Value.X < r1.Value.X And r2.Value.Y < r1.Value.Y And r2.Value.X + r2.Value.Width > r1.Value.X + r1.Value.Width And r2.Value.Y + r2.Value.Height > r1.Value.Y + r1.Value.Height Then
            Return poly1
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Cut mode: PolygonUnited with add set to False.
    ''' </summary>
    Public Shared Function PolygonUnitedSub(ByVal poly1 As System.Collections.Generic.List(Of PointD), ByVal poly2 As System.Collections.Generic.List(Of PointD)) As System.Collections.Generic.List(Of PointD)
        Return PolygonUnited(poly1, poly2, False)
    End Function
    ''' <summary>
    ''' Union mode: PolygonUnited with add set to True.
    ''' </summary>
    Public Shared Function PolygonUnited(ByVal poly1 As System.Collections.Generic.List(Of PointD), ByVal poly2 As System.Collections.Generic.List(Of PointD)) As System.Collections.Generic.List(Of PointD)
        Return PolygonUnited(poly1, poly2, True)
    End Function
    ''' <summary>
    ''' Reverses the list in place. It repeatedly inserts the last element at iStart and removes its
    ''' old copy at iEnd + 1. Example: [a,b,c] becomes [c,a,b], then [c,b,a], and the third step
    ''' leaves [c,b,a].
    ''' </summary>
    Public Shared Sub PointListReversing(ByVal points As System.Collections.Generic.List(Of PointD))
        Dim iStart As Integer = 0
        Dim iEnd As Integer = points.Count - 1
        For i As Integer = 0 To points.Count - 1
            points.Insert(iStart, points(iEnd))
            points.RemoveAt(iEnd + 1)

            iStart += 1
        Next
    End Sub
    ''' <summary>
    ''' Merges (add True) or cuts (add False) two polygons by walking along their crossing points.
    ''' It rejects by bounding circles and returns a cleaned copy of the outer polygon when one lies
    ''' inside the other. It then orients poly2 by signed area, gathers all edge crossings, splices
    ''' them into both polygons, prunes crossings that add nothing and traces from crossing to
    ''' crossing. poly1 and poly2 are changed in place: they gain the crossings, and poly2 may be
    ''' reversed. Nothing means no shared area was found.
    ''' </summary>
    Private Shared Function PolygonUnited(ByVal poly1 As System.Collections.Generic.List(Of PointD), ByVal poly2 As System.Collections.Generic.List(Of PointD), ByVal add As Boolean) As System.Collections.Generic.List(Of PointD)
        'Erste Korrektur, ob die Flächen angeordnet sind
        Dim r1 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly1)
        Dim r2 As System.Nullable(Of System.Drawing.RectangleF) = PolygonBounds(poly2)
        If Not r1.HasValue Or Not r2.HasValue Then
            Return Nothing
        End If
        Dim check As System.Collections.Generic.List(Of PointD) = Nothing

        'Erste Korrektur, ob die Flächen angeordnet sind
        Dim d As Double = Distance(New PointD(r1.Value.X + r1.Value.Width / 2, r1.Value.Y + r1.Value.Height / 2), New PointD(r2.Value.X + r2.Value.Width / 2, r2.Value.Y + r2.Value.Height / 2))
        If d > (System.Math.Sqrt(r1.Value.Width ^ 2 + r1.Value.Height ^ 2) + System.Math.Sqrt(r2.Value.Width ^ 2 + r2.Value.Height ^ 2)) / 2 Then
            'Keine gemeinsame Fläche möglich:
            Return Nothing

        End If



        ' Containment needs both a box test, with shared borders allowed, and a winding test on
        ' every vertex of the inner polygon. Only then is a deduplicated copy of the outer polygon
        ' returned, in both union and cut mode.
        If r1.Value.X <= r2.Value.X And r1.Value.Y <= r2.Value.Y And r1.Value.X + r1.Value.Width >= r2.Value.X + r2.Value.Width And r1.Value.Y + r1.Value.Height >= r2.Value.Y + r2.Value.Height Then
            'Fläche 2 ist innerhalb:

            'erneute Überprüfung für alle Punkte:
            Dim inside As Boolean = True
            For i As Integer = 0 To poly2.Count - 1
                If Not PunktInnerhalbPolygon(poly1, poly2(i)) Then
                    inside = False
                    Exit For
                End If
            Next
            If inside Then
                check = New System.Collections.Generic.List(Of PointD)
                For i As Integer = 0 To poly1.Count - 1
                    check.Add(poly1(i))
                Next
                PolygonClearIdenticalPoints(check)
                Return check
            End If
        End If

        If r2.Value.X <= r1.Value.X And r2.Value.Y <= r1.Value.Y And r2.Value.X + r2.Value.Width >= r1.Value.X + r1.Value.Width And r2.Value.Y + r2.Value.Height >= r1.Value.Y + r1.Value.Height Then
            'Fläche 1 ist innerhalb:


            'erneute Überprüfung für alle Punkte:
            Dim inside As Boolean = True
            For i As Integer = 0 To poly1.Count - 1
                If Not PunktInnerhalbPolygon(poly2, poly1(i)) Then
                    inside = False
                    Exit For
                End If
            Next
            If inside Then
                check = New System.Collections.Generic.List(Of PointD)
                For i As Integer = 0 To poly2.Count - 1
                    check.Add(poly2(i))
                Next
                PolygonClearIdenticalPoints(check)
                Return check
            End If

        End If

        ' Signed areas come from the closing List overload, and their signs encode orientation.
        ' When both are non-zero, poly2 is reversed if union meets differing signs or cut meets
        ' equal signs; And binds tighter than Or here. A zero area skips the adjustment.
        Dim a1 As Double = GetPolygonArea(poly1)
        Dim a2 As Double = GetPolygonArea(poly2)

        If Not System.Math.Sign(a1) = 0 And Not System.Math.Sign(a2) = 0 Then
            If add And Not System.Math.Sign(a1) = System.Math.Sign(a2) Or Not add And System.Math.Sign(a1) = System.Math.Sign(a2) Then
                'Punkte von Poly2 drehen
                PointListReversing(poly2)
                a2 = GetPolygonArea(poly2)
            End If
        End If


        ' Collects every pairwise segment crossing with both flags set. A crossing at a shared
        ' vertex shows up for several edge pairs and is merged by PolygonClearIdenticalPoints
        ' within 0.001.
        Dim cutPoints As New System.Collections.Generic.List(Of PointD)

        For i As Integer = 0 To poly1.Count - 1
            Dim p1Start As PointD = poly1(i)
            Dim p1End As PointD = poly1((i + 1) Mod (poly1.Count))

            For j As Integer = 0 To poly2.Count - 1
                Dim p2Start As PointD = poly2(j)
                Dim p2End As PointD = poly2((j + 1) Mod (poly2.Count))

                Dim cp As PointD = CutLines(p1Start, p1End, p2Start, p2End, True, True)
                If Not cp Is Nothing Then
                    cutPoints.Add(cp)

                End If
            Next
        Next

        PolygonClearIdenticalPoints(cutPoints)
        If cutPoints.Count = 0 Then
            'Keine gemeinsame Fläche möglich:
            Return Nothing
        End If


        ' Working copy of the crossings; each entry is removed once it has been spliced into the
        ' polygon.
        Dim cutPointsSort As System.Collections.Generic.List(Of PointD) = New System.Collections.Generic.List(Of PointD)


        For i As Integer = 0 To cutPoints.Count - 1
            cutPointsSort.Add(cutPoints(i))
        Next


        Dim i1 As Integer
        Dim i2 As Integer
        Dim cutPoint As PointD
        ' Splices each crossing into poly1. The edges are scanned from the start, and the first
        ' crossing found on an edge within 0.0001 is inserted after that edge's first point. An
        ' end vertex within 0.0001 of it is removed, so the crossing object replaces it. The scan
        ' then restarts at edge 0 (i1 = −1 plus the increment) because insertion shifts indices.
        ' The same PointD objects go into poly1, poly2 and cutPoints, so later IndexOf lookups
        ' find a crossing in each list.
        i1 = 0
        Do
            Dim p11 As PointD = poly1(i1)
            Dim p12 As PointD = poly1((i1 + 1) Mod (poly1.Count))

            i2 = 0
            ' The outer loop's exit condition guarantees that the working list is non-empty here.
            cutPoint = cutPointsSort(i2)
            Do
                If Geo.IsPointOfLine(p11.X, p11.Y, p12.X, p12.Y, cutPoint.X, cutPoint.Y, 0.0001) Then
                    'Schnittpunkt in die Poly-Linie 1 einfügen->
                    Dim index As Integer = (i1 + 1) Mod (poly1.Count)
                    poly1.Insert(index, cutPoint)

                    cutPointsSort.Remove(cutPoint)

                    If Geo.Distance(cutPoint, p11) < 0.0001 Then
                        poly1.Remove(p11)
                    End If
                    If Geo.Distance(cutPoint, p12) < 0.0001 Then
                        poly1.Remove(p12)
                    End If
                    i1 = -1

                    Exit Do
                End If
                i2 += 1
                If cutPointsSort.Count > i2 Then
                    cutPoint = cutPointsSort(i2)
                End If
            Loop Until i2 > cutPointsSort.Count - 1 Or cutPointsSort.Count = 0

            i1 += 1
        Loop Until i1 > poly1.Count - 1 Or cutPointsSort.Count = 0

        ' Refills the working copy so the same splicing can run on poly2.
        cutPointsSort.Clear()
        For i As Integer = 0 To cutPoints.Count - 1
            cutPointsSort.Add(cutPoints(i))
        Next

        ' Same splicing for poly2.
        i1 = 0
        Do
            Dim p11 As PointD = poly2(i1)
            Dim p12 As PointD = poly2((i1 + 1) Mod (poly2.Count))

            i2 = 0
            cutPoint = cutPointsSort(i2)
            Do
                If Geo.IsPointOfLine(p11.X, p11.Y, p12.X, p12.Y, cutPoint.X, cutPoint.Y, 0.0001) Then
                    'Schnittpunkt in die Poly-Linie 2 einfügen->
                    Dim index As Integer = (i1 + 1) Mod (poly2.Count)
                    poly2.Insert(index, cutPoint)


                    cutPointsSort.Remove(cutPoint)

                    If Geo.Distance(cutPoint, p11) < 0.0001 Then
                        poly2.Remove(p11)
                    End If
                    If Geo.Distance(cutPoint, p12) < 0.0001 Then
                        poly2.Remove(p12)
                    End If
                    i1 = -1

                    Exit Do
                End If
                i2 += 1
                If cutPointsSort.Count > i2 Then
                    cutPoint = cutPointsSort(i2)
                End If
            Loop Until i2 > cutPointsSort.Count - 1 Or cutPointsSort.Count = 0

            i1 += 1
        Loop Until i1 > poly2.Count - 1 Or cutPointsSort.Count = 0

        'Prüfen ob diese Punkte im oder Gegen den Schnitt laufen-> umdrehen..-

        Dim unchangedArea As Double = GetPolygonArea(cutPoints)


        ' The crossings, taken in discovery order as a ring, are reversed when their signed area
        ' has the same sign as poly1's, so they run against poly1's orientation. With one or two
        ' crossings the area is 0 and the order stays as it is.
        If Not System.Math.Sign(unchangedArea) = 0 AndAlso System.Math.Sign(unchangedArea) = System.Math.Sign(a1) Then
            'Schnittpunkte drehen
            PointListReversing(cutPoints)

        End If

        'Prüfen ob sich die schnittpunkte überlaufen..
        'wenn ja, dann den Pseudo-Punkt löschen:
        'Das nächste Problem, suche der Polygonstückes, das Innerhalb liegt-

        Dim nextIndexPoly1, nextIndexPoly2 As Integer

        Dim indexInPoly1, indexInPoly2 As Integer


        Dim prevPoint As PointD
        Dim aktPoint As PointD
        Dim nextPoint As PointD

        ' Pruning pass over the crossing ring. For each crossing aktPoint with neighbours
        ' prevPoint and nextPoint, it examines the poly1 stretch from prevPoint to nextPoint and
        ' the poly2 stretch from nextPoint to prevPoint, unwrapping indices by adding Count.
        ' aktPoint is kept when a stretch is a single step or holds a vertex outside the other
        ' polygon. If both stretches lie wholly inside, aktPoint is removed; loopcheck is then not
        ' advanced, so the following crossing moves into this slot.
        Dim loopcheck As Integer = 0
        Do

            prevPoint = cutPoints((loopcheck + cutPoints.Count - 1) Mod cutPoints.Count)
            aktPoint = cutPoints(loopcheck)
            nextPoint = cutPoints((loopcheck + 1) Mod cutPoints.Count)

            ' prevPoint and nextPoint are the same object once at most two crossings remain, and
            ' pruning stops there.
            If (prevPoint Is nextPoint) Then

                Exit Do
            End If

            indexInPoly1 = poly1.IndexOf(prevPoint)
            indexInPoly2 = poly2.IndexOf(nextPoint)

            nextIndexPoly1 = poly1.IndexOf(nextPoint)
            nextIndexPoly2 = poly2.IndexOf(prevPoint)

            If nextIndexPoly1 < indexInPoly1 Then
                nextIndexPoly1 += poly1.Count
            End If
            If nextIndexPoly2 < indexInPoly2 Then
                nextIndexPoly2 += poly2.Count
            End If

            If System.Math.Abs(indexInPoly1 - nextIndexPoly1) = 1 Then
                'sind ja so alles schon "feste Schnitt-linien"
                loopcheck += 1
            Else
                'Testen ob es schon schnittpunkte nach außen geben kann:

                For calc1 As Integer = indexInPoly1 + 1 To (nextIndexPoly1 - 1)
                    If Not Geo.PunktInnerhalbPolygon(poly2, poly1(calc1 Mod (poly1.Count))) Then
                        'Es gibt nachher einen Schnittpunkt
                        loopcheck += 1

                        GoTo nextRound
                    End If

                Next

                If System.Math.Abs(indexInPoly2 - nextIndexPoly2) = 1 Then
                    'sind ja so alles schon "feste Schnitt-linien"
                    loopcheck += 1
                Else
                    'Testen ob es schon schnittpunkte nach außen geben kann:

                    For calc2 As Integer = indexInPoly2 + 1 To (nextIndexPoly2 - 1)
                        If Not Geo.PunktInnerhalbPolygon(poly1, poly2(calc2 Mod (poly2.Count))) Then
                            'Es gibt nachher einen Schnittpunkt
                            loopcheck += 1

                            GoTo nextRound
                        End If

                    Next
                    'Pseudo-Punkt löschen:
                    cutPoints.Remove(aktPoint)

                End If
            End If

nextRound:
        Loop While loopcheck < cutPoints.Count


        Dim ret As New System.Collections.Generic.List(Of PointD)

        ' Tracing starts at the first remaining crossing and ends when that object is reached
        ' again, compared by reference.
        Dim basePoint = cutPoints(0)

        Do

            ret.Add(basePoint)

            Dim foundPoly1Index As Integer = poly1.IndexOf(basePoint)
            Dim foundPoly2Index As Integer = poly2.IndexOf(basePoint)
            Dim nextPoly1Index As Integer
            Dim nextPoly2Index As Integer

            Dim foundIndex As Integer
            Dim looping As Integer



            ' The next crossing is the first poly1 vertex after the current one that is itself a
            ' crossing. Its indices in poly1 and poly2 are unwrapped past the current ones, so the
            ' stretch between them can run over the end of the list via Mod. With a single
            ' crossing, both stretches cover the whole ring back to the same point.
            If cutPoints.Count > 1 Then
                For loopcheck = 1 To poly1.Count - 1
                    looping = (foundPoly1Index + loopcheck) Mod poly1.Count
                    foundIndex = cutPoints.IndexOf(poly1(looping))
                    If foundIndex > -1 Then
                        basePoint = cutPoints(foundIndex)
                        nextPoly1Index = looping
                        nextPoly2Index = poly2.IndexOf(basePoint)

                        If nextPoly1Index < foundPoly1Index Then
                            nextPoly1Index += poly1.Count
                        End If
                        If nextPoly2Index < foundPoly2Index Then
                            nextPoly2Index += poly2.Count
                        End If

                        Exit For
                    End If
                Next
            Else
                nextPoly1Index = foundPoly1Index + poly1.Count
                nextPoly2Index = foundPoly2Index + poly2.Count

            End If


            ' Union: the poly1 stretch is taken when it is non-empty and starts outside poly2;
            ' otherwise the poly2 stretch is taken when it starts outside poly1. With a single
            ' crossing, all other vertices of poly1 and then of poly2 are appended.
            If add Then
                If cutPoints.Count > 1 Then

                    If nextPoly1Index - foundPoly1Index > 1 AndAlso Not PunktInnerhalbPolygon(poly2, poly1((foundPoly1Index + 1) Mod poly1.Count)) Then
                        For i As Integer = foundPoly1Index + 1 To nextPoly1Index - 1

                            ret.Add(poly1(i Mod poly1.Count))

                        Next
                    ElseIf nextPoly2Index - foundPoly2Index > 1 AndAlso Not PunktInnerhalbPolygon(poly1, poly2((foundPoly2Index + 1) Mod poly2.Count)) Then
                        For i As Integer = foundPoly2Index + 1 To nextPoly2Index - 1

                            ret.Add(poly2(i Mod poly2.Count))

                        Next
                    End If

                Else
                    For i As Integer = foundPoly1Index + 1 To nextPoly1Index - 1

                        ret.Add(poly1(i Mod poly1.Count))

                    Next
                    For i As Integer = foundPoly2Index + 1 To nextPoly2Index - 1

                        ret.Add(poly2(i Mod poly2.Count))

                    Next
                End If

            Else

                ' Cut: the poly1 stretch is kept when it starts outside poly2; otherwise the poly2
                ' stretch is kept when it starts inside poly1, using poly2's orientation as set by
                ' the earlier reversal.
                If nextPoly1Index - foundPoly1Index > 1 AndAlso Not PunktInnerhalbPolygon(poly2, poly1((foundPoly1Index + 1) Mod poly1.Count)) Then
                    For i As Integer = foundPoly1Index + 1 To nextPoly1Index - 1

                        ret.Add(poly1(i Mod poly1.Count))

                    Next
                ElseIf nextPoly2Index - foundPoly2Index > 1 AndAlso PunktInnerhalbPolygon(poly1, poly2((foundPoly2Index + 1) Mod poly2.Count)) Then
                    For i As Integer = foundPoly2Index + 1 To nextPoly2Index - 1

                        ret.Add(poly2(i Mod poly2.Count))

                    Next
                End If


            End If


        Loop While Not basePoint Is cutPoints(0)


        ' Drops points within 0.001 of an earlier point, keeping the first occurrence.
        PolygonClearIdenticalPoints(ret)
        Return ret


    End Function

#End Region
#Region "Tangente von Punkt zu Kreis berechnen"

    ''' <summary>
    ''' Finds the points where tangents from p0 touch the circle around m with radius r. They lie on
    ''' the polar line a·(x − xm) + b·(y − ym) = r², with (a,b) = p0 − m, which is intersected with
    ''' the circle. A p0 inside or on the circle returns False with both outputs Nothing. Only X and
    ''' Y are used.
    ''' </summary>
    Public Shared Function TangentToCircle(ByVal p0 As PointD, ByVal m As PointD, ByVal r As Double, ByRef b1 As PointD, ByRef b2 As PointD) As Boolean
        b1 = Nothing
        b2 = Nothing
        If Distance(p0, m) <= r Then Return False
        Dim xP0 As Double = p0.X
        Dim yP0 As Double = p0.Y
        Dim xm As Double = m.X
        Dim ym As Double = m.Y
        Dim rSquare As Double = r ^ 2
        Dim a As Double = xP0 - xm
        Dim b As Double = yP0 - ym

        ' For b ≠ 0 the polar line is written as y = m1·x + c1 and substituted into the circle.
        ' Dividing by 1 + m1² gives x² + p1·x + q1 = 0.
        If b <> 0 Then


            ' Berechnung der Normalform von der Geraden durch xP0 und yP0

            Dim m1 As Double = -a / b
            Dim c1 As Double = 1 / b * (a * xm + b * ym + rSquare)

            ' Schnittpunktberechnung
            ' Quadratische Gleichung x^2 + px + q = 0
            ' x1,2 = -(p/2) +- Sqrt((p/2)^2-q)

            Dim p1 As Double = 2 * (m1 * c1 - m1 * ym - xm) / (1 + m1 ^ 2)
            Dim q1 As Double = (xm ^ 2 + (c1 - ym) ^ 2 - rSquare) / (1 + m1 ^ 2)

            ' A negative discriminant leaves no real root, and both outputs are then already
            ' allocated but unset.
            If (p1 / 2) ^ 2 - q1 < 0 Then

                Return False

            End If

            b1 = New PointD
            b2 = New PointD
            b1.X = -(p1 / 2) + System.Math.Sqrt((p1 / 2) ^ 2 - q1)
            b1.Y = m1 * b1.X + c1
            b2.X = -(p1 / 2) - System.Math.Sqrt((p1 / 2) ^ 2 - q1)
            b2.Y = m1 * b2.X + c1

        Else

            ' Berechnugn der Normalform der Gerade durch xP0 und yP0

            If a = 0 Then
                Return False
            End If
            ' With b = 0, p0 is level with the centre, and the polar line is vertical at x2 = xm +
            ' r²/a; the circle then gives a quadratic in y. Example: m = (0,0), r = 5 and p0 =
            ' (10,0) give x2 = 2.5, q2 = −18.75 and the points (2.5, ±4.33), each √75 from p0.
            Dim p2 As Double = -2 * ym
            Dim x2 As Double = rSquare / a + xm
            Dim q2 As Double = x2 ^ 2 - 2 * x2 * xm + xm ^ 2 + ym ^ 2 - rSquare


            '          Quadratische Gleichung y^2 + p*y +q = 0
            '          y1,2 = -(p/2) +- Sqrt((p/2)^2-q)

            If (p2 / 2) ^ 2 - q2 < 0 Then
                Return False
            End If

            b1 = New PointD
            b2 = New PointD
            b1.X = x2
            b1.Y = -(p2 / 2) + System.Math.Sqrt((p2 / 2) ^ 2 - q2)
            b2.X = x2
            b2.Y = -(p2 / 2) - System.Math.Sqrt((p2 / 2) ^ 2 - q2)

        End If

        Return True
    End Function
    ''' <summary>
    ''' Moves both tangent points along their rays from p0 to a distance of tangent length plus
    ''' protrusion. Both tangents have the same length, so one d serves both. Example: a tangent
    ''' length of √75 ≈ 8.66 with protrusion 2 puts both points about 10.66 from p0. A negative
    ''' protrusion shortens them, and d ≤ 0 returns False with both outputs Nothing.
    ''' </summary>
    Public Shared Function TangentToCircle(ByVal p0 As PointD, ByVal m As PointD, ByVal r As Double, ByVal protrusion As Double, ByRef b1 As PointD, ByRef b2 As PointD) As Boolean
        If TangentToCircle(p0, m, r, b1, b2) Then
            Dim d As Double = Distance(p0, b1) + protrusion

            If d <= 0 Then
                b1 = Nothing
                b2 = Nothing
                Return False
            Else
                b1 = GetPointOnLineWithDistance(p0, b1, d)
                b2 = GetPointOnLineWithDistance(p0, b2, d)
                Return True
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Finds the two rectangle corners that bound the rectangle as seen from p0: of the six corner
    ''' pairs, the one with the widest angle at p0 wins. Example: p0 = (−10,5) and the box
    ''' (0,0)-(10,10) select (0,0) and (0,10), which span about 53.1 degrees.
    ''' </summary>
    Public Shared Function TangentToRectangle(ByVal p0 As PointD, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, ByRef b1 As PointD, ByRef b2 As PointD) As Boolean
        b1 = Nothing
        b2 = Nothing

        Dim pointlist(3) As PointD

        pointlist(0) = New PointD(x, y)
        pointlist(1) = New PointD(x + width, y)
        pointlist(2) = New PointD(pointlist(1).X, y + height)
        pointlist(3) = New PointD(x, pointlist(2).Y)

        Dim beta As Double = 0
        Dim alpha As Double
        Dim L2 As Integer
        ' The test includes the border, so a p0 on an edge also returns False with both outputs
        ' Nothing.
        If p0.X >= x And p0.X - x <= width And p0.Y >= y And p0.Y - y <= height Then
            Return False
        End If
        For L1 As Integer = 0 To 3
            For L2 = L1 + 1 To 3
                alpha = AngleBetweenThreePoints_DEG(p0, pointlist(L1), pointlist(L2))
                ' The strict comparison keeps the first pair when angles tie. If every angle is 0,
                ' b1 and b2 stay Nothing although True is returned.
                If alpha > beta Then
                    beta = alpha
                    b1 = pointlist(L1)
                    b2 = pointlist(L2)
                End If
            Next L2
        Next L1

        Return True

    End Function
    ''' <summary>
    ''' Pushes both corners out along their rays from p0 to the same distance: the farther corner's
    ''' distance plus protrusion. Example: from (−10,5) both corners lie √125 ≈ 11.18 away, so
    ''' protrusion 1 moves them to about 12.18. A d of 0 or less returns False with both outputs
    ''' Nothing.
    ''' </summary>
    Public Shared Function TangentToRectangle(ByVal p0 As PointD, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, ByVal protrusion As Double, ByRef b1 As PointD, ByRef b2 As PointD) As Boolean
        If TangentToRectangle(p0, x, y, width, height, b1, b2) Then
            Dim d As Double = System.Math.Max(Distance(p0, b1), Distance(p0, b2)) + protrusion

            If d <= 0 Then
                b1 = Nothing
                b2 = Nothing
                Return False
            Else
                b1 = GetPointOnLineWithDistance(p0, b1, d)
                b2 = GetPointOnLineWithDistance(p0, b2, d)
                Return True
            End If
        Else
            Return False
        End If
    End Function
#End Region
End Class
