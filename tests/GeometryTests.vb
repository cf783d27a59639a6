Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The geometry runtime of the stand-in: WKT with M, overlay through NetTopologySuite with M
''' values carried over, measures of points on a route, locating measures on routes.
''' </summary>
Public Class GeometryTests

    Private Shared Function Line(ByVal wkt As String) As IPolyline
        ' The cast fails unless the WKT parses to a polyline.
        Return CType(GeometryConvert.FromWkt(wkt), IPolyline)
    End Function

    <Fact>
    Public Sub WktWithMRoundTrips()
        Dim text As String = "MULTILINESTRING M ((0 0 0, 10 0 10), (10 0 10, 10 10 20.5))"
        Dim g As IGeometry = GeometryConvert.FromWkt(text)
        Assert.Equal(esriGeometryType.esriGeometryPolyline, g.GeometryType)
        Assert.True(CType(g, IMAware).MAware)
        ' The two parts each hold the shared point (10 0 10), so four points are counted.
        Assert.Equal(4, CType(g, IPointCollection).PointCount)
        Assert.Equal(20.5, CType(g, IMCollection).MMax)
        ' Writing the geometry back gives the same text, M values and parts included.
        Assert.Equal(text, GeometryConvert.ToWkt(g))
        Dim p As IPoint = CType(GeometryConvert.FromWkt("POINT M (1.5 -2 NaN)"), IPoint)
        Assert.True(Double.IsNaN(p.M))
        Assert.Equal("POINT M (1.5 -2 NaN)", GeometryConvert.ToWkt(p))
        ' The ring is read counterclockwise and written back clockwise, starting from the same
        ' first point.
        Assert.Equal("POLYGON ((0 0, 0 1, 1 1, 1 0, 0 0))", GeometryConvert.ToWkt(GeometryConvert.FromWkt("POLYGON ((0 0, 1 0, 1 1, 0 1, 0 0))")))
    End Sub

    <Fact>
    Public Sub PolygonsIntersectAndUnite()
        Dim a As IGeometry = GeometryConvert.FromWkt("POLYGON ((0 0, 0 10, 10 10, 10 0, 0 0))")
        Dim b As IGeometry = GeometryConvert.FromWkt("POLYGON ((5 5, 5 15, 15 15, 15 5, 5 5))")
        Dim common As IGeometry = CType(a, ITopologicalOperator).Intersect(b, esriGeometryDimension.esriGeometry2Dimension)
        Assert.Equal(esriGeometryType.esriGeometryPolygon, common.GeometryType)
        ' The squares overlap in the 5 by 5 square from (5,5) to (10,10), so the intersection has
        ' area 25. The union is 100 + 100 − 25 = 175.
        Assert.Equal(25.0, CType(common, IArea).Area, 9)
        Dim both As IGeometry = CType(a, ITopologicalOperator).Union(b)
        Assert.Equal(175.0, CType(both, IArea).Area, 9)
        Assert.True(CType(common, IRelationalOperator).Within(both))
        Assert.False(CType(a, IRelationalOperator).Disjoint(b))
    End Sub

    <Fact>
    Public Sub ConstructUnionJoinsConnectedRoutesAndKeepsTheirMeasures()
        Dim bag As IGeometryCollection = New GeometryBag()
        bag.AddGeometry(Line("LINESTRING M (10 0 50, 20 0 100)"))
        ' The bag holds the downstream piece first, yet the union still returns one part running
        ' from x 0 to x 20.
        bag.AddGeometry(Line("LINESTRING M (0 0 0, 5 0 25, 10 0 50)"))
        Dim union As ITopologicalOperator2 = New Polyline()
        union.ConstructUnion(CType(bag, IEnumGeometry))
        ' IsKnownSimple is cleared so that Simplify actually runs and merges the two parts at
        ' their shared point (10,0).
        union.IsKnownSimple = False
        union.Simplify()
        Dim result As IPolyline = CType(union, IPolyline)
        Assert.Equal(1, CType(result, IGeometryCollection).GeometryCount)
        Assert.Equal(0.0, result.FromPoint.X)
        Assert.Equal(100.0, result.ToPoint.M)
        ' Point 1 is the vertex (5,0), which keeps the M of 25 it had in its input line.
        Assert.Equal(25.0, CType(result, IPointCollection).Point(1).M)
    End Sub

    <Fact>
    Public Sub MeasureAtPointIsInterpolatedOnTheNearestSegment()
        Dim route As IPolyline = Line("LINESTRING M (0 0 0, 10 0 10, 10 10 30)")
        Dim click As IPoint = New Point() With {.X = 12, .Y = 5}
        ' The nearest segment is (10,0)–(10,10), 2 units from (12,5). The foot of the
        ' perpendicular is (10,5), halfway along that segment, so M = 10 + 0.5 × (30 − 10) = 20.
        Assert.Equal(20.0, mdlShared.GetMeasureAtPoint(route, click), 9)
        Dim outPoint As IPoint = New Point()
        Dim along As Double, off As Double, right As Boolean
        route.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, click, True, outPoint, along, off, right)
        ' With asRatio True, the foot lies 10 + 5 = 15 along a route 20 long, giving 0.75. The
        ' click is 2 units off the route, on its right side when travelling north along x = 10.
        Assert.Equal(0.75, along, 9)
        Assert.Equal(2.0, off, 9)
        Assert.True(right)
        Dim piece As ICurve = Nothing
        ' Ratios 0.25 to 0.75 cut the route from 5 to 15 along its length. The piece runs from
        ' (5,0) with M 5 to (10,5) with M 20 and is 10 long.
        route.GetSubcurve(0.25, 0.75, True, piece)
        Assert.Equal(10.0, piece.Length, 9)
        Assert.Equal(5.0, piece.FromPoint.M, 9)
        Assert.Equal(20.0, piece.ToPoint.M, 9)
    End Sub

    ' A route of two features (ReachCode R1) in a workspace folder of the stand-in's format.
    <Fact>
    Public Sub RouteLocatorReadsPointsAndLinesOffTheRouteMeasures()
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "geomtest_" & Guid.NewGuid().ToString("N"))
        Dim dir As String = IO.Path.Combine(root, "routes.gdb")
        IO.Directory.CreateDirectory(dir)
        Try
            ' The feature class file is written by hand. Extended properties give the shape type,
            ' the M awareness and the field types, and WriteSchema keeps them in the XML.
            Dim dt As New Data.DataTable("Routes")
            dt.ExtendedProperties("ShapeType") = "esriGeometryPolyline"
            dt.ExtendedProperties("MAware") = "True"
            dt.Columns.Add("OBJECTID", GetType(Integer)).ExtendedProperties("FieldType") = "esriFieldTypeOID"
            dt.Columns.Add("ReachCode", GetType(String))
            dt.Columns.Add("Shape", GetType(String)).ExtendedProperties("FieldType") = "esriFieldTypeGeometry"
            dt.Rows.Add(1, "R1", "LINESTRING M (0 0 100, 10 0 50)")
            dt.Rows.Add(2, "R1", "LINESTRING M (10 0 50, 10 10 0)")
            dt.Rows.Add(3, "R2", "LINESTRING M (0 5 0, 5 5 100)")
            dt.WriteXml(IO.Path.Combine(dir, "Routes.xml"), Data.XmlWriteMode.WriteSchema)
            Dim ws As IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory().OpenFromFile(dir, 0), IFeatureWorkspace)
            Dim fc As IFeatureClass = ws.OpenFeatureClass("Routes")
            ' M 75 lies on feature 1, whose M falls from 100 to 50 over x 0 to 10. (100 − 75) / 50
            ' = 0.5 of the way along gives x = 5.
            Dim p As IPoint = CType(mdlShared.GetRouteGeom(fc, "R1", "ReachCode", 75), IPoint)
            Assert.Equal(5.0, p.X, 9)
            Assert.Equal(0.0, p.Y, 9)
            Assert.Equal(75.0, p.M, 9)
            ' M 75 to 25 spans both features: from (5,0) to (10,0) on the first and from (10,0) to
            ' (10,5) on the second. The result is 10 long, joined into one part, and starts at M
            ' 75, following the route's own direction.
            Dim line As IPolyline = CType(mdlShared.GetRouteGeom(fc, "R1", "ReachCode", 25, 75), IPolyline)
            Assert.Equal(1, CType(line, IGeometryCollection).GeometryCount)
            Assert.Equal(10.0, line.Length, 9)
            Assert.Equal(75.0, line.FromPoint.M, 9)
            Assert.Equal(5.0, line.ToPoint.Y, 9)
            ' R2 runs from M 0 to 100, so M 150 cannot be located and Nothing is returned.
            Assert.Null(mdlShared.GetRouteGeom(fc, "R2", "ReachCode", 150))
        Finally
            ' Removes the temporary root whether or not the assertions passed.
            IO.Directory.Delete(root, True)
        End Try
    End Sub
End Class
