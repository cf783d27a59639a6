' Stand-in for ArcObjects (ESRI.ArcGIS.Location): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Location

    Public Enum esriLocatingError
        esriLocatingOK = 0
    End Enum

    Public Interface IRouteLocation
        Property MeasureUnit As ESRI.ArcGIS.esriSystem.esriUnits
        Property RouteID As Object
        Property LateralOffset As Double
    End Interface

    Public Interface IRouteLocator
        Sub Locate(ByVal location As IRouteLocation, ByRef result As ESRI.ArcGIS.Geometry.IGeometry, ByRef locatingError As esriLocatingError)
    End Interface

    Public Interface IRouteLocator2
        Inherits IRouteLocator
    End Interface

    Public Interface IRouteLocatorName
        Property RouteFeatureClassName As ESRI.ArcGIS.esriSystem.IName
        Property RouteIDFieldName As String
        Property RouteIDIsUnique As Boolean
        Property RouteMeasureUnit As ESRI.ArcGIS.esriSystem.esriUnits
        Property RouteWhereClause As String
    End Interface

    Public Interface IRouteMeasureLineLocation
        Inherits IRouteLocation
        Property FromMeasure As Double
        Property ToMeasure As Double
    End Interface

    Public Interface IRouteMeasurePointLocation
        Inherits IRouteLocation
        Property Measure As Double
    End Interface

    Public Class RouteMeasureLineLocation
        Implements IRouteMeasureLineLocation

        Public Property MeasureUnit As ESRI.ArcGIS.esriSystem.esriUnits Implements IRouteLocation.MeasureUnit
        Public Property RouteID As Object Implements IRouteLocation.RouteID
        Public Property LateralOffset As Double Implements IRouteLocation.LateralOffset
        Public Property FromMeasure As Double Implements IRouteMeasureLineLocation.FromMeasure
        Public Property ToMeasure As Double Implements IRouteMeasureLineLocation.ToMeasure
    End Class

    Public Class RouteMeasureLineLocationClass
        Inherits RouteMeasureLineLocation
    End Class

    Public Class RouteMeasureLocatorName
        Implements IRouteLocatorName, ESRI.ArcGIS.esriSystem.IName

        Public Property RouteFeatureClassName As ESRI.ArcGIS.esriSystem.IName Implements IRouteLocatorName.RouteFeatureClassName
        Public Property RouteIDFieldName As String Implements IRouteLocatorName.RouteIDFieldName
        Public Property RouteIDIsUnique As Boolean Implements IRouteLocatorName.RouteIDIsUnique
        Public Property RouteMeasureUnit As ESRI.ArcGIS.esriSystem.esriUnits Implements IRouteLocatorName.RouteMeasureUnit
        Public Property RouteWhereClause As String Implements IRouteLocatorName.RouteWhereClause

        Public Function Open() As Object Implements ESRI.ArcGIS.esriSystem.IName.Open
            Return Nothing
        End Function
    End Class

    Public Class RouteMeasureLocatorNameClass
        Inherits RouteMeasureLocatorName
    End Class

    Public Class RouteMeasurePointLocation
        Implements IRouteMeasurePointLocation

        Public Property MeasureUnit As ESRI.ArcGIS.esriSystem.esriUnits Implements IRouteLocation.MeasureUnit
        Public Property RouteID As Object Implements IRouteLocation.RouteID
        Public Property LateralOffset As Double Implements IRouteLocation.LateralOffset
        Public Property Measure As Double Implements IRouteMeasurePointLocation.Measure
    End Class

    Public Class RouteMeasurePointLocationClass
        Inherits RouteMeasurePointLocation
    End Class

End Namespace
