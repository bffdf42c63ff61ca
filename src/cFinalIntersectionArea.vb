' Computes where two polygons given as PointF lists overlap, returning either the overlap's
' outline or its area. PolygonIntersection is the entry point: it builds a cIntersectionLayers,
' which does all of its work inside its constructor, and then sets the winding direction of the
' traced result. The constructor first fixes the orientation of each input, then scans each
' polygon's edges against the other. Each scan yields an annotated vertex list that flags points
' lying inside the other polygon and inserts edge crossings in order along each edge. MergeListen
' then walks the two lists, switching from one to the other whenever it meets an outside point,
' until it returns to its starting point. It stores the traced outline in ListIntersection.
Imports System.Drawing.Drawing2D
Imports System.Drawing

Public Class PolygonIntersection

    ''' <summary>
    ''' Returns 0 when the polygons do not overlap or no outline was traced. Otherwise the traced
    ''' outline is reversed if cPolygon reports a positive area, and its area is then computed by
    ''' Geo.GetPolygonArea.
    ''' </summary>
    Public Overloads Shared Function GetPolygonIntersectionArea(ByVal polygon1 As System.Collections.Generic.List(Of System.Drawing.PointF), ByVal polygon2 As System.Collections.Generic.List(Of System.Drawing.PointF)) As Double
        Dim ilay As New cIntersectionLayers(polygon1, polygon2)
        If ilay.IsPolygonIntersection Then

            Dim listIntersection As List(Of PointF) = ilay.ListIntersection
            If listIntersection IsNot Nothing Then
                Dim poly As New cPolygon(listIntersection)
                ' Reverses the list in place, so the list passed to Geo.GetPolygonArea always has
                ' the orientation that cPolygon does not report as positive.
                If poly.isAreaPositiv Then
                    listIntersection.Reverse()
                End If
                poly.Dispose()
                Return Geo.GetPolygonArea(listIntersection)
            End If
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Same pipeline as GetPolygonIntersectionArea, but it returns the oriented outline itself, or
    ''' Nothing when there is no overlap.
    ''' </summary>
    Public Overloads Shared Function GetIntersectionPolygon(ByVal polygon1 As System.Collections.Generic.List(Of System.Drawing.PointF), ByVal polygon2 As System.Collections.Generic.List(Of System.Drawing.PointF)) As System.Collections.Generic.List(Of System.Drawing.PointF)
        Dim ilay As New cIntersectionLayers(polygon1, polygon2)
        If ilay.IsPolygonIntersection Then

            Dim listIntersection As List(Of PointF) = ilay.ListIntersection
            If listIntersection IsNot Nothing Then
                Dim poly As New cPolygon(listIntersection)
                If poly.isAreaPositiv Then
                    listIntersection.Reverse()
                End If
                poly.Dispose()
                Return listIntersection
            End If
        End If
        Return Nothing

    End Function


End Class

''' <summary>
''' Built once per pair of polygons. The constructor runs both scans, the merge and the overlap flag
''' in a fixed order, so the public properties are final as soon as New returns.
''' </summary>
Friend Class cIntersectionLayers
    Implements IDisposable

    Private m_LayerFacingSlab As List(Of PointF)
    Private m_LayerBaseSlab As List(Of PointF)
    Private m_ListIntersection As List(Of PointF)
    ''' <summary>
    ''' Scratch output of TestIntersectLines. Callers must read it right after a True result,
    ''' because the next successful test overwrites it.
    ''' </summary>
    Private m_IntersectPointF As PointF = Nothing
    ''' <summary>
    ''' Vertex lists built by the scans. Each entry pairs a point with a flag saying whether it lies
    ''' inside, or on the outline of, the other polygon.
    ''' </summary>
    Private m_FaceSlabListe As New List(Of cItem)
    Private m_BaseSlabListe As New List(Of cItem)
    Private m_FinalListe As New List(Of cItem)
    ''' <summary>
    ''' Count how many outside midpoint markers the first and second scans inserted.
    ''' </summary>
    Private _addpointF As Integer
    Private _addpointB As Integer
    Private _isPolygonIntersection As Boolean = False

    ''' <summary>
    ''' Reverses the caller's own list in place when cPolygon reports a negative area. The same
    ''' instance is returned, so the inputs to GetPolygonIntersectionArea are changed as a side
    ''' effect.
    ''' </summary>
    Private Shared Function TestForCounterClockwiseRotationOfPolygon(ByVal PointList As List(Of PointF)) As List(Of PointF)
        Dim p As New cPolygon(PointList)
        If p.Area < 0 Then
            PointList.Reverse()
        End If
        p.Dispose()
        Return PointList
    End Function

    Public Sub New(ByVal locList_F As System.Collections.Generic.List(Of System.Drawing.PointF), ByVal locList_B As System.Collections.Generic.List(Of System.Drawing.PointF))

        locList_F = TestForCounterClockwiseRotationOfPolygon(locList_F)
        locList_B = TestForCounterClockwiseRotationOfPolygon(locList_B)
        m_LayerFacingSlab = locList_F
        m_LayerBaseSlab = locList_B
        ' The order matters. Both scans must fill their lists before MergeListen reads them, and
        ' SetPolygonIntersection inspects the finished lists.
        FirstScanNew()
        SecondScanNew()
        MergeListen(FaceSlabListe, BaseSlabListe)
        SetPolygonIntersection(FaceSlabListe, BaseSlabListe)


    End Sub

    Public Property ListIntersection() As List(Of PointF)
        Get
            Return m_ListIntersection
        End Get
        Set(ByVal value As List(Of PointF))
            m_ListIntersection = value
        End Set
    End Property

    Private ReadOnly Property LayerBaseSlab() As System.Collections.Generic.List(Of System.Drawing.PointF)
        Get
            Return m_LayerBaseSlab
        End Get
    End Property
    Private ReadOnly Property LayerFacingSlab() As System.Collections.Generic.List(Of System.Drawing.PointF)
        Get
            Return m_LayerFacingSlab
        End Get
    End Property
    Public Property IsPolygonIntersection() As Boolean
        Get
            Return _isPolygonIntersection
        End Get
        Set(ByVal value As Boolean)
            _isPolygonIntersection = value
        End Set
    End Property

    ''' <summary>
    ''' Walks each edge of the facing polygon, P0 to P1, wrapping the last vertex back to index 0.
    ''' It records P0 with its inside/outline flag against the base polygon, then appends every
    ''' crossing with a base edge, ordered by distance from P0.
    ''' </summary>
    Private Sub FirstScanNew()

        Dim P0 As System.Drawing.PointF = Nothing, P1 As System.Drawing.PointF
        Dim p2 As System.Drawing.PointF = Nothing, p3 As System.Drawing.PointF
        Dim path As Drawing2D.GraphicsPath
        ' The inside test and the outline test both use the exact floats.
        Dim polyObj As cPolygon = GetPolyObjFromSlabLayer(LayerBaseSlab)

        path = locGraphicsPath(LayerBaseSlab)
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' Keyed by distance from P0, so iteration yields crossings in order along the edge. Two
        ' crossings at the same Single distance keep only the first one found.
        Dim temp_list As New SortedDictionary(Of Single, c_sortItem)
        Dim isInPoly As Boolean
        Dim tempsortItemB As c_sortItem
        Dim intersectFounded As Boolean
        Do
            P0 = LayerFacingSlab.Item(i)
            P1 = LayerFacingSlab.Item((i + 1) Mod LayerFacingSlab.Count)

            ' A vertex counts as inside when it is strictly inside the base polygon or lies on its
            ' outline, so touching vertices are treated as shared.
            isInPoly = polyObj.IsPointInsidePolygon(P0.X, P0.Y)
            If isInPoly = False Then
                isInPoly = IsPointOnOuterPath(P0, path)
            End If
            FaceSlabListe.Add(New cItem() With {.IsInPoly = isInPoly, .Punkt = P0})


            temp_list.Clear()
            j = 0
            Do
                p2 = LayerBaseSlab.Item(j)
                p3 = LayerBaseSlab.Item((j + 1) Mod LayerBaseSlab.Count)
                intersectFounded = TestIntersectLines(P0, P1, p2, p3)
                If intersectFounded Then
                    tempsortItemB = New c_sortItem() With {.Dist = Distanz2PointsF(m_IntersectPointF, P0), .Punkt = m_IntersectPointF}
                    If Not temp_list.ContainsKey(Distanz2PointsF(m_IntersectPointF, P0)) Then
                        temp_list.Add(tempsortItemB.Dist, tempsortItemB)
                    End If
                End If
                j = j + 1
            Loop Until j >= LayerBaseSlab.Count

            If temp_list.Count > 0 Then
                Dim tempP1 As System.Drawing.PointF = Nothing, tempP2 As System.Drawing.PointF = Nothing, tempIsInPoly As Boolean = False
                For Each kvp As KeyValuePair(Of Single, c_sortItem) In temp_list
                    tempP1 = FaceSlabListe(FaceSlabListe.Count - 1).Punkt
                    tempP2 = kvp.Value.Punkt
                    ' Tests the midpoint between the last stored point and the next crossing. If
                    ' that midpoint is outside, a marker with IsInPoly False is added there, which
                    ' tells MergeListen that this stretch leaves the other polygon and it must
                    ' switch lists.
                    tempIsInPoly = IsNextPointOnThisPathValide(tempP1, tempP2, polyObj)
                    If Not tempIsInPoly Then
                        FaceSlabListe.Add(New cItem() With {.IsInPoly = tempIsInPoly, .Punkt = New PointF((tempP1.X + tempP2.X) / 2, (tempP1.Y + tempP2.Y) / 2)})
                        _addpointF += 1
                    End If
                    ' Crossings lie on both outlines, so they are always flagged as inside.
                    FaceSlabListe.Add(New cItem With {.IsInPoly = True, .Punkt = kvp.Value.Punkt})
                Next

            End If
            i += 1
        Loop Until i >= LayerFacingSlab.Count
        polyObj.Dispose()
        path.Dispose()

        ' Drops repeated points, keeping the first occurrence, so that a vertex found again as a
        ' crossing does not appear twice in the walk.
        Dim distinctItems As List(Of cItem) = RemoveDoubleItems(FaceSlabListe)
        FaceSlabListe.Clear()
        For i = 0 To distinctItems.Count - 1
            FaceSlabListe.Add(distinctItems.Item(i))
        Next

    End Sub

    ''' <summary>
    ''' Mirror of FirstScanNew with the roles swapped. It walks the base polygon's edges and flags
    ''' its points against the facing polygon.
    ''' </summary>
    Private Sub SecondScanNew()

        Dim P0 As System.Drawing.PointF = Nothing, P1 As System.Drawing.PointF
        Dim p2 As System.Drawing.PointF = Nothing, p3 As System.Drawing.PointF
        Dim path As Drawing2D.GraphicsPath
        Dim polyObj As cPolygon = GetPolyObjFromSlabLayer(LayerFacingSlab)

        path = locGraphicsPath(LayerFacingSlab)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim temp_list As New SortedDictionary(Of Single, c_sortItem)
        Dim isInPoly As Boolean
        Dim tempsortItemB As c_sortItem
        Dim intersectFounded As Boolean
        Do
            P0 = LayerBaseSlab.Item(j)
            P1 = LayerBaseSlab.Item((j + 1) Mod LayerBaseSlab.Count)
            isInPoly = polyObj.IsPointInsidePolygon(P0.X, P0.Y)
            If isInPoly = False Then
                isInPoly = IsPointOnOuterPath(P0, path)
            End If
            BaseSlabListe.Add(New cItem() With {.IsInPoly = isInPoly, .Punkt = P0})

            temp_list.Clear()
            i = 0
            Do
                p2 = LayerFacingSlab.Item(i)
                p3 = LayerFacingSlab.Item((i + 1) Mod LayerFacingSlab.Count)
                intersectFounded = TestIntersectLines(P0, P1, p2, p3)
                If intersectFounded Then
                    tempsortItemB = New c_sortItem() With {.Dist = Distanz2PointsF(m_IntersectPointF, P0), .Punkt = m_IntersectPointF}
                    If Not temp_list.ContainsKey(Distanz2PointsF(m_IntersectPointF, P0)) Then
                        temp_list.Add(tempsortItemB.Dist, tempsortItemB)
                    End If
                End If
                i += 1
            Loop Until i >= LayerFacingSlab.Count

            Dim tempP1 As System.Drawing.PointF = Nothing, tempP2 As System.Drawing.PointF = Nothing, tempIsInPoly As Boolean = False
            If temp_list.Count > 0 Then

                For Each kvp As KeyValuePair(Of Single, c_sortItem) In temp_list

                    tempP1 = BaseSlabListe(BaseSlabListe.Count - 1).Punkt
                    tempP2 = kvp.Value.Punkt
                    tempIsInPoly = IsNextPointOnThisPathValide(tempP1, tempP2, polyObj)
                    If Not tempIsInPoly Then
                        BaseSlabListe.Add(New cItem() With {.IsInPoly = tempIsInPoly, .Punkt = New PointF((tempP1.X + tempP2.X) / 2, (tempP1.Y + tempP2.Y) / 2)})
                        _addpointB += 1
                    End If
                    BaseSlabListe.Add(New cItem With {.IsInPoly = True, .Punkt = kvp.Value.Punkt})

                Next
            End If
            j += 1
        Loop Until j >= LayerBaseSlab.Count
        polyObj.Dispose()
        path.Dispose()
        Dim distinctItems As List(Of cItem) = RemoveDoubleItems(BaseSlabListe)
        BaseSlabListe.Clear()
        For i = 0 To distinctItems.Count - 1
            BaseSlabListe.Add(distinctItems.Item(i))
        Next

    End Sub

    ''' <summary>
    ''' Keeps the first item for each exactly equal PointF and preserves the original order.
    ''' Near-equal points with tiny float differences are kept as separate items.
    ''' </summary>
    Private Shared Function RemoveDoubleItems(ByVal List As List(Of cItem)) As List(Of cItem)
        Dim xCollect As New Dictionary(Of PointF, cItem)
        Dim xResult As New List(Of cItem)
        For Each crun As cItem In List
            If Not xCollect.ContainsKey(crun.Punkt) Then
                xCollect.Add(crun.Punkt, crun)
                xResult.Add(crun)
            End If
        Next
        Return xResult
    End Function

    ''' <summary>
    ''' Traces the overlap outline by walking liste1 and liste2. It follows inside points along one
    ''' list, and on reaching an outside point it jumps to the same point in the other list and
    ''' continues there.
    ''' </summary>
    Private Sub MergeListen(ByVal liste1 As List(Of cItem), ByVal liste2 As List(Of cItem))

        Dim a_list(1) As List(Of cItem)
        a_list(0) = liste1
        a_list(1) = liste2
        Dim a_L As Integer = 0
        Dim i As Integer = 0 'Startpunkt
        Dim locList As New List(Of System.Drawing.PointF)
        Dim endReached As Boolean = False
        Dim insidePoints As Integer = 0

        For j = 0 To a_list(0).Count - 1 Step 1
            If a_list(0).Item(j).IsInPoly Then insidePoints += 1
        Next
        ' If no point of the first list is flagged, or every point is, the outline is taken whole
        ' from one list without tracing.
        If insidePoints = 0 Or insidePoints = a_list(0).Count Then
            'kein Schnitt
            If Not insidePoints = 0 Then
                ' Every facing point is inside the base polygon, so the facing polygon itself is
                ' the overlap.
                a_L = 0
            Else
                ' No facing point is flagged, so the base list is returned as the outline.
                a_L = 1
            End If

            For k = 0 To a_list(a_L).Count - 1
                locList.Add(a_list(a_L).Item(k).Punkt)
            Next
            Me.ListIntersection = locList

        Else

            ' Finds the first flagged point of the first list to use as the start. Since some but
            ' not all points are flagged here, such a point exists.
            Do While a_list(a_L).Item(i).IsInPoly = False And i < a_list(a_L).Count
                i += 1
            Loop

            If i < a_list(a_L).Count Then
                locList.Add(a_list(a_L).Item(i).Punkt)
            Else
                a_L = 1
                i = 0
                Do While a_list(a_L).Item(i).IsInPoly = False Or i < a_list(a_L).Count
                    i += 1
                Loop

                If i < a_list(a_L).Count Then
                    locList.Add(a_list(a_L).Item(i).Punkt)
                    If locList.Count > liste1.Count + liste2.Count Then
                        Throw New Exception(String.Format("Please check your Geometrie.{0}It was not possible to calculate a intersection area", Environment.NewLine))
                    End If
                End If
            End If
            i = (i + 1) Mod a_list(a_L).Count

            ' Closure check uses exact coordinates here. The later checks use the 0.01 tolerance
            ' of IsPointF_1_NearlyEqualTo_PointF_2.
            endReached = a_list(a_L).Item(i).Punkt.X = locList(0).X And a_list(a_L).Item(i).Punkt.Y = locList(0).Y
            Dim p_count As Integer = 0
            Do Until endReached

                p_count += 1

                ' Copies consecutive inside points until an outside point, such as a midpoint
                ' marker, is reached or the walk is back at the start.
                Do Until a_list(a_L).Item(i).IsInPoly = False Or endReached
                    locList.Add(a_list(a_L).Item(i).Punkt)
                    i = (i + 1) Mod a_list(a_L).Count
                    endReached = IsPointF_1_NearlyEqualTo_PointF_2(a_list(a_L).Item(i).Punkt, locList(0))
                Loop
                If endReached = False Then
                    ' Switches to the other list and resumes from the last point added. If that
                    ' point has no match there, points are removed from the end of locList until
                    ' one does.
                    a_L = (a_L + 1) Mod 2
                    i = FindIndexInListe(locList(locList.Count - 1), a_list(a_L))
                    Do Until i >= 0
                            locList.RemoveAt(locList.Count - 1)
                            i = FindIndexInListe(locList(locList.Count - 1), a_list(a_L))
                    Loop
                    i = (i + 1) Mod a_list(a_L).Count
                End If
                endReached = IsPointF_1_NearlyEqualTo_PointF_2(a_list(a_L).Item(i).Punkt, locList(0))
                ' Stops after more outer passes than the two lists have points together, which
                ' bounds the loop on geometry that never closes.
                If p_count > liste1.Count + liste2.Count Then
                    Exit Do
                End If
            Loop
            Me.ListIntersection = locList
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first item matching Punkt exactly or within 0.001 on both axes, or
    ''' -1 when none matches.
    ''' </summary>
    Private Function FindIndexInListe(ByVal Punkt As PointF, ByVal s As List(Of cItem)) As Integer
        For i = 0 To s.Count - 1
            If s.Item(i).Punkt.Equals(Punkt) OrElse (IsEqual(s.Item(i).Punkt.X, Punkt.X) AndAlso IsEqual(s.Item(i).Punkt.Y, Punkt.Y)) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Private Shared Function IsEqual(ByVal value1 As Double, ByVal value2 As Double) As Boolean
        Return System.Math.Abs(value1 - value2) <= 0.001
    End Function

    ''' <summary>
    ''' Tolerance of 0.01 per axis. For example, (1, 1) and (1.005, 0.998) count as equal, while (1,
    ''' 1) and (1.02, 1) do not.
    ''' </summary>
    Private Shared Function IsPointF_1_NearlyEqualTo_PointF_2(ByVal P0 As PointF, ByVal P1 As PointF) As Boolean

        If ((System.Math.Abs(P0.X - P1.X) <= 0.01) AndAlso (System.Math.Abs(P0.Y - P1.Y) <= 0.01)) Then
            Return (True)
        Else
            Return (False)
        End If

    End Function

    ''' <summary>
    ''' Copies every vertex into a new cPolygon. The caller disposes it.
    ''' </summary>
    Private Shared Function GetPolyObjFromSlabLayer(ByVal Slab As List(Of PointF)) As cPolygon
        Dim tempClass As New cPolygon
        tempClass.Clear()

        For i = 0 To Slab.Count - 1
            tempClass.AddItem(Slab(i))
        Next
        Return tempClass
    End Function

    ''' <summary>
    ''' Euclidean distance rounded to Single, for example (0,0) to (3,4) gives 5. It is used as the
    ''' sort key for crossings along an edge.
    ''' </summary>
    Private Shared Function Distanz2PointsF(ByVal p0 As PointF, ByVal p1 As PointF) As Single

        Dim a As Double = System.Math.Abs(p0.X - p1.X)
        Dim b As Double = System.Math.Abs(p0.Y - p1.Y)
        Return CSng(System.Math.Sqrt(System.Math.Pow(a, 2) + System.Math.Pow(b, 2)))

    End Function

    ''' <summary>
    ''' Segment intersection of P0-P1 with P2-P3. t is the position along P0-P1 and s the position
    ''' along P2-P3, and both must lie in [0,1]. Example: P0=(0,0), P1=(2,0), P2=(1,-1), P3=(1,1)
    ''' gives denominator -4, s=0.5 and t=0.5, so the crossing stored is (1,0).
    ''' </summary>
    Private Function TestIntersectLines(ByVal P0 As PointF, ByVal P1 As PointF, ByVal P2 As PointF, ByVal P3 As PointF) As Boolean

        ' Segments that share an exact endpoint are not reported as crossing, so a polygon vertex
        ' lying on the other outline is handled by the inside/outline flag instead.
        If P0.Equals(P2) Or P0.Equals(P3) Then
            Return False
        ElseIf P1.Equals(P2) Or P1.Equals(P3) Then
            Return False

        Else
            Dim ux As Single = P1.X - P0.X, uy As Single = P1.Y - P0.Y
            Dim vx As Single = P3.X - P2.X, vy As Single = P3.Y - P2.Y

            ' A zero cross product means the edges are parallel or collinear. No single crossing
            ' exists, so both divisions below are skipped.
            If (vx * uy) - (vy * ux) = 0 Then
                Return False
            End If
            Dim s As Single = ((ux * (P2.Y - P0.Y)) + (uy * (P0.X - P2.X))) / ((vx * uy) - (vy * ux))
            Dim t As Single = ((vx * (P0.Y - P2.Y)) + (vy * (P2.X - P0.X))) / ((vy * ux) - (vx * uy))

            Dim intersect As Boolean = ((s >= 0) And (s <= 1) And (t >= 0) And (t <= 1))

            If intersect Then
                m_IntersectPointF.X = P0.X + (t * ux)
                m_IntersectPointF.Y = P0.Y + (t * uy)
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Private ReadOnly Property FaceSlabListe() As List(Of cItem)
        Get
            Return m_FaceSlabListe
        End Get
    End Property
    Private ReadOnly Property BaseSlabListe() As List(Of cItem)
        Get
            Return m_BaseSlabListe
        End Get
    End Property
    Private ReadOnly Property FinalListe() As List(Of cItem)
        Get
            Return m_FinalListe
        End Get
    End Property

    ''' <summary>
    ''' Uses GraphicsPath.IsOutlineVisible with a 1-unit pen, so points on the outline, or within
    ''' the pen's stroke around it, count as on the path.
    ''' </summary>
    Private Shared Function IsPointOnOuterPath(ByVal Pu As System.Drawing.PointF, ByVal path As Drawing2D.GraphicsPath) As Boolean

        Dim foundP As Boolean
        Using outlinePen As New System.Drawing.Pen(Color.Transparent, 1.0!)
            foundP = path.IsOutlineVisible(Pu, outlinePen)
        End Using
        Return foundP
    End Function

    ''' <summary>
    ''' Checks whether the stretch from P0 to P1 lies inside Poly by testing only its midpoint.
    ''' </summary>
    Private Shared Function IsNextPointOnThisPathValide(ByVal P0 As PointF, ByVal P1 As PointF, ByVal Poly As cPolygon) As Boolean

        Dim p As New PointF((P0.X + P1.X) / 2, (P0.Y + P1.Y) / 2)
        Return Poly.IsPointInsidePolygon(p.X, p.Y)

    End Function

    ''' <summary>
    ''' Builds a closed GraphicsPath from the points, used only for outline tests. The caller must
    ''' dispose it.
    ''' </summary>
    Private Shared Function locGraphicsPath(ByVal Punkte As List(Of PointF)) As Drawing2D.GraphicsPath

        Dim locPointListe(Punkte.Count - 1) As PointF
        Dim Path As New Drawing2D.GraphicsPath
        For i = 0 To Punkte.Count - 1
            locPointListe(i) = Punkte(i)
        Next
        Path.StartFigure()
        Path.AddPolygon(locPointListe)
        Path.CloseFigure()

        Return Path

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Sets the flag to True as soon as any point in either list is flagged inside. Otherwise it
    ''' keeps its default False, which makes the public functions return 0 or Nothing.
    ''' </summary>
    Private Sub SetPolygonIntersection(ByVal liste1 As List(Of cItem), ByVal liste2 As List(Of cItem))

        For Each l As cItem In liste1
            If l.IsInPoly Then
                Me._isPolygonIntersection = True
                Exit Sub
            End If

        Next
        For Each l As cItem In liste2
            If l.IsInPoly Then
                Me._isPolygonIntersection = True
                Exit Sub
            End If

        Next

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
