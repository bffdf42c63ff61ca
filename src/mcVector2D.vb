' Vector2D is a mutable two-component vector with arithmetic operators, a dot product, rotation,
' unit normals and tolerance-based equality; UnitVector2D is the same vector scaled to length 1 at
' construction. Circle and StraightLine describe shapes by a Vector2D center or by an anchor plus
' a direction. VectorGeo builds on them with static routines for perpendicular feet, line-line and
' line-circle intersections, angle ranges and mirroring. Line-line intersections are solved as a
' two-equation system through EquationSolver2D, and the arc-limited line-circle routine calls the
' general one and then filters with the angle-range check. Degenerate or missing results come back
' as Nothing, so callers test with Is Nothing.
Imports System.Drawing

''' <summary>
''' Circle defined by a Vector2D center and a radius. Distance is signed: negative inside, 0 on the
''' circumference, positive outside. Center (0,0), radius 2, point (3,4): 5 - 2 = 3.
''' </summary>
Friend Class Circle
    Public Center As Vector2D
    Public Radius As Double

    Public Sub New(ByVal center As Vector2D, ByVal radius As Double)
        Me.Center = center
        Me.Radius = radius
    End Sub

    Public Function Distance(ByVal point As Vector2D) As Double
        Dim diff As Vector2D = point - Center
        Return diff.Abs - Radius
    End Function

    ''' <summary>
    ''' True for the whole closed disk, border included.
    ''' </summary>
    Public Function IsPointOnObject(ByVal point As Vector2D) As Boolean
        Dim diff As Vector2D = point - Center
        Return (diff.Abs <= Radius)
    End Function

    ''' <summary>
    ''' Operator + builds a new Vector2D, so the old Center object is left unchanged and other
    ''' holders of it do not move.
    ''' </summary>
    Public Sub Translate(ByVal delta As Vector2D)
        Center = Center + delta
    End Sub

    ''' <summary>
    ''' True only within 1e-9 of the circumference, a much tighter band than the disk test in
    ''' IsPointOnObject.
    ''' </summary>
    Public Function IsPointOnLine(ByVal point As Vector2D) As Boolean
        Dim diff As Vector2D = point - Center
        Return (System.Math.Abs((((diff.Abs - Radius)))) < 0.000000001)
    End Function
End Class
''' <summary>
''' Parametric line Anchor + λ·Direction. Direction need not be unit length, so λ is measured in
''' multiples of it.
''' </summary>
Friend Class StraightLine
    Public Anchor As Vector2D  'Point on the straight 
    Public Direction As Vector2D  'Directionvektor of the straight

    Public Sub New(ByVal anchor As Vector2D, ByVal direction As Vector2D)
        Me.Anchor = anchor
        Me.Direction = direction
    End Sub

    Public Shared Function CreateFromPoints(ByVal point1 As Vector2D, ByVal point2 As Vector2D) As StraightLine
        ' Using point2 - point1 as the direction puts point1 at λ = 0 and point2 at λ = 1.
        Return New StraightLine(point1, point2 - point1)
    End Function

    Public Function VPoint(ByVal lambda As Double) As Vector2D
        Return Anchor + lambda * Direction
    End Function

    ''' <summary>
    ''' Assumes the point lies on the line and reads λ from X unless Direction.X is 0, in which case
    ''' it reads λ from Y. A zero Direction gives a Double division by zero, producing infinity or
    ''' NaN.
    ''' </summary>
    Public Function LambdaFromPoint(ByVal point As Vector2D) As Double
        If Direction.X <> 0 Then
            Return (point.X - Anchor.X) / Direction.X
        Else
            Return (point.Y - Anchor.Y) / Direction.Y
        End If
    End Function

    ''' <summary>
    ''' Normal has unit length, so its dot product with point - Anchor is the perpendicular
    ''' distance. Anchor (0,0), Direction (2,0), point (5,3): normal (0,-1), dot -3, distance 3.
    ''' </summary>
    Public Function Distance(ByVal point As Vector2D) As Double
        Return System.Math.Abs(Direction.Normal() * (point - Anchor))
    End Function

    Public Sub Translate(ByVal delta As Vector2D)
        Anchor = Anchor + delta
    End Sub

End Class
''' <summary>
''' Vector2D scaled to length 1 when built: (3,4) becomes (0.6, 0.8). A zero vector divides 0 by 0
''' and gives NaN components. Later changes through inherited setters or mutators are not
''' renormalized.
''' </summary>
Public Class UnitVector2D
    Inherits Vector2D

    Public Sub New(ByVal v As Vector2D)
        Dim a As Double = v.Abs()
        X = v.X / a
        Y = v.Y / a
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Dim a As Double = System.Math.Sqrt(x * x + y * y)
        Me.X = x / a
        Me.Y = y / a
    End Sub

End Class

''' <summary>
''' Class, not structure: assignment shares one instance, so in-place mutators such as Rotate,
''' Normalize or Negate affect every holder, while operators always return new instances. The type
''' converter lets a property grid expand X and Y.
''' </summary>
<Serializable(), _
System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter)), _
System.Diagnostics.DebuggerDisplay("({X}, {Y})")> _
Public Class Vector2D
    Private vx As Double
    Public Property X() As Double
        Get
            Return vx
        End Get
        Set(ByVal value As Double)
            vx = value
        End Set
    End Property

    Private vy As Double
    Public Property Y() As Double
        Get
            Return vy
        End Get
        Set(ByVal value As Double)
            vy = value
        End Set
    End Property

    Public ReadOnly Property Abs() As Double
        Get
            Return (System.Math.Sqrt(vx * vx + vy * vy))
        End Get
    End Property

    Public ReadOnly Property Length() As Double
        Get
            Return Me.Abs
        End Get
    End Property

    ''' <summary>
    ''' (vy, -vx) is the vector turned a quarter turn clockwise with Y up, then scaled to unit
    ''' length: (1,0) gives (0,-1), and (0,2) gives (1,0).
    ''' </summary>
    Public ReadOnly Property Normal() As UnitVector2D
        Get
            Return New UnitVector2D(vy, -vx)
        End Get
    End Property

    ''' <summary>
    ''' Unit vector with the same direction; a zero vector yields NaN components.
    ''' </summary>
    Public ReadOnly Property Direction() As UnitVector2D
        Get
            Return New UnitVector2D(vx, vy)
        End Get
    End Property

    ''' <summary>
    ''' gets the angle in deg (0 to 360)
    ''' </summary>
    Public ReadOnly Property Angle() As Double
        Get
            ' Atan2 gives -180 to 180, which is then shifted into 0 to 360: (0,-1) gives -90 and
            ' then 270, and (-1,0) gives 180.
            Dim deg As Double = System.Math.Atan2(vy, vx) * 180 / System.Math.PI
            If deg < 0 Then deg += 360
            Return deg
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double)
        vx = x
        vy = y
    End Sub

    Public Sub New(ByVal point As Point)
        vx = point.X
        vy = point.Y
    End Sub

    Public Sub New(ByVal point As PointF)
        vx = point.X
        vy = point.Y
    End Sub

    Public Sub New(ByVal point As PointD)
        vx = point.X
        vy = point.Y
    End Sub

    Public Shared Operator +(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Vector2D
        Return New Vector2D(v1.vx + v2.vx, v1.vy + v2.vy)
    End Operator

    Public Shared Operator -(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Vector2D
        Return New Vector2D(v1.vx - v2.vx, v1.vy - v2.vy)
    End Operator

    ''' <summary>
    ''' Vector times vector is the dot product, a Double, not a component-wise product.
    ''' </summary>
    Public Shared Operator *(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Double
        Return v1.vx * v2.vx + v1.vy * v2.vy
    End Operator

    Public Shared Operator *(ByVal v As Vector2D, ByVal c As Double) As Vector2D
        Return New Vector2D(v.vx * c, v.vy * c)
    End Operator

    Public Shared Operator *(ByVal c As Double, ByVal v As Vector2D) As Vector2D
        Return New Vector2D(c * v.vx, c * v.vy)
    End Operator

    Public Shared Operator /(ByVal v As Vector2D, ByVal c As Double) As Vector2D
        Return New Vector2D(v.vx / c, v.vy / c)
    End Operator

    Public Sub ScaleTransform(ByVal scaleX As Double, ByVal scaleY As Double)
        vx *= scaleX
        vy *= scaleY
    End Sub

    ''' <summary>
    ''' Counterclockwise rotation, with Y up, by the given degrees about the origin. oldX keeps the
    ''' original X because vx is overwritten before vy is computed. Rotating (1,0) by 90 gives about
    ''' (0,1), with a tiny rounding residue in X.
    ''' </summary>
    Public Sub Rotate(ByVal rotationangle As Double)
        rotationangle *= System.Math.PI / 180.0
        Dim sinus As Double = System.Math.Sin(rotationangle)
        Dim cosinus As Double = System.Math.Cos(rotationangle)

        Dim oldX As Double = vx
        vx = vx * cosinus - vy * sinus
        vy = vy * cosinus + oldX * sinus
    End Sub


    ''' <summary>
    ''' Shifts so that rotationPoint becomes the origin, rotates as in Rotate, then shifts back.
    ''' Rotating (2,0) by 90 about (1,0) gives about (1,1).
    ''' </summary>
    Public Sub RotateAt(ByVal rotationangle As Double, ByVal rotationPoint As Vector2D)
        rotationangle *= System.Math.PI / 180.0
        Dim sinus As Double = System.Math.Sin(rotationangle)
        Dim cosinus As Double = System.Math.Cos(rotationangle)

        vx -= rotationPoint.X
        vy -= rotationPoint.Y

        Dim oldX As Double = vx
        vx = vx * cosinus - vy * sinus
        vy = vy * cosinus + oldX * sinus

        vx += rotationPoint.X
        vy += rotationPoint.Y
    End Sub

    Public Function ToPoint() As Point
        ' Math.Round defaults to rounding half to even, so 2.5 maps to 2 and 3.5 maps to 4.
        Return (New Point(CInt(System.Math.Round(vx)), CInt(System.Math.Round(vy))))
    End Function

    Public Function ToPointF() As PointF
        ' Narrowing to Single keeps about seven significant digits.
        Return (New PointF(CSng(vx), CSng(vy)))
    End Function

    Public Function ToPointD() As PointD
        Return (New PointD(vx, vy))
    End Function

    ''' <summary>
    ''' Each component must lie within 1e-10. Nothing or a non-Vector2D argument gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim comp As Vector2D = TryCast(obj, Vector2D)
        If comp Is Nothing Then Return False
        Dim epsilon As Double = 0.0000000001
        Return (System.Math.Abs(Me.X - comp.X) < epsilon) And (System.Math.Abs(Me.Y - comp.Y) < epsilon)
    End Function

    ''' <summary>
    ''' Goes through Equals, so equality is tolerance-based. A Nothing left operand throws, which is
    ''' why Nothing checks in this file use Is.
    ''' </summary>
    Public Shared Operator =(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Boolean
        Return v1.Equals(v2)
    End Operator

    Public Shared Operator <>(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Boolean
        Return Not (v1.Equals(v2))
    End Operator

    Public Sub Normalize()
        Dim a As Double = Me.Abs
        ' A zero vector gives 0/0 and so NaN components.
        vx = vx / a
        vy = vy / a
    End Sub

    ''' <summary>
    ''' Negates the vector in place
    ''' </summary>
    Public Sub Negate()
        vx *= -1
        vy *= -1
    End Sub

    Public Overrides Function ToString() As String
        ' String.Format without a provider uses the current culture's decimal separator.
        Return String.Format("({0}, {1})", Me.X, Me.Y)
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
        ' format is spliced into each placeholder, so "F2" renders (1,2) as (1.00, 2.00).
        Return String.Format("({0:" & format & "}, {1:" & format & "})", Me.X, Me.Y)
    End Function

End Class

Public Class VectorGeo
    ''' <summary>
    ''' Reflects v in place across the line through P_Basis at Angle degrees. Select Case ranges are
    ''' inclusive, so only angles within 0.001 of 0 or of 90 take the direct branches; 180, 270 or
    ''' -90 go through the general case.
    ''' </summary>
    Public Shared Sub Mirror(ByVal v As Vector2D, ByVal P_Basis As PointD, ByVal Angle As Double)
        Dim trans As Zoom.Transformation
        Dim P As PointF

        Select Case Angle
            Case -0.001 To 0.001
                Dim Y_coordinate As Double
                ' Mirror Y about P_Basis.Y: with v.Y 5 and P_Basis.Y 2, the offset 3 becomes -3
                ' and the result is -1.
                Y_coordinate = v.Y - P_Basis.Y
                Y_coordinate *= -1.0
                Y_coordinate += P_Basis.Y
                v.Y = Y_coordinate
                Exit Select
            Case 89.999 To 90.001
                Dim X_coordinate As Double
                X_coordinate = v.X - P_Basis.X
                X_coordinate *= -1.0
                X_coordinate += P_Basis.X
                v.X = X_coordinate
                Exit Select
            Case Else
                ' The general case builds a chain of Zoom.Transformation calls around P_Basis and
                ' reads the mapped point back through P. The result passes through Single, so it
                ' is less precise than the two direct branches.
                trans = New Zoom.Transformation ' neue Instanz erzeugen 
                trans.Move(P_Basis.X, P_Basis.Y)
                trans.RotZ(Angle)
                trans.Mirror(1, -1, 1)
                trans.RotZ(-Angle)
                trans.Move(-P_Basis.X, -P_Basis.Y)
                trans.SetPoint(New PointF(CSng(v.X), CSng(v.Y)), P)
                v.X = P.X
                v.Y = P.Y
                Exit Select
        End Select

    End Sub

    ''' <summary>
    ''' Adds the two unit vectors, giving the bisector direction but not unit length: (2,0) and
    ''' (0,3) give (1,1). Opposite vectors give (0,0). A length of 0 for either vector gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function BisectorsOfAnAngle(ByVal vec1 As Vector2D, ByVal vec2 As Vector2D) As Vector2D
        Dim vec1Length As Double = vec1.Length
        Dim vec2Length As Double = vec2.Length
        If vec1Length = 0 Or vec2Length = 0 Then
            'this case is undefined just return Nothing
            Return Nothing
        Else
            Return (vec1 / vec1Length) + (vec2 / vec2Length)
        End If
    End Function

    ''' <summary>
    ''' Foot of the perpendicular from P onto the infinite line lP1-lP2. u is the scalar projection
    ''' of P - lP1 onto the line, and r = u / k expresses it as a fraction of lP1→lP2. With lP1
    ''' (0,0), lP2 (4,0), P (1,3): k 4, u 1, r 0.25, result (1,0). Points closer together than
    ''' 0.0001 give Nothing.
    ''' </summary>
    Public Shared Function GetPlumbPointOnLine(ByVal lP1 As Vector2D, ByVal lP2 As Vector2D, ByVal P As Vector2D) As Vector2D
        Dim k As Double = System.Math.Sqrt(
            System.Math.Pow(lP2.X - lP1.X, 2) +
            System.Math.Pow(lP2.Y - lP1.Y, 2))
        If k < 0.0001 Then
            'these points your locating from is the same point
            Return Nothing
        End If
        Dim u As Double = ((lP2.X - lP1.X) * (P.X - lP1.X) + (lP2.Y - lP1.Y) * (P.Y - lP1.Y)) / k
        Dim r As Double = System.Math.Sqrt(System.Math.Pow(u, 2) / (System.Math.Pow(lP2.X - lP1.X, 2) + System.Math.Pow(lP2.Y - lP1.Y, 2)))
        ' The square root drops the sign of u, so it is restored here; feet behind lP1 need a
        ' negative r.
        If u < 0 Then r = -r
        Return New Vector2D(((lP2.X - lP1.X) * r) + lP1.X, ((lP2.Y - lP1.Y) * r) + lP1.Y)
    End Function

    ''' <summary>
    ''' As GetPlumbPointOnLine, but a foot outside the segment gives Nothing. With lP1 (0,0), lP2
    ''' (4,0), P (5,3), u is 5, beyond k = 4, so the result is Nothing; the endpoints themselves
    ''' count as on the segment.
    ''' </summary>
    Public Shared Function GetPlumbPointOnSection(ByVal lP1 As Vector2D, ByVal lP2 As Vector2D, ByVal P As Vector2D) As Vector2D
        Dim k As Double = System.Math.Sqrt(
            System.Math.Pow(lP2.X - lP1.X, 2) +
            System.Math.Pow(lP2.Y - lP1.Y, 2))
        If k < 0.0001 Then
            'these points your locating from is the same point
            Return Nothing
        End If
        Dim u As Double = ((lP2.X - lP1.X) * (P.X - lP1.X) + (lP2.Y - lP1.Y) * (P.Y - lP1.Y)) / k
        Dim r As Double = System.Math.Sqrt(System.Math.Pow(u, 2) / (System.Math.Pow(lP2.X - lP1.X, 2) + System.Math.Pow(lP2.Y - lP1.Y, 2)))
        If u < 0 Then r = -r
        If u < 0 Then
            'The point has no plumb point on the straigth
            Return Nothing
        End If
        If u > k Then
            'The point has no plumb point on the straigth
            Return Nothing
        End If
        Return New Vector2D(((lP2.X - lP1.X) * r) + lP1.X, ((lP2.Y - lP1.Y) * r) + lP1.Y)
    End Function

    Public Shared Function Distance(ByVal v1 As Vector2D, ByVal v2 As Vector2D) As Double
        Return (v2 - v1).Length
    End Function

    ''' <summary>
    ''' distanceOfP1 is measured from v1 toward v2. Negative values go behind v1, and values above
    ''' the length go past v2. With v1 (0,0), v2 (3,4) and 10: ratio 2, result (6,8). Coincident
    ''' points give Nothing.
    ''' </summary>
    Public Shared Function GetPointOnLineWithDistance(ByVal v1 As Vector2D, ByVal v2 As Vector2D, ByVal distanceOfP1 As Double) As Vector2D
        Dim abstand As Double = (v2 - v1).Length 'expensive operation reuse length from vector
        If abstand <> 0 Then
            Dim ratio As Double = distanceOfP1 / Distance(v1, v2)
            Return New Vector2D(v1.X + ratio * (v2.X - v1.X), v1.Y + ratio * (v2.Y - v1.Y))
        Else
            'Same points is not defined
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Solves s1 + λ·d1 = s2 + μ·d2 as two equations, each row laid out as its coefficients
    ''' followed by the right side; the solver's X is taken as λ. Any status other than solvable
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function GetPointOfIntersectionOfTwoLines(ByVal startPoint1 As Vector2D, ByVal directtion1 As Vector2D, ByVal startPoint2 As Vector2D, ByVal directtion2 As Vector2D) As Vector2D
        Dim solver2D As New EquationSolver2D(directtion1.X, -(directtion2.X), startPoint2.X - startPoint1.X,
                                              directtion1.Y, -(directtion2.Y), startPoint2.Y - startPoint1.Y)
        If solver2D.SolutionStatus = EquationSolver2D.Status.solvable Then
            Dim lambda As Double = solver2D.X
            Return startPoint1 + lambda * directtion1

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unsigned angle in degrees, from 0 to 180, taken from the arc cosine of the normalized dot
    ''' product: (1,0) and (0,2) give 90. A zero-length vector gives 0 rather than an error.
    ''' </summary>
    Public Shared Function GetAngleBetweenTwoVectors(ByVal a As Vector2D, ByVal b As Vector2D) As Double
        Dim lengthOfAngle As Double = a.Abs * b.Abs
        If lengthOfAngle <> 0 Then
            Return (System.Math.Acos(a * b / (a.Abs * b.Abs))) * 180 / System.Math.PI
        End If
        Return 0
    End Function

    ''' <summary>
    ''' True when P lies on the side the line's normal (dy, -dx) points to, or on the line itself,
    ''' since zero passes &gt;= 0. For lP1 (0,0), lP2 (4,0), P (1,-2): foot (1,0), offset (0,-2),
    ''' normal (0,-1), ratio 2, so True. Coincident points give False.
    ''' </summary>
    Public Shared Function IsPointOnRightSide(ByVal lP1 As Vector2D, ByVal lP2 As Vector2D, ByVal P As Vector2D) As Boolean
        If (lP2 - lP1).Length = 0 Then
            Return False
        End If
        Dim plumbPointOnLine As Vector2D = VectorGeo.GetPlumbPointOnLine(lP1, lP2, P)
        Dim distPToParallNormal As Vector2D = P - plumbPointOnLine
        Dim normalAchsis As UnitVector2D = (lP2 - lP1).Normal
        ' Divides by a non-zero normal component. The offset is parallel to the normal, so either
        ' component gives the same sign.
        If normalAchsis.X <> 0 Then
            Return (distPToParallNormal.X / normalAchsis.X) >= 0
        End If
        Return (distPToParallNormal.Y / normalAchsis.Y) >= 0
    End Function

    Public Shared Function IntersectionLineLine(ByVal g11 As Vector2D, ByVal g12 As Vector2D, ByVal g21 As Vector2D, ByVal g22 As Vector2D) As Vector2D
        ' With both flags False, the infinite lines are intersected with no segment limits.
        Return IntersectionLineLine(g11, g12, g21, g22, False, False)
    End Function

    ''' <summary>
    ''' isOnG1 and isOnG2 restrict the hit to the segment g11-g12 or g21-g22. Each line's parameter
    ''' comes from X, or from Y when the X span is at most 1e-5. It is rounded to 5 decimals so that
    ''' hits at the ends survive rounding noise. Example g1 (0,0)-(2,0), g2 (1,-1)-(1,3): cut (1,0),
    ''' lame 0.5, and lamm taken from Y is 0.25.
    ''' </summary>
    Public Shared Function IntersectionLineLine(ByVal g11 As Vector2D, ByVal g12 As Vector2D, ByVal g21 As Vector2D, ByVal g22 As Vector2D, ByVal isOnG1 As Boolean, ByVal isOnG2 As Boolean) As Vector2D
        Dim cutPoint As Vector2D = IntersectionLineLine(New StraightLine(g11, g12 - g11), _
                                                        New StraightLine(g21, g22 - g21))
        If cutPoint Is Nothing Then
            Return Nothing
        End If
        ' Stays -1 when both spans are at most 1e-5, which makes a segment restriction reject the
        ' hit.
        Dim lame As Double = -1
        If System.Math.Abs(g12.X - g11.X) > 0.00001 Then
            lame = System.Math.Round((cutPoint.X - g11.X) / (g12.X - g11.X), 5)
        ElseIf System.Math.Abs(g12.Y - g11.Y) > 0.00001 Then
            lame = System.Math.Round((cutPoint.Y - g11.Y) / (g12.Y - g11.Y), 5)
        End If
        Dim lamm As Double = -1
        If System.Math.Abs(g22.X - g21.X) > 0.00001 Then
            lamm = System.Math.Round((cutPoint.X - g21.X) / (g22.X - g21.X), 5)
        ElseIf System.Math.Abs(g22.Y - g21.Y) > 0.00001 Then
            lamm = System.Math.Round((cutPoint.Y - g21.Y) / (g22.Y - g21.Y), 5)
        End If
        If isOnG1 And (lame < 0 Or lame > 1) Then
            Return Nothing
        ElseIf isOnG2 And (lamm < 0 Or lamm > 1) Then
            Return Nothing
        End If
        Return cutPoint
    End Function

    ''' <summary>
    ''' Same system as GetPointOfIntersectionOfTwoLines, built from each line's anchor and
    ''' direction; λ is applied through VPoint.
    ''' </summary>
    Private Shared Function IntersectionLineLine(ByVal g1 As StraightLine, ByVal g2 As StraightLine) As Vector2D
        Dim solver2D As New EquationSolver2D(g1.Direction.X, -(g2.Direction.X), g2.Anchor.X - g1.Anchor.X,
                                              g1.Direction.Y, -(g2.Direction.Y), g2.Anchor.Y - g1.Anchor.Y)

        If solver2D.SolutionStatus = EquationSolver2D.Status.solvable Then
            Dim lambda As Double = solver2D.X
            Return g1.VPoint(lambda)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Angles are brought into [0, 360). VB Mod keeps the sign of the dividend, so -30 stays -30
    ''' and then becomes 330. When start exceeds end the range wraps through 0: with 300 to 30, 350
    ''' and 10 pass and 100 does not. Bounds are inclusive. A range of a whole turn or more, such
    ''' as 0 to 360, holds every angle.
    ''' </summary>
    Public Shared Function CheckAngleBetweenStartAngleEndAngleDEG(ByVal angle As Double, ByVal angleStart As Double, ByVal angleEnd As Double) As Boolean
        ' Checked before Mod, because 0 to 360 would otherwise collapse to 0 to 0 and only angle 0
        ' would pass.
        If angleEnd - angleStart >= 360 Then Return True
        angle = angle Mod 360
        angleStart = angleStart Mod 360
        angleEnd = angleEnd Mod 360
        If angle < 0 Then angle += 360
        If angleStart < 0 Then angleStart += 360
        If angleEnd < 0 Then angleEnd += 360

        If angleStart <= angleEnd Then
            Return angle >= angleStart And angle <= angleEnd
        Else
            If angle >= angleStart And angle <= 360 Then
                Return True
            ElseIf angle >= 0 And angle <= angleEnd Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Intersects the line through startPoint and endPoint with the circle. It then returns the
    ''' first of cut1 and cut2 whose polar angle about center lies in the arc range and, when
    ''' onlyVectorDirection is True, whose parameter is above 0. Center (0,0), radius 1, line
    ''' (-2,0)-(2,0): cut1 (1,0) at angle 0, cut2 (-1,0) at 180. Range 0 to 90 returns (1,0); range
    ''' 90 to 270 returns (-1,0). If no point qualifies, the result is Nothing.
    ''' </summary>
    Public Shared Function IntersectionLineCircle(ByVal center As Vector2D, ByVal radius As Double, _
                                                  ByVal startPoint As Vector2D, ByVal endPoint As Vector2D, _
                                                  ByVal startAngleDEG As Double, ByVal endAngleDEG As Double, _
                                                  ByVal onlyVectorDirection As Boolean) As Vector2D
        Dim cut1 As Vector2D = Nothing
        Dim cut2 As Vector2D = Nothing
        If VectorGeo.IntersectionLineCircle(center, radius, startPoint, endPoint - startPoint, cut1, cut2) Then
            If cut1 IsNot Nothing Then
                Dim lambda1 As Double = 0
                ' Parameter with endPoint at 1, taken from X or else from Y. When both spans are
                ' tiny it stays 0, which fails onlyVectorDirection.
                If System.Math.Abs(endPoint.X - startPoint.X) > 0.00001 Then
                    lambda1 = System.Math.Round((cut1.X - startPoint.X) / (endPoint.X - startPoint.X), 5)
                ElseIf System.Math.Abs(endPoint.Y - startPoint.Y) > 0.00001 Then
                    lambda1 = System.Math.Round((cut1.Y - startPoint.Y) / (endPoint.Y - startPoint.Y), 5)
                End If
                ' Atan2 gives -180 to 180 degrees; CheckAngleBetweenStartAngleEndAngleDEG brings
                ' the angle into 0 to 360.
                Dim angle1 As Double = System.Math.Atan2(cut1.Y - center.Y, cut1.X - center.X) * 180 / System.Math.PI
                If VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(angle1, startAngleDEG, endAngleDEG) And _
                    (Not onlyVectorDirection Or lambda1 > 0) Then
                    Return cut1
                End If
            End If
            If cut2 IsNot Nothing Then
                Dim lambda2 As Double = 0
                If System.Math.Abs(endPoint.X - startPoint.X) > 0.00001 Then
                    lambda2 = System.Math.Round((cut2.X - startPoint.X) / (endPoint.X - startPoint.X), 5)
                ElseIf System.Math.Abs(endPoint.Y - startPoint.Y) > 0.00001 Then
                    lambda2 = System.Math.Round((cut2.Y - startPoint.Y) / (endPoint.Y - startPoint.Y), 5)
                End If
                Dim angle2 As Double = System.Math.Atan2(cut2.Y - center.Y, cut2.X - center.X) * 180 / System.Math.PI
                If VectorGeo.CheckAngleBetweenStartAngleEndAngleDEG(angle2, startAngleDEG, endAngleDEG) And _
                                       (Not onlyVectorDirection Or lambda2 > 0) Then
                    Return cut2
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Results are returned ByRef, and both are reset to Nothing first. Returns False when the line
    ''' misses the circle. On a tangent only cut1 is set. Otherwise cut1 holds the larger root λ1,
    ''' so it lies further along direction than cut2.
    ''' </summary>
    Public Shared Function IntersectionLineCircle(ByVal center As Vector2D, ByVal radius As Double, _
                                                  ByVal achorPoint As Vector2D, ByVal direction As Vector2D, _
                                                  ByRef cut1 As Vector2D, ByRef cut2 As Vector2D) As Boolean
        cut1 = Nothing
        cut2 = Nothing
        Dim circle As New Circle(center, radius)
        Dim line As New StraightLine(achorPoint, direction)

        Dim pThreshold As Double
        ' Normal has unit length, so this is the perpendicular distance from the center to the
        ' line.
        Dim distToCenter As Double = System.Math.Abs(direction.Normal() * (circle.Center - achorPoint))
        pThreshold = 0.00001
        ' Uses a 1e-5 tolerance: lines that miss by less than that are still treated as touching.
        If distToCenter - pThreshold > circle.Radius Then
            Return False
        End If
        ' A distance within 1e-5 of the radius counts as a tangent. The single point is the foot
        ' of the perpendicular, found by crossing the line with the normal line through the
        ' center.
        If System.Math.Abs(distToCenter - circle.Radius) <= pThreshold Then
            Dim normale As New StraightLine(circle.Center, line.Direction.Normal())
            cut1 = IntersectionLineLine(line, normale)
            If cut1 Is Nothing Then
                Return False
            End If
        Else
            Dim bb, ll, cc, pp, qq As Double
            ' Substituting Anchor + λ·Direction into the circle equation and dividing by ll =
            ' |Direction|² gives λ² + pp·λ + qq = 0, solved with the p-q formula. For a line from
            ' (-2,0) with direction (4,0) and the unit circle: pp -1, qq 3/16, λ 0.75 and 0.25,
            ' points (1,0) and (-1,0).
            ll = line.Direction.X * line.Direction.X + line.Direction.Y * line.Direction.Y
            bb = line.Anchor.X - circle.Center.X
            cc = line.Anchor.Y - circle.Center.Y
            pp = (2 * line.Direction.X * bb + 2 * line.Direction.Y * cc) / (ll)
            qq = (bb * bb + cc * cc - circle.Radius * circle.Radius) / (ll)
            Dim lambda1, lambda2 As Double

            lambda1 = -pp / 2 + System.Math.Sqrt(pp * pp / 4 - qq)
            lambda2 = -pp / 2 - System.Math.Sqrt(pp * pp / 4 - qq)

            cut1 = line.VPoint(lambda1)
            cut2 = line.VPoint(lambda2)

        End If
        Return True
    End Function

    ''' <summary>
    ''' Solves p - s = α(p1E - s) + β(p2E - s), with the solver's X and Y being α and β. True when
    ''' the system is solvable and both are at least 0, meaning p lies inside the unbounded wedge at
    ''' s spanned by the two edges, borders included; there is no α + β ≤ 1 limit. With s (0,0), p1E
    ''' (1,0), p2E (0,1): p (5,5) gives True, and p (-1,1) gives False.
    ''' </summary>
    Public Shared Function PointOnPlane2D(ByVal p As PointD, ByVal s As PointD, ByVal p1E As PointD, ByVal p2E As PointD) As Boolean
        Dim solver2D As New EquationSolver2D(p1E.X - s.X, p2E.X - s.X, p.X - s.X, p1E.Y - s.Y, p2E.Y - s.Y, p.Y - s.Y)
        ' AndAlso reads X and Y only after a solvable status.
        Return (solver2D.SolutionStatus = EquationSolver2D.Status.solvable) AndAlso (solver2D.X >= 0 And solver2D.Y >= 0)
    End Function

    ''' <summary>
    ''' Same wedge test for Vector2D arguments.
    ''' </summary>
    Public Shared Function PointOnPlane2D(ByVal p As Vector2D, ByVal s As Vector2D, ByVal p1E As Vector2D, ByVal p2E As Vector2D) As Boolean
        Dim solver2D As New EquationSolver2D(p1E.X - s.X, p2E.X - s.X, p.X - s.X, p1E.Y - s.Y, p2E.Y - s.Y, p.Y - s.Y)
        Return (solver2D.SolutionStatus = EquationSolver2D.Status.solvable) AndAlso (solver2D.X >= 0 And solver2D.Y >= 0)
    End Function

End Class

Public Interface IMathFormulaParser
    ReadOnly Property Result() As Double
    Property Formula() As String
    ReadOnly Property IsError() As Boolean
End Interface
