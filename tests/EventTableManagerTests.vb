Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' ArcCatalog on a copy of the sample workspace: the Event Table Manager and Update to GUID run from the
''' project's catalog toolbar, driven through their own windows.
''' </summary>
Public Class EventTableManagerTests

    ' What the start program does, without Application.Run; the workspace is selected.
    Private Shared Function StartHost(ByVal folder As String) As ArcCatalogApplication
        ' The host is built in the order the add-in needs. The workspace is opened with its
        ' database selected, then the add-in assembly is loaded, and only then is the catalog
        ' toolbar added by its prog ID, so its commands exist when a test looks them up.
        Dim app As New ArcCatalogApplication()
        app.OpenWorkspace(folder, True)
        app.LoadAddIn(GetType(clsToolbarHEMCatalog).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
        ' Show followed by DoEvents lets the window's pending messages run before any command is
        ' polled or clicked.
        app.Show()
        Application.DoEvents()
        ' One host per process: the extension's module state follows the ArcCatalog that runs the job.
        mdlShared.Application = app
        ' The catalog toolbar's commands act on the selected catalog object, so the test stops
        ' here if the opened workspace did not end up as a selected geodatabase.
        Assert.IsAssignableFrom(Of IGxDatabase)(app.SelectedObject)
        Return app
    End Function

    Private Shared Function Workspace(ByVal app As ArcCatalogApplication) As IWorkspace
        ' Reads the workspace back through the selected catalog object, so the tests check the
        ' same workspace the commands work on.
        Return CType(app.SelectedObject, IGxDatabase).Workspace
    End Function

    ' Clicks a toolbar item as the user does: the host polls Enabled, then the item is clicked.
    Private Shared Sub ClickCommand(ByVal app As ArcCatalogApplication, ByVal name As String)
        ' Single fails the test unless exactly one toolbar item carries the full prog ID.
        Dim item = app.CommandBars.Items.Single(Function(i) i.ProgId = "VELVATEC.EVVALIN.DORDEZO." & name)
        ' UpdateCommands makes the host refresh every command's Enabled state, as it would before
        ' a real click; the assertion names the command if it stays disabled.
        app.UpdateCommands()
        Assert.True(item.Command.Enabled, name)
        item.Command.OnClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub ClickMenu(ByVal f As Form, ByVal name As String)
        ' The form must own exactly one MenuStrip. Find with True also searches drop-down items,
        ' so nested entries are reached by their Name.
        Dim menu = f.Controls.OfType(Of MenuStrip)().Single()
        CType(menu.Items.Find(name, True).Single(), ToolStripMenuItem).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function Manager() As frmEventTableManager
        ' Fails unless exactly one Event Table Manager window is open, which holds only after the
        ' command has opened it and no earlier window is left.
        Return Application.OpenForms.OfType(Of frmEventTableManager)().Single()
    End Function

    Private Shared Function Listed(ByVal f As frmEventTableManager) As String()
        ' Only the tree's top-level nodes are read, and their tags hold the event class names;
        ' child nodes are skipped.
        Return Ctl(Of TreeView)(f, "tvEFC").Nodes.Cast(Of TreeNode)().Select(Function(n) CStr(n.Tag)).ToArray()
    End Function

    Private Shared Function Tracked(ByVal ws As IWorkspace) As String()
        ' Reads the tracking table straight from the geodatabase, apart from what the form shows.
        Dim t = CType(ws, IFeatureWorkspace).OpenTable("HEM_EVENT_TABLES")
        Dim names As New List(Of String)
        Dim c = t.Search(Nothing, False)
        Dim r = c.NextRow()
        Do Until r Is Nothing
            names.Add(CStr(r.Value(t.FindField("EVENT_NAME"))))
            r = c.NextRow()
        Loop
        ' Sorting with OrdinalIgnoreCase lets the result be compared with fixed alphabetical
        ' arrays, whatever order the rows were written in.
        names.Sort(StringComparer.OrdinalIgnoreCase)
        Return names.ToArray()
    End Function

    ' Fills the Add New panel and presses Create; returns the modal windows that appeared.
    Private Shared Function AddNew(ByVal f As Form, ByVal name As String, ByVal type As String, ByVal multi As Boolean) As List(Of String)
        ' Every message box raised while the class is created is answered with OK. Shown collects
        ' the windows that came up, so callers can check their text.
        Using answers As New ModalAnswers(ModalAnswers.Click("OK"))
            ClickMenu(f, "menuAddNew")
            ' The panel must be visible before its controls are filled, which proves the menu
            ' click opened it.
            Assert.True(Ctl(Of GroupBox)(f, "fraNew").Visible)
            Ctl(Of TextBox)(f, "txtNewName").Text = name
            Ctl(Of ComboBox)(f, "cboNewType").SelectedItem = type
            Ctl(Of CheckBox)(f, "chkNewMulti").Checked = multi
            ' Every class goes into the Hydrography feature dataset, which the test later checks
            ' through FeatureDataset.
            Ctl(Of ComboBox)(f, "cboNewFeatureDataset").SelectedItem = "Hydrography"
            Ctl(Of Button)(f, "cmdCreate").PerformClick()
            Application.DoEvents()
            Return answers.Shown
        End Using
    End Function

    <Fact>
    Public Sub TheManagerAddsListsAndDeletesEventClasses()
        Dim app = StartHost(SampleCopy("eventtables_"))
        Try
            Dim ws = Workspace(app)
            Dim ws2 = CType(ws, IWorkspace2)
            ClickCommand(app, "clsToolEventTableManager")
            Dim f = Manager()
            ' The copied workspace starts with no listed event classes.
            Assert.Empty(Listed(f))

            AddNew(f, "EvtPoint", "POINT", False)
            AddNew(f, "EvtLine", "LINE", True)
            AddNew(f, "EvtArea", "AREA", False)

            ' The classes were added in the order Point, Line, Area, yet the tree lists them
            ' alphabetically.
            Assert.Equal({"EvtArea", "EvtLine", "EvtPoint"}, Listed(f))
            Assert.Equal({"EvtArea", "EvtLine", "EvtPoint"}, Tracked(ws))
            Dim fw = CType(ws, IFeatureWorkspace)
            ' Each type chosen in the form maps to a geometry type: POINT to point, LINE to
            ' polyline and AREA to polygon.
            For Each pair In {Tuple.Create("EvtPoint", esriGeometryType.esriGeometryPoint), Tuple.Create("EvtLine", esriGeometryType.esriGeometryPolyline),
                              Tuple.Create("EvtArea", esriGeometryType.esriGeometryPolygon)}
                Dim fc = fw.OpenFeatureClass(pair.Item1)
                Assert.Equal(pair.Item2, fc.ShapeType)
                Assert.Equal("Hydrography", CType(fc.FeatureDataset, IDataset).Name)
                Assert.True(fc.FindField("PERMANENT_IDENTIFIER") >= 0, pair.Item1)
            Next
            ' Only EvtLine, the class created with the multi option, gets a companion table named
            ' with the _M suffix.
            Assert.True(ws2.NameExists(esriDatasetType.esriDTTable, "EvtLine_M"))
            Assert.False(ws2.NameExists(esriDatasetType.esriDTTable, "EvtPoint_M"))

            ' A second class of a listed name is refused, whatever its case.
            Dim shown = AddNew(f, "EVTPOINT", "POINT", False)
            ' The refusal is read from the last message shown. The tracking table is then checked
            ' unchanged, so no row was written for the refused name.
            Assert.Contains("already listed", shown.Last())
            Assert.Equal({"EvtArea", "EvtLine", "EvtPoint"}, Tracked(ws))

            ' Deleting the multi-route class removes it, its route table and its tracking row after a Yes.
            Dim tv = Ctl(Of TreeView)(f, "tvEFC")
            ' A child of the EvtLine node is selected rather than the node itself, and the delete
            ' still removes the whole class.
            tv.SelectedNode = tv.Nodes.Cast(Of TreeNode)().Single(Function(n) CStr(n.Tag) = "EvtLine").Nodes(0)
            ' Answering No must leave the class and its tables in place.
            Using New ModalAnswers(ModalAnswers.Click("No"))
                ClickMenu(f, "menuDeleteMain")
            End Using
            Assert.True(ws2.NameExists(esriDatasetType.esriDTFeatureClass, "EvtLine"))
            Using answers As New ModalAnswers(ModalAnswers.Click("Yes"))
                ClickMenu(f, "menuDeleteMain")
                ' The confirmation is the only window the delete raises.
                Assert.Single(answers.Shown)
            End Using
            Assert.False(ws2.NameExists(esriDatasetType.esriDTFeatureClass, "EvtLine"))
            Assert.False(ws2.NameExists(esriDatasetType.esriDTTable, "EvtLine_M"))
            Assert.Equal({"EvtArea", "EvtPoint"}, Tracked(ws))
            Assert.Equal({"EvtArea", "EvtPoint"}, Listed(f))
        Finally
            ' OpenForms is copied with ToList before closing, because closing a form removes it
            ' from that collection during the loop.
            For Each m In Application.OpenForms.OfType(Of frmEventTableManager)().ToList()
                m.Close()
            Next
            app.Close()
        End Try
    End Sub

    ' An older HEM point event class: a GUID ID field and no PERMANENT_IDENTIFIER; listed in HEM_EVENT_TABLES.
    Private Shared Sub AddOldEventClass(ByVal ws As IWorkspace, ByVal ids As Object())
        Dim fw = CType(ws, IFeatureWorkspace)
        Using New ModalAnswers(ModalAnswers.Click("OK"))
            ' Makes sure the tracking table exists before a row is added to it. Any message the
            ' call raises is answered with OK, and a null result fails the test.
            Assert.NotNull(mdlShared.GetHEMTrackTable(fw, Nothing, True))
        End Using
        Dim fds = fw.OpenFeatureDataset("Hydrography")
        Dim fields As IFieldsEdit = New Fields
        Dim oid As IFieldEdit = New Field
        oid.Name_2 = "OBJECTID"
        oid.Type_2 = esriFieldType.esriFieldTypeOID
        fields.AddField(oid)
        Dim def As IGeometryDefEdit = New GeometryDef
        def.GeometryType_2 = esriGeometryType.esriGeometryPoint
        ' The point class takes the feature dataset's spatial reference, so it matches the dataset
        ' it is created in.
        def.SpatialReference_2 = CType(fds, IGeoDataset).SpatialReference
        Dim shape As IFieldEdit = New Field
        shape.Name_2 = "Shape"
        shape.Type_2 = esriFieldType.esriFieldTypeGeometry
        shape.GeometryDef_2 = def
        fields.AddField(shape)
        Dim id As IFieldEdit = New Field
        id.Name_2 = "ID"
        id.Type_2 = esriFieldType.esriFieldTypeGUID
        fields.AddField(id)
        Dim fc = fds.CreateFeatureClass("OldPoint", fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        ' One feature is made per entry of ids, all at the same point. A DBNull entry gives a
        ' feature whose ID is null.
        For Each v In ids
            Dim f = fc.CreateFeature()
            f.Shape = GeometryConvert.FromWkt("POINT (-89.5 45.0)")
            f.Value(fc.FindField("ID")) = v
            f.Store()
        Next
        ' The tracking row registers the class as a single-route point event, so the GUID update
        ' finds it among the listed classes.
        Dim t = fw.OpenTable("HEM_EVENT_TABLES")
        Dim r = t.CreateRow()
        r.Value(t.FindField("EVENT_NAME")) = "OldPoint"
        r.Value(t.FindField("EVENT_TYPE")) = "POINT"
        r.Value(t.FindField("MULTIROUTE_YN")) = "N"
        r.Store()
    End Sub

    <Fact>
    Public Sub UpdateToGuidAddsAndFillsPermanentIdentifier()
        Dim folder = SampleCopy("eventtables_")
        Dim ws = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0)
        Dim app = StartHost(folder)
        Try
            AddOldEventClass(Workspace(app), {"{0A1B2C3D-0000-4000-8000-000000000001}", DBNull.Value})
            Dim report As String = Nothing
            ' Copies the report's text before pressing Close, since the text box is gone once the
            ' window closes.
            Dim readReport As Action(Of Form) = Sub(f)
                                                    report = f.Controls.Find("txtTextReport", True).Single().Text
                                                    ModalAnswers.FindButton(f, "Close").PerformClick()
                                                End Sub
            ' Two answers cover the two windows the command raises: OK for the first message, then
            ' readReport for the report.
            Using answers As New ModalAnswers(ModalAnswers.Click("OK"), readReport)
                ClickCommand(app, "clsUpdateToGUID")
                Assert.Equal(2, answers.Shown.Count)
            End Using
            Assert.Contains("OldPoint: PERMANENT_IDENTIFIER added.", report)
            ' The ids were one GUID and one DBNull, so one row is copied from ID and the other is
            ' given a fresh GUID.
            Assert.Contains("1 row(s) filled from ID, 1 row(s) given a new GUID", report)

            Dim fc = CType(Workspace(app), IFeatureWorkspace).OpenFeatureClass("OldPoint")
            Dim iField = fc.FindField("PERMANENT_IDENTIFIER")
            Assert.True(iField >= 0)
            ' PERMANENT_IDENTIFIER is added as a text field, not as a GUID field like ID.
            Assert.Equal(esriFieldType.esriFieldTypeString, fc.Fields.Field(iField).Type)
            Dim values As New List(Of String)
            Dim c = fc.Search(Nothing, False)
            Dim feat = c.NextFeature()
            Do Until feat Is Nothing
                values.Add(CStr(feat.Value(iField)))
                feat = c.NextFeature()
            Loop
            ' These checks assume the search returns features in creation order. values(0) is then
            ' the feature whose ID held the GUID, and values(1) the one whose ID was null.
            Assert.Equal("{0A1B2C3D-0000-4000-8000-000000000001}", values(0))
            ' A new GUID is written in braces with uppercase hex digits and dashes, 38 characters
            ' in all.
            Assert.Matches("^\{[0-9A-F-]{36}\}$", values(1))
            Assert.NotEqual(values(0), values(1))
        Finally
            app.Close()
        End Try
    End Sub

End Class
