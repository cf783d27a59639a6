' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): spatial references as plain values (factory code, name, precision); projecting keeps coordinates; not ESRI's library.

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
    ''' A projected coordinate system; Define keeps the name, base system and parameters. Geometries
    ''' are not reprojected (IGeometry.Project only sets SpatialReference): the one projection src
    ''' defines (a local azimuthal equidistant for GetDistMeters in clsSyncPoint) feeds a distance
    ''' that nothing reads.
    ''' </summary>
    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem, ISpatialReference2, IProjectedCoordinateSystemEdit, IControlPrecision2, ESRI.ArcGIS.esriSystem.IClone

        Public Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
        Public Property Name As String = ""
        Public Property IsHighPrecision As Boolean = True Implements IControlPrecision2.IsHighPrecision
        Friend Property GeographicCoordinateSystem As IGeographicCoordinateSystem
        Friend Property Parameters As IParameter()

        Public Sub Define(ByRef name As Object, ByRef [alias] As Object, ByRef abbreviation As Object, ByRef remarks As Object, ByRef usage As Object, ByRef geographicCoordinateSystem As Object, ByRef projectedUnit As Object, ByRef projection As Object, ByRef parameters As Object) Implements IProjectedCoordinateSystemEdit.Define
            Me.Name = If(TypeOf name Is String, CStr(name), "")
            Me.GeographicCoordinateSystem = TryCast(geographicCoordinateSystem, IGeographicCoordinateSystem)
            Dim list As IEnumerable = TryCast(parameters, IEnumerable)
            If list IsNot Nothing Then Me.Parameters = list.OfType(Of IParameter)().ToArray()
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

        Private Class Parameter
            Implements IParameter
            Public Kind As Integer
            Public Property Value As Double Implements IParameter.Value
        End Class

        Private Class Projection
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
