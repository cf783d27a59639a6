Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Area events sketched with the sketch tool (clsToolHEMSketcher10) after a pick with the Select tool, on a workspace
''' the test makes, in an ArcMap stand-in with an edit session: a partial-waterbody event and its validation
''' against the waterbody (frmValidateArea), the update of an area event and the split of one by a sketched line
'''. The edit template is the area event class (the editor's current layer). Modal windows are answered by
''' ModalAnswers; an error box fails the test.
''' Waterbodies: WB1 (0 0)-(100 100) ReachCode R1, WB2 (200 0)-(300 100) ReachCode R2, WB0 (0 200)-(100 300) without
''' ReachCode. Area event {A1}: (10 10)-(50 50) in WB1.
''' </summary>
Public Class AreaEventsTests

    Private Const R1 As String = "01010001000771"
    Private Const R2 As String = "01010001000772"

    ' ---- the workspace and the host ----

    Private Shared Function AddField(ByVal fields As IFieldsEdit, ByVal name As String, ByVal type As esriFieldType) As IFieldEdit
        Dim f As IFieldEdit = New Field()
        f.Name_2 = name
        f.Type_2 = type
        If type = esriFieldType.esriFieldTypeString Then f.Length = 40
        If type = esriFieldType.esriFieldTypeGeometry Then
            Dim def As New GeometryDef
            CType(def, IGeometryDefEdit).GeometryType_2 = esriGeometryType.esriGeometryPolygon
            f.GeometryDef_2 = def
        End If
        fields.AddField(f)
        Return f
    End Function

    ''' <summary>A polygon class with the fields a file geodatabase and the HEM schema give it, plus these Integer fields.</summary>
    Private Shared Function CreateClass(ByVal fw As IFeatureWorkspace, ByVal name As String, ParamArray intFields As String()) As IFeatureClass
        Dim fields As IFieldsEdit = New Fields()
        AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
        AddField(fields, "Shape", esriFieldType.esriFieldTypeGeometry)
        AddField(fields, "Permanent_Identifier", esriFieldType.esriFieldTypeString)
        AddField(fields, "ReachCode", esriFieldType.esriFieldTypeString)
        AddField(fields, "EventDate", esriFieldType.esriFieldTypeDate)
        AddField(fields, "ReachSMDate", esriFieldType.esriFieldTypeDate)
        For Each n In intFields
            AddField(fields, n, esriFieldType.esriFieldTypeInteger)
        Next
        AddField(fields, "Shape_Length", esriFieldType.esriFieldTypeDouble)
        AddField(fields, "Shape_Area", esriFieldType.esriFieldTypeDouble)
        Return fw.CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    Private Shared Function MakeWorkspace() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "areaevents_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim fw = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0), IFeatureWorkspace)
        Dim wb = CreateClass(fw, "NHDWaterbody", "FType", "FCode")
        AddFeature(wb, "POLYGON ((0 0, 100 0, 100 100, 0 100, 0 0))", "ReachCode", R1, "Permanent_Identifier", "WB1", "FType", 390, "FCode", 39004)
        AddFeature(wb, "POLYGON ((200 0, 300 0, 300 100, 200 100, 200 0))", "ReachCode", R2, "Permanent_Identifier", "WB2", "FType", 390, "FCode", 39004)
        AddFeature(wb, "POLYGON ((0 200, 100 200, 100 300, 0 300, 0 200))", "ReachCode", "", "Permanent_Identifier", "WB0", "FType", 390, "FCode", 39004)
        Dim fields As IFieldsEdit = New Fields()
        AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
        AddField(fields, "ReachCode", esriFieldType.esriFieldTypeString)
        AddField(fields, "ReachSMDate", esriFieldType.esriFieldTypeDate)
        Dim maintenance = fw.CreateTable("NHDReachCodeMaintenance", fields, Nothing, Nothing, "")
        For Each r In {R1, R2}
            Dim row = maintenance.CreateRow()
            row.Value(row.Fields.FindField("ReachCode")) = r
            row.Value(row.Fields.FindField("ReachSMDate")) = New Date(2012, 3, If(r = R1, 1, 2))
            row.Store()
        Next
        AddFeature(CreateClass(fw, "AreaEvt"), "POLYGON ((10 10, 50 10, 50 50, 10 50, 10 10))",
                   "ReachCode", R1, "Permanent_Identifier", "{A1}", "ReachSMDate", New Date(2012, 3, 1))
        Return folder
    End Function

    ''' <summary>The host editing the workspace, the area event class as the edit template, area events validated.</summary>
    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication))
        Dim app As New ArcMapApplication()
        app.OpenWorkspace(MakeWorkspace())
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        Application.DoEvents()
        Try
            Using New ModalAnswers()
                app.Editor.StartEditing()
            End Using
            ' The user picks the area class in the Editor toolbar's Target list.
            ChooseTarget(app, "AreaEvt")
            app.Map.Extent = New Envelope With {.XMin = -20, .XMax = 320, .YMin = -20, .YMax = 320}
            mdlShared.ValidateAreaEvents = True
            mdlShared.AllowNullBlankReach = False
            mdlShared.ChangeWaterbody = False
            test(app)
        Finally
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
                app.Close()
            End Using
        End Try
    End Sub

    ''' <summary>Chooses task and target in the toolbar's combos and makes the Select tool current as its button does.</summary>
    Private Shared Sub UseSelect(ByVal app As ArcMapApplication, ByVal task As String)
        Choose(mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single(), task)
        Choose(mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single(), "AreaEvt")
        app.CommandBars.Find("HEM_Event_Select").Execute()
    End Sub

    Private Shared Function Area(ByVal f As IFeature) As Double
        Return CType(f.Shape, IArea).Area
    End Function

    ''' <summary>An area as expected within 3% (the clicks fall on whole screen pixels); 0 exactly.</summary>
    Private Shared Sub AssertArea(ByVal expected As Double, ByVal actual As Double)
        Assert.InRange(actual, expected * 0.97, expected * 1.03)
    End Sub

    ''' <summary>The area events other than {A1}.</summary>
    Private Shared Function NewEvents(ByVal app As ArcMapApplication) As List(Of IFeature)
        Return Rows(ClassOf(app, "AreaEvt")).Where(Function(f) CStr(Value(f, "Permanent_Identifier")) <> "{A1}").ToList()
    End Function

    ''' <summary>An answer for frmValidateArea: click this button of it.</summary>
    Private Shared Function Validate(ByVal button As String) As Action(Of Form)
        Return Sub(f)
                   Assert.IsType(Of frmValidateArea)(f)
                   ModalAnswers.FindButton(f, button).PerformClick()
               End Sub
    End Function

    ''' <summary>Picks a waterbody with the Select tool for the partial-waterbody task and sketches this polygon in it.</summary>
    Private Shared Sub SketchPartial(ByVal app As ArcMapApplication, ByVal wbX As Double, ByVal wbY As Double, ParamArray xy As Double())
        UseSelect(app, "Create Area Event - Partial Waterbody")
        Click(app, wbX, wbY)
        Sketch(app, xy)
    End Sub

    ' ---- entire waterbody ----

    <Fact>
    Public Sub ADoubleClickOnAWaterbodyMakesOneEventAndTheNextClickOnEmptyMapSelectsNothing()
        Run(Sub(app)
                Using answers As New ModalAnswers()
                    UseSelect(app, "Create Area Event - Entire Waterbody")
                    DoubleClick(app, 250, 50)
                    Panel(app, 150, 150, 0, "OnMouseMove")
                    Panel(app, 150, 150, 1, "OnMouseDown", "OnMouseUp")
                    NoError(answers)
                End Using
                Dim ev = NewEvents(app).Single()
                Assert.Equal(R2, CStr(Value(ev, "ReachCode")))
                AssertArea(10000.0, Area(ev))
            End Sub)
    End Sub

    ' ---- partial waterbody ----

    <Fact>
    Public Sub APolygonSketchedInAPickedWaterbodyBecomesAnAreaEventOfThatWaterbody()
        Run(Sub(app)
                Using answers As New ModalAnswers()
                    SketchPartial(app, 80, 80, 60, 60, 90, 60, 90, 90, 60, 90)
                    ' Inside the waterbody: no question is asked.
                    Assert.Empty(answers.Shown)
                End Using
                Dim ev = NewEvents(app).Single()
                Assert.Equal(R1, CStr(Value(ev, "ReachCode")))
                Assert.Equal(New Date(2012, 3, 1), CDate(Value(ev, "ReachSMDate")))
                Assert.Equal(Date.Today, CDate(Value(ev, "EventDate")).Date)
                Assert.Matches("^\{[0-9A-F-]{36}\}$", CStr(Value(ev, "Permanent_Identifier")))
                AssertArea(900.0, Area(ev))
                Assert.Equal("HEM_Event_Select", CurrentTool(app))
            End Sub)
    End Sub

    ' ---- validation of a polygon reaching out of its waterbody ----

    <Theory>
    <InlineData("Keep", 1200.0)>
    <InlineData("Clip", 800.0)>
    <InlineData("Delete", 0.0)>
    Public Sub APolygonOutsideItsWaterbodyIsKeptClippedOrDeletedAsAnswered(ByVal button As String, ByVal expectedArea As Double)
        Run(Sub(app)
                ' A metadata session on record {M1}: the new event is linked to it when stored.
                Dim fields As IFieldsEdit = New Fields()
                AddField(fields, "OBJECTID", esriFieldType.esriFieldTypeOID)
                AddField(fields, "PERMANENT_IDENTIFIER", esriFieldType.esriFieldTypeString)
                AddField(fields, "META_PROCESSID", esriFieldType.esriFieldTypeString)
                Dim links = CType(app.Editor.EditWorkspace, IFeatureWorkspace).CreateTable("HEMFeatureToMetadata", fields, Nothing, Nothing, "")
                mdlShared.Table_FeatureToMetadata = links
                mdlShared.CurrentMetaProcIDList.Add("{M1}")
                mdlShared.metadataSessionOn = True
                Try
                    Using answers As New ModalAnswers(Validate(button))
                        ' 40 x 30, of which 40 x 20 lies in WB1.
                        SketchPartial(app, 80, 80, 40, 80, 80, 80, 80, 110, 40, 110)
                        Assert.StartsWith("HEM: Validate Area Event |", answers.Shown.Single())
                    End Using
                    AssertArea(expectedArea, NewEvents(app).Sum(Function(f) Area(f)))
                    ' A deleted event's link goes with it.
                    Assert.Equal(If(button = "Delete", 0, 1), links.RowCount(Nothing))
                Finally
                    mdlShared.metadataSessionOn = False
                    mdlShared.CurrentMetaProcIDList.Clear()
                    mdlShared.Table_FeatureToMetadata = Nothing
                End Try
            End Sub)
    End Sub

    ' ---- a waterbody without ReachCode ----

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AWaterbodyWithoutReachCodeGetsAnAreaEventOnlyWhenTheOptionsAllowIt(ByVal allowed As Boolean)
        Run(Sub(app)
                mdlShared.AllowNullBlankReach = allowed
                Using answers As New ModalAnswers()
                    SketchPartial(app, 80, 280, 60, 260, 90, 260, 90, 290, 60, 290)
                    NoError(answers)
                    Assert.Equal(If(allowed, 0, 1), answers.Shown.Count)
                End Using
                Dim created = NewEvents(app)
                Assert.Equal(If(allowed, 1, 0), created.Count)
                If allowed Then Assert.Equal("", CStr(Value(created.Single(), "ReachCode")))
            End Sub)
    End Sub

    ' ---- update ----

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AnUpdatedAreaEventTakesTheNewSketchAndKeepsItsIdentityInItsOrAnotherWaterbody(ByVal changeWaterbody As Boolean)
        Run(Sub(app)
                Using answers As New ModalAnswers(ModalAnswers.Click(If(changeWaterbody, "Yes", "No")))
                    UseSelect(app, "Update Area Event")
                    Click(app, 20, 20)
                    Assert.StartsWith("HEM: Update Area Event | Change to new Waterbody?", answers.Shown.Single())
                    If changeWaterbody Then
                        ' The Select tool is back for the pick of the other waterbody.
                        Click(app, 250, 50)
                        Sketch(app, 220, 20, 280, 20, 280, 80, 220, 80)
                    Else
                        Sketch(app, 20, 20, 70, 20, 70, 70, 20, 70)
                    End If
                    NoError(answers)
                    Assert.Single(answers.Shown)
                End Using
                Dim ev = Rows(ClassOf(app, "AreaEvt")).Single()
                Assert.Equal("{A1}", CStr(Value(ev, "Permanent_Identifier")))
                Assert.Equal(If(changeWaterbody, R2, R1), CStr(Value(ev, "ReachCode")))
                Assert.Equal(New Date(2012, 3, If(changeWaterbody, 2, 1)), CDate(Value(ev, "ReachSMDate")))
                AssertArea(If(changeWaterbody, 3600.0, 2500.0), Area(ev))
                Assert.Equal(Date.Today, CDate(Value(ev, "EventDate")).Date)
            End Sub)
    End Sub

    ' ---- split ----

    <Fact>
    Public Sub AnAreaEventCutByASketchedLineBecomesTwoEventsWithNewIdentifiers()
        Run(Sub(app)
                ' The user picks the editor's cut task for the sketch.
                EditorList(app, "Task").SelectedItem = ESRI.ArcGIS.Editor.Editor.CutPolygonFeaturesTask
                Using answers As New ModalAnswers(ModalAnswers.Click("Yes"), ModalAnswers.Click("OK"))
                    UseSelect(app, "Split Event")
                    Click(app, 20, 20)
                    Sketch(app, 30, 0, 30, 60)
                    NoError(answers)
                    Assert.Equal(2, answers.Shown.Count)
                    Assert.StartsWith("HEM: Split Event |", answers.Shown.Last())
                End Using
                Dim pieces = Rows(ClassOf(app, "AreaEvt"))
                Assert.Equal(2, pieces.Count)
                Assert.All(pieces, Sub(f) AssertArea(800.0, Area(f)))
                Assert.Equal(2, pieces.Select(Function(f) CStr(Value(f, "Permanent_Identifier"))).Where(Function(s) s <> "{A1}").Distinct().Count())
                Assert.All(pieces, Sub(f) Assert.Equal(R1, CStr(Value(f, "ReachCode"))))
            End Sub)
    End Sub

    <Fact>
    Public Sub ARejectedSplitIsUndone()
        Run(Sub(app)
                EditorList(app, "Task").SelectedItem = ESRI.ArcGIS.Editor.Editor.CutPolygonFeaturesTask
                Using answers As New ModalAnswers(ModalAnswers.Click("No"))
                    UseSelect(app, "Split Event")
                    Click(app, 20, 20)
                    Sketch(app, 30, 0, 30, 60)
                    NoError(answers)
                    Assert.StartsWith("HEM: Split Event | Accept these split geometries?", answers.Shown.Single())
                End Using
                Dim ev = Rows(ClassOf(app, "AreaEvt")).Single()
                Assert.Equal("{A1}", CStr(Value(ev, "Permanent_Identifier")))
                Assert.Equal(1600.0, Area(ev), 6)
            End Sub)
    End Sub

End Class
