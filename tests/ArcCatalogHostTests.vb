Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports StandIn.Hosts

''' <summary>
''' The ArcCatalog stand-in started as the start program starts it: a folder holding a workspace, the extension loaded,
''' the project's catalog toolbar added, the window shown.
''' </summary>
Public Class ArcCatalogHostTests

    ' A folder with the workspace hem.gdb: an M-aware line class (a route class), a line class without M, a table.
    Private Shared Function MakeFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "arccataloghost_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim factory As New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass()
        factory.Create(folder, "hem", Nothing, 0)
        Dim fw = CType(factory.OpenFromFile(Path.Combine(folder, "hem.gdb"), 0), IFeatureWorkspace)
        fw.CreateFeatureClass("NHDFlowline", MakeFields(True, True), Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        fw.CreateFeatureClass("Plain", MakeFields(True, False), Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        fw.CreateTable("NHDReachCodeMaintenance", MakeFields(False, False), Nothing, Nothing, "")
        Return folder
    End Function

    Private Shared Function MakeFields(ByVal withShape As Boolean, ByVal withM As Boolean) As IFields
        Dim fields As New Fields
        Dim oid As New Field
        CType(oid, IFieldEdit).Name_2 = "OBJECTID"
        CType(oid, IFieldEdit).Type_2 = esriFieldType.esriFieldTypeOID
        CType(fields, IFieldsEdit).AddField(oid)
        If Not withShape Then Return fields
        Dim def As New GeometryDef With {.HasM = withM}
        CType(def, IGeometryDefEdit).GeometryType_2 = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
        Dim shape As New Field
        CType(shape, IFieldEdit).Name_2 = "Shape"
        CType(shape, IFieldEdit).Type_2 = esriFieldType.esriFieldTypeGeometry
        CType(shape, IFieldEdit).GeometryDef_2 = def
        CType(fields, IFieldsEdit).AddField(shape)
        Return fields
    End Function

    ' What the start program does, without Application.Run.
    Private Shared Function StartHost(ByVal folder As String) As ArcCatalogApplication
        Dim app As New ArcCatalogApplication()
        app.OpenWorkspace(folder)
        app.LoadAddIn(GetType(VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
        app.Show()
        Application.DoEvents()
        Return app
    End Function

    ''' <summary>
    ''' Starting the Catalog host loads the whole toolbar and checks that every item on it,
    ''' including the items in the help menu, was built from its ProgId and that loading reported no
    ''' error.
    ''' </summary>
    <Fact>
    Public Sub EveryCatalogToolbarItemIsMadeFromItsProgId()
        Dim app = StartHost(MakeFolder())
        Try
            ' The Catalog host must not pass as an ArcMap application, so commands that check for
            ' IMxApplication see no ArcMap here.
            Assert.False(TypeOf app Is ESRI.ArcGIS.ArcMapUI.IMxApplication)
            Dim bar = app.Toolbars.Single(Function(t) t.Name = "HEM_Data_Management_Toolbar")
            Dim top = ItemsOf(bar.Items)
            ' Only the class name after the last dot is compared, e.g.
            ' "VELVATEC.EVVALIN.DORDEZO.clsCmdSyncDatabase" becomes "clsCmdSyncDatabase", and the
            ' order must match the toolbar's order.
            Assert.Equal({"clsToolEventTableManager", "clsEventQCContinuous", "clsCmdSyncDatabase", "clsCmdConvertNHDtoHEM",
                          "clsCmdConvertHEMtoNHD", "clsCmdConvertHEMtoNHDUndo", "clsUpdateToGUID", "menuHelp"},
                         top.Select(Function(i) i.ProgId.Split("."c).Last()).ToArray())
            ' The last top item, menuHelp, is a drop-down, so its submenu items are added to the
            ' list and the loop below checks them as well.
            Dim all = top.Concat(ItemsOf(CType(top.Last().Visual, ToolStripDropDownItem).DropDownItems)).ToList()
            ' Proves the help menu is not empty, so the loop really covers submenu items and not
            ' only the top row.
            Assert.True(all.Count > top.Count)
            For Each item In all
                Assert.True(item.State = CommandItemState.Created, item.ToString())
                ' An item counts as built from its ProgId only when the registry gives the same
                ' ProgId for the type of its instance; unlike the ArcMap test, no fallback to the
                ' type's full name is allowed.
                Assert.Equal(item.ProgId, ComRegistry.ProgIdOf(item.Instance.GetType()))
            Next
            Assert.Empty(app.LoadErrors)
        Finally
            app.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Selecting the file geodatabase in the tree must raise the selection event and enable the
    ''' five database commands; selecting nothing or a feature class must leave them disabled.
    ''' </summary>
    <Fact>
    Public Sub SelectingTheWorkspaceRaisesTheEventAndEnablesTheDatabaseCommands()
        Dim app = StartHost(MakeFolder())
        Try
            Dim dbCommands = {"clsToolEventTableManager", "clsCmdConvertNHDtoHEM", "clsCmdConvertHEMtoNHD", "clsCmdConvertHEMtoNHDUndo", "clsUpdateToGUID"}
            Dim commands = app.CommandBars.Items.Where(Function(i) dbCommands.Contains(i.ProgId.Split("."c).Last())).ToList()
            ' Each of the five class names must match exactly one item; a missing or doubled item
            ' changes the count.
            Assert.Equal(dbCommands.Length, commands.Count)
            Dim changes As New List(Of Object)
            ' Each change records the object selected at that moment, so the test can see what the
            ' event carried after each click.
            AddHandler CType(app.Selection, GxSelection).OnSelectionChanged, Sub(s As IGxSelection, ByRef initiator As Object) changes.Add(app.SelectedObject)

            app.SelectObject(Nothing)
            app.UpdateCommands()
            ' OrElse makes the check fail if either the command or its control on the bar is
            ' enabled; UpdateCommands refreshes both before the check.
            Assert.All(commands, Sub(c) Assert.False(c.Command.Enabled OrElse c.Visual.Enabled, c.ProgId))

            ' The user clicks the workspace node below the folder.
            Dim folderNode = app.Tree.Nodes(0)
            Assert.IsType(Of GxFolder)(folderNode.Tag)
            Dim dbNode = folderNode.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "hem.gdb")
            ' Setting SelectedNode stands for the user's click; DoEvents lets the tree's selection
            ' handling run before the asserts read the result.
            app.Tree.SelectedNode = dbNode
            Application.DoEvents()
            Assert.Same(dbNode.Tag, changes.Last())
            Dim db = Assert.IsAssignableFrom(Of IGxDatabase)(app.SelectedObject)
            Assert.True(CType(db.Workspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, "NHDFlowline"))
            ' No UpdateCommands call comes before this check, so the selection change itself has
            ' to refresh the enabled state of the commands and their controls.
            Assert.All(commands, Sub(c) Assert.True(c.Command.Enabled AndAlso c.Visual.Enabled, c.ProgId))

            ' A feature class is no database.
            dbNode.Expand()
            Dim fcNode = dbNode.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "NHDFlowline")
            app.Tree.SelectedNode = fcNode
            Application.DoEvents()
            Assert.Same(fcNode.Tag, changes.Last())
            Assert.IsAssignableFrom(Of IGxDataset)(app.SelectedObject)
            ' A feature class is an IGxDataset, not an IGxDatabase, so all five commands go back
            ' to disabled.
            Assert.All(commands, Sub(c) Assert.False(c.Command.Enabled OrElse c.Visual.Enabled, c.ProgId))
        Finally
            app.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The Gx dialog with the route-class filter must list only the M-aware line class NHDFlowline
    ''' and return it as the single chosen object.
    ''' </summary>
    <Fact>
    Public Sub TheGxDialogOffersTheRouteClassesOfTheCatalog()
        Dim app = StartHost(MakeFolder())
        Try
            Dim offered As New List(Of String)
            ' ModalAnswers runs this code when the dialog's form opens: it records the names in
            ' lstObjects, selects the first one and presses OK, so DoModalOpen returns without a
            ' user.
            Dim answer As Action(Of Form) = Sub(f)
                                                Dim list = CType(f.Controls.Find("lstObjects", True).Single(), ListBox)
                                                offered.AddRange(list.Items.Cast(Of GxObject)().Select(Function(o) o.Name))
                                                list.SelectedIndex = 0
                                                ModalAnswers.FindButton(f, "OK").PerformClick()
                                            End Sub
            Dim chosen As IEnumGxObject = Nothing
            Using boxes As New ModalAnswers(answer)
                ' GxFilterRouteClass decides what the list offers; in this folder that leaves out
                ' Plain, which has no M, and the table NHDReachCodeMaintenance, which has no
                ' shape.
                Dim dlg As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialog With {.ObjectFilter = New GxFilterRouteClass}
                ' DoModalOpen returns True only because OK was pressed; chosen then enumerates the
                ' objects that were picked.
                Assert.True(dlg.DoModalOpen(0, chosen))
            End Using
            Assert.Equal({"NHDFlowline"}, offered.ToArray())
            ' The chosen Gx object is opened as a dataset, and its feature class must still be a
            ' polyline class.
            Dim fc = CType(CType(chosen.Next(), IGxDataset).Dataset, IFeatureClass)
            Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline, fc.ShapeType)
            ' Only one object was selected in the list, so a second Next gives Nothing.
            Assert.Null(chosen.Next())
        Finally
            app.Close()
        End Try
    End Sub

End Class
