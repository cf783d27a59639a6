Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The edit session in ArcMap, the edit task and target controls, Clear Graphics and the snap
''' environment, on a copy of stubs/data whose HEM event classes the project's own NHD to HEM conversion made.
''' </summary>
Public Class EditSessionTests

    ''' <summary>ArcMap on the workspace after NHD to HEM, with the extension and toolbar loaded and editing started.</summary>
    Private Shared Function StartEditing(Optional ByVal prepare As Action(Of IFeatureWorkspace) = Nothing) As ArcMapApplication
        ' Each call converts and edits its own copy of the sample data, so no test sees another
        ' test's conversion or edits.
        Dim folder As String = SampleCopy("editsession_")
        ' A fresh process: no host has set the extension's application yet.
        mdlShared.Application = Nothing
        Dim app As New ArcMapApplication()
        ' The workspace is opened and converted here, before ArcMap opens the folder, so the map
        ' loads a workspace that already holds the HEM event classes.
        Dim ws = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0)
        ' The conversion may raise a dialog; it is answered with OK, and CallNHD2HEM must return
        ' True or the test stops here.
        Using New ModalAnswers(ModalAnswers.Click("OK"))
            Assert.True(New clsCmdConvertNHDtoHEM().CallNHD2HEM(ws, app))
        End Using
        ' The optional setup runs after conversion but before the map opens the folder, so any
        ' class it creates, such as the Stamped class below, is in the workspace that editing
        ' starts on.
        If prepare IsNot Nothing Then prepare(CType(ws, IFeatureWorkspace))
        app.OpenWorkspace(folder)
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        ' Pending window messages are processed after the window is shown, before editing starts.
        Application.DoEvents()
        ' No answers are scripted, so Assert.Empty fails the test if starting an edit session
        ' raises any modal dialog.
        Using answers As New ModalAnswers()
            app.Editor.StartEditing()
            Assert.Empty(answers.Shown)
        End Using
        Return app
    End Function

    ''' <summary>
    ''' Editing stops with False, discarding the session's edits on the copied data, and any prompt
    ''' raised while stopping or closing is captured by ModalAnswers.
    ''' </summary>
    Private Shared Sub Finish(ByVal app As ArcMapApplication)
        Using New ModalAnswers()
            app.Editor.StopEditing(False)
            app.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Single() fails the test if the edit task control holds no combo box or more than one.
    ''' </summary>
    Private Shared Function TaskCombo() As ComboBox
        Return mdlShared.EditTask.Controls.OfType(Of ComboBox)().Single()
    End Function

    Private Shared Function TargetCombo() As ComboBox
        Return mdlShared.EditTarget.Controls.OfType(Of ComboBox)().Single()
    End Function

    ''' <summary>
    ''' The target names come back as strings in the combo box's own order.
    ''' </summary>
    Private Shared Function Targets() As String()
        Return TargetCombo().Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
    End Function

    ''' <summary>
    ''' Search with no filter walks the whole class in the edit workspace; NextFeature returns the
    ''' first row, or Nothing if the class is empty.
    ''' </summary>
    Private Shared Function FirstFeature(ByVal app As ArcMapApplication, ByVal name As String) As IFeature
        Return CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass(name).Search(Nothing, False).NextFeature()
    End Function

    <Fact>
    Public Sub StartEditingLoadsTasksAndPointTargetsAndChangedFeaturesGetTheirEventDate()
        Dim app = StartEditing()
        Try
            ' After editing starts, the task list holds 15 entries and the point event task is
            ' selected, which leaves the point event class as the only target.
            Assert.Equal(15, TaskCombo().Items.Count)
            Assert.Equal("Create Point Event", CStr(TaskCombo().SelectedItem))
            Assert.Equal({"HEMPointEventFC"}, Targets())
            Assert.Same(app.Editor.EditWorkspace, mdlShared.EditWorkspace)
            Assert.True(CType(app.Editor.EditWorkspace, IWorkspace2).NameExists(esriDatasetType.esriDTTable, "HEMMetadata"))

            Dim feature = FirstFeature(app, "HEMLineEventFC")
            ' The window runs from one second before the edit to one second after the operation,
            ' so a stamp made anywhere in between passes whatever the clock's resolution.
            Dim before As Date = Now.AddSeconds(-1)
            ' The change is made and stored inside an edit operation, and EventDate is read only
            ' after StopOperation, so the test covers the stamping done while the change is stored
            ' or the operation ends.
            app.Editor.StartOperation()
            feature.Value(feature.Fields.FindField("Source_Originator")) = "test"
            feature.Store()
            app.Editor.StopOperation("Edit")
            Assert.InRange(CDate(feature.Value(feature.Fields.FindField("EventDate"))), before, Now.AddSeconds(1))
        Finally
            Finish(app)
        End Try
    End Sub

    <Fact>
    Public Sub AFailedChangeDoesNotStopTheStampingOfLaterChanges()
        ' In a metadata session, a stamped class without Permanent_Identifier makes the change handler throw.
        Dim app = StartEditing(Sub(fw)
                                   Dim fields As New Fields
                                   ' Each spec is "name:type code"; splitting at the colon gives
                                   ' the field name and the integer value of its esriFieldType.
                                   For Each spec In {"OBJECTID:" & CInt(esriFieldType.esriFieldTypeOID), "Shape:" & CInt(esriFieldType.esriFieldTypeGeometry), "EventDate:" & CInt(esriFieldType.esriFieldTypeDate)}
                                       Dim f As New Field
                                       CType(f, IFieldEdit).Name_2 = spec.Split(":"c)(0)
                                       CType(f, IFieldEdit).Type_2 = CType(CInt(spec.Split(":"c)(1)), esriFieldType)
                                       ' Only the Shape field gets a geometry definition, and it
                                       ' is a point type; the class has no Permanent_Identifier
                                       ' field.
                                       If f.Name = "Shape" Then CType(f, IFieldEdit).GeometryDef_2 = New GeometryDef With {.GeometryType_2 = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint}
                                       CType(fields, IFieldsEdit).AddField(f)
                                   Next
                                   Dim pt = fw.CreateFeatureClass("Stamped", fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "").CreateFeature()
                                   pt.Shape = New ESRI.ArcGIS.Geometry.Point With {.X = -89.5, .Y = 45.0}
                                   pt.Store()
                               End Sub)
        Try
            ' The flag is set after StartEditing, so only the Stamped change below runs in a
            ' metadata session.
            mdlShared.metadataSessionOn = True
            Dim stamped = FirstFeature(app, "Stamped")
            app.Editor.StartOperation()
            stamped.Value(stamped.Fields.FindField("EventDate")) = New Date(2000, 1, 1)
            stamped.Store()
            ' The flag goes off again before the HEM point feature changes, and both changes sit
            ' in the same operation, so the assertion shows that the earlier failure did not block
            ' stamping the later change.
            mdlShared.metadataSessionOn = False
            Dim feature = FirstFeature(app, "HEMPointEventFC")
            feature.Value(feature.Fields.FindField("EventDate")) = New Date(2000, 1, 1)
            feature.Store()
            app.Editor.StopOperation("Edit")
            ' The date was set to 2000-01-01 just before Store, so a later value can only come
            ' from the stamp.
            Assert.True(CDate(feature.Value(feature.Fields.FindField("EventDate"))) > New Date(2000, 1, 1))
        Finally
            ' The flag is cleared again here so a failed assertion cannot leave a metadata session
            ' on for later tests.
            mdlShared.metadataSessionOn = False
            Finish(app)
        End Try
    End Sub

    <Fact>
    Public Sub ChoosingATaskListsTheTargetsOfItsShapeAndChoosingATargetRemembersIt()
        Dim app = StartEditing()
        Try
            ' Choosing a task refills the target list with the classes whose shape fits that task.
            TaskCombo().SelectedItem = "Create Line Event"
            Assert.Equal({"HEMLineEventFC"}, Targets())
            TaskCombo().SelectedItem = "Split Event"
            ' The names are sorted because the test checks which targets are listed, not their
            ' order.
            Assert.Equal({"HEMAreaEventFC", "HEMLineEventFC"}, Targets().OrderBy(Function(s) s).ToArray())
            ' Choosing a target records its name as the previous target and its geometry type as
            ' the current target shape.
            TargetCombo().SelectedItem = "HEMAreaEventFC"
            Assert.Equal("HEMAreaEventFC", mdlShared.PreviousTarget)
            Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, mdlShared.CurrTargetShapeType)
            ' Only the edit workspace's layers stay selectable; the NHD layers are in it too, so all stay on.
            Assert.True(app.Map.Layers(Nothing, True).Next() IsNot Nothing)
        Finally
            Finish(app)
        End Try
    End Sub

    <Fact>
    Public Sub ClearGraphicsRemovesTheHemElementsAndKeepsOthers()
        Dim app = StartEditing()
        Try
            Dim container = CType(app.Map, IGraphicsContainer)
            ' The first three names are removed by Clear Graphics; "MINE" is a control element
            ' that must survive.
            For Each name In {"GOX", "NHD_SYNC_EVENT", "NHD_EVENT_ELEMENT", "MINE"}
                Dim element As New MarkerElement
                CType(element, IElement).Geometry = New ESRI.ArcGIS.Geometry.Point With {.X = -89.5, .Y = 45.0}
                CType(element, IElementProperties).Name = name
                container.AddElement(element, 0)
            Next
            Dim uid As New ESRI.ArcGIS.esriSystem.UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsClearElements"}
            ' Find returns Nothing when no command with that UID is on the command bars, and
            ' Assert.NotNull catches this before Execute is called.
            Dim item = app.Document.CommandBars.Find(uid, False, False)
            Assert.NotNull(item)
            item.Execute()
            Dim names As New List(Of String)
            ' Reset and then Next until Nothing lists every element left in the map's graphics
            ' container.
            container.Reset()
            Dim e = container.Next()
            Do Until e Is Nothing
                names.Add(CType(e, IElementProperties).Name)
                e = container.Next()
            Loop
            Assert.Equal({"MINE"}, names.ToArray())
        Finally
            Finish(app)
        End Try
    End Sub

    <Fact>
    Public Sub SnapEnvironmentSetsTheFlowlineAndJunctionAgentsAndShowsTheWindow()
        Dim app = StartEditing()
        Try
            Dim uid As New ESRI.ArcGIS.esriSystem.UID With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsToolSnapEnvironment"}
            app.Document.CommandBars.Find(uid, False, False).Execute()
            Dim env = CType(app.Editor, ISnapEnvironment)
            Assert.True(CType(app.Editor, IEditProperties4).ClassicSnapping)
            Assert.Equal(25.0, env.SnapTolerance)
            ' Each snap agent's upper-cased name is mapped to its hit type; ToDictionary throws if
            ' two agents share a name.
            Dim hits = Enumerable.Range(0, env.SnapAgentCount).Select(Function(i) env.SnapAgent(i)).ToDictionary(Function(a) a.Name.ToUpper(), Function(a) CType(a, IFeatureSnapAgent).HitType)
            ' The flowline agent is found by name suffix and must snap to both vertices and
            ' endpoints, combined as flags, while the junction agent snaps to vertices only.
            Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryHitPartType.esriGeometryPartVertex Or ESRI.ArcGIS.Geometry.esriGeometryHitPartType.esriGeometryPartEndpoint, hits.Single(Function(kv) kv.Key.EndsWith("FLOWLINE")).Value)
            Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryHitPartType.esriGeometryPartVertex, hits("HYDRO_NET_JUNCTIONS"))
            ' The snapping window is found among the open forms by the start of its title.
            Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(f) f.Text.StartsWith("Snapping"))
        Finally
            Finish(app)
        End Try
    End Sub

    <Fact>
    Public Sub AMetadataSessionStartsWithEditingWhenTheOptionsAskForItAndStopsWithIt()
        ' As the options dialog saves it.
        mdlShared.ReadConfigProperties()
        ' Settings are read, the auto start key is saved as True, and then reread, so StartEditing
        ' sees the new value just as if the options dialog had saved it.
        mdlShared.SetHEMConfigByKey(HEMConfig.MetadataAutoStart, "True")
        mdlShared.ReadConfigProperties()
        ' The application variable starts as Nothing outside the Try, so Finally calls Finish only
        ' if StartEditing returned.
        Dim app As ArcMapApplication = Nothing
        Try
            app = StartEditing()
            Assert.True(mdlShared.metadataSessionOn)
            ' Exactly one metadata session form must be open after editing starts.
            Assert.Single(Application.OpenForms.OfType(Of frmMetaSelSess)())
            Using New ModalAnswers()
                app.Editor.StopEditing(False)
            End Using
            Assert.False(mdlShared.metadataSessionOn)
        Finally
            ' The key is restored to False and reread, and any session forms left open are closed,
            ' so later tests do not start a metadata session.
            mdlShared.SetHEMConfigByKey(HEMConfig.MetadataAutoStart, "False")
            mdlShared.ReadConfigProperties()
            For Each f In Application.OpenForms.OfType(Of frmMetaSelSess)().ToList()
                f.Close()
            Next
            If app IsNot Nothing Then Finish(app)
        End Try
    End Sub

End Class
