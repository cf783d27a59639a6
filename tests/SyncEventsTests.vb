Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Interactive Synchronize Events: the Sync tool (Edit Tools item 3) on a copy of stubs/data, whose reach
''' 07070003000105 was last maintained 2016-04-18 (and once before, 2009-11-02) and Loon Lake's reach 07070003004501
''' 2012-06-14. Events made on them in 2009 are out of date. The HEM classes come from GenerateHemLayers as the event
''' table manager makes them; point and line events are made by sketch tool clicks, area events are written directly.
''' Modal windows are answered by ModalAnswers; an error box fails the test.
''' </summary>
Public Class SyncEventsTests

    Private Const REACH6 As String = "07070003000105"
    Private Const LOON As String = "07070003004501"
    Private Shared ReadOnly OLD As New Date(2009, 11, 2)
    Private Shared ReadOnly REACH6_DATE As New Date(2016, 4, 18)
    Private Shared ReadOnly LOON_DATE As New Date(2012, 6, 14)

    ' ---- the workspace and the host ----

    ''' <summary>The host on a sample copy with HEMPOINT, HEMLINE, HEMLINEM (multi-route) and HEMAREA, editing; with
    ''' flowlinesAtRoot its NHDFlowline is outside the feature dataset.</summary>
    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication), Optional ByVal flowlinesAtRoot As Boolean = False)
        Dim app As New ArcMapApplication()
        Try
            Dim folder = SampleCopy("sync_")
            Dim xml = Path.Combine(folder, "NHDFlowline.xml")
            If flowlinesAtRoot Then File.WriteAllText(xml, File.ReadAllText(xml).Replace(" msprop:FeatureDataset=""Hydrography""", ""))
            Dim ws = app.OpenWorkspace(folder)
            app.LoadAddIn(GetType(clsEditEvents).Assembly)
            Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
            Using New ModalAnswers()
                For Each e In {"HEMPOINT:POINT", "HEMLINE:LINE", "HEMLINEM:LINE", "HEMAREA:AREA"}
                    Dim fc = mdlSharedNew.GenerateHemLayers(app, ws, e.Split(":"c)(0), e.Split(":"c)(1), e.StartsWith("HEMLINEM"), False, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
                    Assert.NotNull(fc)
                    app.Map.AddLayer(New FeatureLayer With {.FeatureClass = fc})
                Next
            End Using
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
            app.Show()
            Application.DoEvents()
            Using New ModalAnswers()
                app.Editor.StartEditing()
            End Using
            app.Map.ZoomToFullExtent()
            test(app)
        Finally
            Using New ModalAnswers()
                For Each f In Application.OpenForms.OfType(Of frmSyncEvents)().ToList()
                    f.Close()
                Next
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    Private Shared Function PID(ByVal r As IRow) As String
        Return CStr(Value(r, "Permanent_Identifier"))
    End Function

    Private Shared Sub SetDate(ByVal r As IRow, ByVal d As Object)
        r.Value(r.Fields.FindField("ReachSMDate")) = d
        r.Store()
    End Sub

    ''' <summary>Chooses task and target in the toolbar's combos and takes the sketch tool.</summary>
    Private Shared Sub UseSketch(ByVal app As ArcMapApplication, ByVal task As String, ByVal target As String)
        mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single().SelectedItem = task
        Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), target)
        app.CommandBars.Find("HEM_Event_Sketch_Tool_10").Execute()
    End Sub

    ''' <summary>A point event on flowline 6 (reach ...105) and one on flowline 1 (...101); a line event on flowline 6; a
    ''' multi-route line event from flowline 3 (...103) down into flowline 6.</summary>
    Private Shared Sub MakeLineAndPointEvents(ByVal app As ArcMapApplication)
        Using answers As New ModalAnswers()
            UseSketch(app, "Create Point Event", "HEMPOINT")
            Click(app, -89.506, 45.0065)
            Click(app, -89.531, 45.0258)
            UseSketch(app, "Create Line Event", "HEMLINE")
            Click(app, -89.506, 45.0065)
            Click(app, -89.502, 45.004, 1)
            UseSketch(app, "Create Line Event", "HEMLINEM")
            Click(app, -89.514, 45.01225)
            Click(app, -89.502, 45.004, 1)
            Assert.Empty(answers.Shown)
        End Using
    End Sub

    Private Shared Function AddArea(ByVal app As ArcMapApplication, ByVal wkt As String, ByVal reach As String, ByVal smDate As Object) As IFeature
        Dim f = ClassOf(app, "HEMAREA").CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        f.Value(f.Fields.FindField("Permanent_Identifier")) = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
        f.Value(f.Fields.FindField("ReachCode")) = reach
        f.Value(f.Fields.FindField("EventDate")) = OLD
        f.Value(f.Fields.FindField("ReachSMDate")) = smDate
        f.Store()
        Return f
    End Function

    ''' <summary>Selects every feature of the HEM layers, as the user does before clicking the Sync tool.</summary>
    Private Shared Sub SelectAllEvents(ByVal app As ArcMapApplication)
        For Each l In app.Map.LayerList.OfType(Of FeatureLayer)().Where(Function(x) x.Name.StartsWith("HEM"))
            CType(l, IFeatureSelection).SelectFeatures(Nothing, esriSelectionResultEnum.esriSelectionResultNew, False)
        Next
    End Sub

    ''' <summary>Clicks the Sync tool, ticks the HEM classes in the picker and returns the dialog it opens.</summary>
    Private Shared Function OpenSync(ByVal app As ArcMapApplication) As frmSyncEvents
        Using answers As New ModalAnswers(Sub(f)
                                              Dim list = f.Controls.Find("clstEvtFC", True).OfType(Of CheckedListBox)().Single()
                                              For i As Integer = 0 To list.Items.Count - 1
                                                  list.SetItemChecked(i, CStr(list.Items(i)).StartsWith("HEM"))
                                              Next
                                              ModalAnswers.FindButton(f, "Return").PerformClick()
                                          End Sub)
            Dim uid As New ESRI.ArcGIS.esriSystem.UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsToolSyncEvents"}
            app.Document.CommandBars.Find(uid, False, False).Execute()
            Application.DoEvents()
            Assert.Equal(1, answers.Shown.Count)
        End Using
        Return Application.OpenForms.OfType(Of frmSyncEvents)().Single()
    End Function

    Private Shared Function Grid(ByVal f As frmSyncEvents) As DataGrid
        Return f.Controls.Find("grdEvents", True).OfType(Of DataGrid)().Single()
    End Function

    ''' <summary>The Permanent_Identifier of the grid's rows, sorted.</summary>
    Private Shared Function Listed(ByVal f As frmSyncEvents) As String()
        Dim table = CType(Grid(f).DataSource, DataSet).Tables(0)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Permanent_Identifier"))).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>Clicks the grid row of this event, as the user does.</summary>
    Private Shared Sub ClickRow(ByVal f As frmSyncEvents, ByVal sPID As String)
        Dim g = Grid(f)
        Dim cm = CType(g.BindingContext(g.DataSource, g.DataMember), CurrencyManager)
        Dim view = CType(cm.List, DataView)
        cm.Position = Enumerable.Range(0, view.Count).Single(Function(i) CStr(view(i)("Permanent_Identifier")) = sPID)
        Raise(g, "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Sub Press(ByVal f As frmSyncEvents, ByVal text As String)
        ModalAnswers.FindButton(f, text).PerformClick()
        Application.DoEvents()
    End Sub

    ' ---- the job ----

    <Fact>
    Public Sub TheSyncToolListsTheStaleSelectedEventsAndAutoMatchAndAcceptBringThemUpToDate()
        Run(Sub(app)
                MakeLineAndPointEvents(app)
                ' Events made in 2009: those on reach ...105 (the _M row for it on the multi-route event) and an area
                ' event on Loon Lake reaching beyond its shore; the point on ...101 has no date. Mud Pond's area event is up to date.
                Dim points = Rows(CType(ClassOf(app, "HEMPOINT"), ITable))
                Dim point6 = points.Single(Function(r) CStr(Value(r, "ReachCode")) = REACH6)
                Dim point1 = points.Single(Function(r) CStr(Value(r, "ReachCode")) = "07070003000101")
                SetDate(point1, DBNull.Value)
                Dim line6 = Rows(CType(ClassOf(app, "HEMLINE"), ITable)).Single()
                Dim lineM = Rows(CType(ClassOf(app, "HEMLINEM"), ITable)).Single()
                Assert.Equal(REACH6_DATE, CDate(Value(point6, "ReachSMDate")))
                SetDate(point6, OLD)
                SetDate(line6, OLD)
                SetDate(Rows(app, "HEMLINEM_M").Single(Function(r) CStr(Value(r, "ReachCode")) = REACH6), OLD)
                Dim area = AddArea(app, "POLYGON ((-89.528 45.016, -89.521 45.016, -89.521 45.026, -89.528 45.026, -89.528 45.016))", LOON, OLD)
                AddArea(app, "POLYGON ((-89.506 45.023, -89.5035 45.024, -89.5015 45.0228, -89.502 45.0208, -89.5045 45.0202, -89.5062 45.0212, -89.506 45.023))", "07070003004502", LOON_DATE)
                SelectAllEvents(app)

                Dim f = OpenSync(app)
                Assert.Equal({PID(point6), PID(point1), PID(line6), PID(lineM), PID(area)}.OrderBy(Function(s) s).ToArray(), Listed(f))
                Assert.Equal("Events to synchronize (5):", Grid(f).CaptionText)

                Using answers As New ModalAnswers()
                    ' A row click flashes the event and outlines it; Zoom to Record shows it.
                    ClickRow(f, PID(point6))
                    Assert.Contains(app.Map.Elements, Function(el) CType(el, IElementProperties).Name = "NHD_SYNC_EVENT")
                    Press(f, "Zoom to Record")
                    Dim pt = CType(CType(point6, IFeature).ShapeCopy, IPoint)
                    Assert.True(CType(pt, IRelationalOperator).Within(app.Map.Extent))
                    ' Auto-Match of the point, the line and the area.
                    Press(f, "Auto-Match")
                    ClickRow(f, PID(line6))
                    Press(f, "Auto-Match")
                    ClickRow(f, PID(area))
                    Press(f, "Auto-Match")
                    ' Edit Points of the point by a click on flowline 1 rewrites it and takes it off the list.
                    ClickRow(f, PID(point1))
                    Press(f, "Edit Points")
                    Click(app, -89.532, 45.0265)
                    Assert.Equal({PID(lineM)}, Listed(f))
                    ' The grid takes the focus, as a click on the remaining row gives it, with its current row inside the rows.
                    Raise(Grid(f), "OnEnter", EventArgs.Empty)
                    ' Preview Trace and Accept Match of the multi-route line.
                    ClickRow(f, PID(lineM))
                    Press(f, "Preview Trace")
                    ' Zoom to Record clears the trace and the outlines and outlines the event anew.
                    Press(f, "Zoom to Record")
                    Assert.Equal({"NHD_SYNC_EVENT"}, app.Map.Elements.Select(Function(el) CType(el, IElementProperties).Name))
                    Press(f, "Accept Match")
                    NoError(answers)
                    Assert.Empty(Listed(f))
                    ' The accepted event is no longer the one the buttons act on: nothing is written again.
                    Press(f, "Preview Trace")
                    Press(f, "Accept Match")
                    Assert.Contains(answers.Shown, Function(s) s.Contains("No feature is currently selected."))
                    Assert.Single(Rows(CType(ClassOf(app, "HEMLINEM"), ITable)))
                    Assert.Equal("Events to synchronize (0):", Grid(f).CaptionText)
                    ' The emptied grid refuses the focus, so no key reaches it.
                    Assert.False(Grid(f).Focus())
                End Using

                ' The events carry their reach's latest date now.
                For Each r In Rows(CType(ClassOf(app, "HEMPOINT"), ITable)).Concat(Rows(CType(ClassOf(app, "HEMLINE"), ITable))).Concat(Rows(app, "HEMLINEM_M"))
                    Assert.True(CDate(Value(r, "ReachSMDate")) > OLD)
                Next
                Dim areaNow = CType(ClassOf(app, "HEMAREA").GetFeature(area.OID), IFeature)
                Assert.Equal(LOON_DATE, CDate(Value(areaNow, "ReachSMDate")))
                Assert.Equal(LOON, CStr(Value(areaNow, "ReachCode")))
                ' The area event keeps only its part inside the lake.
                Dim lake = CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass("NHDWaterbody").GetFeature(1).ShapeCopy
                Assert.True(CType(CType(areaNow.ShapeCopy, ITopologicalOperator).Buffer(-0.00001), IRelationalOperator).Within(lake))
                Assert.True(CType(areaNow.Shape, IArea).Area < CType(area.ShapeCopy, IArea).Area)

                ' Closing the dialog and clicking again lists nothing; that empty grid refuses the focus, and a click in it
                ' starts no new row, whose empty Status the grid could not paint.
                f.Close()
                SelectAllEvents(app)
                f = OpenSync(app)
                Assert.Empty(Listed(f))
                Dim g = Grid(f)
                Assert.False(g.Focus())
                Dim x = g.RowHeaderWidth + g.TableStyles(0).GridColumnStyles(0).Width + 5
                Dim y = Enumerable.Range(0, g.Height).Last(Function(v) g.HitTest(x, v).Type = DataGrid.HitTestType.ColumnHeader) + 5
                Dim failed As Exception = Nothing
                Dim onFail As Threading.ThreadExceptionEventHandler = Sub(s, e) failed = e.Exception
                AddHandler Application.ThreadException, onFail
                Raise(g, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                g.Refresh()
                RemoveHandler Application.ThreadException, onFail
                Assert.Null(failed)
            End Sub)
    End Sub

    ' ---- the date rule ----

    ''' <summary>An event is out of date when its ReachSMDate is null or earlier than its reach's latest date; an equal
    ''' date is not. A multi-route event goes by its _M rows, and one null or earlier row is enough. A null date does
    ''' not stop the search. A list of one event opens with its row drawn. Edit Points of a listed area event writes the
    ''' polygon drawn in its place.</summary>
    ''' <summary>With the flowlines outside a feature dataset the reach dates come from their workspace all the same.</summary>
    <Fact>
    Public Sub FlowlinesOutsideAFeatureDatasetStillGiveTheReachDates()
        Run(Sub(app)
                Dim area = AddArea(app, "POLYGON ((-89.506 45.023, -89.5035 45.024, -89.5015 45.0228, -89.502 45.0208, -89.5045 45.0202, -89.5062 45.0212, -89.506 45.023))", "07070003004502", OLD)
                SelectAllEvents(app)
                ' OpenSync sees the class picker alone: no error box.
                Assert.Equal({PID(area)}, Listed(OpenSync(app)))
            End Sub, True)
    End Sub

    <Fact>
    Public Sub NullDatesAndEachMultiRouteRowAreComparedWithTheLatestReachDate()
        Run(Sub(app)
                MakeLineAndPointEvents(app)
                Dim points = Rows(CType(ClassOf(app, "HEMPOINT"), ITable))
                Dim point1 = points.Single(Function(r) CStr(Value(r, "ReachCode")) = "07070003000101")
                Dim lineM = Rows(CType(ClassOf(app, "HEMLINEM"), ITable)).Single()
                Dim area = AddArea(app, "POLYGON ((-89.506 45.023, -89.5035 45.024, -89.5015 45.0228, -89.502 45.0208, -89.5045 45.0202, -89.5062 45.0212, -89.506 45.023))", "07070003004502", LOON_DATE)
                SelectAllEvents(app)
                ' Every date is its reach's latest: the point, the line and the _M rows got them when made.
                Assert.Empty(Listed(OpenSync(app)))

                ' One null _M row lists the event. The grid opens with that one row drawn, and Preview Trace and
                ' Accept Match write the event and empty the list.
                SetDate(Rows(app, "HEMLINEM_M").Single(Function(r) CStr(Value(r, "ReachCode")) = "07070003000103"), DBNull.Value)
                SelectAllEvents(app)
                Dim f = OpenSync(app)
                Assert.Equal({PID(lineM)}, Listed(f))
                Assert.Equal(1, Grid(f).VisibleRowCount)
                Using answers As New ModalAnswers()
                    ClickRow(f, PID(lineM))
                    Press(f, "Preview Trace")
                    Press(f, "Accept Match")
                    NoError(answers)
                End Using
                Assert.Empty(Listed(f))

                SetDate(point1, DBNull.Value)
                SetDate(area, New Date(2012, 6, 13))
                SelectAllEvents(app)
                f = OpenSync(app)
                Assert.Equal({PID(point1), PID(area)}.OrderBy(Function(s) s).ToArray(), Listed(f))

                ' Edit Points of the area event with no Select Event pass before it: the polygon drawn on the area
                ' class takes the original's place and its row leaves the list.
                Using answers As New ModalAnswers()
                    ClickRow(f, PID(area))
                    Press(f, "Edit Points")
                    ChooseTarget(app, "HEMAREA")
                    Sketch(app, -89.505, 45.0215, -89.503, 45.0215, -89.503, 45.023, -89.505, 45.023)
                    Assert.Empty(answers.Shown)
                End Using
                Assert.Equal({PID(point1)}, Listed(f))
                Dim areaNow = Rows(ClassOf(app, "HEMAREA")).Single()
                Assert.Equal(PID(area), PID(areaNow))
                Assert.NotEqual(area.OID, areaNow.OID)
                Assert.InRange(CType(areaNow.Shape, IArea).Area, 0.0000027, 0.0000033)
            End Sub)
    End Sub

End Class
