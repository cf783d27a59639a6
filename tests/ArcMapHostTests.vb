Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports StandIn.Hosts

' WinForms under Mono belongs to one thread, and the extension keeps its state in modules: tests that start hosts
' or open forms must not run at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The ArcMap stand-in started as a start program starts it: a workspace folder, the extension loaded
''' (component categories, editor extensions), the project's toolbar added, the window shown.
''' </summary>
Public Class ArcMapHostTests

    ' A workspace with one line class (two features) and one table, made with the stand-in's own calls.
    Private Shared Function MakeWorkspace() As String
        ' The name carries a new GUID in the "N" format, 32 hex digits without hyphens, so each
        ' call gets a fresh folder and the tests share no data.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "arcmaphost_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim fw = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0), IFeatureWorkspace)
        Dim fc = fw.CreateFeatureClass("NHDFlowline", MakeFields(True), Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        ' The two lines meet at (100 0): the first runs along the X axis, the second goes up from
        ' its end. The click test relies on this layout.
        For Each wkt In {"LINESTRING (0 0, 100 0)", "LINESTRING (100 0, 100 100)"}
            Dim f = fc.CreateFeature()
            f.Shape = ESRI.ArcGIS.Geometry.GeometryConvert.FromWkt(wkt)
            ' The code gets the text's length: "LINESTRING (0 0, 100 0)" has 23 characters, giving
            ' "010100010023", and the second line gives "010100010027". Both fit in the
            ' 14-character field and are different.
            f.Value(f.Fields.FindField("ReachCode")) = "0101000100" & wkt.Length
            f.Store()
        Next
        ' The table gets the same ReachCode field but no shape, because MakeFields(False) skips
        ' the geometry field.
        fw.CreateTable("NHDReachCodeMaintenance", MakeFields(False), Nothing, Nothing, "")
        Return folder
    End Function

    ''' <summary>
    ''' Builds OBJECTID, then an optional polyline Shape without M, then a ReachCode string field.
    ''' The same list serves the line class and the table.
    ''' </summary>
    Private Shared Function MakeFields(ByVal withShape As Boolean) As IFields
        Dim fields As New Fields
        Dim edit = CType(fields, IFieldsEdit)
        Dim oid As New Field
        CType(oid, IFieldEdit).Name_2 = "OBJECTID"
        CType(oid, IFieldEdit).Type_2 = esriFieldType.esriFieldTypeOID
        edit.AddField(oid)
        If withShape Then
            Dim def As New GeometryDef
            CType(def, IGeometryDefEdit).GeometryType_2 = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
            Dim shape As New Field
            CType(shape, IFieldEdit).Name_2 = "Shape"
            CType(shape, IFieldEdit).Type_2 = esriFieldType.esriFieldTypeGeometry
            CType(shape, IFieldEdit).GeometryDef_2 = def
            edit.AddField(shape)
        End If
        Dim rc As New Field
        CType(rc, IFieldEdit).Name_2 = "ReachCode"
        CType(rc, IFieldEdit).Type_2 = esriFieldType.esriFieldTypeString
        ' Length 14 fits a full 14-digit code such as "01010001000099", which the editing test
        ' stores.
        CType(rc, IFieldEdit).Length = 14
        edit.AddField(rc)
        Return fields
    End Function

    ' What a start program does.
    Private Shared Function StartHost(ByVal folder As String) As ArcMapApplication
        Dim app As New ArcMapApplication()
        app.OpenWorkspace(folder)
        ' The extension's assembly is loaded through one of its types; it brings the component
        ' categories and editor extensions the tests depend on.
        app.LoadAddIn(GetType(VELVATEC.EVVALIN.DORDEZO.clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        Application.DoEvents()
        Return app
    End Function

    ''' <summary>
    ''' Every item on the toolbar, in its menus and in their submenus is either built from its
    ''' ProgId or shown as a disabled "missing:" or "failed:" entry. Commands not on a toolbar must
    ''' be offered by Customize.
    ''' </summary>
    <Fact>
    Public Sub EveryToolbarAndMenuItemIsMadeFromItsProgIdOrShownAsMissing()
        Dim app = StartHost(MakeWorkspace())
        Try
            Dim bar = app.Toolbars.Single(Function(t) t.Name = "DORDEZO_Toolbar_2")
            Dim top = ItemsOf(bar.Items)
            Assert.Equal({"clsToolSelectEvent", "clsToolHEMSketcher10", "clsCmdEditTask", "clsCmdEditTarget", "clsCmdEditTools", "menuHelp"},
                         top.Select(Function(i) i.ProgId.Split("."c).Last()).ToArray())
            ' By the expected order above, top(4) is clsCmdEditTools and top(5) is menuHelp, both
            ' shown as drop-downs.
            Dim editTools = CType(top(4).Visual, ToolStripDropDownItem)
            Dim menuItems = ItemsOf(editTools.DropDownItems)
            Assert.Equal(14, menuItems.Count)
            ' The thirteenth entry of the edit-tools menu is itself a submenu; its items are
            ' checked too and their sub types are compared below.
            Dim metadata = CType(menuItems(12).Visual, ToolStripDropDownItem)
            Dim all = top.Concat(menuItems).Concat(ItemsOf(metadata.DropDownItems)).Concat(ItemsOf(CType(top(5).Visual, ToolStripDropDownItem).DropDownItems)).ToList()
            For Each item In all
                If item.State = CommandItemState.Created Then
                    Dim t = item.Instance.GetType()
                    ' A created item passes if its ProgId is the registered ProgId of the
                    ' instance's type or, when the type has none, its full name.
                    Assert.True(item.ProgId = ComRegistry.ProgIdOf(t) OrElse item.ProgId = t.FullName, item.ToString())
                Else
                    Assert.False(item.Visual.Enabled, item.ToString())
                    ' An item that was not built must be disabled, and its text begins with
                    ' "missing: " or "failed: " depending on its state, followed by the ProgId.
                    Assert.StartsWith(If(item.State = CommandItemState.Missing, "missing: ", "failed: ") & item.ProgId, item.Visual.Text)
                End If
            Next
            ' The submenu holds four entries whose SubType runs 1, 2, 3, 4 in menu order.
            Assert.Equal({1, 2, 3, 4}, ItemsOf(metadata.DropDownItems).Select(Function(i) i.SubType).ToArray())
            ' A class that does not exist is shown as missing, not thrown.
            Dim missing = app.CommandBars.CreateItem("VELVATEC.EVVALIN.DORDEZO.NoSuchCommand", 0, True)
            Assert.Equal(CommandItemState.Missing, missing.State)
            Assert.Equal("missing: VELVATEC.EVVALIN.DORDEZO.NoSuchCommand", missing.Visual.Text)
            ' The commands no toolbar holds are offered by Customize.
            Dim unplaced = app.CommandBars.UnplacedCommands(ArcMapApplication.MxCategories, ArcMapApplication.GxCategories).Select(Function(t) t.Name).ToList()
            For Each name In {"clsImportLines", "clsImportPoints", "clsImportAreas", "clsConvPtToFlag", "commandLocalHelp", "clsToolHEMSketcher"}
                Assert.Contains(name, unplaced)
            Next
            Assert.DoesNotContain("clsCmdConvertHEMtoNHD", unplaced)
        Finally
            app.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Starting an edit session must start the extension's edit-event handler, show no message box,
    ''' report editor events for stores, and let undo take back a created feature.
    ''' </summary>
    <Fact>
    Public Sub StartEditingStartsTheEditorExtensionWithoutAnErrorBox()
        Dim app = StartHost(MakeWorkspace())
        Try
            Assert.Contains(app.Editor.Extensions, Function(e) TypeOf e Is VELVATEC.EVVALIN.DORDEZO.clsEditEvents)
            ' The test shows that a UID with this Value finds the editor itself among the
            ' extensions.
            Dim uid As New ESRI.ArcGIS.esriSystem.UID With {.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"}
            Assert.Same(app.Editor, app.FindExtensionByCLSID(uid))
            ' The module keeps its value from earlier tests, so it is cleared first; the check
            ' below then proves that this StartEditing set it.
            VELVATEC.EVVALIN.DORDEZO.mdlShared.EditWorkspace = Nothing
            ' ModalAnswers with no answer records every box that opens; Shown must still be empty
            ' after the session ends.
            Using boxes As New ModalAnswers()
                app.Editor.StartEditing()
                Application.DoEvents()
                Assert.Equal(ESRI.ArcGIS.Editor.esriEditState.esriStateEditing, app.Editor.EditState)
                ' clsEditEvents.OnStartEditing keeps the edit workspace.
                Assert.Same(app.Editor.EditWorkspace, VELVATEC.EVVALIN.DORDEZO.mdlShared.EditWorkspace)
                ' Pane 0 of the status bar must not report a failure while the session starts.
                Assert.DoesNotContain("failed", app.StatusBar.Message(0))
                ' Stores in the session reach the editor's events; an undone operation takes its edits back.
                Dim created As New List(Of Integer), changed As New List(Of Integer)
                AddHandler app.Editor.OnCreateFeature, Sub(o) created.Add(o.OID)
                AddHandler app.Editor.OnChangeFeature, Sub(o) changed.Add(o.OID)
                Dim fc = CType(app.Map.LayerList(0), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
                app.Editor.StartOperation()
                ' The feature is stored twice in one operation: the first Store creates it, and
                ' the second, after ReachCode is set, changes it. Each event therefore lists its
                ' OID exactly once.
                Dim f = fc.CreateFeature()
                f.Shape = ESRI.ArcGIS.Geometry.GeometryConvert.FromWkt("LINESTRING (0 100, 0 200)")
                f.Store()
                f.Value(f.Fields.FindField("ReachCode")) = "01010001000099"
                f.Store()
                app.Editor.StopOperation("Add line")
                Assert.Equal({f.OID}, created.ToArray())
                Assert.Equal({f.OID}, changed.ToArray())
                ' Two features come from MakeWorkspace and one is created here, so 3;
                ' UndoOperation rolls back the whole "Add line" operation, giving 2 again.
                Assert.Equal(3, fc.FeatureCount(Nothing))
                app.Editor.UndoOperation()
                Assert.Equal(2, fc.FeatureCount(Nothing))
                ' False ends the session without saving.
                app.Editor.StopEditing(False)
                Application.DoEvents()
                Assert.Empty(boxes.Shown)
            End Using
        Finally
            app.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A mouse click on the map panel must reach the current tool in map coordinates, and that
    ''' tool's selection by the point must pick only the horizontal line.
    ''' </summary>
    <Fact>
    Public Sub AClickOnTheMapGoesToTheCurrentToolInMapCoordinates()
        Dim app = StartHost(MakeWorkspace())
        Try
            ' The item is found by a UID whose Value is the test tool's full type name.
            Dim item = app.CommandBars.Find(New ESRI.ArcGIS.esriSystem.UID With {.Value = GetType(ArcMapTestTool).FullName})
            app.CurrentTool = item
            Dim tool = CType(item.Command, ArcMapTestTool)
            Dim t = app.Map.ScreenDisplay.Transformation
            ' (50 0) is the middle of the first line, (0 0)-(100 0), and lies 50 map units from
            ' the second line at x = 100.
            Dim p = t.FromMapPoint(50, 0)
            For Each name In {"OnMouseDown", "OnMouseUp"}
                ' Both mouse events are raised on the map panel at the pixel for (50 0). The test
                ' tool acts only on OnMouseUp.
                Raise(app.MapPanel, name, New MouseEventArgs(MouseButtons.Left, 1, CInt(p.X), CInt(p.Y), 0))
            Next
            ' Screen coordinates are cast to whole pixels, so the point that comes back can shift
            ' by up to a pixel. Two pixels of Resolution allow for that; with a Resolution of 0.5,
            ' X may lie from 49 to 51.
            Assert.InRange(tool.Clicked.X, 50 - 2 * t.Resolution, 50 + 2 * t.Resolution)
            Assert.InRange(tool.Clicked.Y, -2 * t.Resolution, 2 * t.Resolution)
            Dim layer = CType(app.Map.LayerList(0), ESRI.ArcGIS.Carto.FeatureLayer)
            ' Only one of the two lines may be selected by the click.
            Assert.Equal(1, layer.SelectionSet.Count)
            Dim cursor As ICursor = Nothing
            layer.SelectionSet.Search(Nothing, False, cursor)
            Dim shape = ESRI.ArcGIS.Geometry.GeometryConvert.ToNts(CType(cursor.NextRow(), IFeature).Shape)
            ' A MaxY of 0 to six decimals identifies the horizontal line, since the vertical one
            ' reaches y = 100.
            Assert.Equal(0, shape.EnvelopeInternal.MaxY, 6)
        Finally
            app.Close()
        End Try
    End Sub

End Class

''' <summary>A tool that selects by the point clicked.</summary>
Public Class ArcMapTestTool
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    ''' <summary>
    ''' The hook handed to OnCreate is kept so that OnMouseUp can reach the document's focus map;
    ''' OnMouseUp fails with a null reference if OnCreate was never called.
    ''' </summary>
    Private _app As ESRI.ArcGIS.Framework.IApplication
    ''' <summary>
    ''' Public so the test can read where the last mouse-up landed, in map units.
    ''' </summary>
    Public Clicked As ESRI.ArcGIS.Geometry.IPoint

    Public Overrides Sub OnCreate(ByVal hook As Object)
        _app = CType(hook, ESRI.ArcGIS.Framework.IApplication)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim map = CType(_app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap
        ' Pixel x, y go through the focus map's display transformation, the inverse of
        ' FromMapPoint used by the test.
        Clicked = CType(map, ESRI.ArcGIS.Carto.IActiveView).ScreenDisplay.DisplayTransformation.ToMapPoint(x, y)
        ' With justOne False, the selection may take every feature the point meets; the test
        ' expects one because only the first line passes near (50 0).
        map.SelectByShape(Clicked, Nothing, False)
    End Sub
End Class
