' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): Polyline and Polygon, parts of XYM vertices with own code for measures along the curve; not ESRI's library.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>Paths (Polyline) or rings (Polygon) of vertices with X, Y and M.</summary>
    Public MustInherit Class Polycurve
        Inherits GeometryBase
        Implements IPolycurve, IMCollection, IGeometryCollection, IPointCollection4, ITransform2D

        Friend ReadOnly Parts As New List(Of NG.CoordinateM())

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Not Parts.Any(Function(p) p.Length > 0)
            End Get
        End Property

        Friend Function MakePoint(ByVal c As NG.Coordinate) As IPoint
            Return Global.ESRI.ArcGIS.Geometry.Point.FromCoordinate(c, SpatialReference, MAware)
        End Function

        Friend Overrides Function HitParts() As IList(Of NG.CoordinateM())
            Return Parts
        End Function

        Friend Overrides Sub AssignFrom(ByVal other As GeometryBase)
            Dim pc As Polycurve = TryCast(other, Polycurve)
            If pc Is Nothing OrElse (TypeOf pc Is Polygon) <> (TypeOf Me Is Polygon) Then MyBase.AssignFrom(other)
            Parts.Clear()
            Parts.AddRange(pc.Parts)
        End Sub

        Protected Function CopyPartsInto(ByVal target As Polycurve) As Polycurve
            For Each v As NG.CoordinateM() In Parts
                target.Parts.Add(v.Select(Function(c) New NG.CoordinateM(c.X, c.Y, c.M)).ToArray())
            Next
            Return target
        End Function

        ' ---- ICurve ----

        Public ReadOnly Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Dim first As NG.CoordinateM() = Parts.FirstOrDefault(Function(p) p.Length > 0)
                Return MakePoint(If(first Is Nothing, Nothing, first(0)))
            End Get
        End Property

        Public ReadOnly Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Dim last As NG.CoordinateM() = Parts.LastOrDefault(Function(p) p.Length > 0)
                Return MakePoint(If(last Is Nothing, Nothing, last(last.Length - 1)))
            End Get
        End Property

        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return Parts.Sum(Function(p) Curves.PathLength(p))
            End Get
        End Property

        Private Sub SetPoint(ByVal outPoint As IPoint, ByVal c As NG.CoordinateM)
            If outPoint Is Nothing Then Return
            If c Is Nothing Then
                outPoint.X = Double.NaN : outPoint.Y = Double.NaN : outPoint.M = Double.NaN
            Else
                outPoint.X = c.X : outPoint.Y = c.Y : outPoint.M = c.M
            End If
            outPoint.SpatialReference = SpatialReference
            Dim ma As IMAware = TryCast(outPoint, IMAware)
            If ma IsNot Nothing Then ma.MAware = MAware
        End Sub

        ''' <summary>
        ''' The extension argument is ignored, so a distance beyond either end is never met by
        ''' extending the end tangents. ArcObjects does extend them when extension is not
        ''' esriNoExtension.
        ''' </summary>
        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
            Dim d As Double = If(asRatio, distanceAlongCurve * Length, distanceAlongCurve)
            SetPoint(outPoint, Curves.PointAt(Parts, d))
        End Sub

        ''' <summary>The nearest point on the curve (M interpolated), how far along (a ratio when asRatio), how far off and on which side.</summary>
        Public Sub QueryPointAndDistance(ByVal extension As esriSegmentExtension, ByVal inPoint As IPoint, ByVal asRatio As Boolean, ByVal outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements ICurve.QueryPointAndDistance
            ' extension is ignored here too, so the nearest point is always sought on the curve
            ' itself. ArcObjects can instead extend the curve's ends when asked.
            Dim spot As CurveSpot = Curves.Nearest(Parts, inPoint.X, inPoint.Y)
            If spot.Part < 0 Then
                SetPoint(outPoint, Nothing)
                distanceAlongCurve = 0 : distanceFromCurve = 0 : bRightSide = False
                Return
            End If
            SetPoint(outPoint, spot.Point)
            Dim len As Double = Length
            distanceAlongCurve = If(asRatio, If(len = 0, 0, spot.Along / len), spot.Along)
            distanceFromCurve = spot.Distance
            bRightSide = spot.RightSide
        End Sub

        Public Sub GetSubcurve(ByVal fromDistance As Double, ByVal toDistance As Double, ByVal asRatio As Boolean, ByRef outSubcurve As ICurve) Implements ICurve.GetSubcurve
            Dim len As Double = Length
            Dim d0 As Double = If(asRatio, fromDistance * len, fromDistance), d1 As Double = If(asRatio, toDistance * len, toDistance)
            Dim result As New Polyline() With {.SpatialReference = SpatialReference, .MAware = MAware, .ZAware = ZAware}
            result.Parts.AddRange(Curves.SubPaths(Parts, Math.Min(d0, d1), Math.Max(d0, d1)))
            outSubcurve = result
        End Sub

        Public Sub ReverseOrientation() Implements ICurve.ReverseOrientation
            Parts.Reverse()
            For Each v As NG.CoordinateM() In Parts
                System.Array.Reverse(v)
            Next
        End Sub

        ' ---- IMCollection ----

        Private Function Measures() As IEnumerable(Of Double)
            Return Parts.SelectMany(Function(p) p).Select(Function(c) c.M).Where(Function(m) Not Double.IsNaN(m))
        End Function

        Public ReadOnly Property MMin As Double Implements IMCollection.MMin
            Get
                Return If(Measures().Any(), Measures().Min(), Double.NaN)
            End Get
        End Property

        Public ReadOnly Property MMax As Double Implements IMCollection.MMax
            Get
                Return If(Measures().Any(), Measures().Max(), Double.NaN)
            End Get
        End Property

        ' ---- IGeometryCollection (the parts) and IPointCollection (all vertices) ----

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Parts.Count
            End Get
        End Property

        ''' <summary>Appends the parts of another polyline or polygon (there is no path class).</summary>
        Public Sub AddGeometry(ByVal inGeometry As IGeometry) Implements IGeometryCollection.AddGeometry
            ' Only a polyline or polygon is accepted, and its parts are copied in. ArcObjects
            ' expects a single path or ring here.
            Dim pc As Polycurve = TryCast(inGeometry, Polycurve)
            If pc Is Nothing Then Throw New ArgumentException("AddGeometry takes a polyline or polygon here")
            CType(pc.CopyShape(), Polycurve).Parts.ForEach(Sub(v) Parts.Add(v))
        End Sub

        Public Sub AddGeometryCollection(ByVal newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            Dim bag As GeometryBag = TryCast(newGeometries, GeometryBag)
            If bag IsNot Nothing Then
                bag.Items.ForEach(Sub(g) AddGeometry(g))
            Else
                AddGeometry(CType(newGeometries, IGeometry))
            End If
        End Sub

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(p) p.Length)
            End Get
        End Property

        Public ReadOnly Property Point(ByVal index As Integer) As IPoint Implements IPointCollection.Point
            Get
                For Each v As NG.CoordinateM() In Parts
                    If index < v.Length Then Return MakePoint(v(index))
                    index -= v.Length
                Next
                Throw New ArgumentOutOfRangeException(NameOf(index))
            End Get
        End Property

        ' ---- overlay helpers ----

        ''' <summary>Each part is turned to run the way the source line under its first segment runs.</summary>
        Friend Sub FollowDirection(ByVal sources As IList(Of Polycurve))
            If sources.Count = 0 Then Return
            For i As Integer = 0 To Parts.Count - 1
                Dim v As NG.CoordinateM() = Parts(i)
                If v.Length < 2 Then Continue For
                Dim mx As Double = (v(0).X + v(1).X) / 2, my As Double = (v(0).Y + v(1).Y) / 2
                Dim best As CurveSpot = Nothing, bestSource As Polycurve = Nothing
                For Each s As Polycurve In sources
                    Dim spot As CurveSpot = Curves.Nearest(s.Parts, mx, my)
                    If spot.Part >= 0 AndAlso (bestSource Is Nothing OrElse spot.Distance < best.Distance) Then best = spot : bestSource = s
                Next
                If bestSource Is Nothing Then Continue For
                Dim sv As NG.CoordinateM() = bestSource.Parts(best.Part)
                If sv.Length < 2 Then Continue For
                Dim a As NG.CoordinateM = sv(best.Segment), b As NG.CoordinateM = sv(best.Segment + 1)
                If (b.X - a.X) * (v(1).X - v(0).X) + (b.Y - a.Y) * (v(1).Y - v(0).Y) < 0 Then System.Array.Reverse(v)
            Next
        End Sub

        ''' <summary>
        ''' Each vertex gets the M of the source line it lies on (interpolated; overlay drops M or
        ''' keeps that of an arbitrary input). Where two sources meet, the one that also runs under
        ''' the neighbouring segment is taken. A vertex on no M-aware source keeps what it has.
        ''' </summary>
        Friend Sub DeriveM(ByVal sources As IList(Of Polycurve))
            If sources.Count = 0 Then Return
            For Each v As NG.CoordinateM() In Parts
                For i As Integer = 0 To v.Length - 1
                    Dim tol As Double = 0.000000001 * Math.Max(1.0, Math.Max(Math.Abs(v(i).X), Math.Abs(v(i).Y)))
                    Dim j As Integer = If(i < v.Length - 1, i + 1, i - 1)
                    Dim qx As Double = If(j < 0, v(i).X, (v(i).X + v(j).X) / 2), qy As Double = If(j < 0, v(i).Y, (v(i).Y + v(j).Y) / 2)
                    Dim bestScore As Double = Double.MaxValue
                    For Each s As Polycurve In sources
                        Dim spot As CurveSpot = Curves.Nearest(s.Parts, v(i).X, v(i).Y)
                        If spot.Part < 0 OrElse spot.Distance > tol Then Continue For
                        Dim score As Double = spot.Distance + Curves.Nearest(s.Parts, qx, qy).Distance
                        If score < bestScore Then bestScore = score : v(i).M = spot.Point.M
                    Next
                Next
            Next
        End Sub

        Protected Sub SetParts(ByVal g As GeometryBase)
            Parts.Clear()
            Parts.AddRange(CType(g, Polycurve).Parts)
        End Sub
    End Class

    Public Class Polyline
        Inherits Polycurve
        Implements IPolyline6

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Friend Overrides Function CopyShape() As GeometryBase
            Return CopyPartsInto(New Polyline())
        End Function

        ''' <summary>Drops repeated vertices (zero-length segments) and parts that have no length left.</summary>
        Public Overrides Sub Simplify()
            Dim kept As List(Of NG.CoordinateM()) = Parts.Select(Function(p) Curves.Dedupe(p)).Where(Function(p) p.Length >= 2).ToList()
            Parts.Clear()
            Parts.AddRange(kept)
            MyBase.Simplify()
        End Sub
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    ''' <summary>Rings: outer rings clockwise, holes counter-clockwise. src never creates one with New; overlay results are polygons.</summary>
    Public Class Polygon
        Inherits Polycurve
        Implements IPolygon, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Friend Overrides Function CopyShape() As GeometryBase
            Return CopyPartsInto(New Polygon())
        End Function

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                ' An area taken from NetTopologySuite is never negative, so ring orientation has
                ' no effect here. In ArcObjects, a polygon that has not been simplified and whose
                ' rings run counter-clockwise gives a negative area.
                Return GeometryConvert.ToNts(Me).Area
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim g As NG.Geometry = GeometryConvert.ToNts(Me)
                Return MakePoint(If(g.IsEmpty, Nothing, g.Centroid.Coordinate))
            End Get
        End Property

        ''' <summary>Repairs the rings (GeometryFixer) and orients them.</summary>
        Public Overrides Sub Simplify()
            Dim fixedGeometry As NG.Geometry = NetTopologySuite.Geometries.Utilities.GeometryFixer.Fix(GeometryConvert.ToNts(Me))
            SetParts(GeometryConvert.FromNtsDimension(fixedGeometry, 2, MAware))
            MyBase.Simplify()
        End Sub
    End Class

End Namespace
