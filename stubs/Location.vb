' Stand-in for ArcObjects (ESRI.ArcGIS.Location): route measure locations read off the routes' M values; not ESRI's library.

Namespace ESRI.ArcGIS.Location

    ''' <summary>
    ''' This stub has only esriLocatingOK, while the ArcObjects enum also has error values such as
    ''' esriLocatingRouteNotFound.
    ''' </summary>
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

        ''' <summary>A locator on the route feature class that RouteFeatureClassName opens.</summary>
        Public Function Open() As Object Implements ESRI.ArcGIS.esriSystem.IName.Open
            Dim fc As ESRI.ArcGIS.Geodatabase.IFeatureClass = TryCast(RouteFeatureClassName.Open(), ESRI.ArcGIS.Geodatabase.IFeatureClass)
            If fc Is Nothing Then Throw New InvalidOperationException("RouteFeatureClassName does not open a feature class")
            Return New RouteMeasureLocator(fc, RouteIDFieldName, RouteWhereClause)
        End Function
    End Class

    ''' <summary>
    ''' Finds the route features whose RouteIDFieldName equals the location's RouteID and reads the
    ''' location off their M values: a point where M equals the measure (a Multipoint when the
    ''' measure occurs more than once), or the lines where M lies between the two measures, in the
    ''' routes' own direction; pieces of several route features that meet are joined. Nothing
    ''' found gives an empty geometry. LateralOffset is not applied.
    ''' </summary>
    Friend Class RouteMeasureLocator
        Implements IRouteLocator2

        Private ReadOnly _routes As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Private ReadOnly _idField As String
        Private ReadOnly _where As String

        Public Sub New(ByVal routes As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal idField As String, ByVal where As String)
            _routes = routes : _idField = idField : _where = where
        End Sub

        Private Function RouteShapes(ByVal routeId As Object) As List(Of ESRI.ArcGIS.Geometry.Polycurve)
            Dim idText As String
            If TypeOf routeId Is String OrElse TypeOf routeId Is Char Then
                idText = "'" & CStr(routeId).Replace("'", "''") & "'"
            Else
                idText = Convert.ToString(routeId, Globalization.CultureInfo.InvariantCulture)
            End If
            Dim filter As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter()
            filter.WhereClause = _idField & " = " & idText & If(String.IsNullOrWhiteSpace(_where), "", " AND (" & _where & ")")
            Dim shapes As New List(Of ESRI.ArcGIS.Geometry.Polycurve)
            Dim cursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = _routes.Search(filter, False)
            Dim feature As ESRI.ArcGIS.Geodatabase.IFeature = cursor.NextFeature()
            Do While feature IsNot Nothing
                Dim shape As ESRI.ArcGIS.Geometry.Polycurve = TryCast(feature.ShapeCopy, ESRI.ArcGIS.Geometry.Polycurve)
                If shape IsNot Nothing Then shapes.Add(shape)
                feature = cursor.NextFeature()
            Loop
            Return shapes
        End Function

        Public Sub Locate(ByVal location As IRouteLocation, ByRef result As ESRI.ArcGIS.Geometry.IGeometry, ByRef locatingError As esriLocatingError) Implements IRouteLocator.Locate
            ' Locate reports esriLocatingOK in every case here, even when no route feature or
            ' measure is found and the result is empty; ArcObjects sets an error value for those
            ' cases instead.
            locatingError = esriLocatingError.esriLocatingOK
            Dim shapes As List(Of ESRI.ArcGIS.Geometry.Polycurve) = RouteShapes(location.RouteID)
            Dim sr As ESRI.ArcGIS.Geometry.ISpatialReference = shapes.Select(Function(s) s.SpatialReference).FirstOrDefault()
            Dim lineLocation As IRouteMeasureLineLocation = TryCast(location, IRouteMeasureLineLocation)
            If lineLocation IsNot Nothing Then
                Dim pieces As New List(Of NetTopologySuite.Geometries.CoordinateM())
                For Each s As ESRI.ArcGIS.Geometry.Polycurve In shapes
                    For Each part As NetTopologySuite.Geometries.CoordinateM() In s.Parts
                        pieces.AddRange(ESRI.ArcGIS.Geometry.Curves.PiecesBetweenMeasures(part, lineLocation.FromMeasure, lineLocation.ToMeasure))
                    Next
                Next
                Dim line As New ESRI.ArcGIS.Geometry.Polyline() With {.MAware = True, .SpatialReference = sr}
                line.Parts.AddRange(ESRI.ArcGIS.Geometry.Curves.JoinPaths(pieces))
                result = line
                Return
            End If
            Dim measure As Double = CType(location, IRouteMeasurePointLocation).Measure
            Dim hits As New List(Of NetTopologySuite.Geometries.CoordinateM)
            For Each s As ESRI.ArcGIS.Geometry.Polycurve In shapes
                For Each part As NetTopologySuite.Geometries.CoordinateM() In s.Parts
                    For Each c As NetTopologySuite.Geometries.CoordinateM In ESRI.ArcGIS.Geometry.Curves.PointsAtMeasure(part, measure)
                        If Not hits.Any(Function(h) h.X = c.X AndAlso h.Y = c.Y) Then hits.Add(c)
                    Next
                Next
            Next
            If hits.Count = 1 Then
                result = ESRI.ArcGIS.Geometry.Point.FromCoordinate(hits(0), sr, True)
            ElseIf hits.Count = 0 Then
                result = New ESRI.ArcGIS.Geometry.Point() With {.MAware = True, .SpatialReference = sr}
            Else
                Dim mp As New ESRI.ArcGIS.Geometry.Multipoint() With {.MAware = True, .SpatialReference = sr}
                mp.Points.AddRange(hits)
                result = mp
            End If
        End Sub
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
