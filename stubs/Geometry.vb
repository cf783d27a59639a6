' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Geometry

    Public Class Envelope
        Implements IEnvelope, ESRI.ArcGIS.esriSystem.IClone

        Private _xMin As Double
        Private _yMin As Double
        Private _xMax As Double
        Private _yMax As Double
        Private _isEmpty As Boolean = True

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return _isEmpty
            End Get
        End Property

        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
        End Sub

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

        Public Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean) Implements IEnvelope.Expand
            If _isEmpty Then Return
            Dim halfW As Double, halfH As Double
            If asRatio Then
                halfW = (_xMax - _xMin) * dx / 2
                halfH = (_yMax - _yMin) * dy / 2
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

        Public Sub Union(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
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

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(Me.MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function
    End Class

    Public Class EnvelopeClass
        Inherits Envelope
    End Class

    Public Enum esriGeometryDimension
        esriGeometry2Dimension = 0
    End Enum

    Public Enum esriGeometryHitPartType
        esriGeometryPartVertex = 0
        esriGeometryPartBoundary = 1
        esriGeometryPartEndpoint = 2
    End Enum

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryBag = 17
    End Enum

    Public Enum esriSegmentExtension
        esriNoExtension = 0
    End Enum

    Public Enum esriSRGeoCSType
        esriSRGeoCS_NAD1983 = 0
    End Enum

    Public Enum esriSRParameterType
        esriSRParameter_CentralMeridian = 0
    End Enum

    Public Enum esriSRProjectionType
        esriSRProjection_AzimuthalEquidistant = 0
    End Enum

    Public Enum esriSRUnitType
        esriSRUnit_Meter = 0
    End Enum

    Public Class GeometryBag
        Implements IGeometryBag, IGeometryCollection, IEnumGeometry, ESRI.ArcGIS.esriSystem.IClone

        Private ReadOnly _geometries As New System.Collections.Generic.List(Of IGeometry)

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return _geometries.Count = 0
            End Get
        End Property

        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return _geometries.Count
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry) Implements IGeometryCollection.AddGeometry
            _geometries.Add(inGeometry)
        End Sub

        Public Sub AddGeometryCollection(ByVal newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            Dim bag As GeometryBag = TryCast(newGeometries, GeometryBag)
            If bag IsNot Nothing Then _geometries.AddRange(bag._geometries)
        End Sub

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Dim copy As New GeometryBag()
            copy.SpatialReference = SpatialReference
            copy._geometries.AddRange(_geometries)
            Return copy
        End Function
    End Class

    Public Class GeometryBagClass
        Inherits GeometryBag
    End Class

    Public Interface IArea
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
    End Interface

    Public Interface IControlPrecision2
        Property IsHighPrecision As Boolean
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        ReadOnly Property FromPoint As IPoint
        ReadOnly Property ToPoint As IPoint
        ReadOnly Property Length As Double
        Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint)
        Sub QueryPointAndDistance(ByVal extension As esriSegmentExtension, ByVal inPoint As IPoint, ByVal asRatio As Boolean, ByVal outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean)
        Sub GetSubcurve(ByVal fromDistance As Double, ByVal toDistance As Double, ByVal asRatio As Boolean, ByRef outSubcurve As ICurve)
        Sub ReverseOrientation()
    End Interface

    Public Interface IEnumGeometry
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean)
        Sub CenterAt(ByVal p As IPoint)
        Sub Union(ByVal inEnvelope As IEnvelope)
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IGeometry
        ReadOnly Property Envelope As IEnvelope
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property IsEmpty As Boolean
        Property SpatialReference As ISpatialReference
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IGeometry5
        Inherits IGeometry
    End Interface

    Public Interface IGeometryBag
        Inherits IGeometry
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        Sub AddGeometry(ByVal inGeometry As IGeometry)
        Sub AddGeometryCollection(ByVal newGeometries As IGeometryCollection)
    End Interface

    Public Interface IHitTest
        Function HitTest(ByVal queryPoint As IPoint, ByVal searchRadius As Double, ByVal geometryPart As esriGeometryHitPartType, ByVal hitPoint As IPoint, ByRef hitDistance As Double, ByRef hitPartIndex As Integer, ByRef hitSegmentIndex As Integer, ByRef bRightSide As Boolean) As Boolean
    End Interface

    Public Interface ILinearUnit
    End Interface

    Public Interface IMAware
        Property MAware As Boolean
    End Interface

    Public Interface IMCollection
        ReadOnly Property MMin As Double
        ReadOnly Property MMax As Double
    End Interface

    Public Interface IMultipoint
        Inherits IGeometry
    End Interface

    Public Interface IParameter
        Property Value As Double
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property M As Double
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(ByVal index As Integer) As IPoint
    End Interface

    Public Interface IPointCollection4
        Inherits IPointCollection
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
    End Interface

    Public Interface IPolygon
        Inherits IPolycurve
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve
    End Interface

    Public Interface IPolyline6
        Inherits IPolyline
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystemEdit
        Sub Define(ByRef name As Object, ByRef [alias] As Object, ByRef abbreviation As Object, ByRef remarks As Object, ByRef usage As Object, ByRef geographicCoordinateSystem As Object, ByRef projectedUnit As Object, ByRef projection As Object, ByRef parameters As Object)
    End Interface

    Public Interface IProjection
    End Interface

    Public Interface IProximityOperator
        Function ReturnDistance(ByVal other As IGeometry) As Double
    End Interface

    Public Interface IRelationalOperator
        Function Disjoint(ByVal other As IGeometry) As Boolean
        Function Equals(ByVal other As IGeometry) As Boolean
        Function Touches(ByVal other As IGeometry) As Boolean
        Function Within(ByVal other As IGeometry) As Boolean
    End Interface

    Public Interface ISpatialReference
        ReadOnly Property FactoryCode As Integer
    End Interface

    Public Interface ISpatialReference2
        Inherits ISpatialReference
    End Interface

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem
        Function CreateParameter(ByVal parameterType As Integer) As IParameter
        Function CreateProjection(ByVal projectionType As Integer) As IProjection
        Function CreateUnit(ByVal unitType As Integer) As ILinearUnit
    End Interface

    Public Interface ISpatialReferenceFactory2
        Inherits ISpatialReferenceFactory
    End Interface

    Public Interface ITopologicalOperator
        Property IsKnownSimple As Boolean
        Function Buffer(ByVal distance As Double) As IGeometry
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
        Function Union(ByVal other As IGeometry) As IGeometry
        Sub ConstructUnion(ByVal geometries As IEnumGeometry)
        Sub Simplify()
    End Interface

    Public Interface ITopologicalOperator2
        Inherits ITopologicalOperator
    End Interface

    Public Interface ITransform2D
    End Interface

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

    Public Class Point
        Implements IPoint, IGeometry5, ESRI.ArcGIS.esriSystem.IClone, IProximityOperator, IRelationalOperator, IHitTest, ITopologicalOperator2, IMAware, IZAware

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return False
            End Get
        End Property

        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
        End Sub

        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y
        Public Property M As Double Implements IPoint.M

        Public Property MAware As Boolean Implements IMAware.MAware
        Public Property ZAware As Boolean Implements IZAware.ZAware

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(Me.MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function

        Public Function ReturnDistance(ByVal other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return 0
        End Function

        Public Function Disjoint(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return False
        End Function

        Public Overloads Function Equals(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Equals
            Return other Is Me
        End Function

        Public Function Touches(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Return False
        End Function

        Public Function Within(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Within
            Return False
        End Function

        Public Function HitTest(ByVal queryPoint As IPoint, ByVal searchRadius As Double, ByVal geometryPart As esriGeometryHitPartType, ByVal hitPoint As IPoint, ByRef hitDistance As Double, ByRef hitPartIndex As Integer, ByRef hitSegmentIndex As Integer, ByRef bRightSide As Boolean) As Boolean Implements IHitTest.HitTest
            Return False
        End Function

        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator.IsKnownSimple

        Public Function Buffer(ByVal distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return Nothing
        End Function

        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return Nothing
        End Function

        Public Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Return Nothing
        End Function

        Public Sub ConstructUnion(ByVal geometries As IEnumGeometry) Implements ITopologicalOperator.ConstructUnion
        End Sub

        Public Sub Simplify() Implements ITopologicalOperator.Simplify
        End Sub
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Polyline
        Implements IPolyline6, IGeometry5, ESRI.ArcGIS.esriSystem.IClone, ITopologicalOperator2, IMAware, IZAware, IMCollection, IHitTest, IGeometryCollection, IPointCollection4, IRelationalOperator, IProximityOperator, ITransform2D

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return True
            End Get
        End Property

        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
        End Sub

        Public ReadOnly Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return 0
            End Get
        End Property

        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
        End Sub

        Public Sub QueryPointAndDistance(ByVal extension As esriSegmentExtension, ByVal inPoint As IPoint, ByVal asRatio As Boolean, ByVal outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements ICurve.QueryPointAndDistance
        End Sub

        Public Sub GetSubcurve(ByVal fromDistance As Double, ByVal toDistance As Double, ByVal asRatio As Boolean, ByRef outSubcurve As ICurve) Implements ICurve.GetSubcurve
            outSubcurve = Nothing
        End Sub

        Public Sub ReverseOrientation() Implements ICurve.ReverseOrientation
        End Sub

        Public ReadOnly Property MMin As Double Implements IMCollection.MMin
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property MMax As Double Implements IMCollection.MMax
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return 0
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry) Implements IGeometryCollection.AddGeometry
        End Sub

        Public Sub AddGeometryCollection(ByVal newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
        End Sub

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property Point(ByVal index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Nothing
            End Get
        End Property

        Public Property MAware As Boolean Implements IMAware.MAware
        Public Property ZAware As Boolean Implements IZAware.ZAware

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(Me.MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function

        Public Function ReturnDistance(ByVal other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return 0
        End Function

        Public Function Disjoint(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return False
        End Function

        Public Overloads Function Equals(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Equals
            Return other Is Me
        End Function

        Public Function Touches(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Return False
        End Function

        Public Function Within(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Within
            Return False
        End Function

        Public Function HitTest(ByVal queryPoint As IPoint, ByVal searchRadius As Double, ByVal geometryPart As esriGeometryHitPartType, ByVal hitPoint As IPoint, ByRef hitDistance As Double, ByRef hitPartIndex As Integer, ByRef hitSegmentIndex As Integer, ByRef bRightSide As Boolean) As Boolean Implements IHitTest.HitTest
            Return False
        End Function

        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator.IsKnownSimple

        Public Function Buffer(ByVal distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return Nothing
        End Function

        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return Nothing
        End Function

        Public Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Return Nothing
        End Function

        Public Sub ConstructUnion(ByVal geometries As IEnumGeometry) Implements ITopologicalOperator.ConstructUnion
        End Sub

        Public Sub Simplify() Implements ITopologicalOperator.Simplify
        End Sub
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem, ISpatialReference2, IProjectedCoordinateSystemEdit, IControlPrecision2, ESRI.ArcGIS.esriSystem.IClone

        Public Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
        Public Property IsHighPrecision As Boolean Implements IControlPrecision2.IsHighPrecision

        Public Sub Define(ByRef name As Object, ByRef [alias] As Object, ByRef abbreviation As Object, ByRef remarks As Object, ByRef usage As Object, ByRef geographicCoordinateSystem As Object, ByRef projectedUnit As Object, ByRef projection As Object, ByRef parameters As Object) Implements IProjectedCoordinateSystemEdit.Define
        End Sub

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(Me.MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function
    End Class

    Public Class ProjectedCoordinateSystemClass
        Inherits ProjectedCoordinateSystem
    End Class

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory2

        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            Return Nothing
        End Function

        Public Function CreateParameter(ByVal parameterType As Integer) As IParameter Implements ISpatialReferenceFactory.CreateParameter
            Return Nothing
        End Function

        Public Function CreateProjection(ByVal projectionType As Integer) As IProjection Implements ISpatialReferenceFactory.CreateProjection
            Return Nothing
        End Function

        Public Function CreateUnit(ByVal unitType As Integer) As ILinearUnit Implements ISpatialReferenceFactory.CreateUnit
            Return Nothing
        End Function
    End Class

    Public Class SpatialReferenceEnvironmentClass
        Inherits SpatialReferenceEnvironment
    End Class

End Namespace
