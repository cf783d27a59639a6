Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Check Continuous Events from the ArcCatalog toolbar and from Edit Tools in ArcMap, and Repair Continuous Events
''', on a copy of the sample workspace (stubs/data) with the continuous line event class CONTLINE made as the event
''' table manager makes it: reaches ...101, ...104 (two flowlines), ...105 and ...107 are covered end to end, ...102 has
''' a gap from M 40 to 60, ...103 an overlap from 50 to 60 and ...106 no event. Flowline M runs from 100 upstream to 0.
''' Modal windows are answered by ModalAnswers; the output folder is chosen in the folder dialog.
''' </summary>
Public Class ContinuousQCTests

    Private Const GAP_REACH As String = "07070003000102"
    Private Const OVERLAP_REACH As String = "07070003000103"
    Private Const EMPTY_REACH As String = "07070003000106"

    ''' <summary>The events of the standard case: reach, from, to, source feature ID.</summary>
    Private Shared ReadOnly StandardEvents As Object()() = {
        New Object() {"07070003000101", 0.0, 100.0, "A1"},
        New Object() {GAP_REACH, 0.0, 40.0, "B1"}, New Object() {GAP_REACH, 60.0, 100.0, "B2"},
        New Object() {OVERLAP_REACH, 0.0, 60.0, "C1"}, New Object() {OVERLAP_REACH, 50.0, 100.0, "C2"},
        New Object() {"07070003000104", 0.0, 58.818, "D1"}, New Object() {"07070003000104", 58.818, 100.0, "D2"},
        New Object() {"07070003000105", 0.0, 100.0, "E1"},
        New Object() {"07070003000107", 0.0, 100.0, "F1"}}

    ' ---- the workspace ----

    ''' <summary>A new folder with "data" (a copy of stubs/data) and an empty "out" for the check's output.</summary>
    Private Shared Function MakeRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "stubs", "data"))
            dir = dir.Parent
        Loop
        Dim root As String = Path.Combine(Path.GetTempPath(), "contqc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "data"))
        Directory.CreateDirectory(Path.Combine(root, "out"))
        For Each f In Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "data"), "*.xml")
            File.Copy(f, Path.Combine(root, "data", Path.GetFileName(f)))
        Next
        Return root
    End Function

    ''' <summary>CONTLINE (continuous, single-route) in Hydrography, with the given events shaped along their reach.</summary>
    Private Shared Sub AddContinuousClass(ByVal app As ESRI.ArcGIS.Framework.IApplication, ByVal ws As IWorkspace, ByVal events As Object()())
        Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
        Dim fc As IFeatureClass
        ' The tracking table is looked up through the module's host: the one that runs this set-up, not a test's before.
        mdlShared.Application = app
        Using answers As New ModalAnswers()
            fc = mdlSharedNew.GenerateHemLayers(app, ws, "CONTLINE", "LINE", False, True, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
            Assert.True(fc IsNot Nothing, String.Join("; ", answers.Shown))
        End Using
        Dim n As Integer = 0
        For Each e In events
            n += 1
            Dim f = fc.CreateFeature()
            f.Shape = mdlShared.GetRouteGeom(flowlines, CStr(e(0)), "ReachCode", CDbl(e(1)), CDbl(e(2)))
            f.Value(fc.FindField("ReachCode")) = e(0)
            f.Value(fc.FindField("FMeasure")) = e(1)
            f.Value(fc.FindField("TMeasure")) = e(2)
            f.Value(fc.FindField("Source_FeatureID")) = e(3)
            f.Value(fc.FindField("Permanent_Identifier")) = String.Format("{{C0000000-0000-4000-8000-{0:000000000000}}}", n)
            f.Store()
        Next
    End Sub

    ' ---- answers to the job's windows ----

    ''' <summary>frmSelEventTabs: ticks every class offered and returns them.</summary>
    Private Shared Function TickAll(ByVal offered As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   Dim list = Ctl(Of CheckedListBox)(f, "clstEvtFC")
                   offered.AddRange(list.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
                   For i As Integer = 0 To list.Items.Count - 1
                       list.SetItemChecked(i, True)
                   Next
                   Ctl(Of Button)(f, "cmdDone").PerformClick()
               End Sub
    End Function

    ''' <summary>The GxDialog: picks the route class of that name.</summary>
    Private Shared Function ChooseRoute(ByVal name As String) As Action(Of Form)
        Return Sub(f)
                   Dim list = Ctl(Of ListBox)(f, "lstObjects")
                   list.SelectedItem = list.Items.Cast(Of GxObject)().First(Function(o) o.Name = name)
                   ModalAnswers.FindButton(f, "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>The folder dialog (Mono shows it as a form owned by the FolderBrowserDialog): chooses a folder, OK.</summary>
    Private Shared Function ChooseFolder(ByVal folder As String) As Action(Of Form)
        Return Sub(f)
                   Dim owner = f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
                   Dim dialog = CType(owner, FolderBrowserDialog)
                   dialog.GetType().GetField("selectedPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dialog, folder)
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ' ---- the output ----

    ''' <summary>The rows of an _err table as "reach TYPE comment | SrcFeatIds", sorted.</summary>
    Private Shared Function ErrRows(ByVal gdb As String) As String()
        Dim t = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory().OpenFromFile(gdb, 0), IFeatureWorkspace).OpenTable("CONTLINE_err")
        Dim rows As New List(Of String)
        Dim c = t.Search(Nothing, False)
        Dim r = c.NextRow()
        Do Until r Is Nothing
            Dim text As Func(Of String, String) = Function(n) If(IsDBNull(r.Value(t.FindField(n))), "", CStr(r.Value(t.FindField(n))).Trim())
            rows.Add((text("ReachCode") & " " & text("ERROR_TYPE") & " " & text("COMMENTS")).Trim() & " | " & text("SrcFeatIds") & " | " & text("Repaired"))
            r = c.NextRow()
        Loop
        rows.Sort(StringComparer.Ordinal)
        Return rows.ToArray()
    End Function

    ''' <summary>The one geodatabase and text file the check wrote to a folder (same stamp); the reaches the text reports.</summary>
    Private Shared Function Output(ByVal folder As String, ByRef reported As String()) As String
        Dim gdb = Directory.GetDirectories(folder, "HEMContEvtQC_*.gdb").Single()
        Dim txt = Directory.GetFiles(folder, "HEMContEvtQC_*.txt").Single()
        Assert.Equal(Path.GetFileNameWithoutExtension(gdb), Path.GetFileNameWithoutExtension(txt))
        reported = File.ReadAllLines(txt).Where(Function(l) l.Contains("ReachCode:")).Select(Function(l) l.Trim()).Distinct().OrderBy(Function(l) l, StringComparer.Ordinal).ToArray()
        Return gdb
    End Function

    ''' <summary>Exactly the gap, the overlap and the empty reach of the standard case.</summary>
    Private Shared Function AssertStandardOutput(ByVal folder As String) As String
        Dim reported As String() = Nothing
        Dim gdb = Output(folder, reported)
        Assert.Equal({GAP_REACH & " GAPS (40-60) |  | 0", OVERLAP_REACH & " OVERLAPS | C1, C2 | 0", EMPTY_REACH & " NOEVENTS |  | 0"}, ErrRows(gdb))
        Assert.Equal({"ReachCode: " & GAP_REACH & " has GAPS.", "ReachCode: " & OVERLAP_REACH & "  has OVERLAPS.", "ReachCode: " & OVERLAP_REACH & " has OVERLAPS.",
                      "ReachCode: " & EMPTY_REACH & " has NOEVENTS."}, reported)
        Return gdb
    End Function

    ' ---- Check Continuous Events in ArcCatalog ----

    Private Shared Function StartCatalog(ByVal root As String, ByVal events As Object()()) As ArcCatalogApplication
        Dim app As New ArcCatalogApplication()
        Dim data = app.OpenWorkspace(Path.Combine(root, "data"), True)
        AddContinuousClass(app, CType(app.SelectedObject, IGxDatabase).Workspace, events)
        app.LoadAddIn(GetType(clsToolbarHEMCatalog).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
        app.Show()
        Application.DoEvents()
        ' One host per process: the extension's module state follows the ArcCatalog that runs the job.
        mdlShared.Application = app
        Return app
    End Function

    ''' <summary>Clicks Check Continuous Events on the catalog toolbar and answers: all classes, NHDFlowline, root\out.</summary>
    Private Shared Function RunCatalogCheck(ByVal app As ArcCatalogApplication, ByVal root As String, ByVal offered As List(Of String)) As List(Of String)
        Dim item = app.CommandBars.Items.Single(Function(i) i.ProgId = "VELVATEC.EVVALIN.DORDEZO.clsEventQCContinuous")
        app.UpdateCommands()
        Assert.True(item.Visual.Enabled)
        Using answers As New ModalAnswers(TickAll(offered), ChooseRoute("NHDFlowline"), ChooseFolder(Path.Combine(root, "out")), ModalAnswers.Click("OK"))
            item.Visual.PerformClick()
            Application.DoEvents()
            NoError(answers)
            Return answers.Shown
        End Using
    End Function

    <Fact>
    Public Sub InArcCatalogTheCheckWritesExactlyTheGapTheOverlapAndTheReachWithoutEvents()
        Dim root = MakeRoot()
        Dim app = StartCatalog(root, StandardEvents)
        Try
            Dim offered As New List(Of String)
            Dim shown = RunCatalogCheck(app, root, offered)
            Assert.Equal({"CONTLINE"}, offered.ToArray())
            Assert.Equal(4, shown.Count)
            Assert.StartsWith("HEM Continuous Event QC | Finished Continuous Event QC Routine.", shown.Last())
            AssertStandardOutput(Path.Combine(root, "out"))
        Finally
            app.Close()
        End Try
    End Sub

    ' ---- rules of the check ----

    <Fact>
    Public Sub GapsAtBothEndsOverlapsInsideAnotherEventReversedAndNullMeasuresAreReportedAsTheyAre()
        Dim root = MakeRoot()
        ' ...102: uncovered 0-10, 40-60 and 90-100; ...103: 20-30 lies inside 0-100; ...105 given as 100 to 0;
        ' ...101's one event has lost its from measure.
        Dim app = StartCatalog(root, {New Object() {GAP_REACH, 10.0, 40.0, "B1"}, New Object() {GAP_REACH, 60.0, 90.0, "B2"},
                                      New Object() {OVERLAP_REACH, 0.0, 100.0, "C1"}, New Object() {OVERLAP_REACH, 20.0, 30.0, "C2"},
                                      New Object() {"07070003000104", 0.0, 100.0, "D1"}, New Object() {"07070003000105", 100.0, 0.0, "E1"},
                                      New Object() {EMPTY_REACH, 0.0, 100.0, "F1"}, New Object() {"07070003000107", 0.0, 100.0, "G1"},
                                      New Object() {"07070003000101", 0.0, 100.0, "A1"}})
        Try
            Dim a1 = CType(CType(app.SelectedObject, IGxDatabase).Workspace, IFeatureWorkspace).OpenFeatureClass("CONTLINE").GetFeature(9)
            a1.Value(a1.Fields.FindField("FMeasure")) = DBNull.Value
            a1.Store()
            RunCatalogCheck(app, root, New List(Of String))
            Dim reported As String() = Nothing
            Dim gdb = Output(Path.Combine(root, "out"), reported)
            Assert.Equal({"07070003000101 GAPS NaN MEASURES |  | 0", GAP_REACH & " GAPS (0-10) (40-60) (90-100) |  | 0", OVERLAP_REACH & " OVERLAPS | C1, C2 | 0"}, ErrRows(gdb))
        Finally
            app.Close()
        End Try
    End Sub

    ' ---- Check Continuous Events in ArcMap, then Repair Continuous Events ----

    Private Shared Function StartMap(ByVal root As String) As ArcMapApplication
        Dim app As New ArcMapApplication()
        Dim ws = app.OpenWorkspace(Path.Combine(root, "data"))
        AddContinuousClass(app, ws, StandardEvents)
        app.Map.AddLayer(New FeatureLayer With {.FeatureClass = CType(ws, IFeatureWorkspace).OpenFeatureClass("CONTLINE")})
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        Application.DoEvents()
        Using New ModalAnswers()
            app.Editor.StartEditing()
        End Using
        Return app
    End Function

    ''' <summary>Clicks an item of the Edit Tools menu as the user does.</summary>
    Private Shared Sub EditTool(ByVal app As ArcMapApplication, ByVal name As String)
        Dim item = app.CommandBars.Items.Single(Function(i) i.ProgId = "VELVATEC.EVVALIN.DORDEZO." & name)
        app.UpdateCommands()
        Assert.True(item.Visual.Enabled, name)
        item.Visual.PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function TocOf(ByVal c As Control) As TreeView
        For Each child As Control In c.Controls
            If TypeOf child Is TreeView Then Return CType(child, TreeView)
            Dim found = TocOf(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>A left click (iShift 1: Shift) of the current tool at the screen position of a map point.</summary>
    Private Shared Sub Click(ByVal app As ArcMapApplication, ByVal p As IPoint, Optional ByVal iShift As Integer = 0)
        TestData.Click(app, p.X, p.Y, iShift)
    End Sub

    ''' <summary>mdlShared.Dialog_RepairCont (Friend), which the event code calls.</summary>
    Private Shared Function RepairDialog() As Object
        Return GetType(mdlShared).GetProperty("Dialog_RepairCont", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    Private Shared Function GraphicNames(ByVal app As ArcMapApplication) As List(Of String)
        Dim names As New List(Of String)
        Dim gc = CType(app.Map, IGraphicsContainer)
        gc.Reset()
        Dim e = gc.Next()
        Do Until e Is Nothing
            names.Add(TryCast(e, IElementProperties)?.Name)
            e = gc.Next()
        Loop
        Return names
    End Function

    <Fact>
    Public Sub TheRepairDialogListsTheCheckedErrorsShowsTheGapAndDropsItOnceALineEventFillsIt()
        Dim root = MakeRoot()
        Dim app = StartMap(root)
        Try
            ' Check Continuous Events in ArcMap: the workspace is selected in the table of contents, then Edit Tools item 6.
            Dim toc = TocOf(app)
            toc.SelectedNode = toc.Nodes.Cast(Of TreeNode)().Single(Function(n) TypeOf n.Tag Is IWorkspace)
            Using answers As New ModalAnswers(TickAll(New List(Of String)), ChooseFolder(Path.Combine(root, "out")), ModalAnswers.Click("OK"))
                EditTool(app, "clsEventQCContinuous")
                NoError(answers)
                Assert.Equal(3, answers.Shown.Count)
            End Using
            Dim gdb = AssertStandardOutput(Path.Combine(root, "out"))

            ' Repair Continuous Events: Edit Tools item 7 lists the errors of the QC database with their measures.
            EditTool(app, "clsCmdRepairCont")
            Dim f = Application.OpenForms.OfType(Of frmRepairCont)().Single()
            Assert.Same(f, RepairDialog())
            Ctl(Of TextBox)(f, "txtQCDatabase").Text = gdb
            Ctl(Of Button)(f, "cmdOpen").PerformClick()
            Dim grid = Ctl(Of DataGridView)(f, "dgvErrors")
            Dim listed = grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value & " " & r.Cells(2).Value & " " & r.Cells(3).Value).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
            Assert.Equal({GAP_REACH & " GAPS 40-60", OVERLAP_REACH & " OVERLAPS 50-60", EMPTY_REACH & " NOEVENTS 0-100"}, listed)

            ' Selecting the gap outlines it and zooms to it.
            Dim flowlines = CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
            Dim gap = CType(mdlShared.GetRouteGeom(flowlines, GAP_REACH, "ReachCode", 40, 60), IPolyline)
            Using answers As New ModalAnswers()
                Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "GAPS")
                grid.CurrentCell = row.Cells(1)
                row.Selected = True
                Application.DoEvents()
                NoError(answers)
            End Using
            Assert.Contains("NHD_EVENT_GAP", GraphicNames(app))
            Dim extent = app.Map.Extent
            Assert.True(extent.XMin <= gap.Envelope.XMin AndAlso extent.XMax >= gap.Envelope.XMax AndAlso extent.YMin <= gap.Envelope.YMin AndAlso extent.YMax >= gap.Envelope.YMax)
            Assert.True(extent.Width < 3 * gap.Envelope.Width + 0.001, "zoomed to the gap")

            ' The user fills the gap with the line-event tools: a click at M 60, a Shift+click at M 40.
            Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), "Create Line Event")
            Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), "CONTLINE")
            app.CommandBars.Find("HEM_Event_Sketch_Tool_10").Execute()
            Using answers As New ModalAnswers()
                Click(app, CType(mdlShared.GetRouteGeom(flowlines, GAP_REACH, "ReachCode", 60), IPoint))
                Click(app, CType(mdlShared.GetRouteGeom(flowlines, GAP_REACH, "ReachCode", 40), IPoint), 1)
                NoError(answers)
            End Using
            Assert.Equal(2, grid.Rows.Count)
            Assert.DoesNotContain(grid.Rows.Cast(Of DataGridViewRow)(), Function(r) CStr(r.Cells(2).Value) = "GAPS")
            Assert.Equal(GAP_REACH & " GAPS (40-60) |  | 1", ErrRows(gdb)(0))

            ' The empty reach is filled with a whole-reach event (Shift+Ctrl+click): its row goes too, marked repaired.
            Using answers As New ModalAnswers()
                Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "NOEVENTS")
                grid.CurrentCell = row.Cells(1)
                row.Selected = True
                Application.DoEvents()
                Click(app, CType(mdlShared.GetRouteGeom(flowlines, EMPTY_REACH, "ReachCode", 50), IPoint), 3)
                NoError(answers)
            End Using
            Dim filled = Rows(CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass("CONTLINE")).Where(Function(r) CStr(Value(r, "ReachCode")) = EMPTY_REACH).Single()
            Assert.Equal({0.0, 100.0}, {CDbl(Value(filled, "FMeasure")), CDbl(Value(filled, "TMeasure"))})
            Assert.Equal({OVERLAP_REACH & " OVERLAPS 50-60"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value & " " & r.Cells(2).Value & " " & r.Cells(3).Value).ToArray())
            Assert.Equal(EMPTY_REACH & " NOEVENTS |  | 1", ErrRows(gdb)(2))

            Ctl(Of Button)(f, "cmdClose").PerformClick()
            Application.DoEvents()
            Assert.Null(RepairDialog())
            Assert.DoesNotContain("NHD_EVENT_GAP", GraphicNames(app))
        Finally
            For Each f In Application.OpenForms.OfType(Of frmRepairCont)().ToList()
                f.Close()
            Next
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

End Class
