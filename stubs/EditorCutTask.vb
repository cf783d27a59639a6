' Stand-in for ArcObjects (ESRI.ArcGIS.Editor): the editor's "Cut Polygon Features" task, written for the polygon split
' of the sketch tool; not ESRI's library.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Editor

    ''' <summary>The editor's current edit task (the Task list of ArcMap's Editor toolbar). Under "Cut Polygon Features"
    ''' the sketch is a line, and finishing it cuts the selected polygons of the editable layers along the line in one
    ''' edit operation ("Cut Polygon Features") before OnSketchFinished is raised, so the handlers see the pieces and
    ''' UndoOperation puts the polygons back. Each polygon keeps its first piece; every other piece becomes a new feature
    ''' with the polygon's attributes.</summary>
    Partial Public Class Editor

        Public Const CutPolygonFeaturesTask As String = "Cut Polygon Features"

        ''' <summary>"Create New Feature" (the default) or "Cut Polygon Features".</summary>
        Public Property CurrentTaskName As String = "Create New Feature"

        Private ReadOnly Property IsCutTask As Boolean
            Get
                Return String.Equals(CurrentTaskName, CutPolygonFeaturesTask, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>Cuts the selected polygons that the sketch line crosses; the number of polygons cut.</summary>
        Private Function CutSelectedPolygons() As Integer
            Dim line As NG.Geometry = ESRI.ArcGIS.Geometry.GeometryConvert.ToNts(Geometry)
            Dim targets As New List(Of KeyValuePair(Of ESRI.ArcGIS.Geodatabase.IFeature, List(Of NG.Geometry)))
            Dim en = EditSelection
            Dim f = en.Next()
            Do While f IsNot Nothing
                If f.Shape IsNot Nothing AndAlso f.Shape.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                    Dim pieces = Cut(ESRI.ArcGIS.Geometry.GeometryConvert.ToNts(f.ShapeCopy), line)
                    If pieces.Count > 1 Then targets.Add(New KeyValuePair(Of ESRI.ArcGIS.Geodatabase.IFeature, List(Of NG.Geometry))(f, pieces))
                End If
                f = en.Next()
            Loop
            If targets.Count = 0 Then Return 0
            StartOperation()
            Try
                For Each t In targets
                    Dim source = t.Key
                    Dim sr = source.Shape.SpatialReference
                    For i As Integer = 1 To t.Value.Count - 1
                        Dim piece = CType(source.Class, ESRI.ArcGIS.Geodatabase.IFeatureClass).CreateFeature()
                        For k As Integer = 0 To source.Fields.FieldCount - 1
                            Dim fld = source.Fields.Field(k)
                            If fld.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID OrElse fld.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry OrElse Not fld.Editable Then Continue For
                            piece.Value(k) = source.Value(k)
                        Next
                        piece.Shape = Shape(t.Value(i), sr)
                        piece.Store()
                    Next
                    source.Shape = Shape(t.Value(0), sr)
                    source.Store()
                Next
            Catch
                AbortOperation()
                Throw
            End Try
            StopOperation(CutPolygonFeaturesTask)
            Return targets.Count
        End Function

        ''' <summary>The pieces of a polygon cut by a line: the faces of its boundary noded with the line that lie in it.</summary>
        Private Shared Function Cut(ByVal polygon As NG.Geometry, ByVal line As NG.Geometry) As List(Of NG.Geometry)
            Dim noded As NG.Geometry = polygon.Boundary.Union(line)
            Dim polygonizer As New NetTopologySuite.Operation.Polygonize.Polygonizer()
            polygonizer.Add(noded)
            Return polygonizer.GetPolygons().Where(Function(p) polygon.Contains(p.InteriorPoint)).ToList()
        End Function

        Private Shared Function Shape(ByVal piece As NG.Geometry, ByVal sr As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geometry.IGeometry
            Dim g = ESRI.ArcGIS.Geometry.GeometryConvert.FromNts(ESRI.ArcGIS.Geometry.GeometryConvert.Factory.CreateMultiPolygon({CType(piece, NG.Polygon)}), False)
            g.SpatialReference = sr
            Return g
        End Function
    End Class

End Namespace
