' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the workspace runtime, a folder of XML tables; not ESRI's library.
'
' THE WORKSPACE FORMAT (what the FileGDB, Access and Shapefile factories open and create)
'
' A workspace is a folder (for example "sample.gdb"; Create adds ".gdb" or ".mdb"; any existing folder opens).
'   <Name>.xml        one table or feature class, written by DataTable.WriteXml(path, XmlWriteMode.WriteSchema)
'                     and read back by DataTable.ReadXml(path). The dataset name is the file name without ".xml"
'                     (the DataTable's TableName is the same name). Names are matched whatever their case.
'   GDB_Domains.xml   the workspace's coded value domains (a DataTable "GDB_Domains", same writer): one row per
'                     code with the columns Name, Description, FieldType, MergePolicy, SplitPolicy (enum member
'                     names, e.g. "esriFieldTypeInteger"), Code (the value as text), CodeName. A domain without codes
'                     is one row with Code null. Create writes an empty one; a folder without it has no domains.
' Columns: one DataColumn per field, in field order, with these CLR types: OID and Integer Int32, SmallInteger
'   Int16, Single Single, Double Double, String String, Date DateTime (DateTimeMode Unspecified), GUID and
'   GlobalID String, Geometry String (the shape as WKT from GeometryConvert.ToWkt: "POINT (x y)",
'   "LINESTRING M (x y m, ...)", "MULTIPOLYGON (...)"; XYM where the class is M-aware; null = no shape).
'   Field defaults are DataColumn.DefaultValue. Column ExtendedProperties (all strings):
'     FieldType   esriFieldType member name, e.g. "esriFieldTypeOID", "esriFieldTypeGeometry" (missing: taken from
'                 the CLR type, Int32 -> Integer, String -> String, ...)
'     AliasName   the field alias (missing: the name)      Length      string length ("0" or missing: none)
'     IsNullable  "True"/"False" (missing: True)           Domain      name of a domain in GDB_Domains.xml
' Table ExtendedProperties (all strings; all optional):
'     OIDFieldName    name of the OID column (missing: the column whose FieldType is esriFieldTypeOID; a table
'                     without one gets "OBJECTID" numbered 1..n when loaded)
'     ShapeType       esriGeometryType member name, e.g. "esriGeometryPolyline" (a feature class is a table with
'                     a column of FieldType esriFieldTypeGeometry)
'     MAware          "True" for an M-aware feature class
'     FeatureDataset  the feature dataset holding the class ("" or missing: none); datasets exist through this
'                     (an empty one made by CreateFeatureDataset lasts while the workspace is open: it is written
'                     only through the classes created in it)
'     SpatialReference "GEOGCS <factory code>" or "PROJCS <factory code>", e.g. "GEOGCS 4269" (NAD83)
'     AliasName, CLSID (e.g. "esriGeoDatabase.Feature"), EXTCLSID (the class extension's UID value, when created
'                     with one), ObjectClassID (a number unique in the workspace)
'   Polyline and polygon classes created here get Shape_Length (and Shape_Area) Double fields, kept up to date
'   on every store, as a file geodatabase does.
'
' THE RUNTIME (contracts for the hosts and the other parts of the stand-in)
' - The same folder always gives the same Workspace object, and a dataset name the same Table/FeatureClass.
' - Edits: rows stored outside an edit session are written to their file at once (an insert cursor opened with
'   buffering writes at Flush). Inside a session (IWorkspaceEdit.StartEditing) they stay in memory until
'   StopEditing(True) writes the changed tables; StopEditing(False) reloads them from their files.
'   Edit operations are journalled: AbortEditOperation() restores the rows changed since StartEditOperation,
'   UndoEditOperation() those of the last stopped operation (both are members of IWorkspaceEdit here).
' - Event RowChanged(row, created): raised by IRow.Store while the workspace is being edited; created is True on
'   the first Store of a row made by CreateRow/CreateFeature. Insert and update cursors do not raise it.
' - New SelectionSet(table) builds a selection set for a host (Add(oid), Remove(oid), Clear(), IDs, Target).
' - Schema locks: ChangeSchemaLock(exclusive) is refused while the class has unsaved edits in an edit session;
'   AlterDomain needs the exclusive lock and a domain of the workspace whose field type is the field's.
' - Cursors: rows are deleted or updated only through an update cursor, inserted only through an insert cursor.
' - Workspace.IsWorkspaceFolder(path) tells a host's folder tree which folders to show as workspaces.
' - Not an IRemoteDatabaseWorkspace; one version, DEFAULT; no owner or database qualifiers in names.
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices

Namespace ESRI.ArcGIS.Geodatabase

    Public Delegate Sub RowChangedEventHandler(ByVal row As IRow, ByVal created As Boolean)

    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspace2, IWorkspaceEdit2, ISQLSyntax, IDataset, IDatabaseConnectionInfo,
            IWorkspaceDomains, IVersionedWorkspace, ITransactions, IGeodatabaseRelease2, IDatabaseCompact, IWorkspaceProperties,
            IWorkspaceConfiguration

        Friend Const DomainsFile As String = "GDB_Domains"
        Private Shared ReadOnly _open As New Dictionary(Of String, Workspace)(StringComparer.OrdinalIgnoreCase)

        Private ReadOnly _path As String
        Friend ReadOnly Folder As String
        Private ReadOnly _isDirectory As Boolean
        Private ReadOnly _tables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _datasets As New Dictionary(Of String, FeatureDataset)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _domains As New List(Of IDomain)

        Private _editing As Boolean
        Private _operation As List(Of Change)
        Private ReadOnly _journaled As New HashSet(Of Tuple(Of Table, Integer))
        Private ReadOnly _undo As New Stack(Of List(Of Change))
        Private ReadOnly _dirty As New HashSet(Of Table)

        ''' <summary>Raised by IRow.Store while the workspace is being edited (created: first store of a new row).</summary>
        Public Event RowChanged As RowChangedEventHandler

        Private Class Change
            Public Table As Table
            Public Oid As Integer
            Public Before As Object()
        End Class

        Private Sub New(ByVal path As String, ByVal folder As String, ByVal isDirectory As Boolean)
            _path = path
            Me.Folder = folder
            _isDirectory = isDirectory
            LoadDomains()
            Scan()
        End Sub

        ' ---- opening and creating (the factories call these) ----

        Private Shared Function FullFolder(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Throw New COMException("No workspace path was given.")
            Dim p As String = path.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            p = System.IO.Path.GetFullPath(p)
            If p.Length > 1 Then p = p.TrimEnd(System.IO.Path.DirectorySeparatorChar)
            Return p
        End Function

        ''' <summary>The workspace of a folder (the same object for the same folder); throws when the folder does not exist.</summary>
        Public Shared Function OpenFolder(ByVal path As String, Optional ByVal isDirectory As Boolean = False) As Workspace
            Dim folder As String = FullFolder(path)
            SyncLock _open
                Dim ws As Workspace = Nothing
                If _open.TryGetValue(folder, ws) Then Return ws
                If Not Directory.Exists(folder) Then Throw New COMException("The workspace does not exist: " & path)
                Dim shown As String = path
                If shown.Length > 1 Then shown = shown.TrimEnd("\"c, "/"c)
                ws = New Workspace(shown, folder, isDirectory)
                _open(folder) = ws
                Return ws
            End SyncLock
        End Function

        ''' <summary>For a host's folder tree: a folder named *.gdb or *.mdb, or one holding GDB_Domains.xml.</summary>
        Public Shared Function IsWorkspaceFolder(ByVal path As String) As Boolean
            Dim folder As String = FullFolder(path)
            If Not Directory.Exists(folder) Then Return False
            Dim ext As String = System.IO.Path.GetExtension(folder).ToLowerInvariant()
            Return ext = ".gdb" OrElse ext = ".mdb" OrElse File.Exists(System.IO.Path.Combine(folder, DomainsFile & ".xml"))
        End Function

        ''' <summary>Creates the folder parent\name (with the extension added when missing) and an empty domain file.</summary>
        Friend Shared Function CreateFolder(ByVal parent As String, ByVal name As String, ByVal extension As String) As IWorkspaceName
            If extension <> "" AndAlso Not name.EndsWith(extension, StringComparison.OrdinalIgnoreCase) Then name &= extension
            Dim sep As String = If(parent.Contains("\") AndAlso Not parent.Contains("/"), "\", "/")
            Dim path As String = parent.TrimEnd("\"c, "/"c) & sep & name
            Dim folder As String = FullFolder(path)
            If Directory.Exists(folder) Then Throw New COMException("The workspace already exists: " & path)
            Directory.CreateDirectory(folder)
            WriteDomains(folder, New List(Of IDomain))
            Return New WorkspaceName(path, extension = "")
        End Function

        Friend Shared Function PathOf(ByVal connectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet) As String
            If connectionProperties Is Nothing Then Throw New COMException("No connection properties.")
            Dim p As Object = connectionProperties.GetProperty("DATABASE")
            If p Is Nothing Then Throw New COMException("The connection properties name no DATABASE.")
            Return CStr(p)
        End Function

        ' ---- datasets ----

        ''' <summary>Loads the tables whose files appeared since the last look.</summary>
        Private Sub Scan()
            For Each file As String In Directory.GetFiles(Folder, "*.xml")
                Dim name As String = System.IO.Path.GetFileNameWithoutExtension(file)
                If String.Equals(name, DomainsFile, StringComparison.OrdinalIgnoreCase) OrElse _tables.ContainsKey(name) Then Continue For
                Dim t As Table = Table.Load(Me, name, file)
                If t IsNot Nothing Then _tables(name) = t
            Next
            ' dBASE tables (stubs/Geodatabase/DbfTable.vb), as a shapefile workspace lists them
            For Each file As String In Directory.GetFiles(Folder, "*.dbf")
                Dim name As String = System.IO.Path.GetFileNameWithoutExtension(file)
                If _tables.ContainsKey(name) Then Continue For
                Dim t As Table = Table.LoadDbf(Me, name, file)
                If t IsNot Nothing Then _tables(name) = t
            Next
        End Sub

        Friend Function FileOf(ByVal name As String) As String
            Return System.IO.Path.Combine(Folder, name & ".xml")
        End Function

        Friend Function NextClassID() As Integer
            Return _tables.Values.Select(Function(t) t.ClassID).DefaultIfEmpty(0).Max() + 1
        End Function

        Private Shared Function BareName(ByVal name As String) As String
            If name Is Nothing Then Return ""
            For Each ext As String In {".dbf", ".shp", ".xml"}
                If name.EndsWith(ext, StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - ext.Length)
            Next
            Dim i As Integer = name.LastIndexOf("."c)
            If i >= 0 Then name = name.Substring(i + 1)
            Return name
        End Function

        Friend Function FindTable(ByVal name As String) As Table
            Dim t As Table = Nothing
            name = BareName(name)
            If _tables.TryGetValue(name, t) Then Return t
            Scan()
            If _tables.TryGetValue(name, t) Then Return t
            Return Nothing
        End Function

        Friend Function FindDataset(ByVal name As String) As FeatureDataset
            name = BareName(name)
            Dim key As String = DatasetNamesOf().FirstOrDefault(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If key Is Nothing Then Return Nothing
            Dim fd As FeatureDataset = Nothing
            If Not _datasets.TryGetValue(key, fd) Then
                fd = New FeatureDataset(Me, key)
                _datasets(key) = fd
            End If
            Return fd
        End Function

        Private Function DatasetNamesOf() As List(Of String)
            Scan()
            Return _tables.Values.OfType(Of FeatureClass)().Select(Function(f) f.DatasetName).Where(Function(n) n <> "").Concat(_datasets.Keys).Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        Friend Function ClassesIn(ByVal datasetName As String) As List(Of FeatureClass)
            Scan()
            Return _tables.Values.OfType(Of FeatureClass)().Where(Function(f) String.Equals(f.DatasetName, datasetName, StringComparison.OrdinalIgnoreCase)).OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        Friend Function OpenByName(ByVal name As String, ByVal type As esriDatasetType) As Object
            If type = esriDatasetType.esriDTFeatureDataset Then Return OpenFeatureDataset(name)
            If type = esriDatasetType.esriDTFeatureClass Then Return OpenFeatureClass(name)
            Return OpenTable(name)
        End Function

        Friend Sub Forget(ByVal t As Table)
            _tables.Remove(t.Name)
            _dirty.Remove(t)
        End Sub

        Friend Function CreateClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As ESRI.ArcGIS.esriSystem.UID, ByVal extclsid As ESRI.ArcGIS.esriSystem.UID, ByVal shapeFieldName As String, ByVal datasetName As String, ByVal feature As Boolean) As Table
            If String.IsNullOrEmpty(name) Then Throw New COMException("A dataset needs a name.")
            If FindTable(name) IsNot Nothing OrElse FindDataset(name) IsNot Nothing Then Throw New COMException("The dataset already exists: " & name)
            If fields Is Nothing Then Throw New COMException("A dataset needs fields.")
            If feature AndAlso Not String.IsNullOrEmpty(shapeFieldName) Then
                For i As Integer = 0 To fields.FieldCount - 1
                    Dim f As IField = fields.Field(i)
                    If f IsNot Nothing AndAlso f.Type = esriFieldType.esriFieldTypeGeometry AndAlso Not String.Equals(f.Name, shapeFieldName, StringComparison.OrdinalIgnoreCase) Then
                        Throw New COMException("The shape field name " & shapeFieldName & " is not the name of the geometry field " & f.Name & ".")
                    End If
                Next
            End If
            Dim t As Table = Table.Create(Me, name, fields, clsid, shapeFieldName, datasetName, feature)
            If extclsid IsNot Nothing AndAlso extclsid.Value IsNot Nothing Then t.Data.ExtendedProperties("EXTCLSID") = extclsid.Value.ToString()
            _tables(name) = t
            t.Save()
            Return t
        End Function

        ' ---- domains ----

        Private Sub LoadDomains()
            Dim file As String = FileOf(DomainsFile)
            If Not System.IO.File.Exists(file) Then Return
            Dim dt As New DataTable()
            dt.ReadXml(file)
            For Each r As DataRow In dt.Rows
                Dim name As String = CStr(r("Name"))
                Dim d As CodedValueDomain = TryCast(_domains.FirstOrDefault(Function(x) x.Name = name), CodedValueDomain)
                If d Is Nothing Then
                    d = New CodedValueDomain With {.Name = name, .Description = If(IsDBNull(r("Description")), "", CStr(r("Description")))}
                    d.FieldType = EnumValue(r("FieldType"), esriFieldType.esriFieldTypeInteger)
                    d.MergePolicy = EnumValue(r("MergePolicy"), esriMergePolicyType.esriMPTDefaultValue)
                    d.SplitPolicy = EnumValue(r("SplitPolicy"), esriSplitPolicyType.esriSPTDefaultValue)
                    _domains.Add(d)
                End If
                If Not IsDBNull(r("Code")) Then
                    d.AddCode(Convert.ChangeType(r("Code"), Table.ClrType(d.FieldType), Globalization.CultureInfo.InvariantCulture), If(IsDBNull(r("CodeName")), "", CStr(r("CodeName"))))
                End If
            Next
        End Sub

        Friend Shared Function EnumValue(Of T As Structure)(ByVal value As Object, ByVal fallback As T) As T
            Dim result As T
            If value Is Nothing OrElse IsDBNull(value) OrElse Not [Enum].TryParse(CStr(value), True, result) Then Return fallback
            Return result
        End Function

        Private Shared Sub WriteDomains(ByVal folder As String, ByVal domains As List(Of IDomain))
            Dim dt As New DataTable(DomainsFile)
            For Each c As String In {"Name", "Description", "FieldType", "MergePolicy", "SplitPolicy", "Code", "CodeName"}
                dt.Columns.Add(c, GetType(String))
            Next
            For Each d As IDomain In domains
                Dim codes = If(TryCast(d, CodedValueDomain)?.Codes, New List(Of KeyValuePair(Of Object, String)))
                Dim head As Object() = {d.Name, d.Description, d.FieldType.ToString(), d.MergePolicy.ToString(), d.SplitPolicy.ToString()}
                If codes.Count = 0 Then dt.Rows.Add(head.Concat({DBNull.Value, DBNull.Value}).ToArray())
                For Each c In codes
                    dt.Rows.Add(head.Concat({Convert.ToString(c.Key, Globalization.CultureInfo.InvariantCulture), c.Value}).ToArray())
                Next
            Next
            dt.WriteXml(System.IO.Path.Combine(folder, DomainsFile & ".xml"), XmlWriteMode.WriteSchema)
        End Sub

        Public Function AddDomain(ByVal Domain As IDomain) As Integer Implements IWorkspaceDomains.AddDomain
            If Domain Is Nothing OrElse String.IsNullOrEmpty(Domain.Name) Then Throw New COMException("A domain needs a name.")
            If DomainByName(Domain.Name) IsNot Nothing Then Throw New COMException("The domain already exists: " & Domain.Name)
            _domains.Add(Domain)
            WriteDomains(Folder, _domains)
            Return _domains.Count
        End Function

        Public ReadOnly Property DomainByName(ByVal Name As String) As IDomain Implements IWorkspaceDomains.DomainByName
            Get
                Return _domains.FirstOrDefault(Function(d) String.Equals(d.Name, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ' ---- IWorkspace, IWorkspace2, IFeatureWorkspace ----

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property [Type] As esriWorkspaceType Implements IWorkspace.Type
            Get
                Return esriWorkspaceType.esriLocalDatabaseWorkspace
            End Get
        End Property

        Public Function IsDirectory() As Boolean Implements IWorkspace.IsDirectory
            Return _isDirectory
        End Function

        Public ReadOnly Property DatasetNames(ByVal DatasetType As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                Scan()
                Select Case DatasetType
                    Case esriDatasetType.esriDTFeatureDataset
                        Return New EnumDatasetName(DatasetNamesOf().Select(Function(n) New DatasetName(Me, n, DatasetType)))
                    Case esriDatasetType.esriDTFeatureClass
                        Return New EnumDatasetName(_tables.Values.OfType(Of FeatureClass)().Where(Function(f) f.DatasetName = "").OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase).Select(Function(f) New DatasetName(Me, f.Name, DatasetType)))
                    Case esriDatasetType.esriDTTable
                        Return New EnumDatasetName(_tables.Values.Where(Function(t) Not TypeOf t Is FeatureClass).OrderBy(Function(t) t.Name, StringComparer.OrdinalIgnoreCase).Select(Function(t) New DatasetName(Me, t.Name, DatasetType)))
                End Select
                Return New EnumDatasetName(Enumerable.Empty(Of DatasetName)())
            End Get
        End Property

        Public ReadOnly Property NameExists(ByVal DatasetType As esriDatasetType, ByVal Name As String) As Boolean Implements IWorkspace2.NameExists
            Get
                If DatasetType = esriDatasetType.esriDTFeatureDataset Then Return FindDataset(Name) IsNot Nothing
                Dim t As Table = FindTable(Name)
                If t Is Nothing Then Return False
                If DatasetType = esriDatasetType.esriDTFeatureClass Then Return TypeOf t Is FeatureClass
                If DatasetType = esriDatasetType.esriDTTable Then Return Not TypeOf t Is FeatureClass
                Return False
            End Get
        End Property

        Public Function OpenTable(ByVal Name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Dim t As Table = FindTable(Name)
            If t Is Nothing Then Throw New COMException("The table was not found: " & Name)
            Return t
        End Function

        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Dim fc As FeatureClass = TryCast(FindTable(Name), FeatureClass)
            If fc Is Nothing Then Throw New COMException("The feature class was not found: " & Name)
            Return fc
        End Function

        Public Function OpenFeatureDataset(ByVal Name As String) As IFeatureDataset Implements IFeatureWorkspace.OpenFeatureDataset
            Dim fd As FeatureDataset = FindDataset(Name)
            If fd Is Nothing Then Throw New COMException("The feature dataset was not found: " & Name)
            Return fd
        End Function

        Public Function CreateTable(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal ConfigKeyword As String) As ITable Implements IFeatureWorkspace.CreateTable
            Return CreateClass(Name, Fields, CLSID, EXTCLSID, Nothing, "", False)
        End Function

        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Return CType(CreateClass(Name, Fields, CLSID, EXTCLSID, ShapeFieldName, "", True), IFeatureClass)
        End Function

        ''' <summary>An empty feature dataset (classes created in it take its spatial reference when they have none).</summary>
        Public Function CreateFeatureDataset(ByVal Name As String, ByVal SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference) As IFeatureDataset Implements IFeatureWorkspace.CreateFeatureDataset
            If String.IsNullOrEmpty(Name) Then Throw New COMException("A dataset needs a name.")
            If FindTable(Name) IsNot Nothing OrElse FindDataset(Name) IsNot Nothing Then Throw New COMException("The dataset already exists: " & Name)
            Dim fd As New FeatureDataset(Me, BareName(Name), SpatialReference)
            _datasets(fd.Name) = fd
            Return fd
        End Function

        ' ---- edit sessions and the operation journal ----

        ''' <summary>True between StartEditing and StopEditing.</summary>
        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return _editing
        End Function

        ''' <summary>True when rows of t changed in the open edit session are not saved yet.</summary>
        Friend Function HasUnsavedEdits(ByVal t As Table) As Boolean
            Return _editing AndAlso _dirty.Contains(t)
        End Function

        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            If _editing Then Throw New COMException("The workspace is already being edited.")
            _editing = True
            _operation = Nothing
            _undo.Clear()
            _dirty.Clear()
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If Not _editing Then Return
            For Each t As Table In _dirty.ToList()
                If saveEdits Then t.Save() Else t.Reload()
            Next
            _dirty.Clear()
            _undo.Clear()
            _operation = Nothing
            _editing = False
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            If Not _editing OrElse _operation IsNot Nothing Then Return
            _operation = New List(Of Change)
            _journaled.Clear()
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            If _operation Is Nothing Then Return
            If _operation.Count > 0 Then _undo.Push(_operation)
            _operation = Nothing
        End Sub

        ''' <summary>Restores the rows changed since StartEditOperation and ends the operation.</summary>
        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            If _operation Is Nothing Then Return
            Dim changes As List(Of Change) = _operation
            _operation = Nothing
            Restore(changes)
        End Sub

        ''' <summary>Restores the rows changed by the last stopped edit operation.</summary>
        Public Sub UndoEditOperation() Implements IWorkspaceEdit.UndoEditOperation
            If _operation IsNot Nothing OrElse _undo.Count = 0 Then Return
            Restore(_undo.Pop())
        End Sub

        Public ReadOnly Property IsInEditOperation As Boolean Implements IWorkspaceEdit2.IsInEditOperation
            Get
                Return _operation IsNot Nothing
            End Get
        End Property

        Private Sub Restore(ByVal changes As List(Of Change))
            For i As Integer = changes.Count - 1 To 0 Step -1
                changes(i).Table.RestoreRow(changes(i).Oid, changes(i).Before)
                _dirty.Add(changes(i).Table)
            Next
        End Sub

        ''' <summary>Called before a row of t changes: journals its old values in the open operation.</summary>
        Friend Sub BeforeChange(ByVal t As Table, ByVal oid As Integer)
            If Not _editing Then Return
            _dirty.Add(t)
            If _operation Is Nothing OrElse Not _journaled.Add(Tuple.Create(t, oid)) Then Return
            Dim r As DataRow = t.FindRow(oid)
            _operation.Add(New Change With {.Table = t, .Oid = oid, .Before = If(r Is Nothing, Nothing, r.ItemArray)})
        End Sub

        ''' <summary>Called after rows of t changed: written at once outside an edit session (unless deferred).</summary>
        Friend Sub AfterChange(ByVal t As Table, Optional ByVal defer As Boolean = False)
            If Not _editing AndAlso Not defer Then t.Save()
        End Sub

        Friend Sub OnRowStored(ByVal row As IRow, ByVal created As Boolean)
            If _editing Then RaiseEvent RowChanged(row, created)
        End Sub

        Private _inTransaction As Boolean

        Public Sub StartTransaction() Implements ITransactions.StartTransaction
            _inTransaction = True
        End Sub

        Public Sub CommitTransaction() Implements ITransactions.CommitTransaction
            _inTransaction = False
        End Sub

        ''' <summary>Ends the transaction; rows outside an edit session are written as they are stored, so none is taken back.</summary>
        Public Sub AbortTransaction() Implements ITransactions.AbortTransaction
            _inTransaction = False
        End Sub

        Public ReadOnly Property InTransaction As Boolean Implements ITransactions.InTransaction
            Get
                Return _inTransaction
            End Get
        End Property

        ' ---- ISQLSyntax, IDatabaseConnectionInfo, versions, properties ----

        Public Sub ParseTableName(ByVal FullName As String, ByRef dbName As String, ByRef ownerName As String, ByRef TableName As String) Implements ISQLSyntax.ParseTableName
            dbName = ""
            ownerName = ""
            TableName = If(FullName, "")
            Dim i As Integer = TableName.LastIndexOf("."c)
            If i >= 0 Then TableName = TableName.Substring(i + 1)
        End Sub

        Public Function QualifyTableName(ByVal dbName As String, ByVal ownerName As String, ByVal TableName As String) As String Implements ISQLSyntax.QualifyTableName
            Return TableName
        End Function

        Public ReadOnly Property ConnectedDatabase As String Implements IDatabaseConnectionInfo.ConnectedDatabase
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property ConnectedUser As String Implements IDatabaseConnectionInfo.ConnectedUser
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property Versions As IEnumVersionInfo Implements IVersionedWorkspace.Versions
            Get
                Return New EnumVersionInfo()
            End Get
        End Property

        Public Function FindVersion(ByVal Name As String) As IWorkspace Implements IVersionedWorkspace.FindVersion
            If Name IsNot Nothing AndAlso Name.EndsWith("DEFAULT", StringComparison.OrdinalIgnoreCase) Then Return Me
            Throw New COMException("The version was not found: " & Name)
        End Function

        Public ReadOnly Property CurrentRelease As Boolean Implements IGeodatabaseRelease2.CurrentRelease
            Get
                Return True
            End Get
        End Property

        Public Sub Compact() Implements IDatabaseCompact.Compact
        End Sub

        Public ReadOnly Property [Property](ByVal PropertyGroup As esriWorkspacePropertyGroupType, ByVal PropertyType As Integer) As IWorkspaceProperty Implements IWorkspaceProperties.Property
            Get
                Return New WorkspaceProperty()
            End Get
        End Property

        Public ReadOnly Property ConfigurationKeywords As IEnumConfigurationKeyword Implements IWorkspaceConfiguration.ConfigurationKeywords
            Get
                Return New EnumConfigurationKeyword()
            End Get
        End Property

        ' ---- IDataset ----

        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return System.IO.Path.GetFileName(Folder)
            End Get
        End Property

        Public ReadOnly Property FullName As ESRI.ArcGIS.esriSystem.IName Implements IDataset.FullName
            Get
                Return New WorkspaceName(_path, _isDirectory)
            End Get
        End Property

        Private ReadOnly Property WorkspaceOfDataset As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return False
        End Function

        Public Sub Delete() Implements IDataset.Delete
            Throw New COMException("A workspace cannot be deleted.")
        End Sub

        ' ---- small objects ----

        Private Class WorkspaceProperty
            Implements IWorkspaceProperty
            Public ReadOnly Property IsSupported As Boolean Implements IWorkspaceProperty.IsSupported
                Get
                    Return False
                End Get
            End Property
        End Class

        Private Class EnumConfigurationKeyword
            Implements IEnumConfigurationKeyword, IConfigurationKeyword
            Private _done As Boolean
            Public Function [Next]() As IConfigurationKeyword Implements IEnumConfigurationKeyword.Next
                If _done Then Return Nothing
                _done = True
                Return Me
            End Function
            Public ReadOnly Property Name As String Implements IConfigurationKeyword.Name
                Get
                    Return "DEFAULTS"
                End Get
            End Property
        End Class

        Private Class EnumVersionInfo
            Implements IEnumVersionInfo, IVersionInfo
            Private _done As Boolean
            Public Function [Next]() As IVersionInfo Implements IEnumVersionInfo.Next
                If _done Then Return Nothing
                _done = True
                Return Me
            End Function
            Public Sub Reset() Implements IEnumVersionInfo.Reset
                _done = False
            End Sub
            Public ReadOnly Property VersionName As String Implements IVersionInfo.VersionName
                Get
                    Return "DEFAULT"
                End Get
            End Property
        End Class
    End Class

    ''' <summary>The name of a workspace folder; Open gives the workspace.</summary>
    Friend Class WorkspaceName
        Implements IWorkspaceName

        Private ReadOnly _path As String
        Private ReadOnly _isDirectory As Boolean

        Public Sub New(ByVal path As String, ByVal isDirectory As Boolean)
            _path = path
            _isDirectory = isDirectory
        End Sub

        Public ReadOnly Property PathName As String
            Get
                Return _path
            End Get
        End Property

        Public Function Open() As Object Implements ESRI.ArcGIS.esriSystem.IName.Open
            Return Workspace.OpenFolder(_path, _isDirectory)
        End Function
    End Class

    ''' <summary>The name of a table, feature class or feature dataset; Open gives the dataset.</summary>
    Friend Class DatasetName
        Implements IDatasetName, ESRI.ArcGIS.esriSystem.IName

        Private ReadOnly _ws As Workspace
        Private ReadOnly _name As String
        Private ReadOnly _type As esriDatasetType

        Friend Sub New(ByVal ws As Workspace, ByVal name As String, ByVal type As esriDatasetType)
            _ws = ws
            _name = name
            _type = type
        End Sub

        Public ReadOnly Property Name As String Implements IDatasetName.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property SubsetNames As IEnumDatasetName Implements IDatasetName.SubsetNames
            Get
                If _type <> esriDatasetType.esriDTFeatureDataset Then Return New EnumDatasetName(Enumerable.Empty(Of DatasetName)())
                Return New EnumDatasetName(_ws.ClassesIn(_name).Select(Function(f) New DatasetName(_ws, f.Name, esriDatasetType.esriDTFeatureClass)))
            End Get
        End Property

        Public Function Open() As Object Implements ESRI.ArcGIS.esriSystem.IName.Open
            Return _ws.OpenByName(_name, _type)
        End Function
    End Class

    Friend Class EnumDatasetName
        Implements IEnumDatasetName

        Private ReadOnly _names As List(Of IDatasetName)
        Private _position As Integer

        Friend Sub New(ByVal names As IEnumerable(Of DatasetName))
            _names = names.Cast(Of IDatasetName)().ToList()
        End Sub

        Public Function [Next]() As IDatasetName Implements IEnumDatasetName.Next
            If _position >= _names.Count Then Return Nothing
            _position += 1
            Return _names(_position - 1)
        End Function

        Public Sub Reset() Implements IEnumDatasetName.Reset
            _position = 0
        End Sub
    End Class

End Namespace
