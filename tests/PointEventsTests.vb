Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The event engine (PointEvents) and the candidate picker (frmCandidates) on a workspace the test makes: events
''' picked as the Select tool hands them to SelEvents, then deleted, copied, merged or turned
''' into an entire-waterbody area event, in an ArcMap stand-in with an edit session. The picker and the other
''' modal windows are answered by ModalAnswers. The jobs that need the geometric network (point and line events,
''' split, measure, Go X) are in SketchToolTests.
''' </summary>
Public Class PointEventsTests

    ''' <summary>
    ''' One reach code is shared by the flowline, its maintenance row and all seeded point and line
    ''' events, so each event matches the flowline it lies on.
    ''' </summary>
    Private Const REACH As String = "01010001000001"

    ' ---- the workspace ----

    Private Shared Function AddField(ByVal fields As IFieldsEdit, ByVal name As String, ByVal type As esriFieldType, Optional ByVal shapeType As esriGeometryType = esriGeometryType.esriGeometryNull) As IFieldEdit
        ' Builds one field and adds it to fields. It returns the IFieldEdit so CreateClass can set
        ' a default value after the field is added.
        Dim f As IFieldEdit = New Field()
        f.Name_2 = name
        f.Type_2 = type
        ' String fields are 40 long, enough for the 14-digit reach codes and the 38-character
        ' braced GUID identifiers.
        If type = esriFieldType.esriFieldTypeString Then f.Length = 40
        If type = esriFieldType.esriFieldTypeGeometry Then
            Dim def As New GeometryDef
            CType(def, IGeometryDefEdit).GeometryType_2 = shapeType
            ' Line classes carry measures.
            def.HasM = shapeType = esriGeometryType.esriGeometryPolyline
            f.GeometryDef_2 = def
        End If
        fields.AddField(f)
        Return f
    End Function

    Private Shared Function CreateClass(ByVal fw As IFeatureWorkspace, ByVal name As String, ByVal shapeType As esriGeometryType, ParamArray extra As String()) As IFeatureClass
        ' Every class gets OBJECTID, Shape, Permanent_Identifier and ReachCode, in that order,
        ' before the extra fields.
        Dim fields As IFieldsEdit = New Fields()
        AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
        AddField(fields, "Shape", esriFieldType.esriFieldTypeGeometry, shapeType)
        AddField(fields, "Permanent_Identifier", esriFieldType.esriFieldTypeString)
        AddField(fields, "ReachCode", esriFieldType.esriFieldTypeString)
        ' "Name:D" a Double, "Name:T" a Date, "Name:I" an Integer; "=value" after it is the default.
        For Each e In extra
            ' "ReachResolution:I=2" splits into three parts: an Integer field with default 2.
            ' "Measure:D" gives two parts and no default. Any type letter other than D or T gives
            ' an Integer, and CInt allows only whole-number defaults.
            Dim parts = e.Split(":"c, "="c)
            Dim f = AddField(fields, parts(0), If(parts(1) = "D", esriFieldType.esriFieldTypeDouble, If(parts(1) = "T", esriFieldType.esriFieldTypeDate, esriFieldType.esriFieldTypeInteger)))
            If parts.Length > 2 Then f.DefaultValue_2 = CInt(parts(2))
        Next
        ' Creates a simple feature class with no CLSID or extension, using "Shape" as its geometry
        ' field.
        Return fw.CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    ''' <summary>A flowline, a waterbody, the reach maintenance table, two point, one line and one area event class.</summary>
    Private Shared Function MakeWorkspace() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pointevents_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Opens the new folder as a file geodatabase workspace; the 0 is the parent window handle.
        Dim fw = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0), IFeatureWorkspace)
        ' The flowline runs from x 0 to x 100 with M from 0 to 100, so a measure equals x along
        ' it. The point and line events below rely on this.
        AddFeature(CreateClass(fw, "NHDFlowline", esriGeometryType.esriGeometryPolyline, "FType:I", "FCode:I", "Resolution:I"), "LINESTRING M (0 0 0, 100 0 100)",
                   "ReachCode", REACH, "Permanent_Identifier", "FL1", "FType", 460, "FCode", 46006, "Resolution", 2)
        ' The waterbody is a 40 by 30 rectangle, so its area is 40 × 30 = 1200, the value the
        ' entire-waterbody test checks. Its reach code differs from the flowline's.
        AddFeature(CreateClass(fw, "NHDWaterbody", esriGeometryType.esriGeometryPolygon, "FType:I", "FCode:I"), "POLYGON ((0 10, 40 10, 40 40, 0 40, 0 10))",
                   "ReachCode", "01010001000777", "Permanent_Identifier", "WB1", "FType", 390, "FCode", 39004)
        Dim fields As IFieldsEdit = New Fields()
        AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
        AddField(fields, "ReachCode", esriFieldType.esriFieldTypeString)
        AddField(fields, "ReachSMDate", esriFieldType.esriFieldTypeDate)
        ' The maintenance table holds a ReachSMDate for each of the two reach codes. The
        ' area-event test expects that value on the area it creates.
        Dim maintenance = fw.CreateTable("NHDReachCodeMaintenance", fields, Nothing, Nothing, "")
        For Each r In {REACH, "01010001000777"}
            Dim row = maintenance.CreateRow()
            row.Value(row.Fields.FindField("ReachCode")) = r
            row.Value(row.Fields.FindField("ReachSMDate")) = New Date(2012, 3, 4)
            row.Store()
        Next
        Dim points = CreateClass(fw, "PointEvt", esriGeometryType.esriGeometryPoint, "Measure:D", "EventDate:T", "ReachSMDate:T")
        ' Three points at x 10, 20 and 30 with the same measures. Concatenating a whole Double
        ' gives the identifiers "{P10}", "{P20}" and "{P30}".
        For Each m In {10.0, 20.0, 30.0}
            AddFeature(points, String.Format("POINT ({0} 0)", m), "ReachCode", REACH, "Measure", m, "Permanent_Identifier", "{P" & m & "}")
        Next
        ' PointEvt2 starts empty; it is the target of the copy test.
        CreateClass(fw, "PointEvt2", esriGeometryType.esriGeometryPoint, "Measure:D", "EventDate:T", "ReachSMDate:T")
        ' L1 (0 to 50) and L2 (50 to 70) touch at measure 50, while L3 (80 to 100) leaves a gap
        ' after 70. The merge tests need one touching pair and one non-touching pair.
        Dim lines = CreateClass(fw, "LineEvt", esriGeometryType.esriGeometryPolyline, "FMeasure:D", "TMeasure:D", "EventDate:T", "ReachSMDate:T", "ReachResolution:I=2")
        AddFeature(lines, "LINESTRING M (0 0 0, 50 0 50)", "ReachCode", REACH, "FMeasure", 0.0, "TMeasure", 50.0, "Permanent_Identifier", "{L1}", "ReachSMDate", New Date(2012, 3, 4))
        AddFeature(lines, "LINESTRING M (50 0 50, 70 0 70)", "ReachCode", REACH, "FMeasure", 50.0, "TMeasure", 70.0, "Permanent_Identifier", "{L2}", "ReachSMDate", New Date(2012, 3, 4))
        AddFeature(lines, "LINESTRING M (80 0 80, 100 0 100)", "ReachCode", REACH, "FMeasure", 80.0, "TMeasure", 100.0, "Permanent_Identifier", "{L3}", "ReachSMDate", New Date(2012, 3, 4))
        ' AreaEvt starts empty; the entire-waterbody test expects exactly one row in it
        ' afterwards.
        CreateClass(fw, "AreaEvt", esriGeometryType.esriGeometryPolygon, "EventDate:T", "ReachSMDate:T")
        Return folder
    End Function

    ' ---- the host ----

    Private Shared Function StartHost(ByVal folder As String) As ArcMapApplication
        Dim app As New ArcMapApplication()
        app.OpenWorkspace(folder)
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        Application.DoEvents()
        ' StartEditing runs inside a ModalAnswers scope, so a modal window raised as editing
        ' starts does not block the test.
        Using New ModalAnswers()
            app.Editor.StartEditing()
        End Using
        Return app
    End Function

    ''' <summary>Sets task and target and hands these features to SelEvents, as the Select tool does.</summary>
    Private Shared Sub SelectFeatures(ByVal task As String, ByVal target As String, ByVal features As IEnumerable(Of IFeature))
        ' Task and target are chosen on the add-in's combo boxes before SelEvents runs, as they
        ' are when the Select tool hands features over.
        Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), task)
        Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), target)
        ' The features are gathered into an esriSystem Set, the collection SelEvents takes.
        Dim pSet As New ESRI.ArcGIS.esriSystem.Set
        For Each f In features
            pSet.Add(f)
        Next
        SelEvents(pSet)
    End Sub

    ''' <summary>
    ''' An answer for frmCandidates: select these rows (none given: keep the selection) and click the button. The
    ''' click is posted, so a dialog it opens is answered by the next tick.
    ''' </summary>
    Private Shared Function Pick(ByVal button As String, ParamArray rows As Integer()) As Action(Of Form)
        Return Sub(f)
                   ' With no rows given, the picker's own preselection is left as it is; the merge
                   ' test relies on this. Otherwise the list is cleared and only the given indexes
                   ' are selected.
                   If rows.Length > 0 Then
                       Dim list = f.Controls.OfType(Of ListBox)().Single()
                       list.ClearSelected()
                       For Each i In rows
                           list.SetSelected(i, True)
                       Next
                   End If
                   f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, button).PerformClick()))
               End Sub
    End Function

    ''' <summary>
    ''' Each test gets a new workspace and host. The Finally stops editing with False, so edits are
    ''' not saved, and closes the host inside a ModalAnswers scope so no window can block cleanup.
    ''' </summary>
    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication))
        Dim app = StartHost(MakeWorkspace())
        Try
            test(app)
        Finally
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    ' ---- delete ----

    <Fact>
    Public Sub DeleteOfSeveralEventsDeletesThePickedOnesInThePicker()
        Run(Sub(app)
                Dim points = ClassOf(app, "PointEvt")
                ' Picker rows 0 and 2 are the events at 10 and 30, leaving only {P20}. Exactly one
                ' window must be shown, and the text before its first "|" must be "Select Events".
                Using answers As New ModalAnswers(Pick("Delete", 0, 2))
                    SelectFeatures("Delete Event", "PointEvt", Rows(points))
                    Assert.Equal("Select Events", answers.Shown.Single().Split("|"c)(0).Trim())
                End Using
                Assert.Equal({"{P20}"}, Rows(points).Select(Function(f) CStr(Value(f, "Permanent_Identifier"))).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteOfOneEventIsDoneAtOnceAndCancelOfThePickerDeletesNothing()
        Run(Sub(app)
                Dim points = ClassOf(app, "PointEvt")
                ' A polygon of a class without ReachCode and Permanent_Identifier is no candidate, so it is left out.
                Dim fields As IFieldsEdit = New Fields()
                AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
                AddField(fields, "Shape", esriFieldType.esriFieldTypeGeometry, esriGeometryType.esriGeometryPolygon)
                Dim parcels = CType(app.Editor.EditWorkspace, IFeatureWorkspace).CreateFeatureClass("Parcels", fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
                Dim parcel = AddFeature(parcels, "POLYGON ((0 0, 10 0, 10 10, 0 0))")
                ' With only one candidate point left, the delete runs with no window, so Shown
                ' stays empty and three points become two.
                Using answers As New ModalAnswers()
                    SelectFeatures("Delete Event", "PointEvt", Rows(points).Take(1).Concat({parcel}))
                    Assert.Empty(answers.Shown)
                End Using
                Assert.Equal(2, Rows(points).Count)
                ' With two candidates the picker opens. Cancel closes it without deleting, so the
                ' count stays at two.
                Using answers As New ModalAnswers(ModalAnswers.Click("Cancel"))
                    SelectFeatures("Delete Event", "PointEvt", Rows(points))
                    Assert.Single(answers.Shown)
                End Using
                Assert.Equal(2, Rows(points).Count)
            End Sub)
    End Sub

    ' ---- copy ----

    <Fact>
    Public Sub CopyPutsThePickedEventsIntoTheTargetWithNewIdentifiers()
        Run(Sub(app)
                Dim points = ClassOf(app, "PointEvt")
                ' Picker rows 1 and 2 are the events at 20 and 30, which is why the copies carry
                ' those two measures.
                Using New ModalAnswers(Pick("Copy", 1, 2))
                    SelectFeatures("Copy Event", "PointEvt2", Rows(points))
                End Using
                Dim copies = Rows(ClassOf(app, "PointEvt2"))
                ' Each copy keeps the reach code, gets a new braced GUID and today's event date.
                ' Its point lies at x equal to its measure, because measure equals x on the
                ' flowline.
                Assert.Equal({20.0, 30.0}, copies.Select(Function(f) CDbl(Value(f, "Measure"))).OrderBy(Function(m) m).ToArray())
                For Each f In copies
                    Assert.Equal(REACH, CStr(Value(f, "ReachCode")))
                    Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(f, "Permanent_Identifier")))
                    Assert.Equal(Date.Today, CDate(Value(f, "EventDate")).Date)
                    Assert.Equal(CType(f.Shape, IPoint).X, CDbl(Value(f, "Measure")), 6)
                Next
                Assert.Equal(3, Rows(points).Count)
            End Sub)
    End Sub

    ' ---- update point and create line events from a selection ----

    <Fact>
    Public Sub UpdateWithSeveralEventsSelectedTakesThePickedOneForTheSketchTool()
        Run(Sub(app)
                Dim points = Rows(ClassOf(app, "PointEvt"))
                ' Both globals are reset first, so the assertions see only what this selection
                ' sets.
                Candidate_EventSelect = Nothing
                SelEventComplete = False
                ' Only the first two events are handed over, and picker row 1 is {P20}, the event
                ' the sketch tool should receive.
                Using New ModalAnswers(Pick("Update", 1))
                    SelectFeatures("Update Point Event", "PointEvt", points.Take(2))
                End Using
                Assert.Equal("{P20}", Candidate_EventSelect.ID)
                Assert.True(SelEventComplete)
            End Sub)
    End Sub

    <Fact>
    Public Sub CreateLineFromAPickedFlowlineWritesAnEventOverTheFlowline()
        Run(Sub(app)
                Dim flowline = Rows(ClassOf(app, "NHDFlowline")).Single()
                ' The picker, then Import Selected Flowlines' report.
                Using answers As New ModalAnswers(Pick("Create", 0), ModalAnswers.Click("Close"))
                    SelectFeatures("Create Line Event", "LineEvt", {flowline})
                    Assert.Equal(2, answers.Shown.Count)
                End Using
                ' The new event is the only row whose identifier does not start with "{L". It must
                ' span the whole flowline, measures 0 to 100 and length 100.
                Dim created = Rows(ClassOf(app, "LineEvt")).Single(Function(f) Not CStr(Value(f, "Permanent_Identifier")).StartsWith("{L"))
                Assert.Equal(REACH, CStr(Value(created, "ReachCode")))
                Assert.Equal(0.0, CDbl(Value(created, "FMeasure")))
                Assert.Equal(100.0, CDbl(Value(created, "TMeasure")))
                Assert.Equal(100.0, CType(created.Shape, ICurve).Length, 6)
            End Sub)
    End Sub

    ' ---- merge ----

    <Fact>
    Public Sub MergeOfTwoTouchingLineEventsKeepsTheChosenIdentifierAndSpansBothMeasures()
        Run(Sub(app)
                Dim lines = ClassOf(app, "LineEvt")
                Dim picked = Rows(lines).Take(2).ToList()
                ' Both events are preselected; frmSelAtts keeps the first one's attributes.
                Using answers As New ModalAnswers(Pick("Merge"), ModalAnswers.Click("OK"))
                    SelectFeatures("Merge Events", "LineEvt", picked)
                    Assert.True(answers.Shown.Count = 2, String.Join(Environment.NewLine, answers.Shown))
                End Using
                ' L1 and L2 become one event that keeps {L1}, runs from 0 to 70 and has length 50
                ' + 20 = 70. L3 is untouched, so two rows remain.
                Dim left = Rows(lines)
                Assert.Equal(2, left.Count)
                Dim merged = left.Single(Function(f) CStr(Value(f, "Permanent_Identifier")) = "{L1}")
                Assert.Equal(0.0, CDbl(Value(merged, "FMeasure")))
                Assert.Equal(70.0, CDbl(Value(merged, "TMeasure")))
                Assert.Equal(REACH, CStr(Value(merged, "ReachCode")))
                Assert.Equal(70.0, CType(merged.Shape, ICurve).Length, 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub MergeOfEventsThatDoNotTouchIsRefused()
        Run(Sub(app)
                Dim lines = ClassOf(app, "LineEvt")
                ' L1 ends at 50 and L3 starts at 80, so without L2 the two events leave a gap and
                ' cannot be merged.
                Dim picked = Rows(lines).Where(Function(f) CStr(Value(f, "Permanent_Identifier")) <> "{L2}").ToList()
                Using answers As New ModalAnswers(Pick("Merge", 0, 1), ModalAnswers.Click("OK"))
                    SelectFeatures("Merge Events", "LineEvt", picked)
                    Assert.Contains(answers.Shown, Function(s) s.Contains("do not touch"))
                End Using
                ' The refusal leaves all three line events in place, with their identifiers
                ' unchanged.
                Assert.Equal({"{L1}", "{L2}", "{L3}"}, Rows(lines).Select(Function(f) CStr(Value(f, "Permanent_Identifier"))).OrderBy(Function(s) s).ToArray())
            End Sub)
    End Sub

    ' ---- entire waterbody ----

    <Fact>
    Public Sub EntireWaterbodyBecomesAnAreaEventWithItsShapeAndReachCode()
        Run(Sub(app)
                Dim waterbody = Rows(ClassOf(app, "NHDWaterbody")).Single()
                ' The entire-waterbody task runs without a picker, because only one waterbody is
                ' handed over.
                Using New ModalAnswers()
                    SelectFeatures("Create Area Event - Entire Waterbody", "AreaEvt", {waterbody})
                End Using
                ' The area event takes the waterbody's reach code, the ReachSMDate from its
                ' maintenance row, a new braced GUID and the waterbody's shape, whose area is
                ' 1200.
                Dim area = Rows(ClassOf(app, "AreaEvt")).Single()
                Assert.Equal("01010001000777", CStr(Value(area, "ReachCode")))
                Assert.Equal(New Date(2012, 3, 4), CDate(Value(area, "ReachSMDate")))
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(area, "Permanent_Identifier")))
                Assert.Equal(1200.0, CType(area.Shape, IArea).Area, 6)
            End Sub)
    End Sub

End Class
