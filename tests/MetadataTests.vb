Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The metadata menu (Edit Tools item 12, clsMetadataCmds subtypes 1-4) in ArcMap on a workspace the test makes: an
''' event class with three events (Permanent_Identifier {E1}..{E3}), a class without EventDate, and the tracking and
''' metadata tables as GetHEMTrackTable creates them. Start/stop a session and select its records, create and
''' edit records and their source citations, assign the session to the selected events and display their
''' metadata. The dialogs are modeless: the test clicks their buttons; message boxes are answered by ModalAnswers.
''' </summary>
Public Class MetadataTests

    ''' <summary>
    ''' Every metadata menu item shares this ProgID, so MenuItem tells them apart by SubType. In
    ''' these tests 1 starts or stops the session, 3 assigns and 4 displays.
    ''' </summary>
    Private Const CMDS As String = "VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds"

    ' ---- the workspace ----

    Private Shared Function CreateClass(ByVal fw As IFeatureWorkspace, ByVal name As String, ParamArray names As String()) As IFeatureClass
        ' Every class gets OBJECTID, Shape and Permanent_Identifier ahead of the extra names.
        ' Callers pass only the additional fields: CreateClass(fw, "PointEvt", "EventDate") yields
        ' four fields.
        Dim fields As IFieldsEdit = New Fields()
        For Each n In {"OBJECTID", "Shape", "Permanent_Identifier"}.Concat(names)
            Dim f As IFieldEdit = New Field()
            ' The type is chosen by name alone: OBJECTID is the OID, Shape is geometry and
            ' EventDate is a date. Any other name, Permanent_Identifier included, becomes a string
            ' field.
            Dim type = If(n = "OBJECTID", esriFieldType.esriFieldTypeOID, If(n = "Shape", esriFieldType.esriFieldTypeGeometry,
                          If(n = "EventDate", esriFieldType.esriFieldTypeDate, esriFieldType.esriFieldTypeString)))
            f.Name_2 = n
            f.Type_2 = type
            ' Only string fields get a length, and it is 40 characters, which is enough for the
            ' braced identifiers stored below.
            If type = esriFieldType.esriFieldTypeString Then f.Length = 40
            ' Every class made here holds points, matching the Point shapes that MakeWorkspace
            ' stores.
            If type = esriFieldType.esriFieldTypeGeometry Then f.GeometryDef_2 = New GeometryDef With {.GeometryType_2 = esriGeometryType.esriGeometryPoint}
            fields.AddField(f)
        Next
        ' The shape field name passed here must match the geometry field added above. With no
        ' class IDs given, the workspace builds a plain simple feature class.
        Return fw.CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    ''' <summary>
    ''' The values come in name, value pairs, so the count must be even. For example, ("TITLE",
    ''' "Survey notes") sets one column.
    ''' </summary>
    Private Shared Sub AddRow(ByVal fw As IFeatureWorkspace, ByVal table As String, ParamArray values As Object())
        Dim row = fw.OpenTable(table).CreateRow()
        For i As Integer = 0 To values.Length - 1 Step 2
            ' Each pair finds its column by name, so the pairs can be listed in any order.
            row.Value(row.Fields.FindField(CStr(values(i)))) = values(i + 1)
        Next
        ' Nothing reaches the table until Store runs, so a row left unstored would be invisible to
        ' the code under test.
        row.Store()
    End Sub

    ''' <summary>withRecord: record {M1} with citation {S1}; linked: the events linked to {M1}.</summary>
    Private Shared Function MakeWorkspace(ByVal withRecord As Boolean, ParamArray linked As String()) As String
        ' A GUID in "N" form (32 hex digits) gives each call its own folder, so no two tests share
        ' a geodatabase.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "metadata_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The workspace is cast to IFeatureWorkspace because both the classes and the tracking
        ' tables are created and opened through that interface.
        Dim fw = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0), IFeatureWorkspace)
        Dim events = CreateClass(fw, "PointEvt", "EventDate")
        ' The three events are stored first, second and third, at X = 10, 20 and 30. The tests'
        ' OBJECTID filters, such as "OBJECTID <= 2" picking {E1} and {E2}, depend on that order.
        For i As Integer = 1 To 3
            Dim pt = events.CreateFeature()
            pt.Shape = New ESRI.ArcGIS.Geometry.Point With {.X = i * 10.0, .Y = 0}
            pt.Value(pt.Fields.FindField("Permanent_Identifier")) = "{E" & i & "}"
            pt.Store()
        Next
        ' Landmark has no EventDate field. The display test selects it to get a selection that
        ' holds no event.
        Dim landmark = CreateClass(fw, "Landmark").CreateFeature()
        landmark.Shape = New ESRI.ArcGIS.Geometry.Point With {.X = 5, .Y = 5}
        landmark.Value(landmark.Fields.FindField("Permanent_Identifier")) = "{L1}"
        landmark.Store()
        ' No ArcMap host exists yet while the tables are made. Any modal window opened during
        ' table creation is closed with Cancel by the ModalAnswers scope, so setup cannot hang.
        mdlShared.Application = Nothing
        Using New ModalAnswers()
            ' AddRow opens HEMMetadata, HEMSourceCitation and HEMFeatureToMetadata by name below,
            ' so those tables must exist after this call.
            Assert.NotNull(mdlShared.GetHEMTrackTable(fw, Nothing, True))
        End Using
        If withRecord Then
            ' {M1} is the one record the session dialog lists in the workspaces that are built
            ' with a record.
            AddRow(fw, "HEMMetadata", "META_PROCESSID", "{M1}", "PROCESSDESCRIPTION", "Field survey", "PROCESSDATE", New Date(2020, 5, 1),
                   "METADATASTANDARDVERSION", "FGDC-STD-001-1998", "DATASETCREDIT", "Birch Creek crew")
            ' The citation belongs to {M1} only through the shared META_PROCESSID value.
            AddRow(fw, "HEMSourceCitation", "SOURCE_DATASETID", "{S1}", "TITLE", "Survey notes", "META_PROCESSID", "{M1}")
        End If
        ' Each identifier passed in gets one link row to {M1}. Tests pass links only together with
        ' withRecord = True, so every link points at a real record.
        For Each e In linked
            AddRow(fw, "HEMFeatureToMetadata", "PERMANENT_IDENTIFIER", e, "META_PROCESSID", "{M1}")
        Next
        ' The folder path is returned rather than the workspace, because StartHost opens the
        ' folder again inside the host.
        Return folder
    End Function

    ' ---- the host ----

    Private Shared Function StartHost(ByVal folder As String) As ArcMapApplication
        ' A fresh ArcMap: no session, no metadata tables opened, no records chosen.
        mdlShared.metadataSessionOn = False
        ' The mdlShared state is shared across tests in the same process. Without this reset, an
        ' earlier test's chosen records or cached tables would carry into this one.
        mdlShared.CurrentMetaProcIDList.Clear()
        mdlShared.Table_Metadata = Nothing
        mdlShared.Table_FeatureToMetadata = Nothing
        mdlShared.Table_SourceCitation = Nothing
        Dim app As New ArcMapApplication()
        app.OpenWorkspace(folder)
        ' The add-in assembly is the one that holds clsEditEvents. ModalAnswers uses the same
        ' assembly to recognise the project's dialogs.
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        ' Letting queued messages run makes the toolbar and map ready before the first click.
        Application.DoEvents()
        ' Any modal window opened while editing starts is closed with Cancel, so starting the
        ' editor never blocks.
        Using New ModalAnswers()
            app.Editor.StartEditing()
        End Using
        Return app
    End Function

    Private Shared Sub Run(ByVal folder As String, ByVal test As Action(Of ArcMapApplication))
        ' The host is built outside the Try, so a failure during startup is not followed by a
        ' cleanup on a host that does not exist.
        Dim app = StartHost(folder)
        ' The cleanup in the Finally runs even when an assertion in the test body fails, so the
        ' next test still starts clean.
        Try
            test(app)
        Finally
            Using New ModalAnswers()
                ' Stopping editing also stops a running session.
                app.Editor.StopEditing(False)
                ' The session dialogs are modeless, so they can outlive the test. They are
                ' disposed here, from a copied list because disposing removes them from OpenForms
                ' during the loop.
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name.StartsWith("frmMeta")).ToList()
                    f.Dispose()
                Next
                ' The flags are cleared again so that the next StartHost never inherits a session,
                ' whatever StopEditing left behind.
                mdlShared.metadataSessionOn = False
                mdlShared.CurrentMetaProcIDList.Clear()
                ' The application is closed inside the ModalAnswers scope, so any prompt raised
                ' while closing is cancelled rather than hanging the test.
                app.Close()
            End Using
        End Try
    End Sub

    ''' <summary>Clicks item subType of the Metadata menu.</summary>
    Private Shared Sub ClickMenu(ByVal app As ArcMapApplication, ByVal subType As Integer)
        ' The item is checked for being enabled before the click. A disabled item then fails with
        ' its caption instead of a click that silently does nothing.
        Dim item = MenuItem(app, subType)
        Assert.True(item.Enabled, item.Text & " is disabled")
        item.PerformClick()
        ' Processing messages after the click lets the windows it opens appear before the caller
        ' looks for them.
        Application.DoEvents()
    End Sub

    Private Shared Function MenuItem(ByVal app As ArcMapApplication, ByVal subType As Integer) As ToolStripItem
        ' The items are refreshed before reading, so captions such as "Stop Session" and Enabled
        ' reflect the latest session state.
        app.CommandBars.UpdateItems()
        ' Entries with no on-screen item are skipped. First throws if the subtype has no visible
        ' item.
        Return app.CommandBars.Items.First(Function(i) i.ProgId = CMDS AndAlso i.SubType = subType AndAlso i.Visual IsNot Nothing).Visual
    End Function

    Private Shared Function Shown(Of T As Form)() As T
        ' Exactly one visible form of type T must exist. Hidden or disposed instances are ignored,
        ' and two visible ones fail the test.
        Return Application.OpenForms.OfType(Of T)().Single(Function(f) f.Visible)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal name As String)
        ' The button is found by its control name, unlike ModalAnswers.Click, which matches the
        ' button's text.
        Ctl(Of Button)(parent, name).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub SelectGridRow(ByVal parent As Control, ByVal grid As String, ByVal index As Integer)
        Dim g = Ctl(Of DataGridView)(parent, grid)
        ' The selection is cleared first, so a dialog reading SelectedRows sees only the row
        ' chosen here.
        g.ClearSelection()
        g.Rows(index).Selected = True
    End Sub

    Private Shared Function Value(ByVal r As IRow, ByVal name As String) As String
        ' Convert.ToString turns Nothing and DBNull into "", so empty columns compare as empty
        ' strings.
        Return Convert.ToString(r.Value(r.Fields.FindField(name)))
    End Function

    ''' <summary>Links as "event=record", sorted.</summary>
    Private Shared Function Links(ByVal app As ArcMapApplication) As String()
        ' Sorting makes the comparison independent of storage order: rows {E2}/{M1} and {E1}/{M1}
        ' give {"{E1}={M1}", "{E2}={M1}"}.
        Return Rows(app, "HEMFeatureToMetadata").Select(Function(r) Value(r, "PERMANENT_IDENTIFIER") & "=" & Value(r, "META_PROCESSID")).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Sub SelectEvents(ByVal app As ArcMapApplication, ByVal layer As String, ByVal where As String)
        ' The whole map selection is cleared first, so features selected on another layer earlier
        ' do not count.
        app.Map.ClearSelection()
        Dim fl = CType(app.Map.LayerList.OfType(Of IFeatureLayer)().Single(Function(l) l.Name = layer), IFeatureSelection)
        ' The New result replaces the layer's selection, and False selects every matching feature
        ' rather than just one.
        fl.SelectFeatures(New QueryFilter With {.WhereClause = where}, esriSelectionResultEnum.esriSelectionResultNew, False)
    End Sub

    ''' <summary>Starts a session and selects record row 0 for it.</summary>
    Private Shared Sub StartSessionOnFirstRecord(ByVal app As ArcMapApplication)
        ' The first click starts the session and opens the session dialog. OK with row 0 makes
        ' that record current, as the session test checks against CurrentMetaProcIDList.
        ClickMenu(app, 1)
        Dim sel = Shown(Of frmMetaSelSess)()
        SelectGridRow(sel, "dgMetaSess", 0)
        Click(sel, "cmdOK")
    End Sub

    ''' <summary>Opens Create on the session dialog and fills the two fields every record needs.</summary>
    Private Shared Function CreateRecord(ByVal app As ArcMapApplication) As frmMetaCreateSess
        ' Create opens from the session dialog, which stays open underneath as the owner of the
        ' create dialog.
        ClickMenu(app, 1)
        Click(Shown(Of frmMetaSelSess)(), "cmdCreate")
        Dim create = Shown(Of frmMetaCreateSess)()
        Ctl(Of TextBox)(create, "txtProcDesc").Text = "Digitized from 2010 photos"
        ' The masked box takes month/day/year text. The create test checks that this text lands in
        ' PROCESSDATE.
        Ctl(Of MaskedTextBox)(create, "txtProcDate").Text = "03/15/2024"
        ' The create dialog is left open, so the caller can add citations, edit fields or press
        ' Create.
        Return create
    End Function

    Private Shared Sub AddCitation(ByVal create As frmMetaCreateSess, ByVal title As String)
        ' The citations test counts rows before the record is saved, showing that OK writes the
        ' citation at once. That is why cancelling a new record must delete them.
        Click(create, "cmdCreateSrcCit")
        Dim cite = Shown(Of frmMetaSrcCite)()
        Ctl(Of TextBox)(cite, "txtTitle").Text = title
        Click(cite, "cmdOK")
    End Sub

    Private Shared Sub SetRequiredFields(ByVal value As String)
        ' As the options dialog saves it.
        mdlShared.SetHEMConfigByKey(HEMConfig.MetadataRequiredFields, value)
        ' Config is read again right after saving, so the next validation in an already open
        ' dialog uses the new option.
        mdlShared.ReadConfigProperties()
    End Sub

    ' ---- session ----

    <Fact>
    Public Sub StartSessionListsTheRecordsSelectPicksOneAndStopEndsTheSession()
        Run(MakeWorkspace(True), Sub(app)
                                     ' The session starts on the first click, before any record is
                                     ' chosen.
                                     ClickMenu(app, 1)
                                     Assert.True(mdlShared.metadataSessionOn)
                                     Assert.Equal("Stop Session", MenuItem(app, 1).Text)
                                     ' Cancel with no record chosen ends the session again.
                                     Click(Shown(Of frmMetaSelSess)(), "cmdCacel")
                                     Assert.False(mdlShared.metadataSessionOn)
                                     Assert.Equal("Start Session", MenuItem(app, 1).Text)
                                     ' The assign item stays disabled while no session is running.
                                     Assert.False(MenuItem(app, 3).Enabled)

                                     ClickMenu(app, 1)
                                     Dim sel = Shown(Of frmMetaSelSess)()
                                     ' Single fails unless the grid lists exactly the one record
                                     ' that the workspace holds.
                                     Dim row = Ctl(Of DataGridView)(sel, "dgMetaSess").Rows.Cast(Of DataGridViewRow)().Single()
                                     Assert.Equal("{M1}", row.Cells("Meta_ProcessID").Value)
                                     Assert.Equal("FGDC-STD-001-1998", row.Cells("MetadataStandardVersion").Value)
                                     Assert.Equal("Birch Creek crew", row.Cells("DataSetCredit").Value)
                                     SelectGridRow(sel, "dgMetaSess", 0)
                                     Click(sel, "cmdOK")
                                     Assert.Equal({"{M1}"}, mdlShared.CurrentMetaProcIDList.Cast(Of String)().ToArray())
                                     Assert.False(sel.Visible)
                                     Assert.True(mdlShared.metadataSessionOn)
                                     ' Choosing a record is what enables the assign item.
                                     Assert.True(MenuItem(app, 3).Enabled)

                                     ClickMenu(app, 1)
                                     Assert.False(mdlShared.metadataSessionOn)
                                     ' Stopping the session also drops the cached metadata table.
                                     Assert.Null(mdlShared.Table_Metadata)
                                     ' Stopping with the session window left open closes it.
                                     ClickMenu(app, 1)
                                     Dim open = Shown(Of frmMetaSelSess)()
                                     ClickMenu(app, 1)
                                     Assert.False(mdlShared.metadataSessionOn)
                                     Assert.True(open.IsDisposed)
                                 End Sub)
    End Sub

    ' ---- records and citations ----

    <Fact>
    Public Sub CreateWritesTheRecordAndLinksItsNewCitationToIt()
        Run(MakeWorkspace(False), Sub(app)
                                      ' The queued answer goes to the first modal window, the text
                                      ' editor. Any later modal window is closed with Cancel.
                                      Using answers As New ModalAnswers(EditorOK(", stereo"))
                                          Dim create = CreateRecord(app)
                                          ' The text editor's OK text reaches the box.
                                          PressCtrlE(Ctl(Of TextBox)(create, "txtProcDesc"))
                                          AddCitation(create, "Orthophotos 2010")
                                          Assert.True(create.Visible AndAlso create.Owner.Visible)
                                          Click(create, "cmdCreate")
                                          ' Three modal windows appear in all, and the third is
                                          ' the confirmation that the record was added.
                                          Assert.Equal(3, answers.Shown.Count)
                                          Assert.StartsWith("HEM Metadata | New Metadata record added to table.", answers.Shown(2))
                                      End Using
                                      Dim record = Rows(app, "HEMMetadata").Single()
                                      Dim id = Value(record, "META_PROCESSID")
                                      ' The new identifier is a braced, uppercase GUID: 32 hex
                                      ' digits plus 4 hyphens make the 36 characters.
                                      Assert.Matches("^\{[0-9A-F-]{36}\}$", id)
                                      Assert.Equal("Digitized from 2010 photos, stereo", Value(record, "PROCESSDESCRIPTION"))
                                      Assert.Equal(New Date(2024, 3, 15), CDate(record.Value(record.Fields.FindField("PROCESSDATE"))))
                                      Dim cite = Rows(app, "HEMSourceCitation").Single()
                                      Assert.Equal("Orthophotos 2010", Value(cite, "TITLE"))
                                      ' The citation was written before its record existed, yet it
                                      ' ends up carrying the new record's identifier.
                                      Assert.Equal(id, Value(cite, "META_PROCESSID"))
                                      ' Back in the session dialog, the new record is the selected row.
                                      Dim grid = Ctl(Of DataGridView)(Shown(Of frmMetaSelSess)(), "dgMetaSess")
                                      Assert.Equal(id, grid.SelectedRows.Cast(Of DataGridViewRow)().Single().Cells("Meta_ProcessID").Value)
                                  End Sub)
    End Sub

    <Fact>
    Public Sub CancellingANewRecordDeletesTheCitationsMadeForIt()
        Run(MakeWorkspace(True), Sub(app)
                                     Using New ModalAnswers()
                                         Dim create = CreateRecord(app)
                                         AddCitation(create, "Orthophotos 2010")
                                         ' Together with {S1}, the two new citations make three
                                         ' rows, and the cancelled third dialog adds none.
                                         AddCitation(create, "Field sheets")
                                         ' A cancelled citation dialog brings the record back, over a window that is shown.
                                         Click(create, "cmdCreateSrcCit")
                                         Click(Shown(Of frmMetaSrcCite)(), "cmdCancel")
                                         Assert.True(create.Visible AndAlso create.Owner.Visible)
                                         Assert.Equal(3, Rows(app, "HEMSourceCitation").Count)
                                         ' Cancelling the record removes only the citations made
                                         ' in this dialog, leaving {S1}.
                                         Click(create, "cmdCancel")
                                     End Using
                                     ' Only the existing record's citation is left.
                                     Assert.Equal({"{S1}"}, Rows(app, "HEMSourceCitation").Select(Function(r) Value(r, "SOURCE_DATASETID")).ToArray())
                                     Assert.Single(Rows(app, "HEMMetadata"))
                                     Assert.True(Shown(Of frmMetaSelSess)().Visible)
                                 End Sub)
    End Sub

    <Fact>
    Public Sub EditingACitationKeepsItsRecordAndIdentifier()
        Run(MakeWorkspace(True), Sub(app)
                                     Using New ModalAnswers(EditorOK(", revised"))
                                         ClickMenu(app, 1)
                                         Dim sel = Shown(Of frmMetaSelSess)()
                                         SelectGridRow(sel, "dgMetaSess", 0)
                                         Click(sel, "cmdEdit")
                                         Dim edit = Shown(Of frmMetaCreateSess)()
                                         Assert.Equal("Field survey", Ctl(Of TextBox)(edit, "txtProcDesc").Text)
                                         SelectGridRow(edit, "dgvSrcCite", 0)
                                         Click(edit, "cmdEdit")
                                         Dim cite = Shown(Of frmMetaSrcCite)()
                                         Assert.Equal("Survey notes", Ctl(Of TextBox)(cite, "txtTitle").Text)
                                         ' The editor answer appends ", revised" to the existing
                                         ' title.
                                         PressCtrlE(Ctl(Of TextBox)(cite, "txtTitle"))
                                         Click(cite, "cmdOK")
                                         Click(edit, "cmdCreate")
                                     End Using
                                     Dim c = Rows(app, "HEMSourceCitation").Single()
                                     ' Editing changes only the title; the citation keeps both its
                                     ' own identifier and its record.
                                     Assert.Equal({"Survey notes, revised", "{S1}", "{M1}"}, {Value(c, "TITLE"), Value(c, "SOURCE_DATASETID"), Value(c, "META_PROCESSID")})
                                 End Sub)
    End Sub

    <Fact>
    Public Sub RequiredFieldsFollowTheOption()
        ' The option is restored in the Finally because the saved config outlives this test, and
        ' later tests expect the default.
        Try
            Run(MakeWorkspace(False), Sub(app)
                                          Using answers As New ModalAnswers()
                                              SetRequiredFields("NHD Default")
                                              Dim create = CreateRecord(app)
                                              ' Under the default option an empty description is
                                              ' refused; that is the first expected message.
                                              Ctl(Of TextBox)(create, "txtProcDesc").Text = ""
                                              Click(create, "cmdCreate")
                                              Ctl(Of TextBox)(create, "txtProcDesc").Text = "Digitized"
                                              SetRequiredFields("Contact Fields Required")
                                              ' Under the contact option, a blank contact field
                                              ' stops the record, giving the Contact Email
                                              ' message.
                                              Click(create, "cmdCreate")
                                              Assert.Empty(Rows(app, "HEMMetadata"))
                                              For Each box In {"txtContOrg", "txtAddType", "txtAddress", "txtCity", "txtStatProv", "txtPostalCode", "txtTelephone", "txtContInstr", "txtContEmail"}
                                                  Ctl(Of TextBox)(create, box).Text = "x"
                                              Next
                                              ' The contact fields are enough: the record is written.
                                              Click(create, "cmdCreate")
                                              Assert.Single(Rows(app, "HEMMetadata"))

                                              ' After this record is written, the session dialog
                                              ' is shown again and offers Create for a second
                                              ' record.
                                              SetRequiredFields("All Fields Required")
                                              Click(Shown(Of frmMetaSelSess)(), "cmdCreate")
                                              create = Shown(Of frmMetaCreateSess)()
                                              Ctl(Of TextBox)(create, "txtProcDesc").Text = "Digitized"
                                              Ctl(Of MaskedTextBox)(create, "txtProcDate").Text = "03/15/2024"
                                              For Each box In {"txtContOrg", "txtAddType", "txtAddress", "txtCity", "txtStatProv", "txtPostalCode", "txtTelephone", "txtContInstr", "txtContEmail"}
                                                  Ctl(Of TextBox)(create, box).Text = "x"
                                              Next
                                              ' Under All Fields Required, a missing credit
                                              ' refuses the record and a title-only citation is
                                              ' refused for its scale. That yields the last two
                                              ' messages, with nothing new written.
                                              Click(create, "cmdCreate")
                                              AddCitation(create, "Orthophotos 2010")
                                              Assert.Single(Rows(app, "HEMMetadata"))
                                              Assert.Empty(Rows(app, "HEMSourceCitation"))
                                              ' Messages containing "added" are filtered out, so
                                              ' only the refusals are compared.
                                              Assert.Equal({"HEM Metadata | Process Description must be set.",
                                                            "HEM Metadata | Contact Email cannot be blank.",
                                                            "HEM Metadata | Metadata Credit cannot be blank.",
                                                            "HEM Metadata | Source Scale Denomination cannot be blank."},
                                                           answers.Shown.Where(Function(s) Not s.Contains("added")).ToArray())
                                          End Using
                                      End Sub)
        Finally
            SetRequiredFields("NHD Default")
        End Try
    End Sub

    ' ---- assign ----

    <Fact>
    Public Sub AssignLinksTheSessionRecordToTheTwoSelectedEvents()
        Run(MakeWorkspace(True), Sub(app)
                                     StartSessionOnFirstRecord(app)
                                     ' Selecting OBJECTID 1 and 2 gives {E1} and {E2}, and the
                                     ' message counts 2.
                                     SelectEvents(app, "PointEvt", "OBJECTID <= 2")
                                     Using answers As New ModalAnswers()
                                         ClickMenu(app, 3)
                                         Assert.Equal({"HEM: Metadata | Metadata records assigned to 2 HEM events."}, answers.Shown)
                                     End Using
                                     Assert.Equal({"{E1}={M1}", "{E2}={M1}"}, Links(app))
                                 End Sub)
    End Sub

    <Fact>
    Public Sub AssigningAgainWritesOnlyTheMissingLinksAndCountsOnlyThoseEvents()
        Run(MakeWorkspace(True, "{E1}", "{E2}"), Sub(app)
                                                     StartSessionOnFirstRecord(app)
                                                     ' {E1} and {E2} are already linked. Selecting {E2}
                                                     ' and {E3} means the first assign writes only {E3}
                                                     ' and counts 1, and the second writes none and
                                                     ' counts 0.
                                                     SelectEvents(app, "PointEvt", "OBJECTID >= 2")
                                                     Using answers As New ModalAnswers()
                                                         ClickMenu(app, 3)
                                                         ClickMenu(app, 3)
                                                         Assert.Equal({"HEM: Metadata | Metadata records assigned to 1 HEM events.",
                                                                       "HEM: Metadata | Metadata records assigned to 0 HEM events."}, answers.Shown)
                                                     End Using
                                                     ' {E1} keeps its link even though it was not
                                                     ' selected.
                                                     Assert.Equal({"{E1}={M1}", "{E2}={M1}", "{E3}={M1}"}, Links(app))
                                                 End Sub)
    End Sub

    ' ---- display ----

    <Fact>
    Public Sub DisplayReportsTheRecordAndCitationOfEachSelectedEvent()
        Run(MakeWorkspace(True, "{E1}", "{E2}"), Sub(app)
                                                     SelectEvents(app, "PointEvt", "OBJECTID <= 3")
                                                     Dim report As String = Nothing
                                                     ' This answer reads the report from the modal report
                                                     ' window, then closes it with its Close button. The
                                                     ' report is not a message box, so its entry in Shown
                                                     ' has an empty message.
                                                     Using answers As New ModalAnswers(Sub(f)
                                                                                           report = Ctl(Of RichTextBox)(f, "txtTextReport").Text
                                                                                           ModalAnswers.FindButton(f, "Close").PerformClick()
                                                                                       End Sub)
                                                         ClickMenu(app, 4)
                                                         Assert.Equal({"HEM: Metadata Report | "}, answers.Shown)
                                                     End Using
                                                     ' Splitting on the label gives the text before the
                                                     ' first event, then one part per selected event in
                                                     ' order. Three events make 4 parts.
                                                     Dim parts = report.Split({"Permanent_Identifier:  "}, StringSplitOptions.None)
                                                     Assert.Equal(4, parts.Length)
                                                     For Each e In {1, 2}
                                                         Assert.StartsWith("{E" & e & "}", parts(e))
                                                         Assert.Contains("PROCESSDESCRIPTION:  Field survey", parts(e))
                                                         Assert.Contains("TITLE:  Survey notes", parts(e))
                                                     Next
                                                     ' {E3} has no link, so its part reports that no
                                                     ' record was found.
                                                     Assert.Contains("No metadata records found for ComID: {E3}", parts(3))
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub DisplayWithNoEventSelectedSaysSoWithoutAReport()
        Run(MakeWorkspace(True, "{E1}"), Sub(app)
                                             ' The only selection is on Landmark, so no event is
                                             ' selected and no report window opens.
                                             SelectEvents(app, "Landmark", "OBJECTID = 1")
                                             Using answers As New ModalAnswers()
                                                 ClickMenu(app, 4)
                                                 Assert.Equal({"HEM: Metadata | Must select events to display their metadata."}, answers.Shown)
                                             End Using
                                         End Sub)
    End Sub

End Class
