Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' ArcCatalog jobs NHD to HEM, HEM to NHD and its undo on a workspace the test makes: the three NHD event
''' classes with features in the feature dataset Hydrography, NHDProcessingParameters (SchemaVersion 2.2) and the NHD
''' metadata tables. A small catalog application is made here (a window for hWnd, IGxApplication with the database
''' selected); the jobs run through the commands' public entry points
''' (CallNHD2HEM, CallHEM2NHD, CallUndoConversion) and, for NHD to HEM, through OnCreate/Enabled/OnClick. A timer answers the
''' message boxes (OK, or Cancel when asked) and reads and closes the summary report.
''' </summary>
Public Class ConversionTests

    ' ---- a minimal ArcCatalog application and the selected database ----

    Private Class CatalogApp
        Inherits Form
        Implements IApplication, IGxApplication

        ''' <summary>
        ''' The object the catalog reports through IGxApplication.SelectedObject. NewApp sets it to
        ''' a GxDatabase that wraps the workspace under test, so a command that starts from the
        ''' selection reaches that same database.
        ''' </summary>
        Public Selected As IGxObject

        ''' <summary>
        ''' Document, status bar, selection and both extension lookups all return Nothing. Only hWnd
        ''' and the selected object carry real values in this application.
        ''' </summary>
        Private ReadOnly Property AppDocument As IDocument Implements IApplication.Document
            Get
                Return Nothing
            End Get
        End Property
        Private ReadOnly Property AppHWnd As Integer Implements IApplication.hWnd
            Get
                ' Reading Handle creates the window handle if it does not exist yet. NewApp calls
                ' CreateControl beforehand, so the handle is already there when a job reads hWnd.
                Return Handle.ToInt32()
            End Get
        End Property
        Private ReadOnly Property AppStatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Auto-implemented, so it only stores whatever tool is assigned and returns it.
        ''' </summary>
        Private Property AppCurrentTool As ICommandItem Implements IApplication.CurrentTool
        Private Function FindExtensionByCLSID(ByVal id As UID) As IExtension Implements IApplication.FindExtensionByCLSID
            Return Nothing
        End Function
        Private Function FindExtensionByName(ByVal name As String) As IExtension Implements IApplication.FindExtensionByName
            Return Nothing
        End Function
        Private ReadOnly Property SelectedObject As IGxObject Implements IGxApplication.SelectedObject
            Get
                Return Selected
            End Get
        End Property
        Private ReadOnly Property GxSelection As IGxSelection Implements IGxApplication.Selection
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Class GxDatabase
        Implements IGxObject, IGxDatabase
        ''' <summary>
        ''' The workspace given to the constructor, returned unchanged by Workspace. This is how
        ''' test 8 gets its workspace back from app.SelectedObject.
        ''' </summary>
        Private ReadOnly _ws As IWorkspace
        Public Sub New(ByVal ws As IWorkspace)
            _ws = ws
        End Sub
        Public ReadOnly Property Workspace As IWorkspace Implements IGxDatabase.Workspace
            Get
                Return _ws
            End Get
        End Property
    End Class

    ''' <summary>What the user saw while a job ran: message texts and the report.</summary>
    Private Class Seen
        ''' <summary>
        ''' Texts are kept in the order the dialogs appeared. Tests therefore find the confirmation
        ''' at index 0 and the outcome at index 1.
        ''' </summary>
        Public Messages As New List(Of String)
        ''' <summary>
        ''' Text of the report window, read before it is closed. It stays Nothing when no report
        ''' appeared.
        ''' </summary>
        Public Report As String
    End Class

    ''' <summary>Runs a job while a timer answers its windows: OK to every message box (Cancel to the confirmation when asked).</summary>
    Private Shared Function Run(Of T)(ByVal job As Func(Of T), ByVal seen As Seen, Optional ByVal cancelConfirmation As Boolean = False) As T
        ' Holds the job's return value past the Using block, after the timer has been disposed.
        Dim result As T
        ' A Windows Forms timer raises Tick on this thread only while messages are pumped. That
        ' happens inside the modal loop of any dialog the job shows, so each dialog is answered
        ' about 50 ms after it opens.
        Using watch As New Timer With {.Interval = 50}
            AddHandler watch.Tick, Sub()
                                       ' ToList takes a copy, because clicking or closing a form
                                       ' changes Application.OpenForms during the loop.
                                       For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                           ' AndAlso binds tighter than OrElse, so a form is
                                           ' skipped in three cases: it is the host window, it is
                                           ' hidden, or it is modeless and not a report. A report
                                           ' is handled even when shown modeless; other modeless
                                           ' forms are left alone.
                                           If TypeOf f Is CatalogApp OrElse Not f.Visible OrElse Not f.Modal AndAlso TypeOf f IsNot frmTextReport Then Continue For
                                           If TypeOf f Is frmTextReport Then
                                               ' The text is read before Close is pressed, while
                                               ' the text box still exists. Single fails the test
                                               ' if the box is missing or appears twice.
                                               seen.Report = f.Controls.Find("txtTextReport", True).Single().Text
                                               ModalAnswers.FindButton(f, "Close").PerformClick()
                                               Continue For
                                           End If
                                           ' Reads a non-public instance field named msgbox_text
                                           ' when the dialog type has one. The null-conditional
                                           ' leaves text as Nothing when the field is missing.
                                           Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
                                           ' Falls back to the window caption when no string body
                                           ' was found.
                                           Dim message As String = If(TryCast(text, String), f.Text)
                                           seen.Messages.Add(message)
                                           ' Cancel goes only to a dialog whose text contains the
                                           ' confirmation question, and only when
                                           ' cancelConfirmation is True. Every other dialog, the
                                           ' outcome message included, gets OK.
                                           Dim answer As String = If(cancelConfirmation AndAlso message.Contains("Do you wish to proceed?"), "Cancel", "OK")
                                           ' Ampersands are removed so that a caption with an
                                           ' accelerator marker, such as &OK, still matches OK.
                                           Dim button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                                           ' With no matching button the form is closed directly,
                                           ' which also ends its modal loop.
                                           If button IsNot Nothing Then button.PerformClick() Else f.Close()
                                       Next
                                   End Sub
            watch.Start()
            ' The job runs on this thread. A job that shows no dialog and pumps no messages
            ' returns before any tick has run.
            result = job()
        End Using
        ' A dialog that hid itself instead of ending leaves its owner disabled.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) Not f.Enabled)
        Return result
    End Function

    Private Shared Function NewApp(ByVal ws As IWorkspace) As CatalogApp
        ' Selected wraps ws, so the selection leads back to the very workspace the test later
        ' inspects.
        Dim app As New CatalogApp With {.Selected = New GxDatabase(ws), .Text = "ArcCatalog"}
        ' CreateControl makes the window handle exist without showing the form, so hWnd is valid
        ' for the jobs.
        app.CreateControl()
        ' One host per process: the extension's module state follows the ArcCatalog that runs the job.
        VELVATEC.EVVALIN.DORDEZO.mdlShared.Application = app
        ' The caller owns the form and disposes it through Using. mdlShared.Application keeps
        ' pointing to it until another host is assigned.
        Return app
    End Function

    ' ---- the workspace ----

    Private Shared Function Fld(ByVal name As String, ByVal type As esriFieldType, Optional ByVal length As Integer = 0, Optional ByVal domain As IDomain = Nothing) As IField
        ' Builds a bare field with a name and type. A length of 0, the default, leaves the length
        ' unset, as for the OID, date and number fields here; a domain is attached only when one
        ' is passed.
        Dim f As IFieldEdit = New Field()
        f.Name_2 = name
        f.Type_2 = type
        If length > 0 Then f.Length = length
        If domain IsNot Nothing Then f.Domain_2 = domain
        Return f
    End Function

    Private Shared Function Shape(ByVal type As esriGeometryType) As IField
        Dim def As New GeometryDef()
        def.GeometryType_2 = type
        Dim f As IFieldEdit = New Field()
        ' The geometry field is always named Shape, matching the shape field name that EventClass
        ' passes to CreateFeatureClass.
        f.Name_2 = "Shape"
        f.Type_2 = esriFieldType.esriFieldTypeGeometry
        f.GeometryDef_2 = def
        Return f
    End Function

    ''' <summary>
    ''' OBJECTID always comes first. Every other column is a 255-character string unless its name
    ''' ends in Date: for NHDMetadata, ProcessDate becomes a date field, while Meta_ProcessID,
    ''' ProcessDescription and ContactOrganization become strings.
    ''' </summary>
    Private Shared Function Table(ByVal ws As IWorkspace, ByVal name As String, ByVal ParamArray columns As String()) As ITable
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(Fld("OBJECTID", esriFieldType.esriFieldTypeOID))
        For Each c In columns
            fields.AddField(If(c.EndsWith("Date"), Fld(c, esriFieldType.esriFieldTypeDate), Fld(c, esriFieldType.esriFieldTypeString, 255)))
        Next
        ' No CLSID, extension or configuration keyword is given, so a plain table is created.
        Return CType(ws, IFeatureWorkspace).CreateTable(name, fields, Nothing, Nothing, "")
    End Function

    ''' <summary>
    ''' Values come as name/value pairs: values(0) is a field name, values(1) its value, and so on.
    ''' An odd count makes values(i + 1) go out of range on the last pair.
    ''' </summary>
    Private Shared Sub AddRow(ByVal t As ITable, ByVal ParamArray values As Object())
        Dim r = t.CreateRow()
        For i As Integer = 0 To values.Length - 1 Step 2
            r.Value(t.FindField(CStr(values(i)))) = values(i + 1)
        Next
        ' One Store per call, so each AddRow writes exactly one row.
        r.Store()
    End Sub

    ''' <summary>
    ''' Class extension CLSID given to every NHD event class. SchemaAndCursorRules checks that it is
    ''' still on the point class.
    ''' </summary>
    Private Const NhdExtension As String = "{D5A9A31E-6A3C-4F7B-9B61-5E0B43A8C7E2}"

    ''' <summary>An NHD event class in Hydrography with the fields CopyFeature reads (Appendix B), ComID and an EventType domain.</summary>
    Private Shared Function EventClass(ByVal fds As IFeatureDataset, ByVal name As String, ByVal type As esriGeometryType, ByVal eventType As IDomain) As IFeatureClass
        ' The field order is fixed: OID, Shape, ComID, then the shared event attributes, then the
        ' geometry-specific fields. EventType comes last and carries the given domain.
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(Fld("OBJECTID", esriFieldType.esriFieldTypeOID))
        fields.AddField(Shape(type))
        fields.AddField(Fld("ComID", esriFieldType.esriFieldTypeInteger))
        fields.AddField(Fld("Permanent_Identifier", esriFieldType.esriFieldTypeString, 40))
        fields.AddField(Fld("EventDate", esriFieldType.esriFieldTypeDate))
        fields.AddField(Fld("ReachCode", esriFieldType.esriFieldTypeString, 14))
        fields.AddField(Fld("ReachSMDate", esriFieldType.esriFieldTypeDate))
        fields.AddField(Fld("ReachResolution", esriFieldType.esriFieldTypeInteger))
        fields.AddField(Fld("Feature_Permanent_Identifier", esriFieldType.esriFieldTypeString, 40))
        fields.AddField(Fld("FeatureClassRef", esriFieldType.esriFieldTypeInteger))
        fields.AddField(Fld("Source_Originator", esriFieldType.esriFieldTypeString, 130))
        fields.AddField(Fld("Source_DataDesc", esriFieldType.esriFieldTypeString, 100))
        fields.AddField(Fld("Source_FeatureID", esriFieldType.esriFieldTypeString, 100))
        fields.AddField(Fld("FeatureDetailURL", esriFieldType.esriFieldTypeString, 255))
        ' Points get Measure and polylines get FMeasure and TMeasure. Polygons get neither, and
        ' they are the only kind without EventOffset.
        If type = esriGeometryType.esriGeometryPoint Then fields.AddField(Fld("Measure", esriFieldType.esriFieldTypeDouble))
        If type = esriGeometryType.esriGeometryPolyline Then
            fields.AddField(Fld("FMeasure", esriFieldType.esriFieldTypeDouble))
            fields.AddField(Fld("TMeasure", esriFieldType.esriFieldTypeDouble))
        End If
        If type <> esriGeometryType.esriGeometryPolygon Then fields.AddField(Fld("EventOffset", esriFieldType.esriFieldTypeDouble))
        fields.AddField(Fld("EventType", esriFieldType.esriFieldTypeInteger, 0, eventType))
        ' Created inside the given feature dataset, with the plain feature CLSID, NhdExtension as
        ' class extension and Shape as shape field.
        Return fds.CreateFeatureClass(name, fields, New UID With {.Value = "esriGeoDatabase.Feature"}, New UID With {.Value = NhdExtension}, esriFeatureType.esriFTSimple, "Shape", "")
    End Function

    Private Shared Sub AddEvent(ByVal fc As IFeatureClass, ByVal permId As String, ByVal wkt As String, ByVal reachCode As String, ByVal comId As Integer, ByVal eventType As Integer, ByVal ParamArray more As Object())
        Dim f = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        ' Defaults for every shared field, several derived from permId so that events differ: for
        ' {P1}, Feature_Permanent_Identifier becomes F-{P1} and Source_FeatureID becomes SRC-{P1}.
        ' All events share the same dates, ReachResolution 2 and FeatureClassRef 2.
        Dim values As New List(Of Object) From {"ComID", comId, "Permanent_Identifier", permId, "EventDate", New Date(2012, 3, 4), "ReachCode", reachCode,
            "ReachSMDate", New Date(2010, 1, 2), "ReachResolution", 2, "Feature_Permanent_Identifier", "F-" & permId, "FeatureClassRef", 2,
            "Source_Originator", "USGS", "Source_DataDesc", "gage", "Source_FeatureID", "SRC-" & permId, "FeatureDetailURL", "http://example.org/" & permId, "EventType", eventType}
        ' Extra pairs come after the defaults and are written later, so a pair naming a default
        ' field overrides it. Fields named nowhere, such as EventOffset for P2, stay unset.
        values.AddRange(more)
        For i As Integer = 0 To values.Count - 1 Step 2
            f.Value(fc.FindField(CStr(values(i)))) = values(i + 1)
        Next
        f.Store()
    End Sub

    Private Shared Function NhdWorkspace(Optional ByVal schemaVersion As String = "2.2", Optional ByVal withOrganization As Boolean = True) As IWorkspace
        ' Each call gets a new GUID-named folder under the temp path. Every test therefore has its
        ' own database and never sees another test's edits.
        Dim parent As String = Path.Combine(Path.GetTempPath(), "conversion_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(parent)
        Dim ws = CType(New FileGDBWorkspaceFactory().Create(parent, "nhd", Nothing, 0).Open(), IWorkspace)
        Dim fw = CType(ws, IFeatureWorkspace)
        ' The EventType coded domain is added to the workspace before any class is created,
        ' because EventClass attaches it to each EventType field. The NHD to HEM test then expects
        ' the same domain name on the HEM classes.
        Dim eventType As New CodedValueDomain With {.Name = "EventType", .Description = "Event type", .FieldType = esriFieldType.esriFieldTypeInteger}
        eventType.AddCode(57001, "Streamgage")
        eventType.AddCode(57100, "Dam")
        eventType.AddCode(57201, "Regulated reach")
        CType(ws, IWorkspaceDomains).AddDomain(eventType)
        ' All event classes live in Hydrography, which uses geographic coordinate system factory
        ' code 4269. The NHD to HEM test expects that code on the HEM classes too.
        Dim fds = fw.CreateFeatureDataset("Hydrography", New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(4269))

        ' The data is two points, two lines and one area. P1 sets EventOffset and P2 does not, and
        ' L1 ends at the vertex where L2 starts.
        Dim points = EventClass(fds, "NHDPointEventFC", esriGeometryType.esriGeometryPoint, eventType)
        AddEvent(points, "{P1}", "POINT (-77.01 38.01)", "02070010000001", 11, 57001, "Measure", 12.5, "EventOffset", 0.0)
        AddEvent(points, "{P2}", "POINT (-77.02 38.02)", "02070010000002", 12, 57100, "Measure", 55.25)
        Dim lines = EventClass(fds, "NHDLineEventFC", esriGeometryType.esriGeometryPolyline, eventType)
        AddEvent(lines, "{L1}", "LINESTRING (-77 38, -76.9 38.1)", "02070010000003", 21, 57201, "FMeasure", 0.0, "TMeasure", 40.0)
        AddEvent(lines, "{L2}", "LINESTRING (-76.9 38.1, -76.8 38.1)", "02070010000004", 22, 57201, "FMeasure", 10.0, "TMeasure", 90.0)
        Dim areas = EventClass(fds, "NHDAreaEventFC", esriGeometryType.esriGeometryPolygon, eventType)
        AddEvent(areas, "{A1}", "POLYGON ((-77 38, -76.99 38, -76.99 38.01, -77 38.01, -77 38))", "02070010000005", 31, 57201)

        ' SchemaVersion defaults to 2.2. The refusal test passes 2.1 to make every job reject the
        ' database.
        Dim parameters = Table(ws, "NHDProcessingParameters", "ParameterName", "ParameterValue")
        AddRow(parameters, "ParameterName", "SchemaVersion", "ParameterValue", schemaVersion)
        ' Leaving Processing_Organization out lets the failure test make Undo stop in its
        ' processing-parameters step.
        If withOrganization Then AddRow(parameters, "ParameterName", "Processing_Organization", "ParameterValue", "USGS")
        ' Only {L1} is linked to metadata, through the NHD-ORIG process id that all three metadata
        ' tables share. Undo must leave exactly these rows in place.
        AddRow(Table(ws, "NHDFeatureToMetadata", "Permanent_Identifier", "Meta_ProcessID"), "Permanent_Identifier", "{L1}", "Meta_ProcessID", "NHD-ORIG")
        AddRow(Table(ws, "NHDMetadata", "Meta_ProcessID", "ProcessDescription", "ProcessDate", "ContactOrganization"),
               "Meta_ProcessID", "NHD-ORIG", "ProcessDescription", "original", "ProcessDate", New Date(2010, 1, 2), "ContactOrganization", "USGS")
        AddRow(Table(ws, "NHDSourceCitation", "Source_DatasetID", "Title", "Meta_ProcessID"), "Source_DatasetID", "S0", "Title", "NHD", "Meta_ProcessID", "NHD-ORIG")
        Return ws
    End Function

    ' ---- reading back ----

    Private Shared Function Fc(ByVal ws As IWorkspace, ByVal name As String) As IFeatureClass
        Return CType(ws, IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    Private Shared Function Tab(ByVal ws As IWorkspace, ByVal name As String) As ITable
        Return CType(ws, IFeatureWorkspace).OpenTable(name)
    End Function

    Private Shared Function Exists(ByVal ws As IWorkspace, ByVal name As String) As Boolean
        ' True when either a feature class or a table has the name, so one check covers the
        ' backups, the HEM classes and HEM_EVENT_TABLES.
        Return CType(ws, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, name) OrElse CType(ws, IWorkspace2).NameExists(esriDatasetType.esriDTTable, name)
    End Function

    ''' <summary>Each row as "field=value;..." (fields named, OID and shape measures left out, the shape as WKT), sorted.</summary>
    Private Shared Function Rows(ByVal t As ITable, ByVal ParamArray names As String()) As List(Of String)
        Dim result As New List(Of String)
        ' A non-recycling search over every row of the table.
        Dim c = t.Search(Nothing, False)
        Dim r = c.NextRow()
        While r IsNot Nothing
            result.Add(String.Join(";", names.Select(Function(n)
                                                         ' Each value is rendered by type: geometry as WKT, a
                                                         ' date as yyyy-MM-dd with no time, anything else in
                                                         ' the invariant culture, so 12.5 prints as 12.5 on
                                                         ' any machine. A null arrives as DBNull, which
                                                         ' converts to an empty string; that is the
                                                         ' HEMTONHDDATE= seen for an unset stamp.
                                                         Dim v = r.Value(t.FindField(n))
                                                         If TypeOf v Is IGeometry Then Return n & "=" & GeometryConvert.ToWkt(CType(v, IGeometry))
                                                         If TypeOf v Is Date Then Return n & "=" & CDate(v).ToString("yyyy-MM-dd")
                                                         Return n & "=" & Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                                                     End Function)))
            r = c.NextRow()
        End While
        ' An ordinal sort makes the list independent of cursor order, so two snapshots with the
        ' same rows compare equal.
        result.Sort(StringComparer.Ordinal)
        Return result
    End Function

    ''' <summary>
    ''' The 13 field names every event class has, compared in both NHD and HEM classes.
    ''' </summary>
    Private Shared ReadOnly EventFields As String() = {"Shape", "Permanent_Identifier", "EventDate", "ReachCode", "ReachSMDate", "ReachResolution", "Feature_Permanent_Identifier",
        "FeatureClassRef", "Source_Originator", "Source_DataDesc", "Source_FeatureID", "FeatureDetailURL", "EventType"}

    ''' <summary>
    ''' Point and Line add ComID, their measure fields and EventOffset. Any other kind, Area
    ''' included, adds only ComID. For Line that gives 13 + 4 = 17 names.
    ''' </summary>
    Private Shared Function FieldsOf(ByVal kind As String) As String()
        Select Case kind
            Case "Point" : Return EventFields.Concat({"ComID", "Measure", "EventOffset"}).ToArray()
            Case "Line" : Return EventFields.Concat({"ComID", "FMeasure", "TMeasure", "EventOffset"}).ToArray()
        End Select
        Return EventFields.Concat({"ComID"}).ToArray()
    End Function

    Private Shared Function HemFieldsOf(ByVal kind As String) As String()
        ' ComID is dropped because the expected HEM field list has no ComID.
        Return FieldsOf(kind).Where(Function(n) n <> "ComID").ToArray()
    End Function

    ''' <summary>The rows of the three NHD classes, keyed by class name.</summary>
    Private Shared Function NhdSnapshot(ByVal ws As IWorkspace) As Dictionary(Of String, List(Of String))
        ' Keys are the kind words Point, Line and Area. Each value is the sorted row list of
        ' NHD<kind>EventFC.
        Return {"Point", "Line", "Area"}.ToDictionary(Function(k) k, Function(k) Rows(CType(Fc(ws, "NHD" & k & "EventFC"), ITable), FieldsOf(k)))
    End Function

    Private Shared Function StampCount(ByVal ws As IWorkspace) As Integer
        ' Counts HEM_EVENT_TABLES rows whose HEMTONHDDATE is set. The tests expect 0 after NHD to
        ' HEM, 3 once HEM to NHD has stamped every class, and 0 again after Undo.
        Return Tab(ws, "HEM_EVENT_TABLES").RowCount(New QueryFilter With {.WhereClause = "HEMTONHDDATE IS NOT NULL"})
    End Function

    ''' <summary>The rows as saved in the table's file (what a new session would read).</summary>
    Private Shared Function FileRowCount(ByVal ws As IWorkspace, ByVal name As String, Optional ByVal where As String = "") As Integer
        ' Reads <workspace folder>/<name>.xml into a DataTable, apart from the open workspace
        ' objects, so it sees only what was written out.
        Dim dt As New Data.DataTable()
        dt.ReadXml(Path.Combine(ws.PathName, name & ".xml"))
        ' With the default empty filter, Select returns every row. Any other filter uses DataTable
        ' expression syntax.
        Return dt.Select(where).Length
    End Function

    Private Shared Function ConvertToHem(ByVal ws As IWorkspace, ByVal app As CatalogApp) As Boolean
        Dim seen As New Seen
        ' Calls the public entry point rather than OnClick. The next assertions require success
        ' with no dialog at all.
        Dim ok As Boolean = Run(Function() New clsCmdConvertNHDtoHEM().CallNHD2HEM(ws, app), seen)
        Assert.True(ok, String.Join(" | ", seen.Messages))
        Assert.Empty(seen.Messages)
        Return ok
    End Function

    ''' <summary>HEM edits made after NHD to HEM: line L1 reshaped and re-sourced, point P2 deleted, area A2 added, with HEM metadata for L1 and A2.</summary>
    Private Shared Sub EditHem(ByVal ws As IWorkspace)
        Dim line = Fc(ws, "HEMLineEventFC")
        ' The edit goes through an update cursor. The new shape adds a middle vertex, and with the
        ' new source id HEM to NHD reports L1 both as a modified line and as a line with modified
        ' attributes.
        Dim c = line.Update(New QueryFilter With {.WhereClause = "PERMANENT_IDENTIFIER = '{L1}'"}, False)
        Dim f = CType(c.NextFeature(), IFeature)
        f.Shape = GeometryConvert.FromWkt("LINESTRING (-77 38, -76.95 38.06, -76.9 38.1)")
        f.Value(line.FindField("SOURCE_FEATUREID")) = "SRC-L1-EDITED"
        CType(c, ICursor).UpdateRow(f)
        ' Deletes OID 2 of the HEM points. HEM to NHD then reports one deleted point and leaves a
        ' single NHD point.
        Fc(ws, "HEMPointEventFC").GetFeature(2).Delete()
        Dim area = Fc(ws, "HEMAreaEventFC")
        ' A2 is a new area. Fields not set in the loop keep whatever the class gives them by
        ' default.
        Dim a = area.CreateFeature()
        a.Shape = GeometryConvert.FromWkt("POLYGON ((-76.9 38, -76.89 38, -76.89 38.01, -76.9 38.01, -76.9 38))")
        For Each kv In New Dictionary(Of String, Object) From {{"PERMANENT_IDENTIFIER", "{A2}"}, {"EVENTDATE", New Date(2020, 5, 6)}, {"REACHCODE", "02070010000006"},
                                                              {"REACHSMDATE", New Date(2019, 1, 1)}, {"SOURCE_ORIGINATOR", "State"}, {"SOURCE_DATADESC", "survey"},
                                                              {"SOURCE_FEATUREID", "SRC-A2"}, {"EVENTTYPE", 57201}}
            a.Value(area.FindField(kv.Key)) = kv.Value
        Next
        a.Store()
        ' HEM-1 is linked to both edited features. Its metadata and citation rows are the ones HEM
        ' to NHD copies into the NHD tables.
        For Each id In {"{L1}", "{A2}"}
            AddRow(Tab(ws, "HEMFeatureToMetadata"), "PERMANENT_IDENTIFIER", id, "META_PROCESSID", "HEM-1")
        Next
        AddRow(Tab(ws, "HEMMetadata"), "META_PROCESSID", "HEM-1", "PROCESSDESCRIPTION", "edited in HEM", "PROCESSDATE", New Date(2020, 5, 6), "CONTACTORGANIZATION", "State")
        AddRow(Tab(ws, "HEMSourceCitation"), "SOURCE_DATASETID", "S1", "TITLE", "survey 2020", "META_PROCESSID", "HEM-1")
    End Sub

    ' ---- the jobs ----

    <Fact>
    Public Sub NhdToHemBacksUpTheNhdClassesAndBuildsTheHemClassesWithTheirFeatures()
        Dim ws = NhdWorkspace()
        ' Taken before conversion, to show that NHD to HEM leaves the NHD classes untouched.
        Dim before = NhdSnapshot(ws)
        Using app = NewApp(ws)
            ConvertToHem(ws, app)
        End Using

        Assert.Equal(before, NhdSnapshot(ws))
        For Each kind In {"Point", "Line", "Area"}
            Dim nhd = Fc(ws, "NHD" & kind & "EventFC")
            Dim backup = Fc(ws, "NHD" & kind & "EventFC_Backup")
            ' Each backup stays in Hydrography, keeps the NHD class CLSID and holds the original
            ' rows.
            Assert.Equal("Hydrography", CType(backup.FeatureDataset, IDataset).Name)
            Assert.Equal(nhd.CLSID.Value, backup.CLSID.Value)
            Assert.Equal(before(kind), Rows(CType(backup, ITable), FieldsOf(kind)))

            Dim hem = Fc(ws, "HEM" & kind & "EventFC")
            Assert.Equal("Hydrography", CType(hem.FeatureDataset, IDataset).Name)
            Assert.Equal(nhd.ShapeType, hem.ShapeType)
            Assert.Equal(4269, CType(hem, IGeoDataset).SpatialReference.FactoryCode)
            ' HEM rows equal the NHD rows on every compared field except ComID.
            Assert.Equal(Rows(CType(nhd, ITable), HemFieldsOf(kind)), Rows(CType(hem, ITable), HemFieldsOf(kind)))
            ' the fields of Appendix B, in order, with their domains and defaults; EventType's domain copied from NHD
            Dim names = Enumerable.Range(0, hem.Fields.FieldCount).Select(Function(i) hem.Fields.Field(i).Name).ToList()
            ' In HEM classes SHAPE comes before OBJECTID. Names starting with SHAPE_ are filtered
            ' out below before comparing.
            Dim expected As New List(Of String) From {"SHAPE", "OBJECTID", "PERMANENT_IDENTIFIER", "EVENTDATE", "REACHCODE", "REACHSMDATE", "REACHRESOLUTION",
                "FEATURE_PERMANENT_IDENTIFIER", "FEATURECLASSREF", "SOURCE_ORIGINATOR", "SOURCE_DATADESC", "SOURCE_FEATUREID", "FEATUREDETAILURL"}
            If kind = "Point" Then expected.Add("MEASURE")
            If kind = "Line" Then expected.AddRange({"FMEASURE", "TMEASURE"})
            If kind <> "Area" Then expected.Add("EVENTOFFSET")
            expected.Add("EVENTTYPE")
            Assert.Equal(expected, names.Where(Function(n) Not n.StartsWith("SHAPE_")).ToList())
            Assert.False(hem.Fields.Field(hem.FindField("PERMANENT_IDENTIFIER")).IsNullable)
            Assert.Equal(40, hem.Fields.Field(hem.FindField("PERMANENT_IDENTIFIER")).Length)
            Assert.Equal("ReachResolution", hem.Fields.Field(hem.FindField("REACHRESOLUTION")).Domain.Name)
            ' ReachResolution defaults to 2 in every class. FeatureClassRef defaults to 5 for
            ' areas and 2 for points and lines.
            Assert.Equal(2, CInt(hem.Fields.Field(hem.FindField("REACHRESOLUTION")).DefaultValue))
            Assert.Equal("Event Feature Class Reference", hem.Fields.Field(hem.FindField("FEATURECLASSREF")).Domain.Name)
            Assert.Equal(If(kind = "Area", 5, 2), CInt(hem.Fields.Field(hem.FindField("FEATURECLASSREF")).DefaultValue))
            Assert.Equal("EventType", hem.Fields.Field(hem.FindField("EVENTTYPE")).Domain.Name)
        Next
        ' The Event Feature Class Reference domain exists once in the workspace, with five codes.
        Assert.Equal(5, CType(CType(ws, IWorkspaceDomains).DomainByName("Event Feature Class Reference"), CodedValueDomain).Codes.Count)

        ' One row per HEM class, none continuous or multiroute, and none with a HEMTONHDDATE yet
        ' (the empty value after the equals sign).
        Assert.Equal({"CONTINUOUS_YN=N;EVENT_NAME=HEMAreaEventFC;EVENT_TYPE=AREA;HEMTONHDDATE=;MULTIROUTE_YN=N",
                      "CONTINUOUS_YN=N;EVENT_NAME=HEMLineEventFC;EVENT_TYPE=LINE;HEMTONHDDATE=;MULTIROUTE_YN=N",
                      "CONTINUOUS_YN=N;EVENT_NAME=HEMPointEventFC;EVENT_TYPE=POINT;HEMTONHDDATE=;MULTIROUTE_YN=N"},
                     Rows(Tab(ws, "HEM_EVENT_TABLES"), "CONTINUOUS_YN", "EVENT_NAME", "EVENT_TYPE", "HEMTONHDDATE", "MULTIROUTE_YN"))
        ' META_PROCESSID is the last of the 14 HEMSourceCitation fields, at index 13.
        Assert.Equal(14, Tab(ws, "HEMSourceCitation").Fields.FieldCount)
        Assert.Equal(13, Tab(ws, "HEMSourceCitation").FindField("META_PROCESSID"))
        Assert.Equal(22, Tab(ws, "HEMMetadata").Fields.FieldCount)
        Assert.Equal({"OBJECTID", "PERMANENT_IDENTIFIER", "META_PROCESSID"}, Enumerable.Range(0, 3).Select(Function(i) Tab(ws, "HEMFeatureToMetadata").Fields.Field(i).Name).ToArray())
        ' written to the files, not only in memory
        Assert.Equal(2, FileRowCount(ws, "HEMLineEventFC"))
        Assert.Equal(3, FileRowCount(ws, "HEM_EVENT_TABLES"))
    End Sub

    <Fact>
    Public Sub HemToNhdBringsTheNhdClassesToMatchTheHemEditsCopiesTheirMetadataAndReports()
        Dim ws = NhdWorkspace()
        Using app = NewApp(ws)
            ConvertToHem(ws, app)
            EditHem(ws)
            ' Captured after the edits, so each NHD class can be compared with it field by field
            ' once converted back.
            Dim hemAfterEdits = {"Point", "Line", "Area"}.ToDictionary(Function(k) k, Function(k) Rows(CType(Fc(ws, "HEM" & k & "EventFC"), ITable), HemFieldsOf(k)))

            Dim seen As New Seen
            Assert.True(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), seen))
            ' Exactly two dialogs: the confirmation, then the success message. The report is read
            ' separately into seen.Report.
            Assert.Equal(2, seen.Messages.Count)
            Assert.Contains("Do you wish to proceed?", seen.Messages(0))
            Assert.Equal("HEM to NHD conversion was successful.", seen.Messages(1))
            ' L1 counts once as a modified line and once for modified attributes, because EditHem
            ' changed both its shape and its source id. The point delete and the A2 add give the
            ' other counts, and nothing was added to points or deleted from areas.
            For Each line In {"Number of deleted point features: 1", "Number of modified line features: 1", "Number of line features with modified attributes: 1",
                              "Number of added area features: 1", "Number of added point features: 0", "Number of deleted area features: 0"}
                Assert.Contains(line, seen.Report)
            Next

            For Each kind In {"Point", "Line", "Area"}
                Assert.Equal(hemAfterEdits(kind), Rows(CType(Fc(ws, "NHD" & kind & "EventFC"), ITable), HemFieldsOf(kind)))
            Next
            ' A1 plus the added A2, and two points minus the deleted one.
            Assert.Equal(2, Fc(ws, "NHDAreaEventFC").FeatureCount(Nothing))
            Assert.Equal(1, Fc(ws, "NHDPointEventFC").FeatureCount(Nothing))
            ' the stamp is written under the HEM names, every class converted
            Assert.Equal(3, StampCount(ws))
            ' The NHD-ORIG row is kept, and HEM-1 rows are added for L1 and A2 under the NHD
            ' mixed-case field names.
            Assert.Equal({"Meta_ProcessID=HEM-1;Permanent_Identifier={A2}", "Meta_ProcessID=HEM-1;Permanent_Identifier={L1}", "Meta_ProcessID=NHD-ORIG;Permanent_Identifier={L1}"},
                         Rows(Tab(ws, "NHDFeatureToMetadata"), "Meta_ProcessID", "Permanent_Identifier"))
            Assert.Equal({"ContactOrganization=State;Meta_ProcessID=HEM-1;ProcessDescription=edited in HEM", "ContactOrganization=USGS;Meta_ProcessID=NHD-ORIG;ProcessDescription=original"},
                         Rows(Tab(ws, "NHDMetadata"), "ContactOrganization", "Meta_ProcessID", "ProcessDescription"))
            Assert.Equal({"Meta_ProcessID=HEM-1;Title=survey 2020", "Meta_ProcessID=NHD-ORIG;Title=NHD"}, Rows(Tab(ws, "NHDSourceCitation"), "Meta_ProcessID", "Title"))
            ' saved: the session is closed and the files hold the result
            Assert.False(CType(ws, IWorkspaceEdit).IsBeingEdited())
            Assert.Equal(2, FileRowCount(ws, "NHDAreaEventFC"))
            ' The edited source id is in the line file, not only in memory.
            Assert.Equal(1, FileRowCount(ws, "NHDLineEventFC", "Source_FeatureID = 'SRC-L1-EDITED'"))
            Assert.Equal(3, FileRowCount(ws, "HEM_EVENT_TABLES", "HEMTONHDDATE IS NOT NULL"))
        End Using
    End Sub

    <Fact>
    Public Sub UndoRestoresTheNhdClassesRemovesTheCopiedMetadataAndResetsTheStamps()
        Dim ws = NhdWorkspace()
        Dim original = NhdSnapshot(ws)
        Using app = NewApp(ws)
            ConvertToHem(ws, app)
            EditHem(ws)
            Assert.True(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), New Seen))
            ' Makes sure HEM to NHD changed something; otherwise the later match with the original
            ' would prove nothing.
            Assert.NotEqual(original, NhdSnapshot(ws))

            Dim seen As New Seen
            Assert.True(Run(Function() New clsCmdConvertHEMtoNHDUndo().CallUndoConversion(ws, app), seen))
            Assert.Equal(2, seen.Messages.Count)
            Assert.Contains("Do you wish to proceed?", seen.Messages(0))
            Assert.Equal("Undo HEM to NHD conversion was successful.", seen.Messages(1))
            For Each line In {"Completed rolling back changes to NHDPointEventFC", "Completed rolling back changes to NHDLineEventFC",
                              "Completed rolling back changes to NHDAreaEventFC", "Cleaned up the NHD Metadata tables.", "Cleaned up the NHD Processing Parameters table."}
                Assert.Contains(line, seen.Report)
            Next
        End Using

        ' Checked after the host is disposed. The NHD rows match the first snapshot again,
        ' including L1's shape and source id, the deleted point and the removed A2.
        Assert.Equal(original, NhdSnapshot(ws))
        Assert.Equal(0, StampCount(ws))
        ' Only the NHD-ORIG rows remain in each metadata table; the copied HEM-1 rows are gone.
        Assert.Equal({"Meta_ProcessID=NHD-ORIG"}, Rows(Tab(ws, "NHDFeatureToMetadata"), "Meta_ProcessID"))
        Assert.Equal({"Meta_ProcessID=NHD-ORIG"}, Rows(Tab(ws, "NHDMetadata"), "Meta_ProcessID"))
        Assert.Equal({"Meta_ProcessID=NHD-ORIG"}, Rows(Tab(ws, "NHDSourceCitation"), "Meta_ProcessID"))
        ' SchemaVersion stays 2.2, while Processing_Organization ends with a single space as its
        ' value.
        Assert.Equal({"ParameterName=Processing_Organization;ParameterValue= ", "ParameterName=SchemaVersion;ParameterValue=2.2"},
                     Rows(Tab(ws, "NHDProcessingParameters"), "ParameterName", "ParameterValue"))
        Assert.False(CType(ws, IWorkspaceEdit).IsBeingEdited())
        ' The added area is gone from the file as well.
        Assert.Equal(1, FileRowCount(ws, "NHDAreaEventFC"))
        Assert.Equal(0, FileRowCount(ws, "HEM_EVENT_TABLES", "HEMTONHDDATE IS NOT NULL"))
    End Sub

    ' ---- the refusals ----

    <Fact>
    Public Sub EveryJobRefusesAWorkspaceOfAnotherSchemaVersion()
        Dim ws = NhdWorkspace("2.1")
        Dim before = NhdSnapshot(ws)
        Using app = NewApp(ws)
            ' Each public entry point fails with this one message and no confirmation before it.
            For Each job In New Func(Of Boolean)() {Function() New clsCmdConvertNHDtoHEM().CallNHD2HEM(ws, app),
                                                 Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app),
                                                 Function() New clsCmdConvertHEMtoNHDUndo().CallUndoConversion(ws, app)}
                Dim seen As New Seen
                Assert.False(Run(job, seen))
                Assert.Equal({"You must select a valid NHD 2.2 database."}, seen.Messages.ToArray())
            Next
            ' the user's way: the command is enabled for the selected database and refuses on click
            Dim cmd As New clsCmdConvertNHDtoHEM()
            cmd.OnCreate(app)
            ' Enabled is True despite the wrong schema. The refusal comes only on click, with a
            ' different text from the entry points.
            Assert.True(cmd.Enabled)
            Dim clicked As New Seen
            Run(Function()
                    cmd.OnClick()
                    Return True
                End Function, clicked)
            Assert.Equal({"Schema version is not supported."}, clicked.Messages.ToArray())
        End Using
        ' None of the four attempts created anything, and the NHD rows are unchanged.
        Assert.False(Exists(ws, "NHDPointEventFC_Backup"))
        Assert.False(Exists(ws, "HEMPointEventFC"))
        Assert.False(Exists(ws, "HEM_EVENT_TABLES"))
        Assert.Equal(before, NhdSnapshot(ws))
    End Sub

    <Fact>
    Public Sub ConversionsAreNotRunTwiceAndUndoNeedsAConversion()
        Dim ws = NhdWorkspace()
        Using app = NewApp(ws)
            Dim seen As New Seen
            ' On a fresh database Undo fails because HEM_EVENT_TABLES does not exist yet.
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHDUndo().CallUndoConversion(ws, app), seen))
            Assert.Equal({"ERROR: The HEM_EVENT_TABLES table does not exist."}, seen.Messages.ToArray())

            ' NHD to HEM by the user's click; a second click is refused
            Dim cmd As New clsCmdConvertNHDtoHEM()
            cmd.OnCreate(app)
            Assert.True(cmd.Enabled)
            Dim first As New Seen
            Run(Function()
                    cmd.OnClick()
                    Return True
                End Function, first)
            ' Unlike CallNHD2HEM in ConvertToHem, the click path shows two dialogs: the
            ' confirmation and then the completion message.
            Assert.Equal(2, first.Messages.Count)
            Assert.Contains("Do you wish to proceed?", first.Messages(0))
            Assert.Equal("Convert NHD to HEM complete!", first.Messages(1))
            Assert.True(Exists(ws, "HEMLineEventFC"))
            Dim second As New Seen
            ' The command stays enabled after converting. The repeat is refused inside OnClick
            ' with one dialog, whose text may go on past the checked start.
            Assert.True(cmd.Enabled)
            Run(Function()
                    cmd.OnClick()
                    Return True
                End Function, second)
            Assert.Single(second.Messages)
            Assert.StartsWith("NHD2HEM has already been run for this database.", second.Messages(0))

            ' nothing to undo before HEM to NHD
            Dim early As New Seen
            ' With HEM classes but no stamps yet, Undo refuses.
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHDUndo().CallUndoConversion(ws, app), early))
            Assert.Equal({"HEM data has not been converted to NHD format."}, early.Messages.ToArray())

            ' a cancelled HEM to NHD changes nothing
            EditHem(ws)
            Dim before = NhdSnapshot(ws)
            ' Cancel on the confirmation makes the call return False. NHD rows and stamps stay as
            ' they were.
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), New Seen, cancelConfirmation:=True))
            Assert.Equal(before, NhdSnapshot(ws))
            Assert.Equal(0, StampCount(ws))

            Assert.True(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), New Seen))
            Dim converted = NhdSnapshot(ws)
            Dim again As New Seen
            ' Once stamped, a second HEM to NHD is refused and the NHD rows stay as converted.
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), again))
            Assert.Equal({"HEM data has already been converted to NHD format.  You may not convert again."}, again.Messages.ToArray())
            Assert.Equal(converted, NhdSnapshot(ws))
        End Using
    End Sub

    ' ---- what the stand-in must refuse for these jobs ----

    <Fact>
    Public Sub SchemaAndCursorRulesTheConversionsRelyOn()
        Dim ws = NhdWorkspace()
        Dim points = Fc(ws, "NHDPointEventFC")
        ' the field checker renames what the workspace cannot take, on clones
        Dim fields As IFieldsEdit = New Fields()
        fields.AddField(Fld("OBJECTID", esriFieldType.esriFieldTypeOID))
        ' Four of these five names need changing: one has a space, one clashes with the first
        ' after it is renamed, then Order and a name starting with a digit.
        fields.AddField(Fld("Reach Code", esriFieldType.esriFieldTypeString))
        fields.AddField(Fld("reach_code", esriFieldType.esriFieldTypeString))
        fields.AddField(Fld("Order", esriFieldType.esriFieldTypeInteger))
        fields.AddField(Fld("2nd", esriFieldType.esriFieldTypeInteger))
        ' Validate fills errors and fixedFields through ByRef parameters.
        Dim errors As IEnumFieldError = Nothing, fixedFields As IFields = Nothing
        Dim checker As IFieldChecker = New FieldChecker() With {.ValidateWorkspace = ws}
        checker.Validate(fields, errors, fixedFields)
        Assert.NotNull(errors)
        ' The space becomes an underscore, reach_code then clashes with Reach_Code and gets the
        ' suffix _1, Order gets a trailing underscore and 2nd a leading F.
        Assert.Equal({"OBJECTID", "Reach_Code", "reach_code_1", "Order_", "F2nd"}, Enumerable.Range(0, 5).Select(Function(i) fixedFields.Field(i).Name).ToArray())
        ' The input collection keeps its original names.
        Assert.Equal("Reach Code", fields.Field(1).Name)
        ' A field that needs no change is passed through as the same object.
        Assert.Same(fields.Field(0), fixedFields.Field(0))
        Dim clean As IEnumFieldError = Nothing
        ' The NHD point fields need no change, so the errors output stays Nothing.
        checker.Validate(points.Fields, clean, fixedFields)
        Assert.Null(clean)
        ' AlterDomain only under an exclusive lock, which unsaved edits refuse
        Dim edit = CType(points, IClassSchemaEdit)
        Dim domain = CType(ws, IWorkspaceDomains).DomainByName("EventType")
        ' Without an exclusive lock AlterDomain throws, even when the domain is Nothing.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() edit.AlterDomain("EventType", Nothing))
        CType(ws, IWorkspaceEdit).StartEditing(False)
        ' Storing even an unchanged feature inside the session leaves an unsaved edit, and the
        ' exclusive lock is refused while it stands.
        points.GetFeature(1).Store()
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() CType(points, ISchemaLock).ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock))
        ' Saving and stopping the session frees the class, so the exclusive lock succeeds next.
        CType(ws, IWorkspaceEdit).StopEditing(True)
        CType(points, ISchemaLock).ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)
        ' EventType is an integer domain. ReachCode is a string field, so attaching it throws,
        ' while the integer ComID accepts it.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() edit.AlterDomain("ReachCode", domain))
        edit.AlterDomain("ComID", domain)
        ' Returns to the shared lock before the class is read again.
        CType(points, ISchemaLock).ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
        Assert.Equal("EventType", points.Fields.Field(points.FindField("ComID")).Domain.Name)
        ' deletes and updates go through update cursors only
        Dim search = points.Search(Nothing, False)
        search.NextFeature()
        ' A search cursor cannot delete. The update cursor below deletes P2, leaving one point.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() search.DeleteFeature())
        Dim update = points.Update(New QueryFilter With {.WhereClause = "Permanent_Identifier = '{P2}'"}, False)
        update.NextFeature()
        update.DeleteFeature()
        Assert.Equal(1, points.FeatureCount(Nothing))
        ' the class extension and the feature dataset are kept
        Assert.Equal(NhdExtension, CStr(points.EXTCLSID.Value))
        Assert.Equal("Hydrography", ws.DatasetNames(esriDatasetType.esriDTFeatureDataset).Next().Name)
    End Sub

    ' ---- failures close the edit session and keep nothing ----

    <Fact>
    Public Sub AFailedHemToNhdOrUndoDiscardsItsEditsAndClosesTheEditSession()
        ' Without Processing_Organization, so that Undo fails later in this test.
        Dim ws = NhdWorkspace(withOrganization:=False)
        Using app = NewApp(ws)
            ConvertToHem(ws, app)
            EditHem(ws)
            ' two NHD lines with one Permanent_Identifier stop HEM to NHD after the points were converted
            AddEvent(Fc(ws, "NHDLineEventFC"), "{L2}", "LINESTRING (-76.8 38.1, -76.7 38.1)", "02070010000004", 23, 57201, "FMeasure", 90.0, "TMeasure", 100.0)
            Dim before = NhdSnapshot(ws)
            Dim seen As New Seen
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), seen))
            ' The failure comes in the line step, after the points were converted. Yet the point
            ' changes are discarded too: snapshot and stamps match their values before the call.
            Assert.Contains("line modifications failed!", seen.Messages)
            Assert.False(CType(ws, IWorkspaceEdit).IsBeingEdited())
            Assert.Equal(before, NhdSnapshot(ws))
            Assert.Equal(0, StampCount(ws))
            ' The file holds no stamps either.
            Assert.Equal(0, FileRowCount(ws, "HEM_EVENT_TABLES", "HEMTONHDDATE IS NOT NULL"))

            ' without the duplicate it converts; Undo then fails on the missing Processing_Organization row
            Fc(ws, "NHDLineEventFC").GetFeature(3).Delete()
            ' With the duplicate removed, HEM to NHD succeeds.
            Assert.True(Run(Function() New clsCmdConvertHEMtoNHD().CallHEM2NHD(ws, app), New Seen))
            Dim converted = NhdSnapshot(ws)
            Dim undo As New Seen
            Assert.False(Run(Function() New clsCmdConvertHEMtoNHDUndo().CallUndoConversion(ws, app), undo))
            ' Undo fails in its parameters step. The NHD rows stay in their converted state and
            ' all three stamps remain.
            Assert.Contains("UpdateNHDProcessingParameters function failed!", undo.Messages)
            Assert.False(CType(ws, IWorkspaceEdit).IsBeingEdited())
            Assert.Equal(converted, NhdSnapshot(ws))
            Assert.Equal(3, StampCount(ws))
        End Using
    End Sub

    ' ---- the three jobs as a user does them in the stand-in ArcCatalog ----

    <Fact>
    Public Sub InTheStandInArcCatalogTheToolbarConvertsTheSampleDataBothWaysAndUndoes()
        ' Sample XML data sits four directory levels above the test binaries, under stubs/data. It
        ' is copied into a fresh temp folder so the run never changes the shared files.
        Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "data")
        Dim folder As String = Path.Combine(Path.GetTempPath(), "convhost_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each f In Directory.GetFiles(source, "*.xml")
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        ' Sorted Permanent_Identifier values of a class, used to compare which features exist.
        Dim ids = Function(ws As IWorkspace, name As String) Rows(CType(Fc(ws, name), ITable), "Permanent_Identifier")
        ' Permanent_Identifier of the sample line whose source id the user edit changes.
        Const Edited As String = "{E2000000-0000-4000-8000-000000000001}"
        Using app As New StandIn.Hosts.ArcCatalogApplication()
            ' selectIt makes the opened database the selected object, which is where ws is taken
            ' from below.
            app.OpenWorkspace(folder, selectIt:=True)
            app.LoadAddIn(GetType(clsEditEvents).Assembly)
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
            app.Show()
            ' DoEvents lets the shown window process its pending messages before any command runs.
            Application.DoEvents()
            ' Points module state at this host, replacing any application set earlier through
            ' NewApp.
            VELVATEC.EVVALIN.DORDEZO.mdlShared.Application = app
            Dim ws As IWorkspace = CType(app.SelectedObject, IGxDatabase).Workspace
            Dim kinds = {"Point", "Line", "Area"}
            Dim before = kinds.ToDictionary(Function(k) k, Function(k) ids(ws, "NHD" & k & "EventFC"))
            ' The edited line's row before any job, used at the end to check that Undo restores
            ' its source id.
            Dim editedBefore = Rows(CType(Fc(ws, "NHDLineEventFC"), ITable), "Permanent_Identifier", "Source_FeatureID").Single(Function(r) r.Contains(Edited))
            Dim click = Function(progId As String) As Seen
                            Dim seen As New Seen
                            ' Status bar text before the click. The check after it passes if the
                            ' text is unchanged or holds no Exception, and its message names the
                            ' command and the text.
                            Dim status As String = app.StatusBar.Message(0)
                            Run(Function()
                                    ' Finds the toolbar command by the UID built from its prog id
                                    ' and executes it, inside Run so that its dialogs are
                                    ' answered.
                                    app.CommandBars.Find(New UID With {.Value = "VELVATEC.EVVALIN.DORDEZO." & progId}, False, False).Execute()
                                    Return True
                                End Function, seen)
                            Dim after As String = app.StatusBar.Message(0)
                            Assert.True(after = status OrElse Not after.Contains("Exception"), progId & ": " & after)
                            Return seen
                        End Function

            Dim c3 = click("clsCmdConvertNHDtoHEM")
            Assert.Equal("Convert NHD to HEM complete!", c3.Messages.LastOrDefault())
            ' Three points in the HEM copy, with the same ids as the NHD class.
            Assert.Equal(3, Fc(ws, "HEMPointEventFC").FeatureCount(Nothing))
            Assert.Equal(before("Point"), ids(ws, "HEMPointEventFC"))

            ' the user's HEM edits: one line attribute, one point deleted, one area added
            Dim line = Fc(ws, "HEMLineEventFC")
            Dim cur = line.Update(New QueryFilter With {.WhereClause = "PERMANENT_IDENTIFIER = '" & Edited & "'"}, False)
            Dim lf = cur.NextFeature()
            lf.Value(line.FindField("SOURCE_FEATUREID")) = "TS-2201-EDITED"
            CType(cur, ICursor).UpdateRow(lf)
            Dim points = Fc(ws, "HEMPointEventFC")
            ' Deletes whichever point the search returns first, through the feature itself rather
            ' than the cursor.
            points.Search(Nothing, False).NextFeature().Delete()
            Dim area = Fc(ws, "HEMAreaEventFC")
            ' An existing area serves as template: its shape and every editable non-OID,
            ' non-geometry value are copied. A new Permanent_Identifier is then set so the added
            ' feature has its own id.
            Dim template = area.Search(Nothing, False).NextFeature()
            Dim added = area.CreateFeature()
            added.Shape = template.ShapeCopy
            For i As Integer = 0 To area.Fields.FieldCount - 1
                Dim fld = area.Fields.Field(i)
                If fld.Editable AndAlso fld.Type <> esriFieldType.esriFieldTypeGeometry AndAlso fld.Type <> esriFieldType.esriFieldTypeOID Then added.Value(i) = template.Value(i)
            Next
            added.Value(area.FindField("PERMANENT_IDENTIFIER")) = "{E3000000-0000-4000-8000-0000000000A9}"
            added.Store()

            Dim c4 = click("clsCmdConvertHEMtoNHD")
            Assert.Equal("HEM to NHD conversion was successful.", c4.Messages.LastOrDefault())
            ' A report appeared and was read before the timer closed it.
            Assert.NotNull(c4.Report)
            Assert.Contains("Number of deleted point features: 1", c4.Report)
            Assert.Contains("Number of added area features: 1", c4.Report)
            For Each k In kinds
                Assert.Equal(ids(ws, "HEM" & k & "EventFC"), ids(ws, "NHD" & k & "EventFC"))
            Next
            ' The prefixes are stripped to leave "id;value", so the edited line must show its new
            ' source id in NHD.
            Assert.Contains(Edited & ";TS-2201-EDITED", Rows(CType(Fc(ws, "NHDLineEventFC"), ITable), "Permanent_Identifier", "Source_FeatureID").Select(Function(r) r.Replace("Permanent_Identifier=", "").Replace("Source_FeatureID=", "")))

            Dim c5 = click("clsCmdConvertHEMtoNHDUndo")
            Assert.Equal("Undo HEM to NHD conversion was successful.", c5.Messages.LastOrDefault())
            For Each k In kinds
                Assert.Equal(before(k), ids(ws, "NHD" & k & "EventFC"))
            Next
            ' Undo brings back the original source id of the edited line.
            Assert.Equal(editedBefore, Rows(CType(Fc(ws, "NHDLineEventFC"), ITable), "Permanent_Identifier", "Source_FeatureID").Single(Function(r) r.Contains(Edited)))
            ' Closed explicitly before Using disposes the host.
            app.Close()
        End Using
    End Sub

End Class
