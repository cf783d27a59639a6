Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The geodatabase stand-in: a workspace folder of XML tables that the factories create and open, queried by
''' where-clauses in any field-name case, written at once outside an edit session and on save inside one.
''' </summary>
Public Class GeodatabaseTests

    Private Shared Function NewWorkspace() As IWorkspace
        ' Each test gets its own parent folder under a fresh GUID name, so test runs never share
        ' workspace files.
        Dim parent As String = IO.Path.Combine(IO.Path.GetTempPath(), "gdbtest_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(parent)
        ' Create returns a name object for a new workspace called work inside the parent; Open
        ' turns it into the workspace itself.
        Dim name As IName = New FileGDBWorkspaceFactory().Create(parent, "work", Nothing, 0)
        Return CType(name.Open(), IWorkspace)
    End Function

    Private Shared Function Events(ByVal ws As IWorkspace) As ITable
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(NewField("ObjectID", esriFieldType.esriFieldTypeOID))
        fields.AddField(NewField("ReachCode", esriFieldType.esriFieldTypeString))
        fields.AddField(NewField("Measure", esriFieldType.esriFieldTypeDouble))
        ' The fields have no shape, so CreateTable gives a plain table. The tests rely on ObjectID
        ' being filled in as 1, 2, 3 in creation order.
        Return CType(ws, IFeatureWorkspace).CreateTable("Events", fields, Nothing, Nothing, "")
    End Function

    Private Shared Sub AddRow(ByVal t As ITable, ByVal reach As String, ByVal measure As Double)
        Dim r As IRow = t.CreateRow()
        ' Field names are looked up in other cases than they were created with, so FindField must
        ' match regardless of case.
        r.Value(t.FindField("reachcode")) = reach
        r.Value(t.FindField("MEASURE")) = measure
        r.Store()
    End Sub

    Private Shared Function Where(ByVal text As String) As IQueryFilter
        Return New QueryFilter() With {.WhereClause = text}
    End Function

    Private Shared Function FileRows(ByVal ws As IWorkspace, ByVal name As String) As Data.DataTable
        Dim dt As New Data.DataTable()
        ' Each table is kept as the XML file name.xml in the workspace folder. Reading it back
        ' shows what was written to disk, not what is held in memory.
        dt.ReadXml(IO.Path.Combine(ws.PathName, name & ".xml"))
        Return dt
    End Function

    <Fact>
    Public Sub CreatedTableIsWrittenAtOnceAndQueriedWhateverTheFieldNameCase()
        Dim ws As IWorkspace = NewWorkspace()
        ' Opening the same path again must return the very same workspace object.
        Assert.Same(ws, New FileGDBWorkspaceFactory().OpenFromFile(ws.PathName, 0))
        Dim t As ITable = Events(ws)
        ' Opening the table by its name in another case gives the same object that was created.
        Assert.Same(t, CType(ws, IFeatureWorkspace).OpenTable("EVENTS"))
        Assert.False(TypeOf t Is IFeatureClass)
        AddRow(t, "0101", 1.5)
        AddRow(t, "0102", 2.5)
        ' The apostrophe in O'Neil is matched in the queries below by doubling it inside the
        ' quoted literal, as SQL does.
        AddRow(t, "O'Neil", 3)

        Assert.Equal(1, t.RowCount(Where("REACHCODE = '0102'")))
        ' Only the O'Neil row has a measure above 2 (it is 3), so the count is 1.
        Assert.Equal(1, t.RowCount(Where("reachcode = 'O''Neil' AND measure > 2")))
        Assert.Equal(2, t.RowCount(Where("ReachCode IN ('0101', '0102')")))
        ' All three rows have an OBJECTID from 1 to 3 and a measure, so both terms hold for each
        ' row.
        Assert.Equal(3, t.RowCount(Where("OBJECTID > 0 and Measure IS NOT NULL")))
        Dim c As ICursor = t.Search(Where("Reachcode = '0102'"), False)
        Dim r As IRow = c.NextRow()
        ' Reach 0102 was the second row added, so its OID is 2.
        Assert.Equal(2, r.OID)
        Assert.Equal(2.5, CDbl(r.Value(c.FindField("measure"))))
        Assert.Null(c.NextRow())

        Dim saved As Data.DataTable = FileRows(ws, "Events")
        Assert.Equal(3, saved.Rows.Count)
        ' The field type is kept in the file as an extended property on the column.
        Assert.Equal("esriFieldTypeOID", saved.Columns("ObjectID").ExtendedProperties("FieldType"))
    End Sub

    <Fact>
    Public Sub EditSessionSavesOnStopAndAbortRestoresTheOperation()
        Dim ws As IWorkspace = NewWorkspace()
        Dim t As ITable = Events(ws)
        AddRow(t, "0101", 1)
        Dim edit As IWorkspaceEdit2 = CType(ws, IWorkspaceEdit2)
        Dim stored As New List(Of Boolean)
        ' Records the created flag each time the workspace reports a changed row.
        AddHandler CType(ws, Workspace).RowChanged, Sub(row, created) stored.Add(created)

        edit.StartEditing(True)
        edit.StartEditOperation()
        Dim r As IRow = t.CreateRow()
        r.Value(1) = "0202"
        r.Store()
        t.DeleteSearchedRows(Where("reachcode = '0101'"))
        ' Aborting the operation undoes both the new 0202 row and the delete of 0101, leaving only
        ' the original row.
        edit.AbortEditOperation()
        Assert.False(edit.IsInEditOperation)
        Assert.Equal(1, t.RowCount(Nothing))
        Assert.Equal(1, t.RowCount(Where("ReachCode = '0101'")))

        edit.StartEditOperation()
        AddRow(t, "0303", 3)
        edit.StopEditOperation()
        Assert.Equal(2, t.RowCount(Nothing))
        ' After StopEditOperation the new row is visible through the table, but the file still
        ' holds one row until the session is saved.
        Assert.Equal(1, FileRows(ws, "Events").Rows.Count)
        edit.StopEditing(True)
        Assert.Equal(2, FileRows(ws, "Events").Rows.Count)
        ' The workspace reported two changes, and both were creations.
        Assert.Equal({True, True}, stored.ToArray())

        edit.StartEditing(True)
        t.DeleteSearchedRows(Nothing)
        ' Stopping without saving throws away the session's delete, so both saved rows remain.
        edit.StopEditing(False)
        Assert.Equal(2, t.RowCount(Nothing))
    End Sub

    <Fact>
    Public Sub MAwareFeatureClassStoresXymShapesAndAnswersSpatialFilters()
        Dim ws As IWorkspace = NewWorkspace()
        Dim def As New GeometryDef() With {.HasM = True}
        def.GeometryType_2 = esriGeometryType.esriGeometryPolyline
        Dim shape As IFieldEdit = New Field()
        shape.Name_2 = "Shape"
        shape.Type_2 = esriFieldType.esriFieldTypeGeometry
        shape.GeometryDef_2 = def
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(NewField("OBJECTID", esriFieldType.esriFieldTypeOID))
        fields.AddField(shape)
        fields.AddField(NewField("ReachCode", esriFieldType.esriFieldTypeString))
        Dim fc As IFeatureClass = CType(ws, IFeatureWorkspace).CreateFeatureClass("Flowline", fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        Dim f As IFeature = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt("LINESTRING M (0 0 0, 3 4 5)")
        f.Value(fc.FindField("ReachCode")) = "A"
        f.Store()

        Dim saved As Data.DataTable = FileRows(ws, "Flowline")
        Assert.StartsWith("LINESTRING M", CStr(saved.Rows(0)("Shape")))
        Assert.Equal(5.0, CDbl(saved.Rows(0)("Shape_Length")), 6)
        Dim back As IFeature = fc.GetFeature(f.OID)
        Assert.True(CType(back.Shape, IMAware).MAware)
        Assert.Equal(5.0, CType(back.ShapeCopy, IMCollection).MMax, 6)

        Dim filter As New SpatialFilter() With {.Geometry = GeometryConvert.FromWkt("POLYGON ((2 2, 4 2, 4 5, 2 5, 2 2))"), .GeometryField = "Shape", .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects}
        Assert.Equal(1, fc.FeatureCount(filter))
        filter.Geometry = GeometryConvert.FromWkt("POLYGON ((10 10, 12 10, 12 12, 10 12, 10 10))")
        Assert.Equal(0, fc.FeatureCount(filter))
    End Sub

End Class
