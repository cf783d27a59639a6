' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): interfaces and enums written from the calls in src/ (classes in stubs/Geometry/); not ESRI's library.

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryDimension
        esriGeometry2Dimension = 0
    End Enum

    <Flags>
    Public Enum esriGeometryHitPartType
        esriGeometryPartVertex = 1
        esriGeometryPartBoundary = 2
        esriGeometryPartEndpoint = 4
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
        ''' <summary>
        ''' This member is 0 in this stub. In ArcObjects the members of this enum carry the factory
        ''' code of their coordinate system.
        ''' </summary>
        esriSRGeoCS_NAD1983 = 0
    End Enum

    Public Enum esriSRParameterType
        esriSRParameter_CentralMeridian = 0
    End Enum

    Public Enum esriSRProjectionType
        esriSRProjection_AzimuthalEquidistant = 0
    End Enum

    Public Enum esriSRUnitType
        ''' <summary>
        ''' This member is 0 here. In ArcObjects it carries the unit's factory code.
        ''' </summary>
        esriSRUnit_Meter = 0
    End Enum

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

    ''' <summary>
    ''' This interface is empty in this stub. ArcObjects' IEnumGeometry has Next, Reset and Count
    ''' for walking the geometries.
    ''' </summary>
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
        ''' <summary>
        ''' ArcObjects' AddGeometry also takes optional before and after arguments that place the
        ''' new geometry in the collection. This stub takes only the geometry.
        ''' </summary>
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

    ''' <summary>
    ''' This stub has no Z property and no PutCoords, unlike the ArcObjects interface.
    ''' </summary>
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

    ''' <summary>
    ''' This interface is empty in this stub. ArcObjects' ITransform2D has Move, Rotate and Scale.
    ''' </summary>
    Public Interface ITransform2D
    End Interface

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

End Namespace
