Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The imports and source feature IDs on a copy of the sample workspace (stubs/data) with HEM event classes made by
''' GenerateHemLayers and source layers the test makes, in an ArcMap stand-in with an edit session: Import Selected
''' Flowlines (Edit Tools), Import Lines, Points and Areas (reached through the Customize menu) and
''' Toggle SourceFeatureID (Edit Tools). Modal windows are answered by ModalAnswers; the import report
''' (frmTextReport) is read from its text box.
''' Sample flowlines (OID: reach, M 100 upstream to 0 downstream): 4 and 5 form reach ...104 (they meet at M 58.818),
''' 6 is ...105 from (-89.508 45.008) to (-89.496 45), 8 is ...107; the waterbody Loon Lake is reach ...4501.
''' </summary>
Public Class ImportTests

    Private Const REACH4 As String = "07070003000104"
    Private Const REACH6 As String = "07070003000105"
    Private Const LOON As String = "07070003004501"
    ''' <summary>
    ''' Each prog ID is this prefix plus a class name. The prefix is used to find commands on the
    ''' command bars, to add the toolbar and to match the tooltips of the Customize items.
    ''' </summary>
    Private Const NS As String = "VELVATEC.EVVALIN.DORDEZO."

    ' ---- the workspace and the host ----

    ''' <summary>A source feature class in the workspace; extra fields "Name:S", "Name:D" or "Name:I".</summary>
    Private Shared Function SourceClass(ByVal ws As IWorkspace, ByVal name As String, ByVal shapeType As esriGeometryType, ParamArray extra As String()) As IFeatureClass
        Dim fw = CType(ws, IFeatureWorkspace)
        ' The new class takes NHDFlowline's spatial reference, so source shapes and routes share
        ' one coordinate system.
        Dim sr = CType(fw.OpenFeatureClass("NHDFlowline"), IGeoDataset).SpatialReference
        Dim fields As IFieldsEdit = New Fields()
        Dim oid As IFieldEdit = New Field() With {.Name_2 = "OBJECTID", .Type_2 = esriFieldType.esriFieldTypeOID}
        fields.AddField(oid)
        Dim def As New GeometryDef
        CType(def, IGeometryDefEdit).GeometryType_2 = shapeType
        CType(def, IGeometryDefEdit).SpatialReference_2 = sr
        Dim shape As IFieldEdit = New Field() With {.Name_2 = "Shape", .Type_2 = esriFieldType.esriFieldTypeGeometry}
        shape.GeometryDef_2 = def
        fields.AddField(shape)
        For Each e In extra
            ' Each extra spec is "Name:Code". S makes a text field of length 40, D makes a double,
            ' and any other code makes an integer, so "BedNo:I" gives an integer field.
            Dim parts = e.Split(":"c)
            Dim f As IFieldEdit = New Field()
            f.Name_2 = parts(0)
            f.Type_2 = If(parts(1) = "S", esriFieldType.esriFieldTypeString, If(parts(1) = "D", esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeInteger))
            If parts(1) = "S" Then f.Length = 40
            fields.AddField(f)
        Next
        ' The class is created at the workspace root, outside any feature dataset.
        Return fw.CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    Private Shared Function AddFeature(ByVal fc As IFeatureClass, ByVal wkt As String, ParamArray values As Object()) As IFeature
        Dim f = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        ' WKT carries no spatial reference, so the class's own reference is set on the shape.
        f.Shape.SpatialReference = CType(fc, IGeoDataset).SpatialReference
        ' values is read as name, value pairs: index i holds a field name and index i + 1 holds
        ' its value.
        For i As Integer = 0 To values.Length - 1 Step 2
            f.Value(f.Fields.FindField(CStr(values(i)))) = values(i + 1)
        Next
        f.Store()
        Return f
    End Function

    ''' <summary>The host on a sample copy with the event classes HEMLINE, HEMLINEM (multi-route), HEMPOINT and HEMAREA
    ''' and the source classes that prepare makes (added as layers), editing.</summary>
    Private Shared Sub Run(ByVal prepare As Action(Of IWorkspace), ByVal test As Action(Of ArcMapApplication), ParamArray startAnswers As Action(Of Form)())
        ' Every test run works in its own copy, so the changes it makes never reach other tests.
        Dim folder As String = SampleCopy("import_")
        Dim app As New ArcMapApplication()
        Try
            Dim ws = app.OpenWorkspace(folder)
            ' prepare runs before the add-in loads and before the event classes are made, so
            ' changes it makes to the data are already in place for them.
            If prepare IsNot Nothing Then prepare(ws)
            app.LoadAddIn(GetType(clsEditEvents).Assembly)
            Dim flowlines = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline")
            Using New ModalAnswers()
                For Each e In {"HEMLINE:LINE", "HEMLINEM:LINE", "HEMPOINT:POINT", "HEMAREA:AREA"}
                    ' Each entry is "class:type". Only the HEMLINEM entry is made multi-route, and
                    ' all four classes go into the flowlines' feature dataset with their spatial
                    ' reference.
                    Dim fc = mdlSharedNew.GenerateHemLayers(app, ws, e.Split(":"c)(0), e.Split(":"c)(1), e.StartsWith("HEMLINEM"), False, CType(flowlines, IGeoDataset).SpatialReference, flowlines.FeatureDataset)
                    Assert.NotNull(fc)
                    ' Each new event class is added to the map as a layer.
                    app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc})
                Next
            End Using
            ' The toolbar is added and the window shown only after the add-in and the layers are
            ' in place.
            app.AddToolbar(NS & "clsToolbarHEM")
            app.Show()
            Application.DoEvents()
            ' Module-level settings outlive a test in this process, so QC is switched off and any
            ' earlier source feature ID is cleared before editing starts.
            mdlShared.ImportQCIsOn = False
            mdlShared.SrcFeatID = ""
            ' startAnswers answer the windows that StartEditing raises, such as the source ID
            ' setup when capture starts on its own.
            Using New ModalAnswers(startAnswers)
                app.Editor.StartEditing()
            End Using
            ' The test body runs with the edit session open, and the session is closed below even
            ' if the body fails.
            test(app)
        Finally
            ' Editing stops without saving and the host closes, even after a failed assertion. Any
            ' windows raised on the way are handled inside an answer scope.
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    Private Shared Function Layer(ByVal app As ArcMapApplication, ByVal name As String) As ESRI.ArcGIS.Carto.FeatureLayer
        ' Fails unless exactly one feature layer has the given name.
        Return app.Map.LayerList.OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)().Single(Function(l) l.Name = name)
    End Function

    Private Shared Sub AddLayer(ByVal app As ArcMapApplication, ByVal name As String)
        ' Opens the class through the editor's edit workspace, the copy Run opened, so the new
        ' layer shows the data the imports read.
        Dim fc = CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass(name)
        app.Map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc})
    End Sub

    ''' <summary>Selects features of a layer by a where clause and makes the layer the TOC's selected one.</summary>
    Private Shared Sub SelectIn(ByVal app As ArcMapApplication, ByVal name As String, ByVal where As String)
        Dim l = Layer(app, name)
        ' The new selection replaces any earlier one before the layer is made the selected item.
        l.SelectFeatures(New QueryFilter With {.WhereClause = where}, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
        app.MxDocument.SelectedItem = l
    End Sub

    Private Shared Sub Choose(ByVal task As String, ByVal target As String)
        ' Sets the edit task first and then the target event class, each through the only combo
        ' box on its control.
        TestData.Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), task)
        TestData.Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), target)
    End Sub

    ''' <summary>Clicks a command of the Customize menu, as a user reaches the imports that sit on no toolbar.</summary>
    Private Shared Sub ClickCustomize(ByVal app As ArcMapApplication, ByVal progId As String)
        Dim menu = app.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(m) m.Text = "Customize")
        ' The drop-down is opened before its items are searched, as a user would see them. Each
        ' item is known by the full prog ID in its tooltip.
        menu.ShowDropDown()
        Dim item = menu.DropDownItems.OfType(Of ToolStripItem)().Single(Function(i) i.ToolTipText = NS & progId)
        ' The import must be enabled in the current edit state before it is clicked.
        Assert.True(item.Enabled)
        item.PerformClick()
        ' Hiding the drop-down afterwards leaves the menu closed for the next step.
        menu.HideDropDown()
    End Sub

    ''' <summary>An answer that reads the report's text into report and closes it.</summary>
    Private Shared Function ReadReport(ByVal report As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   ' Each entry is "window title | report text", read from the report's single
                   ' rich text box.
                   report.Add(f.Text & " | " & FindAll(Of RichTextBox)(f).Single().Text)
                   ModalAnswers.FindButton(f, "Close").PerformClick()
               End Sub
    End Function

    Private Shared Function FindAll(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim result As New List(Of T)
        ' The search is depth first: each control is added before the controls nested in it, so
        ' fields inside panels and group boxes are found too.
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then result.Add(CType(c, T))
            result.AddRange(FindAll(Of T)(c))
        Next
        Return result
    End Function

    ''' <summary>An answer for frmLinkFields: choose the two fields and Link (Nothing: No Link).</summary>
    Private Shared Function Link(ByVal fromField As String, ByVal toField As String) As Action(Of Form)
        Return Sub(f)
                   Assert.Equal("HEM: Link Fields", f.Text)
                   ' With no from field, the dialog is left through No Link and nothing is chosen.
                   If fromField Is Nothing Then ModalAnswers.FindButton(f, "No Link").PerformClick() : Return
                   Dim cbos = FindAll(Of ComboBox)(f)
                   For Each pair In {Tuple.Create("cboFromField", fromField), Tuple.Create("cboToField", toField)}
                       Dim cbo = cbos.Single(Function(c) c.Name = pair.Item1)
                       ' Names are matched regardless of case, because the listed names need not
                       ' use the case the test passes. Single fails if the field is not in the
                       ' list.
                       cbo.SelectedItem = cbo.Items.Cast(Of Object)().Single(Function(o) String.Equals(CStr(o), pair.Item2, StringComparison.OrdinalIgnoreCase))
                   Next
                   ModalAnswers.FindButton(f, "Link").PerformClick()
               End Sub
    End Function

    ''' <summary>An answer for frmGetSrcFeatIDTab: the source kind ("Text file", "dBASE table" or "No file"), the file
    ''' and the dBASE field, then OK.</summary>
    Private Shared Function SrcSetup(ByVal kind As String, Optional ByVal file As String = Nothing, Optional ByVal field As String = Nothing) As Action(Of Form)
        Return Sub(f)
                   Assert.Equal("HEM: Source_FeatureID Source", f.Text)
                   ' The source kind is chosen by the start of the radio button's text. The dialog
                   ' is expected to have one text box and one combo box.
                   FindAll(Of RadioButton)(f).Single(Function(r) r.Text.StartsWith(kind)).Checked = True
                   If file IsNot Nothing Then FindAll(Of TextBox)(f).Single().Text = file
                   If field IsNot Nothing Then FindAll(Of ComboBox)(f).Single().SelectedItem = field
                   ModalAnswers.FindButton(f, "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>An answer for frmSrcFeatID: notes the IDs listed, picks id from the list (or types it) and clicks OK.</summary>
    Private Shared Function PickId(ByVal id As String, ByVal listed As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   Assert.Equal("Select Feature ID", f.Text)
                   Dim cbo = FindAll(Of ComboBox)(f).Single()
                   ' The offered IDs are copied before any choice is made, so tests can check the
                   ' whole list in order.
                   listed.AddRange(cbo.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
                   ' An ID that is not in the list, as with the No file source, is typed into the
                   ' box instead.
                   If cbo.Items.Contains(id) Then cbo.SelectedItem = id Else cbo.Text = id
                   ModalAnswers.FindButton(f, "OK").PerformClick()
               End Sub
    End Function

    Private Shared Function TempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "srcids_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function ToggleItem(ByVal app As ArcMapApplication) As ESRI.ArcGIS.Framework.ICommandItem
        ' This is the command item behind Toggle SourceFeatureID; its Command.Checked shows
        ' whether capture is on.
        Return app.CommandBars.Find(NS & "clsCmdSetSrcFeatID")
    End Function

    ' ---- import selected flowlines ----

    <Fact>
    Public Sub SelectedFlowlinesBecomeOneLineEventPerReach()
        Run(Nothing,
            Sub(app)
                Choose("Create Line Event", "HEMLINE")
                ' Flowlines 4 and 5 share reach ...104 and flowline 6 is reach ...105, so three
                ' features give two reaches.
                SelectIn(app, "NHDFlowline", "OBJECTID = 4 OR OBJECTID = 5 OR OBJECTID = 6")
                Dim report As New List(Of String)
                Using answers As New ModalAnswers(ReadReport(report))
                    app.CommandBars.Find(NS & "clsCmdImportSelFlowlines").Execute()
                    NoError(answers)
                End Using
                Assert.Contains("Unique Reach Count:  2", report.Single())
                Assert.Contains("Successfully Imported Flowlines:  2", report.Single())
                ' Sorted by reach code, the ...104 event comes first, which the length check below
                ' relies on.
                Dim events = Rows(app, "HEMLINE").OrderBy(Function(r) CStr(Value(r, "ReachCode"))).ToList()
                Assert.Equal({REACH4, REACH6}, events.Select(Function(r) CStr(Value(r, "ReachCode"))).ToArray())
                For Each ev In events
                    ' Each event covers its whole reach, from measure 0 to 100, and carries a
                    ' reach date and a new braced GUID.
                    Assert.Equal(0.0, CDbl(Value(ev, "FMeasure")), 5)
                    Assert.Equal(100.0, CDbl(Value(ev, "TMeasure")), 5)
                    Assert.False(IsDBNull(Value(ev, "ReachSMDate")))
                    Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                Next
                ' Reach ...104 is one event over both flowlines.
                Assert.Equal(0.0, CType(CType(events(0), IFeature).Shape, IPolyline).Length - (CType(Layer(app, "NHDFlowline").FeatureClass.GetFeature(4).Shape, IPolyline).Length + CType(Layer(app, "NHDFlowline").FeatureClass.GetFeature(5).Shape, IPolyline).Length), 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub AReachWhoseFlowlinesDoNotMeetGivesOneEventPerFlowlineWithMTabRows()
        ' Flowline 8 is given reach ...104 too: it does not touch 4 and 5, so the reach's union has two parts.
        Run(Sub(ws)
                ' Flowline 8 gets reach ...104 in prepare, before the event classes are made and
                ' the host starts.
                Dim f = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline").GetFeature(8)
                f.Value(f.Fields.FindField("ReachCode")) = REACH4
                f.Store()
            End Sub,
            Sub(app)
                ' HEMLINEM is the multi-route class, so each event it gets also gets a row in
                ' HEMLINEM_M.
                Choose("Create Line Event", "HEMLINEM")
                SelectIn(app, "NHDFlowline", "OBJECTID = 4 OR OBJECTID = 5 OR OBJECTID = 8")
                Dim report As New List(Of String)
                Using answers As New ModalAnswers(ReadReport(report))
                    app.CommandBars.Find(NS & "clsCmdImportSelFlowlines").Execute()
                    NoError(answers)
                End Using
                Assert.Contains("Unique Reach Count:  1", report.Single())
                ' There is one reach but three imported flowlines: the reach's union falls into
                ' two parts, so each flowline becomes its own event.
                Assert.Contains("Successfully Imported Flowlines:  3", report.Single())
                Dim events = Rows(app, "HEMLINEM")
                Assert.Equal(3, events.Count)
                Assert.All(events, Sub(ev)
                                       Assert.Equal(REACH4, CStr(Value(ev, "FReachCode")))
                                       Assert.Equal(REACH4, CStr(Value(ev, "TReachCode")))
                                   End Sub)
                Dim mrows = Rows(app, "HEMLINEM_M")
                ' There is one _M row per event, and each ties its event to reach ...104.
                Assert.Equal(3, mrows.Count)
                Assert.All(mrows, Sub(r) Assert.Equal(REACH4, CStr(Value(r, "ReachCode"))))
                ' Flowline 4 runs from M 100 to 58.818.
                Assert.Contains(mrows, Function(r) Math.Abs(CDbl(Value(r, "FMeasure")) - 58.818) < 0.001 AndAlso Math.Abs(CDbl(Value(r, "TMeasure")) - 100) < 0.001)
                ' The sorted Permanent_Identifier lists of events and _M rows are equal, so events
                ' and _M rows carry the same set of IDs.
                Assert.Equal(events.Select(Function(e) CStr(Value(e, "Permanent_Identifier"))).OrderBy(Function(x) x), mrows.Select(Function(r) CStr(Value(r, "Permanent_Identifier"))).OrderBy(Function(x) x))
            End Sub)
    End Sub

    ' ---- import lines ----

    <Fact>
    Public Sub SelectedLinesWithReachCodeAndMeasuresBecomeLineEventsAndAnUnlocatableOneIsReported()
        Run(Sub(ws)
                ' The first line lies on reach ...105 with measures 20 to 60. The second carries a
                ' reach code that no route has, so it cannot be placed.
                Dim src = SourceClass(ws, "SurveyLines", esriGeometryType.esriGeometryPolyline, "ReachCode:S", "FMeasure:D", "TMeasure:D", "SiteName:S")
                AddFeature(src, "LINESTRING (-89.506 45.007, -89.5 45.003)", "ReachCode", REACH6, "FMeasure", 20.0, "TMeasure", 60.0, "SiteName", "Upper riffle")
                AddFeature(src, "LINESTRING (-89.49 45.0, -89.489 44.995)", "ReachCode", "07070003009999", "FMeasure", 10.0, "TMeasure", 30.0, "SiteName", "Nowhere")
            End Sub,
            Sub(app)
                AddLayer(app, "SurveyLines")
                Choose("Create Line Event", "HEMLINE")
                SelectIn(app, "SurveyLines", "OBJECTID > 0")
                Dim report As New List(Of String)
                ' The answers come in order: the Link Fields dialog maps SiteName to
                ' Source_DataDesc, and then the report is read.
                Using answers As New ModalAnswers(Link("SiteName", "Source_DataDesc"), ReadReport(report))
                    ClickCustomize(app, "clsImportLines")
                    NoError(answers)
                End Using
                Assert.Contains("Geometry from Route system via Reachcode and Measures", report.Single())
                Assert.Contains("Successfully imported: 1", report.Single())
                Assert.Contains("Failed to import: 1", report.Single())
                ' The line that could not be placed is reported by its OID, 2.
                Assert.Contains("From OID: 2", report.Single())
                Dim ev = Rows(app, "HEMLINE").Single()
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                Assert.Equal(20.0, CDbl(Value(ev, "FMeasure")), 5)
                Assert.Equal(60.0, CDbl(Value(ev, "TMeasure")), 5)
                Assert.Equal("Upper riffle", CStr(Value(ev, "Source_DataDesc")))
                ' The event lies on flowline 6, between its points of M 60 and M 20.
                Dim shape = CType(CType(ev, IFeature).Shape, IPolyline)
                Dim route = CType(Layer(app, "NHDFlowline").FeatureClass.GetFeature(6).ShapeCopy, IProximityOperator)
                ' Both ends of the event lie on flowline 6, to within 1e-9.
                Assert.Equal(0.0, route.ReturnDistance(shape.FromPoint), 9)
                Assert.Equal(0.0, route.ReturnDistance(shape.ToPoint), 9)
                ' Measures 20 to 60 cover 40 of the reach's 100 units. The upper bound of 0.6 of
                ' the route's length allows for measures that are not spread evenly along it.
                Assert.InRange(shape.Length, 0.001, CType(route, IPolyline).Length * 0.6)
            End Sub)
    End Sub

    <Fact>
    Public Sub LinkFieldsListOnlyWritableTargetsAndNoLinkOrStopImportAreObeyed()
        Run(Sub(ws)
                Dim src = SourceClass(ws, "SurveyLines", esriGeometryType.esriGeometryPolyline, "ReachCode:S", "FMeasure:D", "TMeasure:D", "SiteName:S")
                AddFeature(src, "LINESTRING (-89.506 45.007, -89.5 45.003)", "ReachCode", REACH6, "FMeasure", 20.0, "TMeasure", 60.0, "SiteName", "Upper riffle")
            End Sub,
            Sub(app)
                AddLayer(app, "SurveyLines")
                Choose("Create Line Event", "HEMLINEM")
                SelectIn(app, "SurveyLines", "OBJECTID = 1")
                ' Stop Import: nothing is made and no report is shown.
                Dim targets As New List(Of String)
                Using answers As New ModalAnswers(Sub(f)
                                                      ' The first answer reads the items of cboToField,
                                                      ' upper-cased so the checks ignore case, and then
                                                      ' stops the import.
                                                      targets.AddRange(FindAll(Of ComboBox)(f).Single(Function(c) c.Name = "cboToField").Items.Cast(Of Object)().Select(Function(o) CStr(o).ToUpper()))
                                                      ModalAnswers.FindButton(f, "Stop Import").PerformClick()
                                                  End Sub)
                    ClickCustomize(app, "clsImportLines")
                    ' Stop Import ends the run before any report, so the Link Fields dialog is the
                    ' only window.
                    Assert.Single(answers.Shown)
                End Using
                Assert.Empty(Rows(app, "HEMLINEM"))
                Assert.Contains("SOURCE_DATADESC", targets)
                ' The measure and date fields are not offered as link targets, while
                ' Source_DataDesc is.
                Assert.DoesNotContain("FMEASURE", targets)
                Assert.DoesNotContain("EVENTDATE", targets)
                ' No Link: the event is made without a link value, with its _M row.
                Dim report As New List(Of String)
                Using answers As New ModalAnswers(Link(Nothing, Nothing), ReadReport(report))
                    ClickCustomize(app, "clsImportLines")
                    NoError(answers)
                End Using
                Assert.Contains("Successfully imported: 1", report.Single())
                Dim ev = Rows(app, "HEMLINEM").Single()
                ' With No Link the field gets no value; either null or an empty string passes.
                Assert.True(IsDBNull(Value(ev, "Source_DataDesc")) OrElse CStr(Value(ev, "Source_DataDesc")) = "")
                Dim mrow = Rows(app, "HEMLINEM_M").Single()
                ' The _M row carries the source line's reach and its measures 20 to 60.
                Assert.Equal(REACH6, CStr(Value(mrow, "ReachCode")))
                Assert.Equal(20.0, CDbl(Value(mrow, "FMeasure")), 5)
                Assert.Equal(60.0, CDbl(Value(mrow, "TMeasure")), 5)
            End Sub)
    End Sub

    ' ---- import points ----

    <Fact>
    Public Sub PointsWithReachCodeAndMeasureBecomePointEventsAtThatMeasure()
        Run(Sub(ws)
                Dim src = SourceClass(ws, "Samples", esriGeometryType.esriGeometryPoint, "ReachCode:S", "Measure:D", "Source_Originator:S")
                ' The first point's reach is ...105 with measure 34.549. The second carries a
                ' reach code that no route has, so it fails.
                AddFeature(src, "POINT (-89.5 45.0035)", "ReachCode", REACH6, "Measure", 34.549, "Source_Originator", "State survey")
                AddFeature(src, "POINT (-89.49 45.0)", "ReachCode", "07070003009999", "Measure", 10.0, "Source_Originator", "State survey")
            End Sub,
            Sub(app)
                AddLayer(app, "Samples")
                Choose("Create Point Event", "HEMPOINT")
                SelectIn(app, "Samples", "OBJECTID > 0")
                Dim report As New List(Of String)
                Using answers As New ModalAnswers(ReadReport(report))
                    ClickCustomize(app, "clsImportPoints")
                    NoError(answers)
                End Using
                ' The report states that the source's own reach code and measure fields were used.
                Assert.Contains("Existing NHD/HEM Attributes used for import", report.Single())
                Assert.Contains("Successfully imported: 1", report.Single())
                Assert.Contains("Failed to import: 1", report.Single())
                Dim ev = Rows(app, "HEMPOINT").Single()
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                Assert.Equal(34.549, CDbl(Value(ev, "Measure")), 5)
                Assert.Equal("State survey", CStr(Value(ev, "Source_Originator")))
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                Dim p = CType(CType(ev, IFeature).Shape, IPoint)
                Assert.Equal(-89.5, p.X, 6)
                ' The event is placed at measure 34.549 on the route, at Y 45.003, not at the
                ' source point's Y of 45.0035.
                Assert.Equal(45.003, p.Y, 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub PointsWithoutMeasuresAreSnappedToTheNetworkAndAskForTheirSourceId()
        Run(Sub(ws)
                Dim src = SourceClass(ws, "Sightings", esriGeometryType.esriGeometryPoint, "SiteName:S")
                AddFeature(src, "POINT (-89.504 45.0051)", "SiteName", "Heron rock")
            End Sub,
            Sub(app)
                AddLayer(app, "Sightings")
                Choose("Create Point Event", "HEMPOINT")
                ' With the No file source, turning capture on needs no file, and each new event's
                ' ID is then typed.
                Using New ModalAnswers(SrcSetup("No file"))
                    ToggleItem(app).Execute()
                End Using
                ' The toggle has turned capture on.
                Assert.True(mdlShared.CalcSrcFeatID)
                SelectIn(app, "Sightings", "OBJECTID = 1")
                ' The visible extent is set to a small box that holds the sighting at (-89.504,
                ' 45.0051).
                app.Map.Extent = New Envelope With {.XMin = -89.51, .XMax = -89.498, .YMin = 44.999, .YMax = 45.011}
                Dim report As New List(Of String), listed As New List(Of String)
                ' There are three answers, in the order the windows appear: Link Fields, then the
                ' ID prompt, where typed-7 is typed because no list was loaded, and then the
                ' report.
                Using answers As New ModalAnswers(Link("SiteName", "Source_DataDesc"), PickId("typed-7", listed), ReadReport(report))
                    ClickCustomize(app, "clsImportPoints")
                    NoError(answers)
                End Using
                Assert.Contains("Geometry from Trace Results", report.Single())
                Assert.Contains("Successfully imported: 1", report.Single())
                Dim ev = Rows(app, "HEMPOINT").Single()
                Assert.Equal(REACH6, CStr(Value(ev, "ReachCode")))
                ' Snapped near the vertex of M 65.451.
                Assert.InRange(CDbl(Value(ev, "Measure")), 65.0, 67.0)
                ' The typed ID is stored in Source_FeatureID.
                Assert.Equal("typed-7", CStr(Value(ev, "Source_FeatureID")))
                Assert.Equal("Heron rock", CStr(Value(ev, "Source_DataDesc")))
            End Sub)
    End Sub

    ' ---- import areas ----

    <Fact>
    Public Sub PolygonsWithAWaterbodyReachCodeBecomePartialWaterbodyEvents()
        Run(Sub(ws)
                Dim src = SourceClass(ws, "Beds", esriGeometryType.esriGeometryPolygon, "ReachCode:S", "Source_Originator:S", "BedNo:I")
                ' Bed 17 lies in Loon Lake and carries its reach code. Bed 18 carries flowline 6's
                ' reach, which has no waterbody, and bed 19 has no reach code at all.
                AddFeature(src, "POLYGON ((-89.523 45.019, -89.521 45.019, -89.521 45.021, -89.523 45.021, -89.523 45.019))", "ReachCode", LOON, "Source_Originator", "Lake survey", "BedNo", 17)
                AddFeature(src, "POLYGON ((-89.503 45.004, -89.502 45.004, -89.502 45.005, -89.503 45.004))", "ReachCode", REACH6, "Source_Originator", "Lake survey", "BedNo", 18)
                AddFeature(src, "POLYGON ((-89.523 45.019, -89.522 45.019, -89.522 45.02, -89.523 45.019))", "BedNo", 19)
            End Sub,
            Sub(app)
                AddLayer(app, "Beds")
                Choose("Create Area Event - Partial Waterbody", "HEMAREA")
                Using New ModalAnswers(SrcSetup("No file"))
                    ToggleItem(app).Execute()
                End Using
                SelectIn(app, "Beds", "OBJECTID > 0")
                Dim report As New List(Of String), listed As New List(Of String)
                ' Three ID answers are scripted, one for each selected polygon in OID order, ahead
                ' of the report.
                Using answers As New ModalAnswers(Link("BedNo", "Source_DataDesc"), PickId("BED-17", listed), PickId("BED-18", listed), PickId("BED-19", listed), ReadReport(report))
                    ClickCustomize(app, "clsImportAreas")
                    NoError(answers)
                End Using
                Assert.Contains("Import Method: Source has Reachcodes", report.Single())
                Assert.Contains("Successfully imported: 1", report.Single())
                Assert.Contains("From OID: 2  No Waterbody feature found for ReachCode: " & REACH6, report.Single())
                ' A null reach code is reported like a code that finds no waterbody.
                Assert.Contains("From OID: 3  No Waterbody feature found for ReachCode: ", report.Single())
                Dim ev = Rows(app, "HEMAREA").Single()
                Assert.Equal(LOON, CStr(Value(ev, "ReachCode")))
                Assert.Equal("Lake survey", CStr(Value(ev, "Source_Originator")))
                ' The integer BedNo 17 is written into the text field as "17".
                Assert.Equal("17", CStr(Value(ev, "Source_DataDesc")))
                ' The ID picked for the polygon, from capture's dialog.
                Assert.Equal("BED-17", CStr(Value(ev, "Source_FeatureID")))
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                ' The bed is 0.002 by 0.002, which gives 0.000004, so the event keeps the source
                ' polygon's whole area.
                Assert.Equal(0.000004, CType(CType(ev, IFeature).Shape, IArea).Area, 9)
            End Sub)
    End Sub

    ''' <summary>Without a ReachCode field each polygon takes the waterbody it lies in: one in Mud Pond, whose reach code
    ''' is null here, is reported and the next, in Loon Lake, is imported.</summary>
    <Fact>
    Public Sub PolygonsWithoutReachCodesTakeTheWaterbodyTheyLieIn()
        Run(Sub(ws)
                Dim src = SourceClass(ws, "Patches", esriGeometryType.esriGeometryPolygon, "PatchNo:I")
                AddFeature(src, "POLYGON ((-89.505 45.022, -89.503 45.022, -89.503 45.023, -89.505 45.023, -89.505 45.022))", "PatchNo", 1)
                AddFeature(src, "POLYGON ((-89.523 45.019, -89.521 45.019, -89.521 45.021, -89.523 45.021, -89.523 45.019))", "PatchNo", 2)
                ' Waterbody 2 has its ReachCode set to null before the run.
                Dim pond = CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDWaterbody").GetFeature(2)
                pond.Value(pond.Fields.FindField("ReachCode")) = DBNull.Value
                pond.Store()
            End Sub,
            Sub(app)
                AddLayer(app, "Patches")
                Choose("Create Area Event - Partial Waterbody", "HEMAREA")
                ' These two options are set before the import; with them, the patch that lies in
                ' the pond is reported with a null reach code.
                mdlShared.ValidateAreaEvents = True
                mdlShared.AllowNullBlankReach = False
                SelectIn(app, "Patches", "OBJECTID > 0")
                Dim report As New List(Of String)
                Using answers As New ModalAnswers(Link(Nothing, Nothing), ReadReport(report))
                    ClickCustomize(app, "clsImportAreas")
                    NoError(answers)
                End Using
                ' The source has no ReachCode field, so the import takes each polygon's waterbody
                ' from where it lies.
                Assert.Contains("Import Method: Source has no Reachcodes", report.Single())
                Assert.Contains("From OID: 1  Null reachcode", report.Single())
                ' Only patch 2, which lies in Loon Lake, becomes an event.
                Assert.Equal(LOON, CStr(Value(Rows(app, "HEMAREA").Single(), "ReachCode")))
            End Sub)
    End Sub

    ' ---- source feature IDs ----

    <Fact>
    Public Sub ToggleReadsIdsFromATextFileAndEachNewEventAsksForOne()
        Dim folder = TempFolder()
        ' One ID is written per line; the list offered later follows this order.
        File.WriteAllLines(Path.Combine(folder, "ids.txt"), {"SITE-1", "SITE-2", "SITE-3"})
        Run(Nothing,
            Sub(app)
                Choose("Create Line Event", "HEMLINE")
                Using answers As New ModalAnswers(SrcSetup("Text file", Path.Combine(folder, "ids.txt")))
                    ToggleItem(app).Execute()
                    NoError(answers)
                End Using
                Assert.True(ToggleItem(app).Command.Checked)
                ' A text file source is recorded as TEXT.
                Assert.Equal("TEXT", mdlShared.SrcFeatIDInputType)
                Assert.True(mdlShared.SrcFeatIdIsSet)
                SelectIn(app, "NHDFlowline", "OBJECTID = 6")
                Dim listed As New List(Of String)
                Using answers As New ModalAnswers(PickId("SITE-2", listed), ReadReport(New List(Of String)))
                    app.CommandBars.Find(NS & "clsCmdImportSelFlowlines").Execute()
                    NoError(answers)
                End Using
                ' The ID prompt offered every line of the file, in order.
                Assert.Equal({"SITE-1", "SITE-2", "SITE-3"}, listed.ToArray())
                Assert.Equal("SITE-2", CStr(Value(Rows(app, "HEMLINE").Single(), "Source_FeatureID")))
                ' A second click turns capture off.
                Using New ModalAnswers()
                    ' With capture on, a click turns it off without any dialog being scripted.
                    ToggleItem(app).Execute()
                End Using
                Assert.False(ToggleItem(app).Command.Checked)
                Assert.False(mdlShared.CalcSrcFeatID)
            End Sub)
    End Sub

    <Fact>
    Public Sub IdsComeFromAFieldOfADbaseTableAndCancelLeavesCaptureOff()
        Dim folder = TempFolder()
        ' The file has two dBASE fields: an integer SEQ and a 20-character SRCID.
        Dim fields As New List(Of NetTopologySuite.IO.Esri.Dbf.Fields.DbfField) From {
            New NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt32Field("SEQ"),
            New NetTopologySuite.IO.Esri.Dbf.Fields.DbfCharacterField("SRCID", 20)}
        Using w As New NetTopologySuite.IO.Esri.Dbf.DbfWriter(Path.Combine(folder, "permits.dbf"), fields, Text.Encoding.ASCII)
            For Each id In {"WI-0101", "WI-0102"}
                ' SEQ is the ID's tail from index 5: "WI-0101" gives "01", so 1, and "WI-0102"
                ' gives 2.
                fields(0).Value = CInt(id.Substring(5))
                fields(1).Value = id
                w.Write()
            Next
        End Using
        Run(Nothing,
            Sub(app)
                Choose("Create Line Event", "HEMLINE")
                ' Cancel: capture stays off and no event asks for an ID.
                Using New ModalAnswers(ModalAnswers.Click("Cancel"))
                    ToggleItem(app).Execute()
                End Using
                ' Cancel leaves the toggle unchecked.
                Assert.False(ToggleItem(app).Command.Checked)
                Assert.False(mdlShared.CalcSrcFeatID)
                Dim offered As New List(Of String)
                Using answers As New ModalAnswers(Sub(f)
                                                      Dim cbo = FindAll(Of ComboBox)(f).Single()
                                                      FindAll(Of RadioButton)(f).Single(Function(r) r.Text.StartsWith("dBASE")).Checked = True
                                                      ' The path is typed before the combo is read, so its
                                                      ' items are the fields of that file.
                                                      FindAll(Of TextBox)(f).Single().Text = Path.Combine(folder, "permits.dbf")
                                                      offered.AddRange(cbo.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
                                                      cbo.SelectedItem = "SRCID"
                                                      ModalAnswers.FindButton(f, "OK").PerformClick()
                                                  End Sub)
                    ToggleItem(app).Execute()
                    NoError(answers)
                End Using
                ' Both fields of the file are offered, in file order.
                Assert.Equal({"SEQ", "SRCID"}, offered.ToArray())
                Assert.Equal("DBF", mdlShared.SrcFeatIDInputType)
                ' The input name is the file name without its extension.
                Assert.Equal("permits", mdlShared.SrcFeatIDInputName)
                Assert.Equal("SRCID", mdlShared.SrcFeatIDFieldName)
                SelectIn(app, "NHDFlowline", "OBJECTID = 8")
                Dim listed As New List(Of String)
                Using answers As New ModalAnswers(PickId("WI-0102", listed), ReadReport(New List(Of String)))
                    app.CommandBars.Find(NS & "clsCmdImportSelFlowlines").Execute()
                    NoError(answers)
                End Using
                ' The prompt lists the SRCID values in row order.
                Assert.Equal({"WI-0101", "WI-0102"}, listed.ToArray())
                Assert.Equal("WI-0102", CStr(Value(Rows(app, "HEMLINE").Single(), "Source_FeatureID")))
            End Sub)
    End Sub

    <Fact>
    Public Sub StartEditingStartsCaptureOnTheEditToolsItemWhenTheOptionsAskAndStopEditingEndsIt()
        ' The auto-start option is shared module state, so its old value is kept here and restored
        ' in Finally.
        Dim saved = mdlShared.ToggleSrcFtrAutoStart
        mdlShared.ToggleSrcFtrAutoStart = True
        Try
            Run(Nothing,
                Sub(app)
                    ' Capture was already turned on by StartEditing, whose setup window was
                    ' answered with No file through the last argument.
                    Assert.True(mdlShared.CalcSrcFeatID)
                    Assert.Equal("NOFILE", mdlShared.SrcFeatIDInputType)
                    Assert.True(ToggleItem(app).Command.Checked)
                    Using New ModalAnswers()
                        ' Stopping the edit session ends capture and unchecks the toggle.
                        app.Editor.StopEditing(False)
                    End Using
                    Assert.False(mdlShared.CalcSrcFeatID)
                    Assert.False(ToggleItem(app).Command.Checked)
                End Sub, SrcSetup("No file"))
        Finally
            mdlShared.ToggleSrcFtrAutoStart = saved
        End Try
    End Sub

End Class
