' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): spatial references as plain values (factory code, name, precision); projecting keeps coordinates except into an azimuthal equidistant system; not ESRI's library.

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>A geographic coordinate system by factory code (4269 = NAD 1983).</summary>
    Public Class GeographicCoordinateSystem
        Implements IGeographicCoordinateSystem, ISpatialReference2, IControlPrecision2, ESRI.ArcGIS.esriSystem.IClone

        Public Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
        Public Property Name As String = ""
        Public Property IsHighPrecision As Boolean = True Implements IControlPrecision2.IsHighPrecision

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' A projected coordinate system; Define keeps the name, base system, projection and parameters.
    ''' IGeometry.Project reprojects only into the one projection src defines (a local azimuthal
    ''' equidistant for GetDistMeters in clsSyncPoint: central meridian and, as parameter 100020, the
    ''' latitude of the centre), from geographic coordinates; any other system is only taken over.
    ''' </summary>
    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem, ISpatialReference2, IProjectedCoordinateSystemEdit, IControlPrecision2, ESRI.ArcGIS.esriSystem.IClone

        Public Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
        Public Property Name As String = ""
        Public Property IsHighPrecision As Boolean = True Implements IControlPrecision2.IsHighPrecision
        Friend Property GeographicCoordinateSystem As IGeographicCoordinateSystem
        Friend Property Parameters As IParameter()
        Friend Property ProjectionKind As Integer = -1

        Public Sub Define(ByRef name As Object, ByRef [alias] As Object, ByRef abbreviation As Object, ByRef remarks As Object, ByRef usage As Object, ByRef geographicCoordinateSystem As Object, ByRef projectedUnit As Object, ByRef projection As Object, ByRef parameters As Object) Implements IProjectedCoordinateSystemEdit.Define
            Me.Name = If(TypeOf name Is String, CStr(name), "")
            Me.GeographicCoordinateSystem = TryCast(geographicCoordinateSystem, IGeographicCoordinateSystem)
            Dim list As IEnumerable = TryCast(parameters, IEnumerable)
            If list IsNot Nothing Then Me.Parameters = list.OfType(Of IParameter)().ToArray()
            Dim proj As SpatialReferenceEnvironment.Projection = TryCast(projection, SpatialReferenceEnvironment.Projection)
            If proj IsNot Nothing Then ProjectionKind = proj.Kind
        End Sub

        ''' <summary>Projects g's vertices in place when this is the azimuthal equidistant system of GetMeterPrj.</summary>
        Friend Sub Forward(ByVal g As GeometryBase)
            If ProjectionKind <> esriSRProjectionType.esriSRProjection_AzimuthalEquidistant OrElse Parameters Is Nothing Then Return
            Dim lon0 As Double = 0, lat0 As Double = 0
            For Each p As SpatialReferenceEnvironment.Parameter In Parameters.OfType(Of SpatialReferenceEnvironment.Parameter)()
                If p.Kind = esriSRParameterType.esriSRParameter_CentralMeridian Then lon0 = p.Value Else lat0 = p.Value
            Next
            AzimuthalEquidistantProjection.Forward(g, lon0, lat0)
        End Sub

        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Return CType(MemberwiseClone(), ESRI.ArcGIS.esriSystem.IClone)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class ProjectedCoordinateSystemClass
        Inherits ProjectedCoordinateSystem
    End Class

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory2

        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            ' the one type src asks for is NAD 1983
            Return New GeographicCoordinateSystem() With {.FactoryCode = 4269, .Name = "GCS_North_American_1983"}
        End Function

        Public Function CreateParameter(ByVal parameterType As Integer) As IParameter Implements ISpatialReferenceFactory.CreateParameter
            Return New Parameter() With {.Kind = parameterType}
        End Function

        Public Function CreateProjection(ByVal projectionType As Integer) As IProjection Implements ISpatialReferenceFactory.CreateProjection
            Return New Projection() With {.Kind = projectionType}
        End Function

        Public Function CreateUnit(ByVal unitType As Integer) As ILinearUnit Implements ISpatialReferenceFactory.CreateUnit
            Return New LinearUnit() With {.Kind = unitType}
        End Function

        Friend Class Parameter
            Implements IParameter
            Public Kind As Integer
            Public Property Value As Double Implements IParameter.Value
        End Class

        Friend Class Projection
            Implements IProjection
            Public Kind As Integer
        End Class

        Private Class LinearUnit
            Implements ILinearUnit
            Public Kind As Integer
        End Class
    End Class

    Public Class SpatialReferenceEnvironmentClass
        Inherits SpatialReferenceEnvironment
    End Class

End Namespace
