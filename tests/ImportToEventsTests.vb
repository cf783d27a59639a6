Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Import to Events: Edit Tools item 8 opens frmImportToEvents, whose Import places the features of a source
''' layer as events of a target class without prompts and writes their import QC fields. On a copy of the sample
''' workspace (stubs/data) with the source classes SrcPoints, SrcLines and SrcAreas made by the test and the event classes
''' HEMPOINT, HEMLINE and HEMAREA made by GenerateHemLayers, in an ArcMap stand-in with an edit session. Sample network near the sources
''' (flowline OID: reach, M from 100 upstream to 0 downstream): 3: ...103 ends (-89.512 45.0105 M33.044) (-89.508 45.008
''' M0); 6: ...105 runs (-89.508 45.008 M100) (-89.504 45.005 M65.451) (-89.5 45.003 M34.549) (-89.496 45 M0).
''' </summary>
Public Class ImportToEventsTests

    ' On flowline 3, halfway along its last segment (M 16.522).
    Private Shared ReadOnly PS As Double() = {-89.51, 45.00925}
    ' On flowline 6, halfway along its middle segment (M 50).
    Private Shared ReadOnly PE As Double() = {-89.502, 45.004}

    ' ---- the workspace and the host ----

    Private Shared Function SourceClass(ByVal fw As IFeatureWorkspace, ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference) As IFeatureClass
        ' Builds the schema for a source class: an OID, a Shape field typed by shapeType, and a
        ' 20-character SiteName that the third test can choose as the link field.
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(NewField("OBJECTID", esriFieldType.esriFieldTypeOID))
        Dim def As New GeometryDef
        CType(def, IGeometryDefEdit).GeometryType_2 = shapeType
        ' The spatial reference comes from NHDFlowline, so source coordinates are in the same
        ' units as the network and the import tolerance.
        CType(def, IGeometryDefEdit).SpatialReference_2 = sr
        Dim shape = NewField("Shape", esriFieldType.esriFieldTypeGeometry)
        shape.GeometryDef_2 = def
        fields.AddField(shape)
        Dim site = NewField("SiteName", esriFieldType.esriFieldTypeString)
        site.Length = 20
        fields.AddField(site)
        ' The class is created at the workspace root with no class IDs as a simple feature class
        ' whose shape field is "Shape"; the HEM classes, by contrast, go into the flowlines'
        ' feature dataset.
        Return fw.CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    ''' <summary>
    ''' Stores one feature from WKT; the tests expect OIDs 1, 2, … in the order of creation, which
    ''' is what HEMLINKFIELD and the "From OID" report lines are checked against.
    ''' </summary>
    Private Shared Sub AddFeature(ByVal fc As IFeatureClass, ByVal wkt As String, ByVal siteName As String)
        Dim f = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        f.Value(f.Fields.FindField("SiteName")) = siteName
        f.Store()
    End Sub

    ''' <summary>
    ''' Turns x,y pairs into WKT; for example Wkt(PS) gives "POINT (-89.51 45.00925)", and four or
    ''' more values give a LINESTRING.
    ''' </summary>
    Private Shared Function Wkt(ByVal ParamArray xy As Double()) As String
        Dim pts As New List(Of String)
        For i As Integer = 0 To xy.Length - 1 Step 2
            ' InvariantCulture keeps the decimal point a period whatever the machine's locale, so
            ' FromWkt can parse the text.
            pts.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1}", xy(i), xy(i + 1)))
        Next
        Return If(pts.Count = 1, "POINT (" & pts(0) & ")", "LINESTRING (" & String.Join(", ", pts) & ")")
    End Function

    ''' <summary>The host on a sample copy with these source features and the event classes HEMPOINT, HEMLINE and HEMAREA,
    ''' editing.</summary>
    Private Shared Function StartHost(ByVal points As String(), ByVal lines As String(), ByVal areas As String()) As ArcMapApplication
        Dim app As New ArcMapApplication()
        ' Each host works on its own copy, so events written by one test never reach another.
        Dim ws = app.OpenWorkspace(SampleCopy("importtoevents_"))
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        Dim fw = CType(ws, IFeatureWorkspace)
        Dim flowlines = fw.OpenFeatureClass("NHDFlowline")
        ' This one spatial reference is shared by the HEM classes and by all three source classes.
        Dim sr = CType(flowlines, IGeoDataset).SpatialReference
        ' GenerateHemLayers runs with no prepared answers; the event class name and its kind come
        ' from splitting each "NAME:KIND" entry.
        Using New ModalAnswers()
            For Each e In {"HEMPOINT:POINT", "HEMLINE:LINE", "HEMAREA:AREA"}
                Dim fc = mdlSharedNew.GenerateHemLayers(app, ws, e.Split(":"c)(0), e.Split(":"c)(1), False, False, sr, flowlines.FeatureDataset)
                app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc})
            Next
        End Using
        Dim srcPoints = SourceClass(fw, "SrcPoints", esriGeometryType.esriGeometryPoint, sr)
        For i As Integer = 0 To points.Length - 1
            AddFeature(srcPoints, points(i), "P" & (i + 1))
        Next
        Dim srcLines = SourceClass(fw, "SrcLines", esriGeometryType.esriGeometryPolyline, sr)
        For i As Integer = 0 To lines.Length - 1
            AddFeature(srcLines, lines(i), "L" & (i + 1))
        Next
        Dim srcAreas = SourceClass(fw, "SrcAreas", esriGeometryType.esriGeometryPolygon, sr)
        For i As Integer = 0 To areas.Length - 1
            AddFeature(srcAreas, areas(i), "A" & (i + 1))
        Next
        ' The layers get explicit names because Import picks its combo entries by their ToString
        ' text, such as "SrcPoints".
        app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = srcAreas, .Name = "SrcAreas"})
        app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = srcPoints, .Name = "SrcPoints"})
        app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = srcLines, .Name = "SrcLines"})
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        ' The host is shown and messages are pumped before editing starts, so Run can find the
        ' toolbar items.
        app.Show()
        Application.DoEvents()
        Using New ModalAnswers()
            app.Editor.StartEditing()
        End Using
        Return app
    End Function

    ''' <summary>
    ''' Opens the form from its menu item and passes it to the test. The Finally block closes the
    ''' form and the host even when an assertion fails.
    ''' </summary>
    Private Shared Sub Run(ByVal points As String(), ByVal lines As String(), ByVal areas As String(), ByVal test As Action(Of ArcMapApplication, frmImportToEvents))
        Dim app = StartHost(points, lines, areas)
        Dim form As frmImportToEvents = Nothing
        Try
            app.Map.ZoomToFullExtent()
            ' Edit Tools, item 8.
            Dim editTools = app.Toolbars.SelectMany(Function(t) t.Items.OfType(Of ToolStripDropDownItem)()).Single(Function(i) i.Text = "Edit Tools")
            ' ElementAt is zero-based and counts only items whose Tag is a CommandItem, so other
            ' entries in the drop-down do not shift the index.
            Dim item = editTools.DropDownItems.Cast(Of ToolStripItem)().Where(Function(v) TypeOf v.Tag Is CommandItem).ElementAt(8)
            Assert.Equal("Import to Events", item.Text.Trim())
            ' The forms open before the click are recorded so that Except leaves only the form the
            ' click opened; Single fails if it opened none or more than one.
            Dim before = Application.OpenForms.OfType(Of frmImportToEvents)().ToList()
            item.PerformClick()
            Application.DoEvents()
            form = Application.OpenForms.OfType(Of frmImportToEvents)().Except(before).Single()
            test(app, form)
        Finally
            If form IsNot Nothing Then form.Close() : form.Dispose()
            Using New ModalAnswers()
                ' Editing is stopped with False passed, inside a ModalAnswers scope just like
                ' StartEditing.
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    ''' <summary>Chooses source and target and clicks Import; the modal windows seen (the link field dialog first).</summary>
    Private Shared Function Import(ByVal form As frmImportToEvents, ByVal source As String, ByVal target As String, ParamArray answers As Action(Of Form)()) As List(Of String)
        Dim cboSource = CType(form.Controls("cboSource"), ComboBox)
        ' Single throws if no entry, or more than one, has exactly this text.
        cboSource.SelectedItem = cboSource.Items.Cast(Of Object)().Single(Function(o) o.ToString() = source)
        Dim cboTarget = CType(form.Controls("cboTarget"), ComboBox)
        cboTarget.SelectedItem = cboTarget.Items.Cast(Of Object)().Single(Function(o) o.ToString() = target)
        ' The same tolerance, 0.001, applies to every import. The far features in the second test
        ' lie well beyond it, while the offsets of 0.0002 and 0.0006 in the third test fall inside
        ' it.
        form.Controls("txtTolerance").Text = "0.001"
        ' The answers are handed to ModalAnswers for the dialogs raised by the click, the
        ' link-field dialog first; Shown is read before the scope is disposed.
        Using modal As New ModalAnswers(answers)
            ModalAnswers.FindButton(form, "Import").PerformClick()
            Application.DoEvents()
            Return modal.Shown
        End Using
    End Function

    ''' <summary>An answer for frmLinkFields: link these fields.</summary>
    Private Shared Function Link(ByVal fromField As String, ByVal toField As String) As Action(Of Form)
        ' Picks both field combos on the dialog by name.
        Return Sub(f)
                   Dim combos = f.Controls.OfType(Of ComboBox)().ToList()
                   combos.Single(Function(c) c.Name = "cboFromField").SelectedItem = fromField
                   combos.Single(Function(c) c.Name = "cboToField").SelectedItem = toField
                   ' The Link click is posted with BeginInvoke, so it runs after this callback
                   ' returns, once the dialog's own message loop picks it up.
                   f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, "Link").PerformClick()))
               End Sub
    End Function

    Private Shared Function Span(ByVal f As IFeature) As String
        ' For example "07070003000103 0.00-16.52"; the tests use this string both as a sort key
        ' and as the value they compare.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.00}-{2:0.00}", Value(f, "ReachCode"), Value(f, "FMeasure"), Value(f, "TMeasure"))
    End Function

    Private Shared Function Dist(ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double) As Double
        ' A plain Euclidean distance on the raw coordinates, used to predict the expected length
        ' percentages.
        Return Math.Sqrt((ax - bx) ^ 2 + (ay - by) ^ 2)
    End Function

    ' ---- the job ----

    <Fact>
    Public Sub PointsAndLinesOfTwoLayersBecomeEventsWithTheirImportQCFields()
        ' The line runs from PS through flowline 3's downstream end (-89.508 45.008), which is
        ' where flowline 6 starts, and on to PE. One source line therefore becomes two events.
        Run({Wkt(PS), Wkt(PE)}, {Wkt(PS(0), PS(1), -89.508, 45.008, -89.504, 45.005, PE(0), PE(1))}, {},
            Sub(app, form)
                Dim shown = Import(form, "SrcPoints", "HEMPOINT")
                ' Only the link-field dialog appears; with no answer given, no link field is
                ' chosen.
                Assert.Equal({"HEM: Link Fields | "}, shown.ToArray())
                ' Sorting by HEMLINKFIELD lines up index i with source OID i+1: the point at PS
                ' first, then the one at PE.
                Dim points = Rows(ClassOf(app, "HEMPOINT")).OrderBy(Function(f) CStr(Value(f, "HEMLINKFIELD"))).ToList()
                Assert.Equal({"07070003000103 16.52", "07070003000105 50.00"},
                             points.Select(Function(f) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:0.00}", Value(f, "ReachCode"), Value(f, "Measure"))).ToArray())
                For i As Integer = 0 To 1
                    Dim p = points(i)
                    ' No link chosen: the source's OID ties the event to it.
                    Assert.Equal(CStr(i + 1), CStr(Value(p, "HEMLINKFIELD")))
                    Assert.Equal(1, CInt(Value(p, "HEMIMPSUCC")))
                    Assert.Equal(0, CInt(Value(p, "HEMIMPAPPROVED")))
                    Assert.Equal(1, CInt(Value(p, "HEMCAC")))
                    Assert.Equal(0, CDbl(Value(p, "HEMDIST1")), 6)
                    Assert.Equal(0, CDbl(Value(p, "HEMMAXDIST")), 6)
                    ' Points get a HEMDIST1 but leave HEMDIST2 null, whereas line events fill
                    ' both.
                    Assert.True(IsDBNull(Value(p, "HEMDIST2")))
                    Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(p, "Permanent_Identifier")))
                Next
                Assert.Contains("Successfully imported: 2 (2 event(s))", form.Controls("txtResults").Text)

                shown = Import(form, "SrcLines", "HEMLINE")
                Assert.Equal({"HEM: Link Fields | "}, shown.ToArray())
                ' Both events come from the single source line, so HEMLINKFIELD cannot order them;
                ' Span is used instead.
                Dim lines = Rows(ClassOf(app, "HEMLINE")).OrderBy(Function(f) Span(f)).ToList()
                ' Flowline 3 from the start down to its end, flowline 6 from its start down to the end.
                Assert.Equal({"07070003000103 0.00-16.52", "07070003000105 50.00-100.00"}, lines.Select(Function(f) Span(f)).ToArray())
                For Each l In lines
                    Assert.Equal("1", CStr(Value(l, "HEMLINKFIELD")))
                    Assert.Equal(1, CInt(Value(l, "HEMIMPSUCC")))
                    Assert.Equal(0, CDbl(Value(l, "HEMDIST1")), 6)
                    Assert.Equal(0, CDbl(Value(l, "HEMDIST2")), 6)
                    ' The length change is zero because each source vertex is either a flowline
                    ' vertex or a point lying on a flowline.
                    Assert.Equal(0, CDbl(Value(l, "HEMLENGTHPERCCHANGE")), 3)
                    Assert.False(IsDBNull(Value(l, "ReachSMDate")))
                Next
                Assert.Contains("Successfully imported: 1 (2 event(s))", form.Controls("txtResults").Text)
                ' After both imports, neither module flag is left True.
                Assert.False(mdlShared.ImportQCIsOn)
                Assert.False(mdlShared.BatchDownOn)
            End Sub)
    End Sub

    ' ---- rules ----

    <Fact>
    Public Sub AFeatureThatCannotBePlacedMakesNoEventAndIsReportedWhileTheOthersAreImported()
        ' Point 1 and line 2's end are far from any flowline.
        Run({Wkt(-89.45, 44.95), Wkt(PE)}, {Wkt(PS(0), PS(1), -89.508, 45.008, -89.504, 45.005, PE(0), PE(1)), Wkt(PE(0), PE(1), -89.47, 44.96)}, {},
            Sub(app, form)
                ' Point 1 lies about 0.07 from PE in each coordinate, far beyond the tolerance.
                ' Only point 2 produces an event.
                Dim shown = Import(form, "SrcPoints", "HEMPOINT")
                Assert.Equal({"HEM: Link Fields | "}, shown.ToArray())
                Assert.Equal({"2"}, Rows(ClassOf(app, "HEMPOINT")).Select(Function(f) CStr(Value(f, "HEMLINKFIELD"))).ToArray())
                Dim report = form.Controls("txtResults").Text
                Assert.Contains("Successfully imported: 1 (1 event(s))", report)
                Assert.Contains("Failed to import: 1", report)
                Assert.Contains("From OID: 1  No flowline within the tolerance", report)

                shown = Import(form, "SrcLines", "HEMLINE")
                Assert.Equal({"HEM: Link Fields | "}, shown.ToArray())
                Assert.Equal({"1", "1"}, Rows(ClassOf(app, "HEMLINE")).Select(Function(f) CStr(Value(f, "HEMLINKFIELD"))).ToArray())
                Assert.Contains("From OID: 2  No flowline location at its end", form.Controls("txtResults").Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The expected QC values are derived geometrically from offsets chosen here, instead of being
    ''' typed in as constants.
    ''' </summary>
    <Fact>
    Public Sub QCValuesMeasureHowTheEventsDifferFromTheSourceAndTheLinkFieldCarriesTheSourceValue()
        ' The point lies d off flowline 6's middle segment (direction (2, -1)); the line follows the path but bulges 3d
        ' off flowline 6's first segment (direction (4, -3)) at its midpoint.
        Const d As Double = 0.0002
        ' (1, 2)/√5 is a unit vector perpendicular to (2, -1), so q sits exactly d from PE, square
        ' to the segment.
        Dim q = {PE(0) + d / Math.Sqrt(5), PE(1) + 2 * d / Math.Sqrt(5)}
        ' (-89.506, 45.0065) is the midpoint of the segment from (-89.508 45.008) to (-89.504
        ' 45.005). (0.6, 0.8) is perpendicular to (4, -3), so v lies 3d, or 0.0006, off the
        ' flowline.
        Dim v = {-89.506 + 0.6 * 3 * d, 45.0065 + 0.8 * 3 * d}
        ' The area covers Mud Pond (reach 07070003004502) and land around it: its event is the pond.
        Dim pond = {-89.506, 45.023, -89.5035, 45.024, -89.5015, 45.0228, -89.502, 45.0208, -89.5045, 45.0202, -89.5062, 45.0212}
        Run({Wkt(q)}, {Wkt(PS(0), PS(1), -89.508, 45.008, v(0), v(1), -89.504, 45.005, PE(0), PE(1))},
            {"POLYGON ((-89.507 45.02, -89.501 45.02, -89.501 45.0245, -89.507 45.0245, -89.507 45.02))"},
            Sub(app, form)
                Import(form, "SrcLines", "HEMLINE")
                Dim lines = Rows(ClassOf(app, "HEMLINE"))
                Assert.Equal(2, lines.Count)
                ' The detour through v turns a 0.005 segment into two legs of about 0.002571 each,
                ' making the source roughly 0.000142 longer; the expected percentage is therefore
                ' negative.
                Dim eventLength = Dist(PS(0), PS(1), -89.508, 45.008) + Dist(-89.508, 45.008, -89.504, 45.005) + Dist(-89.504, 45.005, PE(0), PE(1))
                Dim sourceLength = Dist(PS(0), PS(1), -89.508, 45.008) + Dist(-89.508, 45.008, v(0), v(1)) + Dist(v(0), v(1), -89.504, 45.005) + Dist(-89.504, 45.005, PE(0), PE(1))
                For Each l In lines
                    ' Both events from the line carry the same maximum distance, 3d, even though
                    ' only flowline 6 is bulged.
                    Assert.Equal(3 * d, CDbl(Value(l, "HEMMAXDIST")), 6)
                    Assert.Equal((eventLength - sourceLength) / sourceLength * 100, CDbl(Value(l, "HEMLENGTHPERCCHANGE")), 3)
                    Assert.Equal(1, CInt(Value(l, "HEMCAC")))
                Next

                Import(form, "SrcAreas", "HEMAREA")
                Dim area = Rows(ClassOf(app, "HEMAREA")).Single()
                Assert.Equal("07070003004502", CStr(Value(area, "ReachCode")))
                Dim pondArea As Double = 0
                ' A shoelace sum over the pond ring; j wraps to 0 at the last vertex to close the
                ' ring.
                For i As Integer = 0 To pond.Length - 1 Step 2
                    Dim j = (i + 2) Mod pond.Length
                    pondArea += (pond(i) * pond(j + 1) - pond(j) * pond(i + 1)) / 2
                Next
                ' The source rectangle is 0.006 wide and 0.0045 tall. The sign of the shoelace sum
                ' depends on ring orientation, so Math.Abs is applied to it.
                Dim sourceArea = 0.006 * 0.0045
                Assert.Equal((Math.Abs(pondArea) - sourceArea) / sourceArea * 100, CDbl(Value(area, "HEMAREAPERCCHANGE")), 3)
                Assert.Equal(1, CInt(Value(area, "HEMCAC")))

                ' This time the SiteName value is linked into SOURCE_FEATUREID, so the event
                ' carries "P1" instead of an OID.
                Import(form, "SrcPoints", "HEMPOINT", Link("SiteName", "SOURCE_FEATUREID"))
                ' Edits are saved before the event row is read back.
                app.Editor.SaveEdits()
                Dim p = Rows(ClassOf(app, "HEMPOINT")).Single()
                Assert.Equal("P1", CStr(Value(p, "SOURCE_FEATUREID")))
                Assert.Equal("P1", CStr(Value(p, "HEMLINKFIELD")))
                Assert.Equal(d, CDbl(Value(p, "HEMDIST1")), 6)
                Assert.Equal(d, CDbl(Value(p, "HEMMAXDIST")), 6)
            End Sub)
    End Sub

End Class
