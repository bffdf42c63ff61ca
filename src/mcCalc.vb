' A polygon type keeps an ordered point list and computes its signed area with the shoelace
' formula, its centroid from that cached area, and a winding-angle test for whether a point lies
' inside. The list constructor stores the points reversed and closes the ring by repeating the
' first stored point. Area must run before Sx or Sy, since both divide by the area it caches; Area
' also sets the sign flags. A separate segment test stores the crossing point and marks the
' polygon as complex. Two small holders pair a point with a flag or a distance, and a static
' helper decides by cross-product signs whether two segments cross.
Imports System.Drawing

Friend Class cPolygon
    Implements IDisposable
    ''' <summary>
    ''' Tolerance for the winding-angle sum in IsPointInsidePolygon; a total whose magnitude exceeds
    ''' it counts as inside.
    ''' </summary>
    Private Const DBL_Constant As Double = 0.000000000001 ' Genauigkeit 
    ''' <summary>
    ''' Area, Sx, Sy and the inside test walk consecutive pairs only, so the list is expected to be
    ''' closed, with its last point repeating the first. The list constructor adds that closing
    ''' point; the AddItem overloads do not.
    ''' </summary>
    Public PointList As New System.Collections.Generic.List(Of PointF)

    ''' <summary>
    ''' Cached signed area from the latest Area call. Sx and Sy divide by it, so it must be current
    ''' before they run.
    ''' </summary>
    Private _Area As Double = 0.0
    Private _Intersect_X As Single = 0.0

    ''' <summary>
    ''' Built from the two fields TestIntersectLines writes. It stays at (0,0) until a hit or a
    ''' setter changes them.
    ''' </summary>
    Public ReadOnly Property IntersectPoint() As PointF
        Get
            _IntersectPoint.X = _Intersect_X
            _IntersectPoint.Y = _Intersect_Y
            Return _IntersectPoint
        End Get

    End Property

    Private _Intersect_Y As Single = 0.0

    Private _IntersectPoint As PointF = PointF.Empty
    ''' <summary>
    ''' Set to True by TestIntersectLines on a hit. No shown method resets it; only the public
    ''' setter can.
    ''' </summary>
    Private _Polygon_Komplex As Boolean
    Private _AreaNegativ As Boolean
    Private _AreaPositiv As Boolean

    Public ReadOnly Property IsAreaNegativ() As Boolean
        Get
            Return _AreaNegativ
        End Get

    End Property

    Private disposedValue As Boolean = False        ' So ermitteln sich redundante Aufrufe.

    Public Property PolygonKomplex() As Boolean
        Get
            Return _Polygon_Komplex
        End Get
        Set(ByVal value As Boolean)
            _Polygon_Komplex = value
        End Set
    End Property

    Public Property Intersect_Y() As Single
        Get
            Return _Intersect_Y
        End Get
        Set(ByVal Value As Single)
            _Intersect_Y = Value
        End Set
    End Property

    Public Property Intersect_X() As Single
        Get
            Return _Intersect_X
        End Get
        Set(ByVal Value As Single)
            _Intersect_X = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so polygon(i) reads the i-th stored point; an index outside 0 to Count-1
    ''' throws from the list.
    ''' </summary>
    Default Public ReadOnly Property Konturpunkt(ByVal index As Integer) As PointF
        Get
            Return PointList(index)
        End Get

    End Property

    Public Sub Clear()
        Me.PointList.Clear()
    End Sub

    Public ReadOnly Property isAreaPositiv() As Boolean
        Get
            Return _AreaPositiv
        End Get

    End Property

    ''' <summary>
    ''' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4; the integer Point is then
    ''' widened to PointF.
    ''' </summary>
    Public Sub AddItem(ByVal x As Double, ByVal y As Double)
        PointList.Add(New Point(CInt(x), CInt(y)))
    End Sub

    Public Sub AddItem(ByVal p As PointF)
        PointList.Add(p)
    End Sub

    Public Sub AddItem(ByVal p As Point)
        PointList.Add(p)
    End Sub

    ''' <summary>
    ''' Shoelace formula over consecutive pairs with no wrap from last to first, which is why a
    ''' closed list is needed. Unit square (0,0),(1,0),(1,1),(0,1),(0,0): cross terms 0, 1, 1, 0 sum
    ''' to 2, giving 1. The sign is positive for counterclockwise order with Y up. Fewer than two
    ''' points give 0.
    ''' </summary>
    Public Function Area() As Double
        PointList.TrimExcess()  'Delete reserve capacity
        Dim Ai As Double
        Dim A As Double = 0.0
        Ai = 0.0
        For i As Integer = 0 To PointList.Count - 2
            Ai = PointList(i).X * PointList(i + 1).Y - PointList(i + 1).X * PointList(i).Y
            A = A + Ai
        Next i
        _Area = A / 2.0
        ' Both flags follow the latest result. The constructor sets both flags itself.
        _AreaNegativ = _Area < 0.0
        _AreaPositiv = _Area > 0.0

        Return (A / 2.0)
    End Function

    ''' <summary>
    ''' Y coordinate of the centroid: each edge's cross term weights the sum of its two Y values,
    ''' and the total is divided by 6 and by the cached area. Area must have been called after the
    ''' last change to the points. With a cached area of 0, the Double division yields infinity or
    ''' NaN instead of throwing.
    ''' </summary>
    Public Function Sy() As Double
        Dim Ai As Double = 0.0
        Dim smi As Double = 0.0
        For i As Integer = 0 To PointList.Count - 2
            Ai = PointList(i).X * PointList(i + 1).Y - PointList(i + 1).X * PointList(i).Y
            smi += Ai * (PointList(i).Y + PointList(i + 1).Y)
        Next
        smi = smi / 6.0 / _Area

        Return smi
    End Function
    ''' <summary>
    ''' X counterpart of Sy. For the unit square from Area, the weights 0, 2, 1, 0 sum to 3, and 3 /
    ''' 6 / 1 = 0.5.
    ''' </summary>
    Public Function Sx() As Double
        Dim Ai As Double = 0.0
        Dim smi As Double = 0.0
        For i As Integer = 0 To PointList.Count - 2
            Ai = PointList(i).X * PointList(i + 1).Y - PointList(i + 1).X * PointList(i).Y
            smi += Ai * (PointList(i).X + PointList(i + 1).X)
        Next
        smi = smi / 6.0 / _Area

        Return smi
    End Function
    Public Sub New()
        Me.Clear()
    End Sub
    ''' <summary>
    ''' Inside this constructor the parameter hides the field, so PointList means the caller's list
    ''' and Me.AddItem fills the field. Points are copied in reverse order, which flips the sign
    ''' Area reports. The source's last point, now the first stored, is appended again to close the
    ''' ring. An empty source leaves the field empty and the area 0.
    ''' </summary>
    Public Sub New(ByVal PointList As System.Collections.Generic.List(Of PointF))
        Me.Clear()
        For i As Integer = PointList.Count - 1 To 0 Step -1
            Me.AddItem(PointList(i))
        Next
        If PointList.Count > 0 Then Me.AddItem(PointList(PointList.Count - 1)) 'Geschlossenes Polygon

        Me.Area()
        ' Unlike Area, which leaves both flags False for zero, this branch marks a zero area as
        ' negative.
        If _Area > 0.0 Then
            _AreaPositiv = True
            _AreaNegativ = False
        Else
            _AreaPositiv = False
            _AreaNegativ = True
        End If

    End Sub

    Public ReadOnly Property PunktInnerhalbPolygon(ByVal Testpunkt As PointF) As Boolean
        Get
            Return IsPointInsidePolygon(Testpunkt.X, Testpunkt.Y)

        End Get

    End Property

    ''' <summary>
    ''' Winding-angle test: the signed angle each edge subtends at (X, Y) is summed, starting with
    ''' the last-to-first edge. Around an inside point the sum is near ±2π; outside it is near 0. On
    ''' a closed list the first term is 0, because its two end points coincide. Any exception, such
    ''' as on an empty list, is swallowed, and the property returns False, the Boolean default.
    ''' </summary>
    Public ReadOnly Property IsPointInsidePolygon(ByVal X As Double, ByVal Y As Double) As Boolean
        Get
            Try
                Dim totalAngle As Double = GetAngle(PointList(PointList.Count - 1).X,
                                                                                PointList(PointList.Count - 1).Y,
                                                                                X, Y,
                                                                                PointList(0).X,
                                                                                PointList(0).Y)

                For a As Integer = 0 To PointList.Count - 2
                    totalAngle = totalAngle + GetAngle(PointList(a).X, PointList(a).Y,
                                                                                X, Y,
                                                                                PointList(a + 1).X,
                                                                                PointList(a + 1).Y)
                Next

                Return (System.Math.Abs(totalAngle) > DBL_Constant)
            Catch ex As Exception

            End Try

        End Get

    End Property

    ''' <summary>
    ''' Signed angle at B from B→A to B→C, in radians from -π to π, taken from Atan2 of the cross
    ''' and dot products. With A=(1,0), B=(0,0), C=(0,1): cross 1, dot 0, result π/2. If B equals A
    ''' or C, both products are 0 and the result is 0.
    ''' </summary>
    Private Shared Function GetAngle(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double

        Dim dotProduct As Double
        Dim crossProduct As Double
        'Get dot product of Bx,By->Ax,Ay and Bx,By->Cx,Cy
        dotProduct = Skalarprodukt(Ax, Ay, Bx, By, Cx, Cy)
        'Get cross product of Bx,By->Ax,Ay and Bx,By->Cx,Cy
        crossProduct = KreuzProduktLaenge(Ax, Ay, Bx, By, Cx, Cy)
        Return System.Math.Atan2(crossProduct, dotProduct)
    End Function
    ''' <summary>
    ''' Degrees from Start to Ziel, from -180 to 180. Ziel is a structure passed by value, so
    ''' shifting it does not reach the caller. (0,0) to (0,1) gives 90.
    ''' </summary>
    Private Shared Function AngleBetween_2_Points(ByVal Start As Point, ByVal Ziel As Point) As Single
        Ziel.X = Ziel.X - Start.X
        Ziel.Y = Ziel.Y - Start.Y
        Return CSng(System.Math.Atan2(Ziel.Y, Ziel.X) / (System.Math.PI / 180.0))
    End Function
    Private Shared Function Skalarprodukt(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim dx1 As Double = 0.0
        Dim dx2 As Double = 0.0
        Dim dy1 As Double = 0.0
        Dim dy2 As Double = 0.0
        dx1 = Ax - Bx
        dy1 = Ay - By
        dx2 = Cx - Bx
        dy2 = Cy - By
        'Dot product
        Return ((dx1 * dx2 + dy1 * dy2))
    End Function
    Private Shared Function KreuzProduktLaenge(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim dx1 As Double = Ax - Bx
        Dim dy2 As Double = Cy - By
        Dim dy1 As Double = Ay - By
        Dim dx2 As Double = Cx - Bx
        'Z component of cross product
        Return ((dx1 * dy2 - dy1 * dx2))
    End Function
    Private Function atan2d(ByVal dx As Double, ByVal dy As Double) As Double
        Return System.Math.Atan2(dx, dy / System.Math.Atan(1))
    End Function
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Clearing happens only on the first call; later calls just set the flag again. The
            ' instance stays usable afterward, with an empty list and zero area.
            PointList.Clear()
            PointList.TrimExcess()
            _Area = 0.0

        End If
        disposedValue = True
    End Sub

    'Method to do an intersect calc
    Public Function TestIntersectLines(ByVal P0 As Point, _
      ByVal P1 As Point, _
      ByVal P2 As Point, _
      ByVal P3 As Point) As Boolean
        ' Segments P0-P1 and P2-P3 are intersected parametrically, with t along P0-P1 and s along
        ' P2-P3. Both within 0..1 means a hit, endpoints included. Example P0 (0,0), P1 (2,0), P2
        ' (1,-1), P3 (1,1): denominator -4, s = 0.5, t = 0.5, intersection (1,0). Arithmetic is in
        ' Single.
        Dim S10_x As Single = P1.X - P0.X
        Dim S10_y As Single = P1.Y - P0.Y
        Dim S32_x As Single = P3.X - P2.X
        Dim S32_y As Single = P3.Y - P2.Y

        ' A zero cross product of the two directions covers parallel and collinear segments,
        ' overlapping ones included, and avoids dividing by zero below.
        If S32_x * S10_y - S32_y * S10_x = 0 Then
            'Lines parallel no intersection
            Return False
        End If

        Dim s As Single = (S10_x * (P2.Y - P0.Y) + S10_y * (P0.X - P2.X)) / (S32_x * S10_y - S32_y * S10_x)
        ' This denominator is the negation of the one used for s.
        Dim t As Single = (S32_x * (P0.Y - P2.Y) + S32_y * (P2.X - P0.X)) / (S32_y * S10_x - S32_x * S10_y)

        ' And evaluates all four comparisons; the function name holds the result, which is False
        ' unless all of them hold.
        TestIntersectLines = s >= 0 And s <= 1 And t >= 0 And t <= 1

        If TestIntersectLines Then
            'Collision has occurred   
            _Intersect_X = P0.X + (t * S10_x)
            _Intersect_Y = P0.Y + (t * S10_y)
            PolygonKomplex = True
        End If

    End Function

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in die obige Dispose(ByVal disposing As Boolean)-Überladung ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' Serializable holder pairing a point with a Boolean flag; both default to empty and False.
''' </summary>
<System.Serializable()>
Friend Class cItem
    Public Sub New()


    End Sub

    Private _Punkt As PointF = PointF.Empty
    Public Property Punkt() As PointF
        Get
            Return _Punkt
        End Get
        Set(ByVal Value As PointF)
            _Punkt = Value
        End Set
    End Property

    Private _IsInPolygon As Boolean = False
    Public Property IsInPoly() As Boolean
        Get
            Return _IsInPolygon
        End Get
        Set(ByVal Value As Boolean)
            _IsInPolygon = Value
        End Set
    End Property

End Class

''' <summary>
''' Holder pairing a Single distance with a point, with defaults 0 and empty; it has no comparison
''' of its own.
''' </summary>
Friend Class c_sortItem
    Public Sub New()

    End Sub

    Private _Dist As Single = 0.0
    Public Property Dist() As Single
        Get
            Return _Dist
        End Get
        Set(ByVal Value As Single)
            _Dist = Value
        End Set
    End Property

    Private _Punkt As PointF = PointF.Empty
    Public Property Punkt() As PointF
        Get
            Return _Punkt
        End Get
        Set(ByVal Value As PointF)
            _Punkt = Value
        End Set
    End Property
End Class  ' Ende sortitems

Friend Class PolygonHelper
    ''' <summary>
    ''' Returns the component-wise difference p2 minus p1, not a scalar length: (1,2) and (4,6) give
    ''' (3,4).
    ''' </summary>
    Public Shared Function DistanzOf2PointsF(ByVal p1 As PointF, ByVal p2 As PointF) As PointF
        Return New PointF(p2.X - p1.X, p2.Y - p1.Y)
    End Function

    Public Shared Function DistanzOf2Points(ByVal p1 As Point, ByVal p2 As Point) As Point
        Return New Point(p2.X - p1.X, p2.Y - p1.Y)
    End Function
    Public Shared Function Kreuzung(ByVal p1 As PointF, ByVal p2 As PointF) As Double
        ' Bestimmt das Kreuzprodukt p1 x p2.
        Return p1.X * p2.Y - p2.X * p1.Y
    End Function

    ''' <summary>
    ''' Cross product of pk - pi with pj - pi. Its sign tells which side of the line pi-pj the point
    ''' pk lies on; zero means collinear.
    ''' </summary>
    Public Shared Function Direction(ByVal pi As PointF, ByVal pj As PointF, ByVal pk As PointF) As Double
        Return Kreuzung(PolygonHelper.DistanzOf2PointsF(pi, pk), PolygonHelper.DistanzOf2PointsF(pi, pj))
    End Function

    Public Shared Function Schneiden(ByVal l1p1 As PointF, ByVal l1p2 As PointF, ByVal l2p1 As PointF, ByVal l2p2 As PointF) As Boolean
        ' Liefert true, falls sich die Geraden schneiden.
        Dim d1 As Double = Direction(l2p1, l2p2, l1p1)
        Dim d2 As Double = Direction(l2p1, l2p2, l1p2)
        Dim d3 As Double = Direction(l1p1, l1p2, l2p1)
        Dim d4 As Double = Direction(l1p1, l1p2, l2p2)
        ' True when the endpoints of each segment lie strictly on opposite sides of the line
        ' through the other. A zero direction, meaning an endpoint on the other line, never
        ' counts.
        If ((d1 > 0 And d2 < 0) Or (d1 < 0 And d2 > 0)) And
            ((d3 > 0 And d4 < 0) Or (d3 < 0 And d4 > 0)) Then Return True
        Return False
    End Function
End Class
