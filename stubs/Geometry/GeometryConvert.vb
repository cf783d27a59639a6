' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): conversion of the stand-in's geometries to and from WKT (XY or XYM) and NetTopologySuite; not ESRI's library.
Imports System.Globalization
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>
    ''' The bridge other parts of the stand-in use: WKT is "POINT M (x y m)" style when the geometry
    ''' is M-aware, else XY; NaN is written as NaN. NTS coordinates carry M (CoordinateM) when M-aware.
    ''' </summary>
    Public Module GeometryConvert

        Friend ReadOnly Factory As New NG.GeometryFactory()

        Public Function ToWkt(ByVal g As IGeometry) As String
            If g Is Nothing Then Return Nothing
            Return WriteWkt(ToNts(g), GeometryBase.IsM(g))
        End Function

        Public Function FromWkt(ByVal text As String) As IGeometry
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Dim reader As New WktReader(text)
            Dim g As NG.Geometry = reader.ReadGeometry()
            Return FromNts(g, reader.HasM)
        End Function

        Public Function ToNts(ByVal g As IGeometry) As NG.Geometry
            If g Is Nothing Then Return Nothing
            Dim m As Boolean = GeometryBase.IsM(g)
            If TypeOf g Is Point Then
                Dim p As Point = CType(g, Point)
                If p.IsEmpty Then Return Factory.CreatePoint()
                Return Factory.CreatePoint(Coord(p.X, p.Y, p.M, m))
            ElseIf TypeOf g Is Multipoint Then
                Return Factory.CreateMultiPoint(CType(g, Multipoint).Points.Select(Function(c) Factory.CreatePoint(Coord(c.X, c.Y, c.M, m))).ToArray())
            ElseIf TypeOf g Is Polygon Then
                Return RingsToNts(CType(g, Polygon).Parts, m)
            ElseIf TypeOf g Is Polycurve Then
                Dim lines As NG.LineString() = CType(g, Polycurve).Parts.Where(Function(v) v.Length >= 2).Select(Function(v) Factory.CreateLineString(Coords(v, m))).ToArray()
                If lines.Length = 0 Then Return Factory.CreateLineString()
                If lines.Length = 1 Then Return lines(0)
                Return Factory.CreateMultiLineString(lines)
            ElseIf TypeOf g Is Envelope Then
                Dim e As Envelope = CType(g, Envelope)
                If e.IsEmpty Then Return Factory.CreatePolygon()
                Return Factory.ToGeometry(New NG.Envelope(e.XMin, e.XMax, e.YMin, e.YMax))
            ElseIf TypeOf g Is GeometryBag Then
                Return Factory.CreateGeometryCollection(CType(g, GeometryBag).Items.Select(Function(x) ToNts(x)).Where(Function(x) x IsNot Nothing).ToArray())
            End If
            Throw New ArgumentException("not a stand-in geometry: " & g.GetType().FullName)
        End Function

        ''' <summary>Point, Multipoint, Polyline (lines), Polygon (areas); a mixed collection becomes a GeometryBag.</summary>
        Public Function FromNts(ByVal g As NG.Geometry, ByVal mAware As Boolean) As IGeometry
            If g Is Nothing Then Return Nothing
            If TypeOf g Is NG.Point Then Return FromNtsDimension(g, 0, mAware)
            If TypeOf g Is NG.MultiPoint Then
                Dim mp As New Multipoint() With {.MAware = mAware}
                mp.Points.AddRange(g.Coordinates.Select(Function(c) CoordM(c)))
                Return mp
            End If
            If TypeOf g Is NG.GeometryCollection AndAlso Not (TypeOf g Is NG.MultiLineString OrElse TypeOf g Is NG.MultiPolygon) Then
                Dim dims As List(Of Integer) = Atoms(g).Select(Function(a) CInt(a.Dimension)).Distinct().ToList()
                If dims.Count = 1 Then Return FromNtsDimension(g, dims(0), mAware)
                Dim bag As New GeometryBag() With {.MAware = mAware}
                For i As Integer = 0 To g.NumGeometries - 1
                    bag.Items.Add(FromNts(g.GetGeometryN(i), mAware))
                Next
                Return bag
            End If
            Return FromNtsDimension(g, CInt(g.Dimension), mAware)
        End Function

        ''' <summary>The parts of g of one dimension as a Point (0, a single point), Multipoint (0), Polyline (1) or Polygon (2).</summary>
        Friend Function FromNtsDimension(ByVal g As NG.Geometry, ByVal dimension As Integer, ByVal mAware As Boolean) As GeometryBase
            Dim atomsOfDim As List(Of NG.Geometry) = Atoms(g).Where(Function(a) CInt(a.Dimension) = dimension AndAlso Not a.IsEmpty).ToList()
            Select Case dimension
                Case 0
                    If TypeOf g Is NG.Point Then
                        Return Point.FromCoordinate(If(g.IsEmpty, Nothing, CoordM(g.Coordinate)), Nothing, mAware)
                    End If
                    Dim mp As New Multipoint() With {.MAware = mAware}
                    mp.Points.AddRange(atomsOfDim.Select(Function(a) CoordM(a.Coordinate)))
                    Return mp
                Case 1
                    Dim pl As New Polyline() With {.MAware = mAware}
                    pl.Parts.AddRange(atomsOfDim.Select(Function(a) a.Coordinates.Select(Function(c) CoordM(c)).ToArray()))
                    Return pl
                Case Else
                    Dim pg As New Polygon() With {.MAware = mAware}
                    For Each a As NG.Polygon In atomsOfDim
                        pg.Parts.Add(Oriented(a.Shell.Coordinates, False))
                        For Each h As NG.LinearRing In a.Holes
                            pg.Parts.Add(Oriented(h.Coordinates, True))
                        Next
                    Next
                    Return pg
            End Select
        End Function

        Private Function Atoms(ByVal g As NG.Geometry) As IEnumerable(Of NG.Geometry)
            If TypeOf g Is NG.GeometryCollection Then
                Return Enumerable.Range(0, g.NumGeometries).SelectMany(Function(i) Atoms(g.GetGeometryN(i)))
            End If
            Return New NG.Geometry() {g}
        End Function

        ''' <summary>Outer rings clockwise, holes counter-clockwise.</summary>
        Private Function Oriented(ByVal ring As NG.Coordinate(), ByVal hole As Boolean) As NG.CoordinateM()
            Dim v As NG.CoordinateM() = ring.Select(Function(c) CoordM(c)).ToArray()
            If v.Length >= 4 AndAlso NetTopologySuite.Algorithm.Orientation.IsCCW(v) <> hole Then System.Array.Reverse(v)
            Return v
        End Function

        ''' <summary>Rings nest by containment: even depth is an outer ring, odd depth a hole of the ring around it.</summary>
        Private Function RingsToNts(ByVal parts As IList(Of NG.CoordinateM()), ByVal m As Boolean) As NG.Geometry
            Dim rings As New List(Of NG.LinearRing)
            For Each v As NG.CoordinateM() In parts
                Dim c As List(Of NG.Coordinate) = Coords(v, m).ToList()
                If c.Count = 0 Then Continue For
                If Not c(0).Equals2D(c(c.Count - 1)) Then c.Add(c(0).Copy())
                If c.Count >= 4 Then rings.Add(Factory.CreateLinearRing(c.ToArray()))
            Next
            rings = rings.OrderByDescending(Function(r) Math.Abs(NetTopologySuite.Algorithm.Area.OfRing(r.CoordinateSequence))).ToList()
            Dim shells As New List(Of NG.LinearRing), holes As New List(Of List(Of NG.LinearRing))
            Dim placed As New List(Of (Ring As NG.Polygon, Depth As Integer, Shell As Integer))
            For Each r As NG.LinearRing In rings
                Dim depth As Integer = 0, shell As Integer = -1
                For k As Integer = placed.Count - 1 To 0 Step -1
                    If placed(k).Ring.Covers(r) Then depth = placed(k).Depth + 1 : shell = placed(k).Shell : Exit For
                Next
                If depth Mod 2 = 0 Then
                    shells.Add(r) : holes.Add(New List(Of NG.LinearRing)) : shell = shells.Count - 1
                Else
                    holes(shell).Add(r)
                End If
                placed.Add((Factory.CreatePolygon(r), depth, shell))
            Next
            Dim polys As NG.Polygon() = Enumerable.Range(0, shells.Count).Select(Function(i) Factory.CreatePolygon(shells(i), holes(i).ToArray())).ToArray()
            If polys.Length = 0 Then Return Factory.CreatePolygon()
            If polys.Length = 1 Then Return polys(0)
            Return Factory.CreateMultiPolygon(polys)
        End Function

        Private Function Coord(ByVal x As Double, ByVal y As Double, ByVal mValue As Double, ByVal m As Boolean) As NG.Coordinate
            If m Then Return New NG.CoordinateM(x, y, mValue)
            Return New NG.Coordinate(x, y)
        End Function

        Private Function Coords(ByVal v As NG.CoordinateM(), ByVal m As Boolean) As NG.Coordinate()
            Return v.Select(Function(c) Coord(c.X, c.Y, c.M, m)).ToArray()
        End Function

        Private Function CoordM(ByVal c As NG.Coordinate) As NG.CoordinateM
            Return New NG.CoordinateM(c.X, c.Y, c.M)
        End Function

        ' ---- WKT writing ----

        Private Function Num(ByVal d As Double) As String
            If Double.IsNaN(d) Then Return "NaN"
            Dim s As String = d.ToString("R", CultureInfo.InvariantCulture)
            If Double.Parse(s, CultureInfo.InvariantCulture) <> d Then s = d.ToString("G17", CultureInfo.InvariantCulture)
            Return s
        End Function

        Private Function CoordText(ByVal c As NG.Coordinate, ByVal m As Boolean) As String
            Return Num(c.X) & " " & Num(c.Y) & If(m, " " & Num(c.M), "")
        End Function

        Private Function ListText(ByVal cs As NG.Coordinate(), ByVal m As Boolean) As String
            Return "(" & String.Join(", ", cs.Select(Function(c) CoordText(c, m))) & ")"
        End Function

        Private Function BodyText(ByVal g As NG.Geometry, ByVal m As Boolean) As String
            If g.IsEmpty Then Return "EMPTY"
            If TypeOf g Is NG.Point Then Return ListText(g.Coordinates, m)
            If TypeOf g Is NG.LineString Then Return ListText(g.Coordinates, m)
            If TypeOf g Is NG.Polygon Then
                Dim p As NG.Polygon = CType(g, NG.Polygon)
                Return "(" & String.Join(", ", New NG.LineString() {p.Shell}.Concat(p.Holes).Select(Function(r) ListText(r.Coordinates, m))) & ")"
            End If
            Dim items As IEnumerable(Of NG.Geometry) = Enumerable.Range(0, g.NumGeometries).Select(Function(i) g.GetGeometryN(i))
            If TypeOf g Is NG.MultiPoint OrElse TypeOf g Is NG.MultiLineString OrElse TypeOf g Is NG.MultiPolygon Then
                Return "(" & String.Join(", ", items.Select(Function(x) BodyText(x, m))) & ")"
            End If
            Return "(" & String.Join(", ", items.Select(Function(x) WriteWkt(x, m))) & ")"
        End Function

        Friend Function WriteWkt(ByVal g As NG.Geometry, ByVal m As Boolean) As String
            Return g.GeometryType.ToUpperInvariant() & If(m, " M ", " ") & BodyText(g, m)
        End Function

        ' ---- WKT reading (POINT, LINESTRING, POLYGON, their MULTI forms, GEOMETRYCOLLECTION; Z, M, ZM) ----

        Private Class WktReader
            Private ReadOnly _tokens As List(Of String)
            Private _pos As Integer
            Public HasM As Boolean

            Public Sub New(ByVal text As String)
                _tokens = System.Text.RegularExpressions.Regex.Matches(text, "\(|\)|,|[^\s(),]+").Cast(Of System.Text.RegularExpressions.Match)().Select(Function(x) x.Value).ToList()
            End Sub

            Private Function Peek() As String
                Return If(_pos < _tokens.Count, _tokens(_pos).ToUpperInvariant(), "")
            End Function

            Private Function Take() As String
                If _pos >= _tokens.Count Then Throw New FormatException("WKT ends too early")
                _pos += 1
                Return _tokens(_pos - 1)
            End Function

            Private Sub Expect(ByVal token As String)
                Dim t As String = Take()
                If t <> token Then Throw New FormatException("WKT: expected " & token & " but found " & t)
            End Sub

            Public Function ReadGeometry() As NG.Geometry
                Dim word As String = Take().ToUpperInvariant()
                Dim hasZ As Boolean = False, m As Boolean = False
                For Each suffix As String In {"ZM", "M", "Z"}
                    Dim known As String() = {"POINT", "LINESTRING", "POLYGON", "MULTIPOINT", "MULTILINESTRING", "MULTIPOLYGON", "GEOMETRYCOLLECTION"}
                    If word.EndsWith(suffix) AndAlso known.Contains(word.Substring(0, word.Length - suffix.Length)) Then
                        word = word.Substring(0, word.Length - suffix.Length) : hasZ = suffix.Contains("Z") : m = suffix.Contains("M")
                        Exit For
                    End If
                Next
                If Peek() = "Z" OrElse Peek() = "M" OrElse Peek() = "ZM" Then
                    Dim tag As String = Take().ToUpperInvariant()
                    hasZ = tag.Contains("Z") : m = tag.Contains("M")
                End If
                If m Then HasM = True
                Dim empty As Boolean = Peek() = "EMPTY"
                If empty Then Take()
                Select Case word
                    Case "POINT"
                        If empty Then Return Factory.CreatePoint()
                        Expect("(") : Dim c As NG.Coordinate = ReadCoord(hasZ, m) : Expect(")")
                        Return Factory.CreatePoint(c)
                    Case "LINESTRING"
                        If empty Then Return Factory.CreateLineString()
                        Return Factory.CreateLineString(ReadList(hasZ, m))
                    Case "POLYGON"
                        If empty Then Return Factory.CreatePolygon()
                        Return ReadPolygon(hasZ, m)
                    Case "MULTIPOINT"
                        If empty Then Return Factory.CreateMultiPoint()
                        Dim pts As New List(Of NG.Point)
                        Expect("(")
                        Do
                            If Peek() = "(" Then
                                Take() : pts.Add(Factory.CreatePoint(ReadCoord(hasZ, m))) : Expect(")")
                            Else
                                pts.Add(Factory.CreatePoint(ReadCoord(hasZ, m)))
                            End If
                        Loop While TakeComma()
                        Expect(")")
                        Return Factory.CreateMultiPoint(pts.ToArray())
                    Case "MULTILINESTRING"
                        If empty Then Return Factory.CreateMultiLineString()
                        Dim lines As New List(Of NG.LineString)
                        Expect("(")
                        Do
                            lines.Add(Factory.CreateLineString(ReadList(hasZ, m)))
                        Loop While TakeComma()
                        Expect(")")
                        Return Factory.CreateMultiLineString(lines.ToArray())
                    Case "MULTIPOLYGON"
                        If empty Then Return Factory.CreateMultiPolygon()
                        Dim polys As New List(Of NG.Polygon)
                        Expect("(")
                        Do
                            polys.Add(ReadPolygon(hasZ, m))
                        Loop While TakeComma()
                        Expect(")")
                        Return Factory.CreateMultiPolygon(polys.ToArray())
                    Case "GEOMETRYCOLLECTION"
                        If empty Then Return Factory.CreateGeometryCollection()
                        Dim items As New List(Of NG.Geometry)
                        Expect("(")
                        Do
                            items.Add(ReadGeometry())
                        Loop While TakeComma()
                        Expect(")")
                        Return Factory.CreateGeometryCollection(items.ToArray())
                End Select
                Throw New FormatException("WKT: unknown geometry " & word)
            End Function

            Private Function TakeComma() As Boolean
                If Peek() <> "," Then Return False
                Take()
                Return True
            End Function

            Private Function ReadPolygon(ByVal hasZ As Boolean, ByVal m As Boolean) As NG.Polygon
                Dim rings As New List(Of NG.LinearRing)
                Expect("(")
                Do
                    rings.Add(Factory.CreateLinearRing(ReadList(hasZ, m)))
                Loop While TakeComma()
                Expect(")")
                Return Factory.CreatePolygon(rings(0), rings.Skip(1).ToArray())
            End Function

            Private Function ReadList(ByVal hasZ As Boolean, ByVal m As Boolean) As NG.Coordinate()
                Dim cs As New List(Of NG.Coordinate)
                Expect("(")
                Do
                    cs.Add(ReadCoord(hasZ, m))
                Loop While TakeComma()
                Expect(")")
                Return cs.ToArray()
            End Function

            ''' <summary>x y [z] [m]; untagged 3 values are XYZ and 4 values XYZM. Z is dropped.</summary>
            Private Function ReadCoord(ByVal hasZ As Boolean, ByVal m As Boolean) As NG.Coordinate
                Dim values As New List(Of Double)
                While Peek() <> "," AndAlso Peek() <> ")" AndAlso Peek() <> ""
                    Dim t As String = Take()
                    values.Add(If(t.ToUpperInvariant() = "NAN", Double.NaN, Double.Parse(t, NumberStyles.Float, CultureInfo.InvariantCulture)))
                End While
                If values.Count < 2 Then Throw New FormatException("WKT: a coordinate needs x and y")
                Dim mValue As Double = Double.NaN
                If m Then
                    ' Z sits at index 2 and is read only so that M can be found after it; the Z
                    ' value is then thrown away, so Z-aware WKT loses its heights here. ArcObjects
                    ' geometries can keep Z values when they are Z-aware.
                    mValue = values(If(hasZ, 3, 2))
                ElseIf Not hasZ AndAlso values.Count >= 4 Then
                    mValue = values(3) : HasM = True
                End If
                If m OrElse Not Double.IsNaN(mValue) Then Return New NG.CoordinateM(values(0), values(1), mValue)
                Return New NG.Coordinate(values(0), values(1))
            End Function
        End Class

    End Module

End Namespace
