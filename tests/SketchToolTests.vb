Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The sketch tool (clsToolHEMSketcher10) and the Select tool driven through their mouse events, as a user clicks, on a
''' copy of the sample workspace (stubs/data) with HEM event classes made by GenerateHemLayers, in an ArcMap stand-in with
''' an edit session: point events by a click or from a selected NHD point and their update, line events on a
''' single- and a multi-route class, a whole reach and their update, events upstream and downstream,
''' split, measure, Go X distance, Select by Selected, points to flags and a point event by
''' the older sketch tool from the Customize menu; rules: the route location candidate options at a junction and a path
''' cut by barriers. Modal windows are answered by ModalAnswers; an error box fails the test.
''' Sample network (flowline OID: reach; flow = digitized direction, M 100 upstream to 0 downstream): 1: ...101 -> 2:
''' ...102 -> 3: ...103 -> 6: ...105; 6 runs (-89.508 45.008 M100) (-89.504 45.005 M65.451) (-89.5 45.003 M34.549)
''' (-89.496 45 M0).
''' </summary>
Public Class SketchToolTests

    Private Const REACH1 As String = "07070003000101"
    Private Const REACH6 As String = "07070003000105"

    ' ---- the workspace and the host ----

    ''' <summary>The host on a sample copy with the event classes HEMPOINT, HEMLINE (single-route) and HEMLINEM
    ''' (multi-route, with its _M table), editing.</summary>
    Private Shared Function StartHost() As ArcMapApplication
        ' Each call builds a new host on a new copy of the sample workspace, so every test starts
        ' with empty event classes and no edits left over from another test.
        Dim app As New ArcMapApplication()
        Dim ws = app.OpenWorkspace(SampleCopy("sketch_"))
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        ' The classes are made as the event table manager makes them, then added to the map.
        Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
        Using New ModalAnswers()
            For Each e In {"HEMPOINT:POINT", "HEMLINE:LINE", "HEMLINEM:LINE"}
                ' Each entry is split at the colon into the class name and geometry kind.
                ' EndsWith("M:LINE") is true only for "HEMLINEM:LINE", so only that class is
                ' generated multi-route. All three take the flowlines' spatial reference and
                ' feature dataset so events fall in the same frame as the network.
                Dim fc = mdlSharedNew.GenerateHemLayers(app, ws, e.Split(":"c)(0), e.Split(":"c)(1), e.EndsWith("M:LINE"), False, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
                Assert.NotNull(fc)
                ' The new class is put on the map as a layer so the tools can find it as a target
                ' and the tests can read it through ClassOf.
                app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc})
            Next
        End Using
        ' The toolbar is added after the three layers are on the map.
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        ' Lets the shown window process its pending messages before editing starts and before any
        ' click or screen-to-map transform.
        Application.DoEvents()
        Using New ModalAnswers()
            ' StartEditing is wrapped so that any window it raises is answered instead of
            ' blocking.
            app.Editor.StartEditing()
        End Using
        Return app
    End Function

    ''' <summary>
    ''' Wraps every test body: Finally stops the edit session without saving and closes the host
    ''' even when an assertion throws, under ModalAnswers so a save or close prompt cannot block
    ''' teardown.
    ''' </summary>
    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication))
        Dim app = StartHost()
        Try
            test(app)
        Finally
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    ''' <summary>Chooses task and target in the toolbar's combos and makes a tool current as its button does.</summary>
    Private Shared Sub UseTool(ByVal app As ArcMapApplication, ByVal toolName As String, ByVal task As String, ByVal target As String)
        ' Task and target are set before the tool runs. Single() fails the test if either toolbar
        ' control holds other than exactly one combo.
        Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), task)
        Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), target)
        app.CommandBars.Find(toolName).Execute()
        ' Confirms that the command became the current tool, so UseTool serves only for tools, not
        ' plain commands.
        Assert.Equal(toolName, app.CurrentTool.Command.Name)
    End Sub

    Private Shared Sub UseSketch(ByVal app As ArcMapApplication, ByVal task As String, ByVal target As String)
        UseTool(app, "HEM_Event_Sketch_Tool_10", task, target)
    End Sub

    ''' <summary>Shows this map extent around (x, y) with half-width r.</summary>
    Private Shared Sub ZoomTo(ByVal app As ArcMapApplication, ByVal x As Double, ByVal y As Double, ByVal r As Double)
        ' The envelope is square, 2r on a side. For example, ZoomTo(-89.506, 45.0065, 0.002) shows
        ' X from -89.508 to -89.504.
        app.Map.Extent = New Envelope With {.XMin = x - r, .XMax = x + r, .YMin = y - r, .YMax = y + r}
    End Sub

    ''' <summary>The measure of flowline oid at its point nearest p.</summary>
    Private Shared Function MeasureAt(ByVal app As ArcMapApplication, ByVal oid As Integer, ByVal p As IPoint) As Double
        ' ShapeCopy keeps the feature's own geometry untouched by the query below.
        Dim line = CType(ClassOf(app, "NHDFlowline").GetFeature(oid).ShapeCopy, IPolyline)
        Dim near As IPoint = New ESRI.ArcGIS.Geometry.Point, along, off As Double, right As Boolean
        ' With no extension and asRatio False, near is p snapped onto the flowline, with its M
        ' interpolated between the vertices. Expected measures therefore come from the network
        ' itself and stay independent of the tool's code.
        line.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, p, False, near, along, off, right)
        ' Example: (-89.506, 45.0065) is the midpoint of flowline 6's first segment, M 100 to
        ' 65.451, so it gives about 82.73.
        Return near.M
    End Function

    ' ---- create point event ----

    <Fact>
    Public Sub AClickOnAFlowlineCreatesAPointEventAtItsMeasure()
        ' The click lands halfway along flowline 6's first segment, so the event should carry
        ' about M 82.73 on REACH6.
        Run(Sub(app)
                ZoomTo(app, -89.506, 45.0065, 0.002)
                UseSketch(app, "Create Point Event", "HEMPOINT")
                Dim p As IPoint
                Using answers As New ModalAnswers()
                    p = Click(app, -89.506, 45.0065)
                    NoError(answers)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMPOINT")).Single()
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                Assert.Equal(MeasureAt(app, 6, p), CDbl(Value(ev, "Measure")), 3)
                ' The identifier must be a braced, 36-character, uppercase GUID string. The same
                ' pattern recurs in the line-event tests.
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                Assert.Equal(Date.Today, CDate(Value(ev, "EventDate")).Date)
                Assert.False(IsDBNull(Value(ev, "ReachSMDate")))
            End Sub)
    End Sub

    ' ---- from selected NHD points ----

    <Fact>
    Public Sub ASelectedNHDPointBecomesAPointEventThroughThePicker()
        Run(Sub(app)
                ZoomTo(app, -89.514, 45.0124, 0.02)
                UseTool(app, "HEM_Event_Select", "Create Point Event", "HEMPOINT")
                ' Choosing the target leaves only it selectable; the user makes the NHD points selectable too.
                app.Map.LayerList.OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)().Single(Function(l) l.Name = "NHDPoint").Selectable = True
                ' The handler answers any modal window. A window with no list box, or an empty
                ' one, is simply closed. Otherwise the first NHD point is chosen and the Create
                ' click is queued with BeginInvoke, so it runs once the handler has returned and
                ' the form is running its own message loop.
                Using answers As New ModalAnswers(Sub(f)
                                                      Dim list = f.Controls.OfType(Of ListBox)().FirstOrDefault()
                                                      If list Is Nothing OrElse list.Items.Count = 0 Then f.Close() : Return
                                                      list.SetSelected(0, True)
                                                      f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, "Create").PerformClick()))
                                                  End Sub)
                    Click(app, -89.514, 45.0124)
                    NoError(answers)
                    ' Shown records each window as "caption | text". Exactly one window, the
                    ' picker, may appear.
                    Assert.StartsWith("Select NHD Points |", answers.Shown.Single())
                End Using
                Dim ev = Rows(ClassOf(app, "HEMPOINT")).Single()
                Assert.Equal("07070003000103", CStr(Value(ev, "ReachCode")))
                ' The expected measure is taken at the clicked point on flowline 3 (reach 0103),
                ' where the NHD point lies.
                Assert.Equal(MeasureAt(app, 3, New ESRI.ArcGIS.Geometry.Point With {.X = -89.514, .Y = 45.0124}), CDbl(Value(ev, "Measure")), 3)
            End Sub)
    End Sub


    ' ---- update point event ----

    <Fact>
    Public Sub SelectingAPointEventAndClickingElsewhereMovesIt()
        Run(Sub(app)
                ZoomTo(app, -89.504, 45.005, 0.004)
                UseSketch(app, "Create Point Event", "HEMPOINT")
                Using New ModalAnswers()
                    ' Creates the event to be moved, at about M 82.73 on flowline 6.
                    Click(app, -89.506, 45.0065)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMPOINT")).Single()
                Dim sID As String = CStr(Value(ev, "Permanent_Identifier"))
                Dim pt = CType(ev.Shape, IPoint)
                ' The Select tool on the event hands it to the sketch tool.
                UseTool(app, "HEM_Event_Select", "Update Point Event", "HEMPOINT")
                Dim p As IPoint
                Using answers As New ModalAnswers()
                    ' A click on the event's own point with the Select tool must set
                    ' Candidate_EventSelect to that event and switch the current tool to the
                    ' sketch tool.
                    Click(app, pt.X, pt.Y)
                    Assert.Equal(sID, Candidate_EventSelect.ID)
                    Assert.Equal("HEM_Event_Sketch_Tool_10", app.CurrentTool.Command.Name)
                    ' (-89.502, 45.004) is the midpoint of the segment from M 65.451 to M 34.549,
                    ' so the moved event should sit at M 50.00.
                    p = Click(app, -89.502, 45.004)
                    NoError(answers)
                End Using
                ev = Rows(ClassOf(app, "HEMPOINT")).Single()
                ' The identifier is unchanged and Single() proves no second row was made, so the
                ' event was updated in place rather than replaced.
                Assert.Equal(sID, CStr(Value(ev, "Permanent_Identifier")))
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                Assert.Equal(MeasureAt(app, 6, p), CDbl(Value(ev, "Measure")), 3)
                Assert.Equal(-89.502, CType(ev.Shape, IPoint).X, 3)
                ' After the update the Select tool is current again.
                Assert.Equal("HEM_Event_Select", app.CurrentTool.Command.Name)
            End Sub)
    End Sub

    ' ---- create line event ----

    ''' <summary>The rows of the line class as "reach F-T" with the measures to 2 decimals, ordered.</summary>
    Private Shared Function LineRows(ByVal app As ArcMapApplication) As String()
        ' Rows are compared as sorted strings, so expected arrays must be written in the same
        ' sorted order. Here that follows the reach codes.
        Return Rows(ClassOf(app, "HEMLINE")).Select(Function(f) Span(CStr(Value(f, "ReachCode")), CDbl(Value(f, "FMeasure")), CDbl(Value(f, "TMeasure")))).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function Span(ByVal reach As String, ByVal f As Double, ByVal t As Double) As String
        ' The invariant culture keeps the decimal point a dot under any machine locale. For
        ' example, Span(REACH6, 50, 100) gives "07070003000105 50.00-100.00".
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.00}-{2:0.00}", reach, f, t)
    End Function

    <Fact>
    Public Sub AClickAndAShiftClickCreateALineEventPerReachAlongThePath()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Create Line Event", "HEMLINE")
                Dim a, b As IPoint
                Using answers As New ModalAnswers()
                    ' The first click falls on flowline 1, at the top of the path down to flowline
                    ' 6.
                    a = Click(app, -89.531, 45.0258)
                    ' The green start flag is seen on the map at its point.
                    Dim flag = CType(mdlShared.StartLineFlag.Geometry, IPoint)
                    ' The flag's map point is turned into map-panel pixels, rounded, and then into
                    ' screen coordinates, because CopyFromScreen reads the real screen. The window
                    ' must therefore be shown and unobscured.
                    Dim at = app.MapPanel.PointToScreen(System.Drawing.Point.Round(app.Map.ScreenDisplay.Transformation.FromMapPoint(flag.X, flag.Y)))
                    Using shot As New System.Drawing.Bitmap(1, 1), g = System.Drawing.Graphics.FromImage(shot)
                        g.CopyFromScreen(at, System.Drawing.Point.Empty, New System.Drawing.Size(1, 1))
                        Assert.Equal(System.Drawing.Color.Lime.ToArgb(), shot.GetPixel(0, 0).ToArgb())
                    End Using
                    ' The fourth argument 1 is the Shift+click that ends the line, at M 50 on
                    ' flowline 6.
                    b = Click(app, -89.502, 45.004, 1)
                    NoError(answers)
                End Using
                ' Flowline 1 from the click down to its end, 2 and 3 whole, 6 from its start down to the Shift+click.
                Assert.Equal({Span(REACH1, 0, MeasureAt(app, 1, a)), Span("07070003000102", 0, 100), Span("07070003000103", 0, 100),
                              Span(REACH6, MeasureAt(app, 6, b), 100)}, LineRows(app))
                ' Each per-reach row gets its own GUID identifier and a ReachSMDate.
                For Each f In Rows(ClassOf(app, "HEMLINE"))
                    Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(f, "Permanent_Identifier")))
                    Assert.False(IsDBNull(Value(f, "ReachSMDate")))
                Next
            End Sub)
    End Sub

    ' ---- on a multi-route class ----

    <Fact>
    Public Sub AMultiRouteLineEventIsOneFeatureWithARowPerReachInItsMTable()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Create Line Event", "HEMLINEM")
                Dim a, b As IPoint
                Using answers As New ModalAnswers()
                    ' The clicks match the single-route test, so the M table's spans should equal
                    ' that test's rows.
                    a = Click(app, -89.531, 45.0258)
                    b = Click(app, -89.502, 45.004, 1)
                    NoError(answers)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMLINEM")).Single()
                Dim sID As String = CStr(Value(ev, "Permanent_Identifier"))
                Assert.Matches("^\{[0-9A-F-]{36}\}$", sID)
                Assert.Equal(Date.Today, CDate(Value(ev, "EventDate")).Date)
                ' The one feature holds the path's ends: it starts on REACH1 at the first click
                ' and ends on REACH6 at the Shift+click.
                Assert.Equal(REACH1, CStr(Value(ev, "FReachCode")))
                Assert.Equal(REACH6, CStr(Value(ev, "TReachCode")))
                Assert.Equal(MeasureAt(app, 1, a), CDbl(Value(ev, "FMeasure")), 3)
                Assert.Equal(MeasureAt(app, 6, b), CDbl(Value(ev, "TMeasure")), 3)
                Dim mTable = CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenTable("HEMLINEM_M")
                Dim spans As New List(Of String)
                ' A query with no filter returns every row of the _M table. Each row must carry
                ' the parent's identifier, which is how the rows tie back to the one feature.
                Dim cursor = mTable.Search(Nothing, False)
                Dim r = cursor.NextRow()
                Do Until r Is Nothing
                    Assert.Equal(sID, CStr(r.Value(r.Fields.FindField("Permanent_Identifier"))))
                    spans.Add(Span(CStr(r.Value(r.Fields.FindField("ReachCode"))), CDbl(r.Value(r.Fields.FindField("FMeasure"))), CDbl(r.Value(r.Fields.FindField("TMeasure")))))
                    r = cursor.NextRow()
                Loop
                ' Sorted like LineRows, the per-reach spans match the single-route case: part of
                ' flowline 1, reaches 0102 and 0103 whole, and flowline 6 down to the Shift+click.
                Assert.Equal({Span(REACH1, 0, MeasureAt(app, 1, a)), Span("07070003000102", 0, 100), Span("07070003000103", 0, 100),
                              Span(REACH6, MeasureAt(app, 6, b), 100)}, spans.OrderBy(Function(s) s).ToArray())
            End Sub)
    End Sub

    ' ---- update line event ----

    <Fact>
    Public Sub CtrlClickBeyondTheSelectedLineEventMovesItsNearerEnd()
        Run(Sub(app)
                ZoomTo(app, -89.502, 45.004, 0.007)
                UseSketch(app, "Create Line Event", "HEMLINE")
                Dim a As IPoint
                Using New ModalAnswers()
                    ' The event runs on flowline 6 from a (about M 82.73) down to M 50. It is
                    ' stored as 50.00-82.73.
                    a = Click(app, -89.506, 45.0065)
                    Click(app, -89.502, 45.004, 1)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMLINE")).Single()
                UseTool(app, "HEM_Event_Select", "Update Line Event", "HEMLINE")
                Dim c As IPoint
                Using answers As New ModalAnswers()
                    ' A click at the vertex at M 65.451 lies inside the event, so the Select tool
                    ' picks it.
                    Click(app, -89.504, 45.005)
                    Assert.Equal(ev.OID, Candidate_EventSelect.Feature.OID)
                    ' Downstream of the event, nearer its downstream end.
                    c = Click(app, -89.498, 45.0015, 2)
                    NoError(answers)
                End Using
                Assert.Equal({Span(REACH6, MeasureAt(app, 6, c), MeasureAt(app, 6, a))}, LineRows(app))
                ' A Ctrl+click on the line itself (a vertex of flowline 6, at the centre of the map) asks which end moves:
                ' End Point, then OK.
                ZoomTo(app, -89.504, 45.005, 0.007)
                UseTool(app, "HEM_Event_Select", "Update Line Event", "HEMLINE")
                Using answers As New ModalAnswers(Sub(f)
                                                      ' The dialog asks which end to move. The handler
                                                      ' checks the End Point option and confirms.
                                                      Ctl(Of RadioButton)(f, "rdoEnd").Checked = True
                                                      ModalAnswers.FindButton(f, "OK").PerformClick()
                                                  End Sub)
                    Click(app, -89.504, 45.005)
                    ' The Ctrl+click is on the vertex at M 65.451, inside the event, so the end
                    ' point becomes 65.45. The row should become 17.27-65.45.
                    a = Click(app, -89.504, 45.005, 2)
                    ' Only the end-choice dialog may appear, with no error or other prompt.
                    Assert.Equal(1, answers.Shown.Count)
                End Using
                ' The line is stored downstream first: its end point is the upstream end.
                Assert.Equal({Span(REACH6, MeasureAt(app, 6, c), MeasureAt(app, 6, a))}, LineRows(app))
            End Sub)
    End Sub

    ' ---- whole reach ----

    <Fact>
    Public Sub AShiftCtrlClickCreatesALineEventOverTheWholeReach()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Create Line Event", "HEMLINE")
                Using answers As New ModalAnswers()
                    ' On the upper of the two flowlines of reach 0104.
                    Click(app, -89.53, 45.0035, 3)
                    NoError(answers)
                End Using
                Assert.Equal({Span("07070003000104", 0, 100)}, LineRows(app))
                Dim ev = Rows(ClassOf(app, "HEMLINE")).Single()
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                ' Reach 0104 is made of flowlines 4 and 5, so the event's geometry must be as long
                ' as both together, to 6 decimals.
                Dim reach As Double = CType(ClassOf(app, "NHDFlowline").GetFeature(4).Shape, ICurve).Length + CType(ClassOf(app, "NHDFlowline").GetFeature(5).Shape, ICurve).Length
                Assert.Equal(reach, CType(ev.Shape, ICurve).Length, 6)
            End Sub)
    End Sub

    ' ---- multiple events upstream ----

    <Fact>
    Public Sub AClickWithCreateMultipleEventsUpstreamWritesAnEventPerReachAboveIt()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Create Multiple Events Upstream", "HEMLINE")
                Dim a As IPoint
                Using answers As New ModalAnswers()
                    ' The click at M 50 on flowline 6 starts the upstream trace.
                    a = Click(app, -89.502, 45.004)
                    NoError(answers)
                End Using
                ' Flowline 6 from the click up, then every reach above it: 0103, 0102, 0101 and 0104 (two flowlines).
                Assert.Equal({Span("07070003000101", 0, 100), Span("07070003000102", 0, 100), Span("07070003000103", 0, 100),
                              Span("07070003000104", 0, 100), Span(REACH6, MeasureAt(app, 6, a), 100)}, LineRows(app))
            End Sub)
    End Sub

    ' ---- multiple events downstream ----

    <Fact>
    Public Sub AClickWithCreateMultipleEventsDownstreamWritesAnEventPerReachBelowIt()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Create Multiple Events Downstream", "HEMLINE")
                Dim a As IPoint
                Using answers As New ModalAnswers()
                    ' The click on flowline 3 starts the downstream trace. Rows end at the click's
                    ' measure on 0103, because M falls to 0 downstream.
                    a = Click(app, -89.514, 45.01225)
                    NoError(answers)
                End Using
                ' Flowline 3 from the click down, then 6 and 8 whole.
                Assert.Equal({Span("07070003000103", 0, MeasureAt(app, 3, a)), Span(REACH6, 0, 100), Span("07070003000107", 0, 100)}, LineRows(app))
            End Sub)
    End Sub

    ' ---- split a line event ----

    <Fact>
    Public Sub AClickOnTheSelectedLineEventSplitsItInTwo()
        Run(Sub(app)
                ZoomTo(app, -89.504, 45.005, 0.004)
                UseSketch(app, "Create Line Event", "HEMLINE")
                Dim a, b As IPoint
                Using New ModalAnswers()
                    ' The event to split runs from about M 82.73 (a) down to M 50 (b) on flowline
                    ' 6.
                    a = Click(app, -89.506, 45.0065)
                    b = Click(app, -89.502, 45.004, 1)
                End Using
                ' An event without a ReachSMDate splits too.
                Dim ev = Rows(ClassOf(app, "HEMLINE")).Single()
                ' Clearing ReachSMDate and storing the row checks that a split still works on an
                ' event missing that date.
                ev.Value(ev.Fields.FindField("ReachSMDate")) = DBNull.Value
                ev.Store()
                Dim sID As String = CStr(Value(ev, "Permanent_Identifier"))
                UseTool(app, "HEM_Event_Select", "Split Event", "HEMLINE")
                Dim c As IPoint
                Using answers As New ModalAnswers()
                    ' (-89.505, 45.00575) lies three quarters along the first segment, about M
                    ' 74.09, inside the event, so the Select tool picks it.
                    Click(app, -89.505, 45.00575)
                    Assert.Equal(sID, Candidate_EventSelect.ID)
                    ' The split click is at the vertex at M 65.451. The expected halves are
                    ' 50.00-65.45 and 65.45-82.73.
                    c = Click(app, -89.504, 45.005)
                    NoError(answers)
                    Assert.Contains(answers.Shown, Function(s) s.StartsWith("HEM: Split Event | Feature Split"))
                End Using
                Dim m = MeasureAt(app, 6, c)
                Assert.Equal({Span(REACH6, MeasureAt(app, 6, b), m), Span(REACH6, m, MeasureAt(app, 6, a))}, LineRows(app))
                ' Neither half keeps the old identifier.
                Assert.DoesNotContain(sID, Rows(ClassOf(app, "HEMLINE")).Select(Function(f) CStr(Value(f, "Permanent_Identifier"))))
            End Sub)
    End Sub

    ' ---- measure ----

    <Fact>
    Public Sub MeasureShowsTheLengthAlongTheNetworkAndNoConvertsNothing()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Measure Linear Distance", "HEMLINE")
                Dim sMeters As String = Nothing
                Dim a, b As IPoint
                ' Two responders are given. The first reads the meters box if the window has one
                ' and closes the window. Click("No") answers the later "Create Event?" prompt, so
                ' no event is written.
                Using answers As New ModalAnswers(Sub(f)
                                                      Dim c = f.Controls.Find("txtMetersVal", True).FirstOrDefault()
                                                      If c IsNot Nothing Then sMeters = c.Text
                                                      f.Close()
                                                  End Sub, ModalAnswers.Click("No"))
                    a = Click(app, -89.506, 45.0065)
                    ' b lies on flowline 8, below flowline 6, so the measured path runs from a
                    ' down through flowline 6 into flowline 8.
                    b = Click(app, -89.4865, 44.99175, 1)
                    NoError(answers)
                    Assert.Equal(2, answers.Shown.Count)
                    Assert.StartsWith("HEM: Create Event? |", answers.Shown(1))
                End Using
                ' The rest of flowline 6 (1.299 km, M 100 to 0 along its length) and the start of flowline 8 (1.463 km).
                Assert.Equal(12.99 * MeasureAt(app, 6, a) + 14.63 * (100 - MeasureAt(app, 8, b)), CDbl(sMeters), 1)
                Assert.Empty(Rows(ClassOf(app, "HEMLINE")))
            End Sub)
    End Sub

    ' ---- go X distance ----

    <Fact>
    Public Sub GoXDistanceMarksThePointThatFarAlongThePath()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                UseSketch(app, "Go X Distance", "HEMLINE")
                Dim a As IPoint
                Using answers As New ModalAnswers(Sub(f)
                                                      Dim c = f.Controls.Find("txtValue", True).FirstOrDefault()
                                                      If c Is Nothing Then f.Close() : Return
                                                      ' The distance entered is -1500. The expected
                                                      ' measure below treats it as 1500 m along the path
                                                      ' downstream from the click.
                                                      c.Text = "-1500"
                                                      ModalAnswers.FindButton(f, "OK").PerformClick()
                                                  End Sub)
                    a = Click(app, -89.506, 45.0065)
                    ' The Shift+click only completes the tool's click sequence. The result is
                    ' taken from the message window.
                    Click(app, -89.4865, 44.99175, 1)
                    NoError(answers)
                    Assert.Equal(2, answers.Shown.Count)
                    Dim msg = answers.Shown(1)
                    Assert.StartsWith("HEM: Go X Distance | Reachcode: 07070003000107", msg)
                    ' 1500 m: the rest of flowline 6 (12.99 m per unit of M), then into flowline 8 (14.63 m per unit).
                    Dim expected As Double = 100 - (1500 - 12.99 * MeasureAt(app, 6, a)) / 14.63
                    Assert.Equal(expected, CDbl(Text.RegularExpressions.Regex.Match(msg, "Measure: ([-0-9.]+)").Groups(1).Value), 2)
                End Using
                ' The marked point is left on the map as exactly one graphic element named GOX.
                Assert.Single(app.Map.Elements, Function(el) CType(el, ESRI.ArcGIS.Carto.IElementProperties).Name = "GOX")
            End Sub)
    End Sub

    ' ---- rule: the path between the clicks cannot be found ----

    <Fact>
    Public Sub NoLineEventIsWrittenWhenBarriersCutThePathBetweenTheClicks()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                ' The NHD points (on flowlines 3 and 7) become barriers.
                app.MxDocument.SelectedItem = LayerOf(app, "NHDPoint")
                Using New ModalAnswers(Sub(f)
                                           f.Controls.OfType(Of RadioButton)().Single(Function(r) r.Text = "Barriers").Checked = True
                                           ModalAnswers.FindButton(f, "OK").PerformClick()
                                       End Sub)
                    ' The command is on no toolbar, so it is run from the Customize menu. The
                    ' handler picks Barriers, and each NHD point becomes a barrier on its
                    ' flowline.
                    ClickCustomize(app, "VELVATEC.EVVALIN.DORDEZO.clsConvPtToFlag")
                End Using
                UseSketch(app, "Create Line Event", "HEMLINE")
                Using answers As New ModalAnswers()
                    Click(app, -89.531, 45.0258)
                    ' The path from flowline 1 down to flowline 6 crosses flowline 3, where a
                    ' barrier now lies, so the trace must fail.
                    Click(app, -89.502, 45.004, 1)
                    NoError(answers)
                    ' Exactly one window, the no-result notice, is allowed. Nothing is written.
                    Assert.Equal("HEM Event Tool | No Trace Results found. No Event will be created.", answers.Shown.Single())
                End Using
                Assert.Empty(Rows(ClassOf(app, "HEMLINE")))
            End Sub)
    End Sub

    ' ---- rule: route location candidate options ----

    <Fact>
    Public Sub AtAJunctionTheCandidateOptionsPickTheReachOrAskForIt()
        ' The two route-location options are shared state read by the tool. The Finally resets
        ' them even when an assertion fails, so later tests read the options file again.
        Try
            Run(Sub(app)
                    ZoomTo(app, -89.519, 45.017, 0.004)
                    UseSketch(app, "Create Point Event", "HEMPOINT")
                    Dim events = ClassOf(app, "HEMPOINT")
                    ' The junction of flowline 2 (its downstream end, M 0) and flowline 3 (its upstream end, M 100).
                    Dim lastEvent = Function()
                                        ' Returns the newest event by OID as "reach measure", such
                                        ' as "07070003000103 100.00".
                                        Dim f = Rows(events).OrderBy(Function(r) r.OID).Last()
                                        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.00}", Value(f, "ReachCode"), Value(f, "Measure"))
                                    End Function
                    Dim clickJunction = Sub(opt As String, mtd As String)
                                            ' The options are set just before each click so that
                                            ' one click tests one option pair.
                                            RouteLocationCandidateOpt = opt
                                            RouteLocationSuppMtd = mtd
                                            Click(app, -89.519, 45.017)
                                        End Sub
                    Using answers As New ModalAnswers()
                        ' SUPPRESS resolves the junction without asking. TOPOFDOWN takes flowline
                        ' 3's upstream end, M 100 on reach 0103.
                        clickJunction("SUPPRESS", "TOPOFDOWN")
                        Assert.Empty(answers.Shown)
                    End Using
                    Assert.Equal("07070003000103 100.00", lastEvent())
                    Using answers As New ModalAnswers()
                        ' BOTTOMOFTOP takes flowline 2's downstream end, M 0 on reach 0102.
                        clickJunction("SUPPRESS", "BOTTOMOFTOP")
                        Assert.Empty(answers.Shown)
                    End Using
                    Assert.Equal("07070003000102 0.00", lastEvent())
                    ' Junction based keeps the two reach ends and asks which; the second is picked.
                    Dim nRows As Integer
                    ' The handler records how many candidates the list offers, picks index 1, and
                    ' queues OK with BeginInvoke so it runs after the handler returns.
                    Using answers As New ModalAnswers(Sub(f)
                                                          Dim list = f.Controls.OfType(Of ListBox)().Single()
                                                          nRows = list.Items.Count
                                                          list.SelectedIndex = 1
                                                          f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, "OK").PerformClick()))
                                                      End Sub)
                        clickJunction("JUNCTION", "")
                        Assert.StartsWith("Select Route Location |", answers.Shown.Single())
                    End Using
                    Assert.Equal(2, nRows)
                    Assert.Equal("07070003000103 100.00", lastEvent())
                    ' Explicit keeps every candidate (two ends and two nearest points); Cancel writes nothing.
                    Using answers As New ModalAnswers(Sub(f)
                                                          ' The candidate count is kept for the assertion
                                                          ' after the window closes. Cancel is then pressed,
                                                          ' so no event is written.
                                                          nRows = f.Controls.OfType(Of ListBox)().Single().Items.Count
                                                          ModalAnswers.FindButton(f, "Cancel").PerformClick()
                                                      End Sub)
                        clickJunction("EXPLICIT", "")
                        Assert.Equal("HEM Tool Error | No candidate found.", answers.Shown.Last())
                    End Using
                    Assert.Equal(4, nRows)
                    ' Only the first three junction clicks wrote events. The Cancel added none.
                    Assert.Equal(3, Rows(events).Count)
                End Sub)
        Finally
            ' Back to the options file's values on the next read.
            RouteLocationCandidateOpt = ""
            RouteLocationSuppMtd = ""
        End Try
    End Sub

    ' ---- select by selected ----

    <Fact>
    Public Sub SelectBySelectedHandsTheSelectedEventToTheSketchToolForUpdate()
        Run(Sub(app)
                ZoomTo(app, -89.504, 45.005, 0.004)
                UseSketch(app, "Create Point Event", "HEMPOINT")
                Using New ModalAnswers()
                    Click(app, -89.506, 45.0065)
                    ' A second point event is made so the test can check that the update touches
                    ' only the selected one.
                    Click(app, -89.5025, 45.0042)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMPOINT")).OrderBy(Function(f) f.OID).First()
                Dim sID As String = CStr(Value(ev, "Permanent_Identifier"))
                ' The task is chosen, the first event is selected by other means, then Select by Selected is clicked.
                UseTool(app, "HEM_Event_Select", "Update Point Event", "HEMPOINT")
                ' The first event is selected directly on the layer through a where clause on its
                ' OID, outside the Select tool.
                CType(LayerOf(app, "HEMPOINT"), ESRI.ArcGIS.Carto.IFeatureSelection).SelectFeatures(New QueryFilter With {.WhereClause = "OBJECTID = " & ev.OID}, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
                ' Clearing the candidate first makes the assertion below prove that Select by
                ' Selected set it.
                Candidate_EventSelect = Nothing
                Dim p As IPoint
                Using answers As New ModalAnswers()
                    Dim cmd = app.CommandBars.Find("VELVATEC.EVVALIN.DORDEZO.clsCmdSelectbySelection")
                    Assert.True(cmd.Command.Enabled)
                    cmd.Execute()
                    Assert.Equal(sID, Candidate_EventSelect.ID)
                    Assert.Equal("HEM_Event_Sketch_Tool_10", app.CurrentTool.Command.Name)
                    ' This click moves the handed-over event to a new measure on flowline 6.
                    p = Click(app, -89.501, 45.0035)
                    NoError(answers)
                End Using
                ev = Rows(ClassOf(app, "HEMPOINT")).Single(Function(f) CStr(Value(f, "Permanent_Identifier")) = sID)
                Assert.Equal(MeasureAt(app, 6, p), CDbl(Value(ev, "Measure")), 3)
                ' The count is still two, so the click updated an event rather than creating one.
                Assert.Equal(2, Rows(ClassOf(app, "HEMPOINT")).Count)
            End Sub)
    End Sub

    ' ---- points to flags ----

    <Fact>
    Public Sub ThePointsOfTheLayerChosenInTheTOCBecomeFlagsOnTheirFlowlines()
        Run(Sub(app)
                app.Map.ZoomToFullExtent()
                app.MxDocument.SelectedItem = LayerOf(app, "NHDPoint")
                Dim una = CType(app.FindExtensionByName("Utility Network Analyst"), ESRI.ArcGIS.EditorExt.UtilityNetworkAnalysisExt)
                ' Flags are cleared first so the counts below come from this command alone.
                una.ClearFlags()
                Using answers As New ModalAnswers(ModalAnswers.Click("OK"))
                    ClickCustomize(app, "VELVATEC.EVVALIN.DORDEZO.clsConvPtToFlag")
                    Assert.Equal({"HEM: Flags or Barriers | "}, answers.Shown)
                End Using
                ' NHD point 1 lies by flowline 3, point 2 by flowline 7.
                Assert.Equal({3, 7}, Enumerable.Range(0, una.EdgeFlagCount).Select(Function(i) CType(una.EdgeFlag(i), ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay).FID).OrderBy(Function(n) n).ToArray())
                ' Cancel adds nothing.
                Using answers As New ModalAnswers()
                    ClickCustomize(app, "VELVATEC.EVVALIN.DORDEZO.clsConvPtToFlag")
                    Assert.Single(answers.Shown)
                End Using
                ' The second run left the two flags from the first run as the only ones.
                Assert.Equal(2, una.EdgeFlagCount)
            End Sub)
    End Sub

    ' ---- the older sketch tool ----

    <Fact>
    Public Sub OlderSketchToolFromCustomizeCreatesAPointEventAtTheClick()
        Run(Sub(app)
                ZoomTo(app, -89.506, 45.0065, 0.002)
                ' The older tool is reached only through Customize, not through UseTool, so task
                ' and target are chosen in the combos directly.
                Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), "Create Point Event")
                Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), "HEMPOINT")
                Dim p As IPoint
                Using answers As New ModalAnswers()
                    ClickCustomize(app, "VELVATEC.EVVALIN.DORDEZO.clsToolHEMSketcher")
                    ' Running the Customize item makes the older tool current, under its own
                    ' command name.
                    Assert.Equal("HEM_Event_Sketch_Tool", app.CurrentTool.Command.Name)
                    p = Click(app, -89.506, 45.0065)
                    NoError(answers)
                End Using
                Dim ev = Rows(ClassOf(app, "HEMPOINT")).Single()
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                ' Same click and expectation as the newer tool's point test: REACH6 at about M
                ' 82.73.
                Assert.Equal(MeasureAt(app, 6, p), CDbl(Value(ev, "Measure")), 3)
            End Sub)
    End Sub

    ''' <summary>Clicks a command of the Customize menu, where the commands that sit on no toolbar are.</summary>
    Private Shared Sub ClickCustomize(ByVal app As ArcMapApplication, ByVal progId As String)
        ' Single() fails the test if the Customize menu is missing or appears twice. The item is
        ' then found by its tooltip, which holds the command's ProgID.
        Dim menu = app.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(m) m.Text = "Customize")
        menu.ShowDropDown()
        Dim item = menu.DropDownItems.OfType(Of ToolStripItem)().Single(Function(i) i.ToolTipText = progId)
        ' The item must be enabled before it is clicked, so a disabled command fails the test
        ' instead of silently doing nothing.
        Assert.True(item.Enabled)
        item.PerformClick()
        menu.HideDropDown()
        ' Processes the messages queued by the click and by closing the menu before the test goes
        ' on.
        Application.DoEvents()
    End Sub

    Private Shared Function LayerOf(ByVal app As ArcMapApplication, ByVal name As String) As ESRI.ArcGIS.Carto.FeatureLayer
        ' Single() fails the test if no layer, or more than one, has the given name.
        Return app.Map.LayerList.OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)().Single(Function(l) l.Name = name)
    End Function

End Class
