' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): Point, Multipoint, Envelope and GeometryBag; not ESRI's library.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>A point; X and Y are NaN (empty) until set, M is NaN until set.</summary>
    Public Class Point
        Inherits GeometryBase
        Implements IPoint

        Public Property X As Double = Double.NaN Implements IPoint.X
        Public Property Y As Double = Double.NaN Implements IPoint.Y
        Public Property M As Double = Double.NaN Implements IPoint.M

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(X) OrElse Double.IsNaN(Y)
            End Get
        End Property

        Friend Overrides Function CopyShape() As GeometryBase
            Return New Point() With {.X = X, .Y = Y, .M = M}
        End Function

        Friend Overrides Sub AssignFrom(ByVal other As GeometryBase)
            Dim p As Point = TryCast(other, Point)
            If p Is Nothing Then MyBase.AssignFrom(other)
            X = p.X : Y = p.Y : M = p.M
        End Sub

        Friend Overrides Function HitParts() As IList(Of NG.CoordinateM())
            Dim parts As New List(Of NG.CoordinateM())
            If Not IsEmpty Then parts.Add(New NG.CoordinateM() {New NG.CoordinateM(X, Y, M)})
            Return parts
        End Function

        Friend Shared Function FromCoordinate(ByVal c As NG.Coordinate, ByVal sr As ISpatialReference, ByVal mAware As Boolean) As Point
            Dim p As New Point() With {.SpatialReference = sr, .MAware = mAware}
            If c IsNot Nothing Then p.X = c.X : p.Y = c.Y : p.M = c.M
            Return p
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Multipoint
        Inherits GeometryBase
        Implements IMultipoint, IPointCollection4

        Friend ReadOnly Points As New List(Of NG.CoordinateM)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Points.Count = 0
            End Get
        End Property

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Points.Count
            End Get
        End Property

        Public ReadOnly Property Point(ByVal index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Global.ESRI.ArcGIS.Geometry.Point.FromCoordinate(Points(index), SpatialReference, MAware)
            End Get
        End Property

        Friend Overrides Function CopyShape() As GeometryBase
            Dim c As New Multipoint()
            c.Points.AddRange(Points.Select(Function(p) New NG.CoordinateM(p.X, p.Y, p.M)))
            Return c
        End Function

        Friend Overrides Sub AssignFrom(ByVal other As GeometryBase)
            Dim mp As Multipoint = TryCast(other, Multipoint)
            If mp Is Nothing Then MyBase.AssignFrom(other)
            Points.Clear() : Points.AddRange(mp.Points)
        End Sub

        Friend Overrides Function HitParts() As IList(Of NG.CoordinateM())
            Return Points.Select(Function(p) New NG.CoordinateM() {p}).ToList()
        End Function

        ''' <summary>
        ''' Only points with exactly the same X and Y count as duplicates here, and M is not
        ''' compared. ArcObjects treats points that lie within the spatial reference's XY tolerance
        ''' of each other as the same point.
        ''' </summary>
        Public Overrides Sub Simplify()
            Dim kept As New List(Of NG.CoordinateM)
            For Each p As NG.CoordinateM In Points
                If Not kept.Any(Function(k) k.X = p.X AndAlso k.Y = p.Y) Then kept.Add(p)
            Next
            Points.Clear() : Points.AddRange(kept)
            MyBase.Simplify()
        End Sub
    End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope, IArea

        Private _xMin As Double
        Private _yMin As Double
        Private _xMax As Double
        Private _yMax As Double
        Private _isEmpty As Boolean = True

        Public Overrides ReadOnly Property Envelope As IEnvelope
            Get
                Return Me
            End Get
        End Property

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return _isEmpty
            End Get
        End Property

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return _xMin
            End Get
            Set(ByVal value As Double)
                _xMin = value
                _isEmpty = False
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return _yMin
            End Get
            Set(ByVal value As Double)
                _yMin = value
                _isEmpty = False
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return _xMax
            End Get
            Set(ByVal value As Double)
                _xMax = value
                _isEmpty = False
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return _yMax
            End Get
            Set(ByVal value As Double)
                _yMax = value
                _isEmpty = False
            End Set
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return _xMax - _xMin
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return _yMax - _yMin
            End Get
        End Property

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return If(_isEmpty, 0, Width * Height)
            End Get
        End Property

        ''' <summary>The centre of the envelope.</summary>
        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim p As New Point()
                If Not _isEmpty Then p.X = (_xMin + _xMax) / 2 : p.Y = (_yMin + _yMax) / 2
                Return p
            End Get
        End Property

        Public Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean) Implements IEnvelope.Expand
            If _isEmpty Then Return
            If asRatio Then
                Dim halfW As Double = (_xMax - _xMin) * dx / 2
                Dim halfH As Double = (_yMax - _yMin) * dy / 2
                Dim cx As Double = (_xMin + _xMax) / 2
                Dim cy As Double = (_yMin + _yMax) / 2
                _xMin = cx - halfW : _xMax = cx + halfW
                _yMin = cy - halfH : _yMax = cy + halfH
            Else
                _xMin -= dx : _xMax += dx
                _yMin -= dy : _yMax += dy
            End If
        End Sub

        Public Sub CenterAt(ByVal p As IPoint) Implements IEnvelope.CenterAt
            If p Is Nothing Then Return
            Dim halfW As Double = (_xMax - _xMin) / 2
            Dim halfH As Double = (_yMax - _yMin) / 2
            _xMin = p.X - halfW : _xMax = p.X + halfW
            _yMin = p.Y - halfH : _yMax = p.Y + halfH
            _isEmpty = False
        End Sub

        Public Overloads Sub Union(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            If _isEmpty Then
                _xMin = inEnvelope.XMin : _yMin = inEnvelope.YMin
                _xMax = inEnvelope.XMax : _yMax = inEnvelope.YMax
                _isEmpty = False
            Else
                _xMin = Math.Min(_xMin, inEnvelope.XMin) : _yMin = Math.Min(_yMin, inEnvelope.YMin)
                _xMax = Math.Max(_xMax, inEnvelope.XMax) : _yMax = Math.Max(_yMax, inEnvelope.YMax)
            End If
        End Sub

        Friend Overrides Function CopyShape() As GeometryBase
            Return CType(MemberwiseClone(), GeometryBase)
        End Function

        Friend Overrides Function HitParts() As IList(Of NG.CoordinateM())
            Dim parts As New List(Of NG.CoordinateM())
            If Not _isEmpty Then parts.Add(New NG.CoordinateM() {New NG.CoordinateM(_xMin, _yMin, Double.NaN), New NG.CoordinateM(_xMin, _yMax, Double.NaN),
                                          New NG.CoordinateM(_xMax, _yMax, Double.NaN), New NG.CoordinateM(_xMax, _yMin, Double.NaN), New NG.CoordinateM(_xMin, _yMin, Double.NaN)})
            Return parts
        End Function
    End Class

    Public Class EnvelopeClass
        Inherits Envelope
    End Class

    ''' <summary>A list of geometries; also the IEnumGeometry that ConstructUnion takes.</summary>
    Public Class GeometryBag
        Inherits GeometryBase
        Implements IGeometryBag, IGeometryCollection, IEnumGeometry

        Friend ReadOnly Items As New List(Of IGeometry)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry) Implements IGeometryCollection.AddGeometry
            Items.Add(inGeometry)
        End Sub

        ''' <summary>
        ''' A collection that is not a GeometryBag is added as a single item. ArcObjects instead
        ''' adds each geometry that the collection holds, such as each path of a polyline.
        ''' </summary>
        Public Sub AddGeometryCollection(ByVal newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            Dim bag As GeometryBag = TryCast(newGeometries, GeometryBag)
            If bag IsNot Nothing Then Items.AddRange(bag.Items) Else Items.Add(CType(newGeometries, IGeometry))
        End Sub

        Friend Overrides Function CopyShape() As GeometryBase
            Dim copy As New GeometryBag()
            copy.Items.AddRange(Items.Select(Function(g) If(TypeOf g Is ESRI.ArcGIS.esriSystem.IClone, CType(CType(g, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry), g)))
            Return copy
        End Function

        Friend Overrides Function HitParts() As IList(Of NG.CoordinateM())
            Return Items.OfType(Of GeometryBase)().SelectMany(Function(g) g.HitParts()).ToList()
        End Function
    End Class

    Public Class GeometryBagClass
        Inherits GeometryBag
    End Class

End Namespace
