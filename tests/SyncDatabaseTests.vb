Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Batch Synchronize Events (ArcCatalog toolbar and Edit Tools item 4), its QA/QC review (Edit Tools item 5)
''' and the Import QC review (Edit Tools item 9) on a copy of stubs/data, whose reach 07070003000105 was last
''' maintained 2016-04-18 and Loon Lake's reach 07070003004501 2012-06-14. The HEM classes come from GenerateHemLayers;
''' the events are written with the stand-in's calls, stale ones dated 2009. Modal windows are answered by ModalAnswers.
''' </summary>
Public Class SyncDatabaseTests

    Private Const REACH6 As String = "07070003000105"
    Private Const LOON As String = "07070003004501"
    Private Shared ReadOnly OLD As New Date(2009, 11, 2)
    Private Shared ReadOnly REACH6_DATE As New Date(2016, 4, 18)
    Private Shared ReadOnly LOON_DATE As New Date(2012, 6, 14)
    Private Const LOON_AREA As String = "POLYGON ((-89.528 45.016, -89.521 45.016, -89.521 45.026, -89.528 45.026, -89.528 45.016))"

    ' ---- the workspace ----

    ''' <summary>HEMPOINT, HEMLINE and HEMAREA as the event table manager makes them.</summary>
    Private Shared Function MakeClasses(ByVal app As ESRI.ArcGIS.Framework.IApplication, ByVal ws As IWorkspace) As Dictionary(Of String, IFeatureClass)
        Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
        Dim result As New Dictionary(Of String, IFeatureClass)
        Using New ModalAnswers()
            For Each e In {"HEMPOINT:POINT", "HEMLINE:LINE", "HEMAREA:AREA"}
                Dim fc = mdlSharedNew.GenerateHemLayers(app, ws, e.Split(":"c)(0), e.Split(":"c)(1), False, False, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
                Assert.NotNull(fc)
                result(e.Split(":"c)(0)) = fc
            Next
        End Using
        Return result
    End Function

    Private Shared Function AddEvent(ByVal fc As IFeatureClass, ByVal wkt As String, ByVal reach As String, ByVal smDate As Date, ParamArray values As Object()) As IFeature
        Dim f = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        f.Value(f.Fields.FindField("Permanent_Identifier")) = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
        f.Value(f.Fields.FindField("ReachCode")) = reach
        f.Value(f.Fields.FindField("ReachSMDate")) = smDate
        f.Value(f.Fields.FindField("EventDate")) = OLD
        For i As Integer = 0 To values.Length - 1 Step 2
            f.Value(f.Fields.FindField(CStr(values(i)))) = values(i + 1)
        Next
        f.Store()
        Return f
    End Function

    ''' <summary>A Friend member of mdlShared (the dialog the editing code reaches).</summary>
    Private Shared Function ModuleValue(ByVal name As String) As Object
        Return GetType(mdlShared).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    Private Shared Function Again(ByVal f As IFeature) As IFeature
        Return CType(f.Class, IFeatureClass).GetFeature(f.OID)
    End Function

    ''' <summary>Clicks the command, answers the version picker (DEFAULT, or closes it) and the class picker (the HEM
    ''' classes) and runs Synchronize; returns the report.</summary>
    Private Shared Function BatchSync(ByVal bars As ESRI.ArcGIS.Framework.ICommandBars, Optional ByVal closeVersionPicker As Boolean = False) As String
        bars.Find(New UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsCmdSyncDatabase"}, False, False).Execute()
        Application.DoEvents()
        Dim f = Application.OpenForms.OfType(Of frmSyncDatabase)().Single()
        Try
            Using answers As New ModalAnswers(Sub(d)
                                                  Assert.Equal({"DEFAULT"}, d.Controls.Find("lstVer", True).OfType(Of ListBox)().Single().Items.Cast(Of String)().ToArray())
                                                  If closeVersionPicker Then d.Close() Else ModalAnswers.FindButton(d, "OK").PerformClick()
                                              End Sub,
                                              Sub(d)
                                                  Dim list = d.Controls.Find("clstEvtFC", True).OfType(Of CheckedListBox)().Single()
                                                  For i As Integer = 0 To list.Items.Count - 1
                                                      list.SetItemChecked(i, True)
                                                  Next
                                                  ModalAnswers.FindButton(d, "Return").PerformClick()
                                              End Sub)
                ModalAnswers.FindButton(f, "Synchronize").PerformClick()
                Application.DoEvents()
                Assert.Equal(If(closeVersionPicker, 1, 2), answers.Shown.Count)
            End Using
            Return f.Controls.Find("txtReport", True).Single().Text
        Finally
            f.Close()
        End Try
    End Function

    ''' <summary>A stale point a little north of flowline 6 (reach ...105), a stale line along it, a stale area on Loon
    ''' Lake reaching beyond its shore and an up-to-date point on flowline 1.</summary>
    Private Shared Function MakeStaleEvents(ByVal classes As Dictionary(Of String, IFeatureClass)) As IFeature()
        Return {AddEvent(classes("HEMPOINT"), "POINT (-89.506 45.0067)", REACH6, OLD, "Measure", 82.0, "EventType", 2),
                AddEvent(classes("HEMLINE"), "LINESTRING (-89.5061 45.0066, -89.504 45.005, -89.5021 45.0041)", REACH6, OLD, "FMeasure", 83.0, "TMeasure", 50.0, "EventType", 1),
                AddEvent(classes("HEMAREA"), LOON_AREA, LOON, OLD, "EventType", 1),
                AddEvent(classes("HEMPOINT"), "POINT (-89.531 45.0258)", "07070003000101", New Date(2012, 6, 14), "Measure", 56.0, "EventType", 2)}
    End Function

    ''' <summary>Runs test on an ArcMap host over a sample copy with the HEM classes in the map, editing.</summary>
    Private Shared Sub RunArcMap(ByVal test As Action(Of ArcMapApplication, Dictionary(Of String, IFeatureClass)))
        Dim app As New ArcMapApplication()
        Try
            Dim ws = app.OpenWorkspace(SampleCopy("syncdb_"))
            app.LoadAddIn(GetType(clsEditEvents).Assembly)
            Dim classes = MakeClasses(app, ws)
            For Each fc In classes.Values
                app.Map.AddLayer(New FeatureLayer With {.FeatureClass = fc})
            Next
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
            app.Show()
            Application.DoEvents()
            app.Map.ZoomToFullExtent()
            test(app, classes)
        Finally
            Using New ModalAnswers()
                For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(x) TypeOf x Is frmEventQC OrElse TypeOf x Is frmSyncDatabase).ToList()
                    f.Close()
                Next
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    Private Shared Sub StartEditing(ByVal app As ArcMapApplication)
        Using New ModalAnswers()
            app.Editor.StartEditing()
        End Using
    End Sub

    ' ---- batch synchronize ----

    <Fact>
    Public Sub BatchSyncOnTheArcCatalogToolbarReplacesTheStaleEventsAndWritesTheirSyncFields()
        Using app As New ArcCatalogApplication()
            app.OpenWorkspace(SampleCopy("syncdb_"), selectIt:=True)
            app.LoadAddIn(GetType(clsEditEvents).Assembly)
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
            app.Show()
            Application.DoEvents()
            mdlShared.Application = app
            Dim ws As IWorkspace = CType(app.SelectedObject, IGxDatabase).Workspace
            Dim classes = MakeClasses(app, ws)
            Dim events = MakeStaleEvents(classes)
            Dim flowline6 = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline").GetFeature(6).ShapeCopy
            Dim lake = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDWaterbody").GetFeature(1).ShapeCopy

            ' closing the version picker by its window instead of OK chooses no version and synchronizes nothing
            Assert.Equal("", BatchSync(app.CommandBars, closeVersionPicker:=True))
            Dim report = BatchSync(app.CommandBars)
            Assert.Contains("HEMPOINT: 1 stale event(s), 1 matched, 0 unable to match", report)
            Assert.Contains("HEMLINE: 1 stale event(s), 1 matched", report)
            Assert.Contains("HEMAREA: 1 stale event(s), 1 matched", report)

            ' The point and the line lie on flowline 6 now, the area inside the lake; all carry their reach's date.
            Dim point = Again(events(0)), line = Again(events(1)), area = Again(events(2))
            Assert.True(CType(flowline6, IProximityOperator).ReturnDistance(point.ShapeCopy) < 0.000001)
            Assert.True(CType(line.ShapeCopy, IRelationalOperator).Within(CType(flowline6, ITopologicalOperator).Buffer(0.000001)))
            Assert.True(CType(CType(area.ShapeCopy, ITopologicalOperator).Buffer(-0.00001), IRelationalOperator).Within(lake))
            Assert.Equal(REACH6_DATE, CDate(Value(point, "ReachSMDate")))
            Assert.Equal(REACH6_DATE, CDate(Value(line, "ReachSMDate")))
            Assert.Equal(LOON_DATE, CDate(Value(area, "ReachSMDate")))
            ' The line runs downstream, from about M 84 to 51: on its one reach FMeasure is the lower measure.
            Dim measures = {CType(line.ShapeCopy, IPolyline).FromPoint, CType(line.ShapeCopy, IPolyline).ToPoint}.Select(
                Function(p)
                    Dim near As IPoint = New Point, along, off As Double, right As Boolean
                    CType(flowline6, IPolyline).QueryPointAndDistance(esriSegmentExtension.esriNoExtension, p, False, near, along, off, right)
                    Return near.M
                End Function).ToArray()
            Assert.True(measures(0) > measures(1) + 30)
            Assert.Equal(measures(1), CDbl(Value(line, "FMeasure")), 3)
            Assert.Equal(measures(0), CDbl(Value(line, "TMeasure")), 3)
            For Each r In {point, line, area}
                Assert.Equal("Matched", CStr(Value(r, "SYNCSTATUS")))
                Assert.Equal(1, CInt(Value(r, "SYNCSUCC")))
                Assert.Equal(0, CInt(Value(r, "SYNCAPPROVED")))
                Assert.Equal("SAME REACH", CStr(Value(r, "SYNCCLASS")))
                Assert.Equal(CStr(Value(r, "Permanent_Identifier")), CStr(Value(r, "SYNCORIGID")))
            Next
            ' The up-to-date point is left alone; each class's tracking row has its sync date.
            Assert.True(IsDBNull(Value(Again(events(3)), "SYNCSUCC")))
            Dim track = CType(ws, IFeatureWorkspace).OpenTable("HEM_EVENT_TABLES")
            Dim cursor = track.Search(Nothing, False)
            Dim row = cursor.NextRow()
            Do Until row Is Nothing
                Assert.Equal(Date.Today, CDate(Value(row, "LAST_SYNC_DATE")).Date)
                row = cursor.NextRow()
            Loop

            ' A second run finds nothing stale.
            Assert.Contains("HEMPOINT: 0 stale event(s)", BatchSync(app.CommandBars))
            app.Close()
        End Using
    End Sub

    ''' <summary>SYNCSCORE1/2 and SYNCDISTANCE are ground metres (not degrees) the ends moved, SYNCPERCCHANGE the change
    ''' of length or area in percent, SYNCCAC overlap over union of the old and new area.</summary>
    <Fact>
    Public Sub SyncScoresAreMetresMovedAndPercentChangeAndArealCorrespondence()
        RunArcMap(Sub(app, classes)
                      Dim events = MakeStaleEvents(classes)
                      Dim oldPoint = CType(events(0).ShapeCopy, IPoint)
                      Dim oldLine = CType(events(1).ShapeCopy, IPolyline)
                      Dim oldArea = events(2).ShapeCopy
                      StartEditing(app)
                      BatchSync(app.CommandBars)

                      ' Metres between two nearby points at 45 N (about 78 847 m a degree east, 111 132 m north).
                      Dim metres = Function(a As IPoint, b As IPoint) Math.Sqrt(((a.X - b.X) * 78847.0) ^ 2 + ((a.Y - b.Y) * 111132.0) ^ 2)
                      Dim point = Again(events(0))
                      Dim moved = metres(oldPoint, CType(point.ShapeCopy, IPoint))
                      Assert.InRange(CDbl(Value(point, "SYNCSCORE1")), moved * 0.99, moved * 1.01)
                      Assert.Equal(CDbl(Value(point, "SYNCSCORE1")), CDbl(Value(point, "SYNCDISTANCE")))

                      Dim line = Again(events(1))
                      Dim newLine = CType(line.ShapeCopy, IPolyline)
                      Dim d1 = metres(oldLine.FromPoint, newLine.FromPoint), d2 = metres(oldLine.ToPoint, newLine.ToPoint)
                      Assert.InRange(CDbl(Value(line, "SYNCSCORE1")), d1 * 0.99, d1 * 1.01)
                      Assert.InRange(CDbl(Value(line, "SYNCSCORE2")), d2 * 0.99, d2 * 1.01)
                      Assert.Equal(Math.Max(CDbl(Value(line, "SYNCSCORE1")), CDbl(Value(line, "SYNCSCORE2"))), CDbl(Value(line, "SYNCDISTANCE")))
                      Dim lengthChange = Math.Abs(oldLine.Length - newLine.Length) / Math.Max(oldLine.Length, newLine.Length) * 100
                      Assert.Equal(lengthChange, CDbl(Value(line, "SYNCPERCCHANGE")), 4)

                      Dim area = Again(events(2))
                      Dim oldA = CType(oldArea, IArea).Area, newA = CType(area.ShapeCopy, IArea).Area
                      Assert.Equal(Math.Abs(oldA - newA) / oldA * 100, CDbl(Value(area, "SYNCPERCCHANGE")), 4)
                      Assert.Equal(newA / oldA, CDbl(Value(area, "SYNCCAC")), 6)
                      Assert.True(IsDBNull(Value(area, "SYNCSCORE1")))
                  End Sub)
    End Sub

    ''' <summary>An event whose reach cannot be matched (no flowline within the tolerance; a single-route line whose
    ''' ends now lie on different reaches with no NHDFlow to trace) keeps shape, reach and date and is marked for review.</summary>
    <Fact>
    Public Sub AnEventThatCannotBeMatchedKeepsItsPlaceAndIsMarkedUnableToMatch()
        RunArcMap(Sub(app, classes)
                      Dim far = AddEvent(classes("HEMPOINT"), "POINT (-89.515 45.025)", REACH6, OLD, "Measure", 50.0, "EventType", 2)
                      Dim across = AddEvent(classes("HEMLINE"), "LINESTRING (-89.512 45.0105, -89.508 45.008, -89.504 45.005)", REACH6, OLD, "FMeasure", 100.0, "TMeasure", 65.451, "EventType", 1)
                      StartEditing(app)
                      Dim report = BatchSync(app.CommandBars)
                      Assert.Contains("HEMPOINT: 1 stale event(s), 0 matched, 1 unable to match", report)
                      Assert.Contains("HEMLINE: 1 stale event(s), 0 matched, 1 unable to match", report)

                      For Each pair In {Tuple.Create(far, "NO MATCH"), Tuple.Create(across, "NO MATCH")}
                          Dim f = Again(pair.Item1)
                          Assert.Equal("Unable to Match", CStr(Value(f, "SYNCSTATUS")))
                          Assert.Equal(0, CInt(Value(f, "SYNCSUCC")))
                          Assert.Equal(pair.Item2, CStr(Value(f, "SYNCCLASS")))
                          Assert.Equal(OLD, CDate(Value(f, "ReachSMDate")))
                          Assert.Equal(REACH6, CStr(Value(f, "ReachCode")))
                          Assert.True(CType(f.ShapeCopy, IRelationalOperator).Equals(pair.Item1.ShapeCopy))
                      Next
                  End Sub)
    End Sub

    ''' <summary>A multi-route line whose ends lie on two reaches is traced through NHDFlow: of the two rows leaving its
    ''' first flowline the trace takes the one that reaches its end, and the event gets one "_M" row per reach. A second
    ''' line runs from flowline 4 through 5 (same reach) and 6 to 8: where no row of 5's leads to its end or to its
    ''' stream's name, the trace takes the first row again; each reach passed gets its own row and measures.</summary>
    <Fact>
    Public Sub AMultiRouteLineAcrossReachesIsTracedThroughNHDFlow()
        RunArcMap(Sub(app, classes)
                      Dim ws = CType(classes("HEMPOINT"), IDataset).Workspace
                      Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
                      Dim lineM As IFeatureClass = Nothing
                      Using New ModalAnswers()
                          lineM = mdlSharedNew.GenerateHemLayers(app, ws, "HEMLINEM", "LINE", True, False, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
                      End Using
                      app.Map.AddLayer(New FeatureLayer With {.FeatureClass = lineM})
                      ' NHDFlow: flowline 3 flows into 6; a second row from 3 (to 5, another stream) comes first. 5 flows
                      ' into 6 and, in a second row, into 7 (other names both).
                      Dim fields As IFields = New Fields
                      CType(fields, IFieldsEdit).AddField(mdlShared.MakeField("OBJECTID", esriFieldType.esriFieldTypeOID, False))
                      CType(fields, IFieldsEdit).AddField(mdlShared.MakeField("From_Permanent_Identifier", esriFieldType.esriFieldTypeString, True, 40))
                      CType(fields, IFieldsEdit).AddField(mdlShared.MakeField("To_Permanent_Identifier", esriFieldType.esriFieldTypeString, True, 40))
                      Dim flow = CType(ws, IFeatureWorkspace).CreateTable("NHDFlow", fields, Nothing, Nothing, "")
                      For Each pair In {"3:5", "3:6", "4:5", "5:6", "5:7", "6:8"}
                          Dim r = flow.CreateRow()
                          r.Value(1) = "{F1000000-0000-4000-8000-00000000000" & pair.Split(":"c)(0) & "}"
                          r.Value(2) = "{F1000000-0000-4000-8000-00000000000" & pair.Split(":"c)(1) & "}"
                          r.Store()
                      Next
                      Dim f = lineM.CreateFeature()
                      f.Shape = GeometryConvert.FromWkt("LINESTRING (-89.512 45.0105, -89.508 45.008, -89.5041 45.0051)")
                      Dim pid = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
                      f.Value(f.Fields.FindField("Permanent_Identifier")) = pid
                      f.Value(f.Fields.FindField("FReachCode")) = "07070003000103"
                      f.Value(f.Fields.FindField("TReachCode")) = REACH6
                      f.Value(f.Fields.FindField("EventType")) = 1
                      f.Store()
                      Dim f2 = lineM.CreateFeature()
                      f2.Shape = GeometryConvert.FromWkt("LINESTRING (-89.53 45.0035, -89.512 45.007, -89.496 45, -89.493 44.9965)")
                      Dim pid2 = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
                      f2.Value(f2.Fields.FindField("Permanent_Identifier")) = pid2
                      f2.Value(f2.Fields.FindField("FReachCode")) = "07070003000104"
                      f2.Value(f2.Fields.FindField("TReachCode")) = "07070003000107"
                      f2.Value(f2.Fields.FindField("EventType")) = 1
                      f2.Store()
                      Dim tableM = CType(ws, IFeatureWorkspace).OpenTable("HEMLINEM_M")
                      For Each spec In {Tuple.Create("07070003000103", LOON_DATE, 33.044, 0.0, pid), Tuple.Create(REACH6, OLD, 100.0, 65.451, pid), Tuple.Create(REACH6, OLD, 100.0, 0.0, pid2)}
                          Dim r = tableM.CreateRow()
                          r.Value(r.Fields.FindField("ReachCode")) = spec.Item1
                          r.Value(r.Fields.FindField("ReachSMDate")) = spec.Item2
                          r.Value(r.Fields.FindField("FMeasure")) = spec.Item3
                          r.Value(r.Fields.FindField("TMeasure")) = spec.Item4
                          r.Value(r.Fields.FindField("Permanent_Identifier")) = spec.Item5
                          r.Store()
                      Next
                      StartEditing(app)
                      ' No error box: BatchSync sees only the two pickers.
                      Assert.Contains("HEMLINEM: 2 stale event(s), 2 matched", BatchSync(app.CommandBars))

                      Dim synced = Again(f)
                      Assert.Equal("MULTIPLE REACHES", CStr(Value(synced, "SYNCCLASS")))
                      Assert.Equal(REACH6, CStr(Value(synced, "TReachCode")))
                      Dim rowsM As New List(Of IRow)
                      Dim cursor = tableM.Search(New QueryFilter With {.WhereClause = "Permanent_Identifier = '" & pid & "'"}, False)
                      Dim row = cursor.NextRow()
                      Do Until row Is Nothing
                          rowsM.Add(row)
                          row = cursor.NextRow()
                      Loop
                      Assert.Equal({"07070003000103", REACH6}, rowsM.Select(Function(x) CStr(Value(x, "ReachCode"))).OrderBy(Function(s) s).ToArray())
                      Assert.Equal(REACH6_DATE, CDate(Value(rowsM.Single(Function(x) CStr(Value(x, "ReachCode")) = REACH6), "ReachSMDate")))
                      ' The traced line follows flowlines 3 and 6 between the two snapped ends.
                      Assert.InRange(CDbl(Value(synced, "SYNCPERCCHANGE")), 0.0, 1.0)
                      ' Reach ...104 from its end to flowline 4's vertex at 81.15, all of ...105, ...107 from 8's vertex at 70.663.
                      cursor = tableM.Search(New QueryFilter With {.WhereClause = "Permanent_Identifier = '" & pid2 & "'"}, False)
                      Dim pieces As New List(Of String)
                      row = cursor.NextRow()
                      Do Until row Is Nothing
                          pieces.Add(String.Format("{0} {1:0.###}-{2:0.###}", Value(row, "ReachCode"), Value(row, "FMeasure"), Value(row, "TMeasure")))
                          row = cursor.NextRow()
                      Loop
                      pieces.Sort()
                      Assert.Equal({"07070003000104 0-81.15", REACH6 & " 0-100", "07070003000107 70.663-100"}, pieces.ToArray())
                  End Sub)
    End Sub

    ' ---- QA/QC review ----

    <Fact>
    Public Sub TheQAQCDialogListsTheSynchronizedEventsForReviewAndApproval()
        RunArcMap(Sub(app, classes)
                      Dim events = MakeStaleEvents(classes)
                      StartEditing(app)
                      BatchSync(app.CommandBars)

                      app.CommandBars.Find(New UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsCmdSyncQAQC"}, False, False).Execute()
                      Application.DoEvents()
                      Dim f = Application.OpenForms.OfType(Of frmQAQC)().Single()
                      Assert.Same(f, ModuleValue("Dialog_QAQC"))
                      Assert.True(mdlShared.SyncQCIsOn)
                      Dim layers = f.Controls.Find("cboLayer", True).OfType(Of ComboBox)().Single()
                      Assert.Equal({"HEMPOINT", "HEMLINE", "HEMAREA"}, layers.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray())
                      ' The synchronized point is listed with its scores, the up-to-date one is not.
                      Dim grid = f.Controls.Find("dgvEvents", True).OfType(Of DataGridView)().Single()
                      Assert.Equal(1, grid.Rows.Count)
                      Assert.Equal(events(0).OID, CInt(grid.Rows(0).Cells("OBJECTID").Value))
                      Assert.Equal("Matched", CStr(grid.Rows(0).Cells("SYNCSTATUS").Value))
                      Assert.True(CDbl(grid.Rows(0).Cells("SYNCSCORE1").Value) > 0)

                      ' Selecting the row outlines the event and zooms to it; Update Event takes the sketch tool, whose
                      ' click places the point anew and marks it approved in the event and the grid.
                      Using answers As New ModalAnswers()
                          grid.Rows(0).Selected = True
                          Application.DoEvents()
                          Assert.Contains(app.Map.Elements, Function(el) CType(el, IElementProperties).Name = "NHD_SYNC_EVENT")
                          Assert.True(CType(Again(events(0)).ShapeCopy, IRelationalOperator).Within(app.Map.Extent))
                          ModalAnswers.FindButton(f, "Update Event").PerformClick()
                          Assert.Equal("Update Point Event", CStr(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single().SelectedItem))
                          Click(app, -89.5055, 45.0062)
                          Assert.Empty(answers.Shown)
                      End Using
                      Assert.Equal(1, CInt(Value(Again(events(0)), "SYNCAPPROVED")))
                      Assert.Equal(1, CInt(grid.Rows(0).Cells("SYNCAPPROVED").Value))
                      Assert.True(CType(CType(Again(events(0)).ShapeCopy, IPoint), IProximityOperator).ReturnDistance(New Point With {.X = -89.5055, .Y = 45.0062}) < 0.0003)
                      ' Refresh drops approved events; the line layer lists its event, and Approve approves it.
                      ModalAnswers.FindButton(f, "Refresh").PerformClick()
                      Assert.Equal(0, grid.Rows.Count)
                      layers.SelectedIndex = 1
                      Assert.Equal(events(1).OID, CInt(grid.Rows(0).Cells("OBJECTID").Value))
                      Using answers As New ModalAnswers()
                          grid.Rows(0).Selected = True
                          ModalAnswers.FindButton(f, "Approve").PerformClick()
                          Assert.Empty(answers.Shown)
                      End Using
                      Assert.Equal(1, CInt(Value(Again(events(1)), "SYNCAPPROVED")))
                      Assert.Equal(1, CInt(grid.Rows(0).Cells("SYNCAPPROVED").Value))

                      ' Update Event on the line (single-route: written anew, the original deleted) by a click and a
                      ' Shift+click on flowline 6: the original's row leaves the list, the new event's takes its place.
                      Using answers As New ModalAnswers()
                          ModalAnswers.FindButton(f, "Update Event").PerformClick()
                          Assert.Equal("Update Line Event", CStr(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single().SelectedItem))
                          Click(app, -89.5056, 45.0062)
                          Click(app, -89.5024, 45.0042, 1)
                          Assert.Empty(answers.Shown)
                      End Using
                      Dim updated = Rows(classes("HEMLINE")).Single()
                      Assert.NotEqual(events(1).OID, updated.OID)
                      Assert.Equal({updated.OID}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("OBJECTID").Value)).ToArray())
                      Assert.Equal(1, CInt(grid.Rows(0).Cells("SYNCAPPROVED").Value))
                      Using answers As New ModalAnswers()
                          grid.Rows(0).Selected = True
                          Application.DoEvents()
                          Assert.Empty(answers.Shown)
                      End Using

                      ' Update Event on the area by a polygon drawn inside Loon Lake on the area class: the original's
                      ' row leaves the list, the new event's takes its place.
                      layers.SelectedIndex = 2
                      Dim original = CInt(grid.Rows(0).Cells("OBJECTID").Value)
                      Using answers As New ModalAnswers()
                          grid.Rows(0).Selected = True
                          ModalAnswers.FindButton(f, "Update Event").PerformClick()
                          ChooseTarget(app, "HEMAREA")
                          Sketch(app, -89.524, 45.019, -89.52, 45.019, -89.52, 45.022, -89.524, 45.022)
                          Assert.Empty(answers.Shown)
                      End Using
                      Dim area = Rows(classes("HEMAREA")).Single()
                      Assert.NotEqual(original, area.OID)
                      Assert.Equal({area.OID}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("OBJECTID").Value)).ToArray())

                      f.Close()
                      Assert.Null(ModuleValue("Dialog_QAQC"))
                      Assert.False(mdlShared.SyncQCIsOn)
                  End Sub)
    End Sub

    ' ---- import QC review ----

    <Fact>
    Public Sub TheImportQCDialogListsTheImportedEventsWithTheirQCValuesForApproval()
        RunArcMap(Sub(app, classes)
                      ' Two imported points as Import to Events leaves them, and one event made by hand.
                      Dim points = classes("HEMPOINT")
                      For Each spec In {"HEMIMPSUCC:SmallInteger", "HEMIMPAPPROVED:SmallInteger", "HEMCAC:SmallInteger", "HEMDIST1:Double", "HEMLINKFIELD:String"}
                          points.AddField(mdlShared.MakeField(spec.Split(":"c)(0), CType([Enum].Parse(GetType(esriFieldType), "esriFieldType" & spec.Split(":"c)(1)), esriFieldType), True, 100))
                      Next
                      Dim imported1 = AddEvent(points, "POINT (-89.506 45.0065)", REACH6, REACH6_DATE, "Measure", 82.0, "EventType", 2, "HEMIMPSUCC", 1, "HEMIMPAPPROVED", 0, "HEMCAC", 1, "HEMDIST1", 0.00012, "HEMLINKFIELD", "SRC-1")
                      Dim imported2 = AddEvent(points, "POINT (-89.531 45.0258)", "07070003000101", LOON_DATE, "Measure", 56.0, "EventType", 2, "HEMIMPSUCC", 1, "HEMIMPAPPROVED", 0, "HEMCAC", 2, "HEMDIST1", 0.0003, "HEMLINKFIELD", "SRC-2")
                      AddEvent(points, "POINT (-89.5 45.003)", REACH6, REACH6_DATE, "Measure", 34.5, "EventType", 2)
                      StartEditing(app)

                      app.CommandBars.Find(New UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsImportToEventsQC"}, False, False).Execute()
                      Application.DoEvents()
                      Dim f = Application.OpenForms.OfType(Of frmImportToEventsQC)().Single()
                      Assert.Same(f, ModuleValue("Dialog_ImportToEventsQC"))
                      Dim grid = f.Controls.Find("dgvEvents", True).OfType(Of DataGridView)().Single()
                      Assert.Equal({"SRC-1", "SRC-2"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("HEMLINKFIELD").Value)).OrderBy(Function(s) s).ToArray())
                      Assert.Equal(2, grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("HEMLINKFIELD").Value) = "SRC-2").Cells("HEMCAC").Value)

                      Using answers As New ModalAnswers()
                          For Each r As DataGridViewRow In grid.Rows
                              r.Selected = True
                          Next
                          ModalAnswers.FindButton(f, "Approve").PerformClick()
                          Assert.Empty(answers.Shown)
                      End Using
                      Assert.Equal(1, CInt(Value(Again(imported1), "HEMIMPAPPROVED")))
                      Assert.Equal(1, CInt(Value(Again(imported2), "HEMIMPAPPROVED")))
                      f.Close()
                      Assert.Null(ModuleValue("Dialog_ImportToEventsQC"))
                  End Sub)
    End Sub

End Class
