' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): the azimuthal equidistant projection that IGeometry.Project applies
' for a projected system defined with it (GeographicLib's geodesic projection on the GRS 1980 ellipsoid of NAD 1983);
' not ESRI's library.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Friend Module AzimuthalEquidistantProjection

        Private ReadOnly Grs80 As New GeographicLib.Geodesic(6378137.0, 1.0 / 298.257222101)

        ''' <summary>
        ''' Projects the vertices of g (longitude X, latitude Y in degrees) in place to metres east and north of the
        ''' centre; the distance of a projected vertex from the centre is its geodesic distance.
        ''' </summary>
        Friend Sub Forward(ByVal g As GeometryBase, ByVal lon0 As Double, ByVal lat0 As Double)
            Dim proj As New GeographicLib.Projections.AzimuthalEquidistant(Grs80)
            Dim f As Func(Of NG.CoordinateM, NG.CoordinateM) =
                Function(c)
                    Dim xy = proj.Forward(lat0, lon0, c.Y, c.X)
                    Return New NG.CoordinateM(xy.Item1, xy.Item2, c.M)
                End Function
            If TypeOf g Is Point Then
                Dim p As Point = CType(g, Point)
                If p.IsEmpty Then Return
                Dim c As NG.CoordinateM = f(New NG.CoordinateM(p.X, p.Y, p.M))
                p.X = c.X : p.Y = c.Y
            ElseIf TypeOf g Is Multipoint Then
                Dim pts As List(Of NG.CoordinateM) = CType(g, Multipoint).Points
                For i As Integer = 0 To pts.Count - 1
                    pts(i) = f(pts(i))
                Next
            ElseIf TypeOf g Is Polycurve Then
                Dim parts As List(Of NG.CoordinateM()) = CType(g, Polycurve).Parts
                For i As Integer = 0 To parts.Count - 1
                    parts(i) = parts(i).Select(f).ToArray()
                Next
            End If
        End Sub

    End Module

End Namespace
