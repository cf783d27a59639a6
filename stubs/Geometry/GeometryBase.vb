' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): what every geometry shares; predicates, overlay and distance are handed to NetTopologySuite; not ESRI's library.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>Base of Point, Polyline, Polygon, Multipoint, Envelope and GeometryBag.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry5, ESRI.ArcGIS.esriSystem.IClone, IRelationalOperator, IProximityOperator, ITopologicalOperator2, IHitTest, IMAware, IZAware

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Public Property MAware As Boolean Implements IMAware.MAware
        Public Property ZAware As Boolean Implements IZAware.ZAware
        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator.IsKnownSimple

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty

        ''' <summary>A copy of the coordinates only (Clone adds the attributes).</summary>
        Friend MustOverride Function CopyShape() As GeometryBase

        ''' <summary>Takes over the coordinates of a geometry of the same kind (ConstructUnion, Simplify).</summary>
        Friend Overridable Sub AssignFrom(ByVal other As GeometryBase)
            Throw New NotSupportedException("ConstructUnion into " & GeometryType.ToString())
        End Sub

        ''' <summary>The vertices by part, for HitTest.</summary>
        Friend Overridable Function HitParts() As IList(Of NG.CoordinateM())
            Return New List(Of NG.CoordinateM())
        End Function

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Global.ESRI.ArcGIS.Geometry.Envelope() With {.SpatialReference = SpatialReference}
                If Not IsEmpty Then
                    Dim e As NG.Envelope = GeometryConvert.ToNts(Me).EnvelopeInternal
                    env.XMin = e.MinX : env.YMin = e.MinY : env.XMax = e.MaxX : env.YMax = e.MaxY
                End If
                Return env
            End Get
        End Property

        ''' <summary>Coordinates stay as they are, but for geographic ones projected into the azimuthal equidistant
        ''' system of GetMeterPrj; the spatial reference is taken over.</summary>
        Public Overridable Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Dim pcs As ProjectedCoordinateSystem = TryCast(newReferenceSystem, ProjectedCoordinateSystem)
            If pcs IsNot Nothing AndAlso Not TypeOf SpatialReference Is IProjectedCoordinateSystem Then pcs.Forward(Me)
            SpatialReference = newReferenceSystem
        End Sub

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Dim c As GeometryBase = CopyShape()
            c.SpatialReference = SpatialReference : c.MAware = MAware : c.ZAware = ZAware : c.IsKnownSimple = IsKnownSimple
            Return c
        End Function

        ' ---- relational operators (NTS, with a small tolerance for points on lines and near touches) ----

        Private Function Disjoint(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Dim a As NG.Geometry = GeometryConvert.ToNts(Me), b As NG.Geometry = GeometryConvert.ToNts(other)
            If a.IsEmpty OrElse b.IsEmpty Then Return True
            Return a.Distance(b) > Tolerance(a, b)
        End Function

        Private Function EqualsGeometry(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Equals
            Dim a As NG.Geometry = GeometryConvert.ToNts(Me), b As NG.Geometry = GeometryConvert.ToNts(other)
            If a.IsEmpty OrElse b.IsEmpty Then Return a.IsEmpty AndAlso b.IsEmpty
            If a.Dimension <> b.Dimension Then Return False
            If a.EqualsTopologically(b) Then Return True
            Return NetTopologySuite.Algorithm.Distance.DiscreteHausdorffDistance.Distance(a, b) <= Tolerance(a, b)
        End Function

        Private Function Touches(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Dim a As NG.Geometry = GeometryConvert.ToNts(Me), b As NG.Geometry = GeometryConvert.ToNts(other)
            If a.IsEmpty OrElse b.IsEmpty Then Return False
            If a.Touches(b) Then Return True
            If a.Intersects(b) Then Return False
            Return a.Distance(b) <= Tolerance(a, b)
        End Function

        Private Function Within(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Within
            Dim a As NG.Geometry = GeometryConvert.ToNts(Me), b As NG.Geometry = GeometryConvert.ToNts(other)
            If a.IsEmpty OrElse b.IsEmpty Then Return False
            If a.Within(b) Then Return True
            If a.Dimension <> NG.Dimension.Point Then Return False
            ' a point a hair off the line or polygon (a computed snap point) counts as within,
            ' unless it sits on the line's end points (the boundary of a line)
            Dim tol As Double = Tolerance(a, b)
            If a.Distance(b) > tol Then Return False
            If b.Dimension = NG.Dimension.Surface Then Return True
            Dim bnd As NG.Geometry = b.Boundary
            Return bnd.IsEmpty OrElse a.Distance(bnd) > tol
        End Function

        ''' <summary>
        ''' The tolerance scales with the largest absolute coordinate of both envelopes and is never
        ''' below 1e-9. For example, coordinates reaching 500000 give 0.0005, and coordinates within
        ''' ±1 give 1e-9. ArcObjects' relational operators use the XY tolerance of the spatial
        ''' reference instead, which this stub never reads.
        ''' </summary>
        Friend Shared Function Tolerance(ByVal a As NG.Geometry, ByVal b As NG.Geometry) As Double
            Dim e As New NG.Envelope(a.EnvelopeInternal)
            e.ExpandToInclude(b.EnvelopeInternal)
            Dim big As Double = Math.Max(Math.Max(Math.Abs(e.MinX), Math.Abs(e.MaxX)), Math.Max(Math.Abs(e.MinY), Math.Abs(e.MaxY)))
            Return 0.000000001 * Math.Max(1.0, big)
        End Function

        Private Function ReturnDistance(ByVal other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return GeometryConvert.ToNts(Me).Distance(GeometryConvert.ToNts(other))
        End Function

        ' ---- topological operators ----

        Private Function Buffer(ByVal distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Dim r As IGeometry = GeometryConvert.FromNts(GeometryConvert.ToNts(Me).Buffer(distance), False)
            r.SpatialReference = SpatialReference
            Return r
        End Function

        Private Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim a As NG.Geometry = GeometryConvert.ToNts(Me)
            Dim r As NG.Geometry = a.Intersection(GeometryConvert.ToNts(other))
            ' esriGeometry2Dimension is the only dimension src asks for: keep the areas
            Dim dimension As Integer = If(resultDimension = esriGeometryDimension.esriGeometry2Dimension, 2, CInt(a.Dimension))
            Dim result As GeometryBase = GeometryConvert.FromNtsDimension(r, dimension, MAware OrElse IsM(other))
            FinishOverlay(result, New IGeometry() {Me, other})
            Return result
        End Function

        Private Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Dim result As GeometryBase = UnionOf(New IGeometry() {Me, other}, CInt(GeometryConvert.ToNts(Me).Dimension))
            Return result
        End Function

        ''' <summary>Replaces this geometry by the union of the bag's geometries.</summary>
        Private Sub ConstructUnion(ByVal geometries As IEnumGeometry) Implements ITopologicalOperator.ConstructUnion
            Dim bag As GeometryBag = TryCast(geometries, GeometryBag)
            ' This stub accepts only a GeometryBag and skips its Nothing entries. ArcObjects'
            ' ConstructUnion takes any IEnumGeometry.
            If bag Is Nothing Then Throw New ArgumentException("ConstructUnion needs a GeometryBag")
            Dim items As List(Of IGeometry) = bag.Items.Where(Function(g) g IsNot Nothing).ToList()
            Dim dimension As Integer = CInt(GeometryConvert.ToNts(Me).Dimension)
            If TypeOf Me Is Polyline Then dimension = 1
            If TypeOf Me Is Polygon Then dimension = 2
            Dim result As GeometryBase = UnionOf(items, dimension)
            AssignFrom(result)
            If items.Any(Function(g) IsM(g)) Then MAware = True
            If SpatialReference Is Nothing Then SpatialReference = bag.SpatialReference
        End Sub

        Public Overridable Sub Simplify() Implements ITopologicalOperator.Simplify
            ' The base class only marks the geometry simple and leaves its coordinates alone.
            ' ArcObjects' Simplify rewrites the geometry, fixing ring orientation,
            ' self-intersections and repeated vertices. Derived classes may override this method.
            IsKnownSimple = True
        End Sub

        Private Function UnionOf(ByVal items As IList(Of IGeometry), ByVal dimension As Integer) As GeometryBase
            Dim ngs As New List(Of NG.Geometry)
            For Each g As IGeometry In items
                If g IsNot Nothing Then ngs.Add(GeometryConvert.ToNts(g))
            Next
            Dim u As NG.Geometry = GeometryConvert.Factory.BuildGeometry(ngs).Union()
            If dimension = 1 Then
                ' connected lines become one path, as the paths of one reach do
                Dim merger As New NetTopologySuite.Operation.Linemerge.LineMerger()
                merger.Add(u)
                u = GeometryConvert.Factory.BuildGeometry(merger.GetMergedLineStrings())
            End If
            Dim result As GeometryBase = GeometryConvert.FromNtsDimension(u, dimension, items.Any(Function(g) IsM(g)))
            FinishOverlay(result, items)
            Return result
        End Function

        ''' <summary>
        ''' NTS overlay drops M and may turn lines around: a polyline result gets the direction and
        ''' the M values (interpolated) of the source lines it lies on.
        ''' </summary>
        Private Sub FinishOverlay(ByVal result As GeometryBase, ByVal sources As IEnumerable(Of IGeometry))
            result.SpatialReference = SpatialReference
            Dim line As Polyline = TryCast(result, Polyline)
            If line Is Nothing Then Return
            Dim lines As List(Of Polycurve) = sources.OfType(Of Polyline)().Cast(Of Polycurve)().ToList()
            line.FollowDirection(lines)
            If line.MAware Then line.DeriveM(lines.Where(Function(s) s.MAware).ToList())
        End Sub

        Friend Shared Function IsM(ByVal g As IGeometry) As Boolean
            Dim m As IMAware = TryCast(g, IMAware)
            Return m IsNot Nothing AndAlso m.MAware
        End Function

        ' ---- hit test ----

        Private Function HitTest(ByVal queryPoint As IPoint, ByVal searchRadius As Double, ByVal geometryPart As esriGeometryHitPartType, ByVal hitPoint As IPoint, ByRef hitDistance As Double, ByRef hitPartIndex As Integer, ByRef hitSegmentIndex As Integer, ByRef bRightSide As Boolean) As Boolean Implements IHitTest.HitTest
            Dim parts As IList(Of NG.CoordinateM()) = HitParts()
            Dim best As Double = Double.MaxValue, bestPart As Integer = -1, bestIndex As Integer = -1
            Dim bestPt As NG.CoordinateM = Nothing, right As Boolean = False
            If geometryPart = esriGeometryHitPartType.esriGeometryPartBoundary Then
                Dim spot As CurveSpot = Curves.Nearest(parts, queryPoint.X, queryPoint.Y)
                If spot.Part >= 0 Then
                    best = spot.Distance : bestPart = spot.Part : bestIndex = spot.Segment : bestPt = spot.Point : right = spot.RightSide
                End If
            Else
                For p As Integer = 0 To parts.Count - 1
                    Dim v As NG.CoordinateM() = parts(p)
                    For i As Integer = 0 To v.Length - 1
                        If geometryPart = esriGeometryHitPartType.esriGeometryPartEndpoint AndAlso i > 0 AndAlso i < v.Length - 1 Then Continue For
                        Dim d As Double = Math.Sqrt((v(i).X - queryPoint.X) ^ 2 + (v(i).Y - queryPoint.Y) ^ 2)
                        If d < best Then best = d : bestPart = p : bestIndex = i : bestPt = v(i)
                    Next
                Next
            End If
            If bestPart < 0 OrElse best > searchRadius Then Return False
            hitDistance = best : hitPartIndex = bestPart : hitSegmentIndex = bestIndex : bRightSide = right
            If hitPoint IsNot Nothing Then
                hitPoint.X = bestPt.X : hitPoint.Y = bestPt.Y : hitPoint.M = bestPt.M
                hitPoint.SpatialReference = SpatialReference
                Dim ma As IMAware = TryCast(hitPoint, IMAware)
                If ma IsNot Nothing Then ma.MAware = MAware
            End If
            Return True
        End Function

    End Class

    ''' <summary>A place on a set of paths: part, segment, fraction of the segment, distance along all parts.</summary>
    Friend Structure CurveSpot
        Public Part As Integer
        Public Segment As Integer
        Public Along As Double
        Public Distance As Double
        Public RightSide As Boolean
        Public Point As NG.CoordinateM
    End Structure

    ''' <summary>Own code for walking paths: lengths, points at distances, nearest points, M interpolation.</summary>
    Friend Module Curves

        Friend Function Lerp(ByVal a As NG.CoordinateM, ByVal b As NG.CoordinateM, ByVal t As Double) As NG.CoordinateM
            If t <= 0 Then Return New NG.CoordinateM(a.X, a.Y, a.M)
            If t >= 1 Then Return New NG.CoordinateM(b.X, b.Y, b.M)
            Return New NG.CoordinateM(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.M + (b.M - a.M) * t)
        End Function

        ''' <summary>The vertices without repeats of the same XY in a row.</summary>
        Friend Function Dedupe(ByVal v As IEnumerable(Of NG.CoordinateM)) As NG.CoordinateM()
            Dim result As New List(Of NG.CoordinateM)
            For Each c As NG.CoordinateM In v
                If result.Count = 0 OrElse result(result.Count - 1).X <> c.X OrElse result(result.Count - 1).Y <> c.Y Then result.Add(c)
            Next
            Return result.ToArray()
        End Function

        Friend Function SegLength(ByVal a As NG.Coordinate, ByVal b As NG.Coordinate) As Double
            Return Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
        End Function

        Friend Function PathLength(ByVal v As NG.CoordinateM()) As Double
            Dim len As Double = 0
            For i As Integer = 1 To v.Length - 1
                len += SegLength(v(i - 1), v(i))
            Next
            Return len
        End Function

        ''' <summary>The nearest place on the paths; the first one wins a tie. Part = -1 when there is no vertex.</summary>
        Friend Function Nearest(ByVal parts As IList(Of NG.CoordinateM()), ByVal x As Double, ByVal y As Double) As CurveSpot
            Dim best As New CurveSpot With {.Part = -1, .Distance = Double.MaxValue}
            Dim offset As Double = 0
            For p As Integer = 0 To parts.Count - 1
                Dim v As NG.CoordinateM() = parts(p)
                If v.Length = 1 Then
                    Dim d As Double = Math.Sqrt((v(0).X - x) ^ 2 + (v(0).Y - y) ^ 2)
                    If d < best.Distance Then best = New CurveSpot With {.Part = p, .Segment = 0, .Along = offset, .Distance = d, .Point = Lerp(v(0), v(0), 0)}
                End If
                For i As Integer = 0 To v.Length - 2
                    Dim a As NG.CoordinateM = v(i), b As NG.CoordinateM = v(i + 1)
                    Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
                    Dim len2 As Double = dx * dx + dy * dy
                    Dim t As Double = If(len2 = 0, 0, ((x - a.X) * dx + (y - a.Y) * dy) / len2)
                    t = Math.Max(0, Math.Min(1, t))
                    Dim q As NG.CoordinateM = Lerp(a, b, t)
                    Dim d As Double = Math.Sqrt((q.X - x) ^ 2 + (q.Y - y) ^ 2)
                    Dim segLen As Double = Math.Sqrt(len2)
                    If d < best.Distance Then
                        best = New CurveSpot With {.Part = p, .Segment = i, .Along = offset + t * segLen, .Distance = d, .Point = q,
                                                   .RightSide = (dx * (y - a.Y) - dy * (x - a.X)) < 0}
                    End If
                    offset += segLen
                Next
            Next
            Return best
        End Function

        ''' <summary>The point at a distance along all parts (clamped to the ends).</summary>
        Friend Function PointAt(ByVal parts As IList(Of NG.CoordinateM()), ByVal distance As Double) As NG.CoordinateM
            Dim last As NG.CoordinateM = Nothing
            Dim offset As Double = 0
            For Each v As NG.CoordinateM() In parts
                If v.Length = 0 Then Continue For
                If last Is Nothing AndAlso distance <= 0 Then Return Lerp(v(0), v(0), 0)
                For i As Integer = 0 To v.Length - 2
                    Dim segLen As Double = SegLength(v(i), v(i + 1))
                    If distance <= offset + segLen AndAlso segLen > 0 Then Return Lerp(v(i), v(i + 1), (distance - offset) / segLen)
                    offset += segLen
                Next
                last = v(v.Length - 1)
            Next
            If last Is Nothing Then Return Nothing
            Return Lerp(last, last, 0)
        End Function

        ''' <summary>The pieces of the parts between two distances along all parts.</summary>
        Friend Function SubPaths(ByVal parts As IList(Of NG.CoordinateM()), ByVal fromDistance As Double, ByVal toDistance As Double) As List(Of NG.CoordinateM())
            Dim result As New List(Of NG.CoordinateM())
            Dim offset As Double = 0
            For Each v As NG.CoordinateM() In parts
                Dim len As Double = PathLength(v)
                Dim a As Double = Math.Max(fromDistance, offset) - offset, b As Double = Math.Min(toDistance, offset + len) - offset
                If v.Length >= 2 AndAlso b > a Then
                    Dim piece As New List(Of NG.CoordinateM)
                    Dim walked As Double = 0
                    For i As Integer = 0 To v.Length - 2
                        Dim segLen As Double = SegLength(v(i), v(i + 1))
                        Dim s0 As Double = walked, s1 As Double = walked + segLen
                        If s1 > a AndAlso s0 <= b AndAlso segLen > 0 Then
                            If piece.Count = 0 Then piece.Add(Lerp(v(i), v(i + 1), (a - s0) / segLen))
                            If s1 < b Then piece.Add(Lerp(v(i + 1), v(i + 1), 0)) Else piece.Add(Lerp(v(i), v(i + 1), (b - s0) / segLen)) : Exit For
                        End If
                        walked = s1
                    Next
                    Dim clean As NG.CoordinateM() = Dedupe(piece)
                    If clean.Length >= 2 Then result.Add(clean)
                End If
                offset += len
            Next
            Return result
        End Function

        ''' <summary>The pieces of one path whose M lies between two measures, in the path's direction.</summary>
        Friend Function PiecesBetweenMeasures(ByVal v As NG.CoordinateM(), ByVal m0 As Double, ByVal m1 As Double) As List(Of NG.CoordinateM())
            Dim lo As Double = Math.Min(m0, m1), hi As Double = Math.Max(m0, m1)
            Dim result As New List(Of NG.CoordinateM())
            Dim piece As New List(Of NG.CoordinateM)
            Dim flush As Action = Sub()
                                      Dim clean As NG.CoordinateM() = Dedupe(piece)
                                      If clean.Length >= 2 Then result.Add(clean)
                                      piece.Clear()
                                  End Sub
            For i As Integer = 0 To v.Length - 2
                Dim a As NG.CoordinateM = v(i), b As NG.CoordinateM = v(i + 1)
                If Double.IsNaN(a.M) OrElse Double.IsNaN(b.M) Then flush() : Continue For
                ' the part of the segment with lo <= M <= hi, as fractions t0..t1
                Dim t0 As Double, t1 As Double
                If a.M = b.M Then
                    If a.M < lo OrElse a.M > hi Then t0 = 1 : t1 = 0 Else t0 = 0 : t1 = 1
                Else
                    Dim ta As Double = (lo - a.M) / (b.M - a.M), tb As Double = (hi - a.M) / (b.M - a.M)
                    t0 = Math.Max(0, Math.Min(ta, tb)) : t1 = Math.Min(1, Math.Max(ta, tb))
                End If
                If t0 > t1 Then flush() : Continue For
                If piece.Count > 0 AndAlso t0 > 0 Then flush()
                If piece.Count = 0 Then piece.Add(Lerp(a, b, t0))
                piece.Add(Lerp(a, b, t1))
                If t1 < 1 Then flush()
            Next
            flush()
            Return result
        End Function

        ''' <summary>Paths where one ends at the start of another are joined into one (directions kept).</summary>
        Friend Function JoinPaths(ByVal paths As IEnumerable(Of NG.CoordinateM())) As List(Of NG.CoordinateM())
            Dim result As List(Of NG.CoordinateM()) = paths.ToList()
            Dim joined As Boolean = True
            While joined
                joined = False
                For a As Integer = 0 To result.Count - 1
                    Dim last As NG.CoordinateM = result(a)(result(a).Length - 1)
                    Dim b As Integer = result.FindIndex(Function(p) p IsNot result(a) AndAlso p(0).X = last.X AndAlso p(0).Y = last.Y)
                    If b < 0 Then Continue For
                    result(a) = result(a).Concat(result(b).Skip(1)).ToArray()
                    result.RemoveAt(b)
                    joined = True
                    Exit For
                Next
            End While
            Return result
        End Function

        ''' <summary>The points of one path where M equals a measure (vertices counted once).</summary>
        Friend Function PointsAtMeasure(ByVal v As NG.CoordinateM(), ByVal m As Double) As List(Of NG.CoordinateM)
            Dim result As New List(Of NG.CoordinateM)
            For i As Integer = 0 To v.Length - 2
                Dim a As NG.CoordinateM = v(i), b As NG.CoordinateM = v(i + 1)
                If Double.IsNaN(a.M) OrElse Double.IsNaN(b.M) Then Continue For
                Dim q As NG.CoordinateM = Nothing
                If a.M = b.M Then
                    If a.M = m Then q = Lerp(a, a, 0)
                ElseIf m >= Math.Min(a.M, b.M) AndAlso m <= Math.Max(a.M, b.M) Then
                    q = Lerp(a, b, (m - a.M) / (b.M - a.M))
                    q.M = m
                End If
                If q IsNot Nothing AndAlso Not result.Any(Function(r) r.X = q.X AndAlso r.Y = q.Y) Then result.Add(q)
            Next
            Return result
        End Function

    End Module

End Namespace
