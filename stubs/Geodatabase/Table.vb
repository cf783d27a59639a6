' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): tables, feature classes and feature datasets of the workspace runtime (format: Workspace.vb); not ESRI's library.
Imports System.Data
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>A table of the workspace: one DataTable, one XML file. FeatureClass adds the shape.</summary>
    Friend Class Table
        Implements ITable, IObjectClass, IDataset, ISchemaLock, IClassSchemaEdit

        Friend ReadOnly Ws As Workspace
        Friend Data As DataTable
        Private ReadOnly _name As String
        Private _fields As Fields
        Private _nextOid As Integer = 1
        Friend OidIndex As Integer = -1

        Protected Sub New(ByVal ws As Workspace, ByVal name As String, ByVal data As DataTable)
            Me.Ws = ws
            _name = name
            Attach(data)
        End Sub

        ' ---- loading, creating, saving ----

        Friend Shared Function Load(ByVal ws As Workspace, ByVal name As String, ByVal file As String) As Table
            Dim dt As New DataTable()
            Try
                dt.ReadXml(file)
            Catch ex As Exception
                Return Nothing
            End Try
            If IsFeatureTable(dt) Then Return New FeatureClass(ws, name, dt)
            Return New Table(ws, name, dt)
        End Function

        Private Shared Function IsFeatureTable(ByVal dt As DataTable) As Boolean
            Return dt.Columns.Cast(Of DataColumn)().Any(Function(c) FieldTypeOf(c) = esriFieldType.esriFieldTypeGeometry)
        End Function

        Friend Shared Function Create(ByVal ws As Workspace, ByVal name As String, ByVal fields As IFields, ByVal clsid As ESRI.ArcGIS.esriSystem.UID, ByVal shapeFieldName As String, ByVal datasetName As String, ByVal feature As Boolean) As Table
            Dim dt As New DataTable(name)
            Dim shapeType As esriGeometryType = esriGeometryType.esriGeometryNull
            Dim geometryDef As IGeometryDef = Nothing
            For i As Integer = 0 To fields.FieldCount - 1
                Dim f As IField = fields.Field(i)
                If f Is Nothing Then Continue For
                If dt.Columns.Contains(f.Name) Then Throw New COMException("The field name is used twice: " & f.Name)
                If f.Type = esriFieldType.esriFieldTypeGeometry Then
                    If Not feature Then Continue For
                    geometryDef = f.GeometryDef
                End If
                Dim c As DataColumn = dt.Columns.Add(f.Name, ClrType(f.Type))
                If c.DataType Is GetType(DateTime) Then c.DateTimeMode = DataSetDateTime.Unspecified
                c.ExtendedProperties("FieldType") = f.Type.ToString()
                If f.AliasName IsNot Nothing AndAlso f.AliasName <> f.Name Then c.ExtendedProperties("AliasName") = f.AliasName
                If f.Length > 0 Then c.ExtendedProperties("Length") = f.Length.ToString(CultureInfo.InvariantCulture)
                If Not f.IsNullable Then c.ExtendedProperties("IsNullable") = "False"
                If f.Domain IsNot Nothing Then c.ExtendedProperties("Domain") = f.Domain.Name
                If f.DefaultValue IsNot Nothing AndAlso Not IsDBNull(f.DefaultValue) AndAlso f.Type <> esriFieldType.esriFieldTypeGeometry Then
                    c.DefaultValue = Convert.ChangeType(f.DefaultValue, c.DataType, CultureInfo.InvariantCulture)
                End If
            Next
            Dim oid As DataColumn = dt.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) FieldTypeOf(c) = esriFieldType.esriFieldTypeOID)
            If oid Is Nothing Then
                oid = dt.Columns.Add("OBJECTID", GetType(Integer))
                oid.ExtendedProperties("FieldType") = esriFieldType.esriFieldTypeOID.ToString()
                oid.SetOrdinal(0)
            End If
            dt.ExtendedProperties("OIDFieldName") = oid.ColumnName
            dt.ExtendedProperties("ObjectClassID") = ws.NextClassID().ToString(CultureInfo.InvariantCulture)
            If clsid IsNot Nothing AndAlso clsid.Value IsNot Nothing Then dt.ExtendedProperties("CLSID") = clsid.Value.ToString()
            If Not feature Then Return New Table(ws, name, dt)

            Dim shape As DataColumn = dt.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) FieldTypeOf(c) = esriFieldType.esriFieldTypeGeometry)
            If shape Is Nothing Then
                shape = dt.Columns.Add(If(String.IsNullOrEmpty(shapeFieldName), "Shape", shapeFieldName), GetType(String))
                shape.ExtendedProperties("FieldType") = esriFieldType.esriFieldTypeGeometry.ToString()
            End If
            Dim def As GeometryDef = TryCast(geometryDef, GeometryDef)
            If def IsNot Nothing Then
                shapeType = def.GeometryType
                If def.HasM Then dt.ExtendedProperties("MAware") = "True"
            End If
            If shapeType = esriGeometryType.esriGeometryNull Then shapeType = esriGeometryType.esriGeometryPolyline
            dt.ExtendedProperties("ShapeType") = shapeType.ToString()
            dt.ExtendedProperties("FeatureDataset") = If(datasetName, "")
            If geometryDef IsNot Nothing AndAlso geometryDef.SpatialReference IsNot Nothing Then dt.ExtendedProperties("SpatialReference") = SpatialReferenceText(geometryDef.SpatialReference)
            If shapeType = esriGeometryType.esriGeometryPolyline OrElse shapeType = esriGeometryType.esriGeometryPolygon Then
                AddMeasureColumn(dt, shape.ColumnName & "_Length")
                If shapeType = esriGeometryType.esriGeometryPolygon Then AddMeasureColumn(dt, shape.ColumnName & "_Area")
            End If
            Dim fc As New FeatureClass(ws, name, dt)
            If geometryDef IsNot Nothing Then fc.SpatialReferenceValue = geometryDef.SpatialReference
            Return fc
        End Function

        Private Shared Sub AddMeasureColumn(ByVal dt As DataTable, ByVal name As String)
            If dt.Columns.Contains(name) Then Return
            Dim c As DataColumn = dt.Columns.Add(name, GetType(Double))
            c.ExtendedProperties("FieldType") = esriFieldType.esriFieldTypeDouble.ToString()
        End Sub

        Friend Shared Function SpatialReferenceText(ByVal sr As ISpatialReference) As String
            Return If(TypeOf sr Is IProjectedCoordinateSystem, "PROJCS ", "GEOGCS ") & sr.FactoryCode.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Takes a DataTable as the table's rows: OID column (added when missing), key, case-sensitive values.</summary>
        Private Sub Attach(ByVal dt As DataTable)
            Data = dt
            dt.TableName = _name
            dt.CaseSensitive = True
            Dim oidName As String = TryCast(dt.ExtendedProperties("OIDFieldName"), String)
            Dim oid As DataColumn = If(oidName IsNot Nothing AndAlso dt.Columns.Contains(oidName), dt.Columns(oidName), dt.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) FieldTypeOf(c) = esriFieldType.esriFieldTypeOID))
            If oid Is Nothing Then
                oid = dt.Columns.Add("OBJECTID", GetType(Integer))
                oid.SetOrdinal(0)
                Dim n As Integer = 0
                For Each r As DataRow In dt.Rows
                    n += 1
                    r(oid) = n
                Next
            End If
            oid.ExtendedProperties("FieldType") = esriFieldType.esriFieldTypeOID.ToString()
            dt.ExtendedProperties("OIDFieldName") = oid.ColumnName
            OidIndex = oid.Ordinal
            Try
                dt.PrimaryKey = {oid}
            Catch ex As Exception
                dt.PrimaryKey = Nothing
            End Try
            For Each r As DataRow In dt.Rows
                If Not IsDBNull(r(oid)) Then _nextOid = Math.Max(_nextOid, CInt(r(oid)) + 1)
            Next
            _fields = Nothing
        End Sub

        Friend Sub Save()
            Data.AcceptChanges()
            Data.WriteXml(Ws.FileOf(_name), XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>Throws away unsaved rows: reads the file again.</summary>
        Friend Sub Reload()
            Dim dt As New DataTable()
            Dim file As String = Ws.FileOf(_name)
            If System.IO.File.Exists(file) Then dt.ReadXml(file) Else dt = Data.Clone()
            Dim keep As Integer = _nextOid
            Attach(dt)
            _nextOid = Math.Max(_nextOid, keep)
        End Sub

        ' ---- fields ----

        Friend Shared Function ClrType(ByVal t As esriFieldType) As Type
            Select Case t
                Case esriFieldType.esriFieldTypeSmallInteger : Return GetType(Short)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return GetType(Integer)
                Case esriFieldType.esriFieldTypeSingle : Return GetType(Single)
                Case esriFieldType.esriFieldTypeDouble : Return GetType(Double)
                Case esriFieldType.esriFieldTypeDate : Return GetType(DateTime)
            End Select
            Return GetType(String)
        End Function

        Friend Shared Function FieldTypeOf(ByVal c As DataColumn) As esriFieldType
            Dim text As String = TryCast(c.ExtendedProperties("FieldType"), String)
            Dim t As esriFieldType
            If text IsNot Nothing AndAlso [Enum].TryParse(text, True, t) Then Return t
            Select Case System.Type.GetTypeCode(c.DataType)
                Case TypeCode.Int16, TypeCode.Byte, TypeCode.SByte : Return esriFieldType.esriFieldTypeSmallInteger
                Case TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32 : Return esriFieldType.esriFieldTypeInteger
                Case TypeCode.Single : Return esriFieldType.esriFieldTypeSingle
                Case TypeCode.Double, TypeCode.Decimal : Return esriFieldType.esriFieldTypeDouble
                Case TypeCode.DateTime : Return esriFieldType.esriFieldTypeDate
            End Select
            Return esriFieldType.esriFieldTypeString
        End Function

        Private Shared Function Prop(ByVal c As DataColumn, ByVal key As String) As String
            Return TryCast(c.ExtendedProperties(key), String)
        End Function

        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                If _fields Is Nothing Then
                    Dim fs As New Fields()
                    For Each c As DataColumn In Data.Columns
                        fs.AddField(FieldOf(c))
                    Next
                    _fields = fs
                End If
                Return _fields
            End Get
        End Property

        Private Function FieldOf(ByVal c As DataColumn) As Field
            Dim f As New Field()
            Dim t As esriFieldType = FieldTypeOf(c)
            f.Name = c.ColumnName
            f.Type = t
            f.AliasName = If(Prop(c, "AliasName"), c.ColumnName)
            Dim length As Integer
            If Integer.TryParse(Prop(c, "Length"), length) Then f.Length = length
            f.IsNullable = Not String.Equals(Prop(c, "IsNullable"), "False", StringComparison.OrdinalIgnoreCase) AndAlso t <> esriFieldType.esriFieldTypeOID
            If c.DefaultValue IsNot Nothing AndAlso Not IsDBNull(c.DefaultValue) Then f.DefaultValue = c.DefaultValue
            If Prop(c, "Domain") IsNot Nothing Then f.Domain_2 = Ws.DomainByName(Prop(c, "Domain"))
            f.EditableValue = t <> esriFieldType.esriFieldTypeOID AndAlso t <> esriFieldType.esriFieldTypeGlobalID AndAlso Not IsMeasureColumn(c.Ordinal)
            If t = esriFieldType.esriFieldTypeGeometry Then f.GeometryDef_2 = MakeGeometryDef()
            Return f
        End Function

        Protected Overridable Function MakeGeometryDef() As IGeometryDef
            Return Nothing
        End Function

        Friend Overridable Function IsMeasureColumn(ByVal index As Integer) As Boolean
            Return False
        End Function

        Public Function FindField(ByVal Name As String) As Integer Implements IClass.FindField
            Return Fields.FindField(Name)
        End Function

        Public ReadOnly Property OIDFieldName As String Implements IClass.OIDFieldName
            Get
                Return Data.Columns(OidIndex).ColumnName
            End Get
        End Property

        Public ReadOnly Property CLSID As ESRI.ArcGIS.esriSystem.UID Implements IClass.CLSID
            Get
                Dim v As String = TryCast(Data.ExtendedProperties("CLSID"), String)
                Return New ESRI.ArcGIS.esriSystem.UID With {.Value = If(v, If(TypeOf Me Is FeatureClass, "esriGeoDatabase.Feature", "esriGeoDatabase.Object"))}
            End Get
        End Property

        ''' <summary>The class extension the class was created with, or Nothing.</summary>
        Public ReadOnly Property EXTCLSID As ESRI.ArcGIS.esriSystem.UID Implements IClass.EXTCLSID
            Get
                Dim v As String = TryCast(Data.ExtendedProperties("EXTCLSID"), String)
                If String.IsNullOrEmpty(v) Then Return Nothing
                Return New ESRI.ArcGIS.esriSystem.UID With {.Value = v}
            End Get
        End Property

        Public ReadOnly Property ExtensionProperties As ESRI.ArcGIS.esriSystem.IPropertySet Implements IClass.ExtensionProperties
            Get
                Return Nothing
            End Get
        End Property

        Public Sub AddField(ByVal Field As IField) Implements IClass.AddField
            If Field Is Nothing OrElse String.IsNullOrEmpty(Field.Name) Then Throw New COMException("A field needs a name.")
            If FindField(Field.Name) >= 0 Then Throw New COMException("The field already exists: " & Field.Name)
            Dim scratch As Table = Create(Ws, _name, New FieldList(Field), Nothing, Nothing, "", False)
            Dim c As DataColumn = scratch.Data.Columns(Field.Name)
            scratch.Data.Columns.Remove(c)
            Data.Columns.Add(c)
            _fields = Nothing
            Save()
        End Sub

        ''' <summary>One field as an IFields (AddField builds its column the way Create does).</summary>
        Private Class FieldList
            Implements IFields
            Private ReadOnly _f As IField
            Public Sub New(ByVal f As IField)
                _f = f
            End Sub
            Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
                Get
                    Return 1
                End Get
            End Property
            Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
                Get
                    Return _f
                End Get
            End Property
            Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
                Return If(String.Equals(Name, _f.Name, StringComparison.OrdinalIgnoreCase), 0, -1)
            End Function
        End Class

        ''' <summary>
        ''' In this stub AddIndex has an empty body, so no index is created or recorded and the
        ''' class's indexes stay unchanged; in ArcObjects, IClass.AddIndex builds the index on the
        ''' class.
        ''' </summary>
        Public Sub AddIndex(ByVal Index As IIndex) Implements IClass.AddIndex
        End Sub

        Public ReadOnly Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return If(TryCast(Data.ExtendedProperties("AliasName"), String), _name)
            End Get
        End Property

        Friend ReadOnly Property ClassID As Integer
            Get
                Dim id As Integer
                Integer.TryParse(TryCast(Data.ExtendedProperties("ObjectClassID"), String), id)
                Return id
            End Get
        End Property

        ' ---- values ----

        ''' <summary>A value as the column keeps it (DBNull for nothing; the shape column keeps WKT).</summary>
        Friend Overridable Function ColumnValue(ByVal index As Integer, ByVal value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Dim t As Type = Data.Columns(index).DataType
            If TypeOf value Is Guid Then Return CType(value, Guid).ToString("B").ToUpperInvariant()
            If t Is GetType(String) Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            If TypeOf value Is String AndAlso CStr(value).Trim() = "" Then Return DBNull.Value
            If t Is GetType(DateTime) Then Return CDate(value)
            Return Convert.ChangeType(value, t, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A row's values as callers see them (the shape column gives a geometry).</summary>
        Friend Overridable Function CallerValue(ByVal index As Integer, ByVal value As Object) As Object
            Return value
        End Function

        Friend Function FindRow(ByVal oid As Integer) As DataRow
            If Data.PrimaryKey.Length = 1 Then Return Data.Rows.Find(oid)
            Return Data.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) Not IsDBNull(r(OidIndex)) AndAlso CInt(r(OidIndex)) = oid)
        End Function

        Protected Overridable Function NewRow() As Row
            Return New Row(Me)
        End Function

        ''' <summary>A row object holding a copy of the stored row's values, or Nothing.</summary>
        Friend Function GetRow(ByVal oid As Integer) As Row
            Dim r As DataRow = FindRow(oid)
            If r Is Nothing Then Return Nothing
            Dim row As Row = NewRow()
            row.Load(oid, r.ItemArray)
            Return row
        End Function

        Friend Function BlankRow(ByVal withOid As Boolean) As Row
            Dim row As Row = NewRow()
            Dim values(Data.Columns.Count - 1) As Object
            For i As Integer = 0 To values.Length - 1
                values(i) = If(Data.Columns(i).DefaultValue, DBNull.Value)
            Next
            If withOid Then
                row.Load(_nextOid, values)
                _nextOid += 1
            Else
                row.Load(-1, values)
            End If
            row.IsNew = True
            Return row
        End Function

        Friend Overridable Sub BeforeWrite(ByVal values As Object())
        End Sub

        ''' <summary>Writes a row's values (a new row is added); raises RowChanged when asked.</summary>
        Friend Sub StoreRow(ByVal row As Row, ByVal raise As Boolean)
            Dim created As Boolean = row.IsNew
            WriteValues(row.OID, row.RawValues)
            row.IsNew = False
            Ws.AfterChange(Me)
            If raise Then Ws.OnRowStored(row, created)
        End Sub

        Private Sub WriteValues(ByVal oid As Integer, ByVal values As Object())
            Dim stored(values.Length - 1) As Object
            For i As Integer = 0 To values.Length - 1
                stored(i) = ColumnValue(i, values(i))
            Next
            stored(OidIndex) = oid
            BeforeWrite(stored)
            For i As Integer = 0 To values.Length - 1
                If IsMeasureColumn(i) Then values(i) = stored(i)
            Next
            Ws.BeforeChange(Me, oid)
            Dim r As DataRow = FindRow(oid)
            If r Is Nothing Then
                Data.Rows.Add(stored)
            Else
                r.ItemArray = stored
            End If
            _nextOid = Math.Max(_nextOid, oid + 1)
        End Sub

        ''' <summary>Adds a row with the buffer's values and a new OID; returns the OID.</summary>
        Friend Function InsertValues(ByVal values As Object(), ByVal defer As Boolean) As Integer
            Dim oid As Integer = _nextOid
            _nextOid += 1
            WriteValues(oid, CType(values.Clone(), Object()))
            Ws.AfterChange(Me, defer)
            Return oid
        End Function

        Friend Sub DeleteRow(ByVal oid As Integer)
            Dim r As DataRow = FindRow(oid)
            If r Is Nothing Then Return
            Ws.BeforeChange(Me, oid)
            Data.Rows.Remove(r)
            Ws.AfterChange(Me)
        End Sub

        Friend Sub RestoreRow(ByVal oid As Integer, ByVal before As Object())
            Dim r As DataRow = FindRow(oid)
            If before Is Nothing Then
                If r IsNot Nothing Then Data.Rows.Remove(r)
            ElseIf r Is Nothing Then
                Data.Rows.Add(before)
            Else
                r.ItemArray = before
            End If
        End Sub

        ' ---- queries ----

        ''' <summary>The OIDs of the rows that meet the filter (where-clause and spatial filter), sorted by sort or OID.</summary>
        Friend Function Query(ByVal filter As IQueryFilter, Optional ByVal sort As String = Nothing) As List(Of Integer)
            Dim where As String = If(filter Is Nothing, "", If(filter.WhereClause, ""))
            Dim view As DataView
            Try
                view = New DataView(Data, WhereClause.Rewrite(where, Data), If(sort, "[" & OIDFieldName & "]"), DataViewRowState.CurrentRows)
            Catch ex As Exception When TypeOf ex Is EvaluateException OrElse TypeOf ex Is SyntaxErrorException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException
                Throw New COMException("An invalid SQL statement was used: " & where & " (" & ex.Message & ")", &H80004005)
            End Try
            Dim rows As IEnumerable(Of DataRow) = view.Cast(Of DataRowView)().Select(Function(v) v.Row)
            Dim spatial As ISpatialFilter = TryCast(filter, ISpatialFilter)
            If spatial IsNot Nothing AndAlso spatial.Geometry IsNot Nothing Then rows = SpatialMatches(rows, spatial)
            Return rows.Select(Function(r) CInt(r(OidIndex))).ToList()
        End Function

        Friend Overridable Function SpatialMatches(ByVal rows As IEnumerable(Of DataRow), ByVal filter As ISpatialFilter) As IEnumerable(Of DataRow)
            Return rows
        End Function

        Friend Function ValuesEqual(ByVal fieldName As String, ByVal value As Object) As List(Of Integer)
            Dim index As Integer = FindField(fieldName)
            If index < 0 OrElse value Is Nothing OrElse IsDBNull(value) Then Return New List(Of Integer)
            Dim text As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            Return Data.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(index)) AndAlso Convert.ToString(r(index), CultureInfo.InvariantCulture) = text).Select(Function(r) CInt(r(OidIndex))).ToList()
        End Function

        ' ---- ITable ----

        Public Function CreateRow() As IRow Implements ITable.CreateRow
            Return BlankRow(True)
        End Function

        Public Function CreateRowBuffer() As IRowBuffer Implements ITable.CreateRowBuffer
            Return BlankRow(False)
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As ICursor Implements ITable.Insert
            Return Cursor.ForInsert(Me, useBuffering)
        End Function

        ''' <summary>
        ''' The Recycling argument is ignored here and never reaches the cursor. In ArcObjects, a
        ''' recycling cursor reuses a single row object on each fetch, while a non-recycling one
        ''' returns a fresh row each time.
        ''' </summary>
        Public Function Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor Implements ITable.Search
            Return New Cursor(Me, Query(QueryFilter), False)
        End Function

        ''' <summary>
        ''' As with Search, this stub drops Recycling, so update cursors behave the same whether
        ''' recycling is asked for or not, unlike ArcObjects.
        ''' </summary>
        Public Function Update(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor Implements ITable.Update
            Return New Cursor(Me, Query(QueryFilter), True)
        End Function

        ''' <summary>
        ''' This stub ignores selType, selOption and selectionContainer and always builds one
        ''' SelectionSet from the query's OIDs. ArcObjects honours the requested selection type and
        ''' option.
        ''' </summary>
        Public Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements ITable.Select
            Dim s As New SelectionSet(Me)
            For Each oid As Integer In Query(QueryFilter)
                s.Add(oid)
            Next
            Return s
        End Function

        Public Function RowCount(ByVal QueryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return Query(QueryFilter).Count
        End Function

        Public Sub DeleteSearchedRows(ByVal QueryFilter As IQueryFilter) Implements ITable.DeleteSearchedRows
            For Each oid As Integer In Query(QueryFilter)
                DeleteRow(oid)
            Next
        End Sub

        ' ---- IDataset ----

        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FullName As ESRI.ArcGIS.esriSystem.IName Implements IDataset.FullName
            Get
                Return New DatasetName(Ws, _name, If(TypeOf Me Is FeatureClass, esriDatasetType.esriDTFeatureClass, esriDatasetType.esriDTTable))
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Ws
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return True
        End Function

        Public Sub Delete() Implements IDataset.Delete
            Dim file As String = Ws.FileOf(_name)
            If System.IO.File.Exists(file) Then System.IO.File.Delete(file)
            Ws.Forget(Me)
        End Sub

        ' ---- ISchemaLock, IClassSchemaEdit ----

        Private _exclusiveLock As Boolean

        ''' <summary>Exclusive is refused while the class has unsaved edits in an edit session; shared gives it back.</summary>
        Public Sub ChangeSchemaLock(ByVal schemaLock As esriSchemaLock) Implements ISchemaLock.ChangeSchemaLock
            If schemaLock = esriSchemaLock.esriExclusiveSchemaLock Then
                If Ws.HasUnsavedEdits(Me) Then Throw New COMException("Cannot acquire an exclusive schema lock on " & _name & ": it has unsaved edits.", &H80040207)
                _exclusiveLock = True
            Else
                _exclusiveLock = False
            End If
        End Sub

        ''' <summary>Sets (or with Nothing removes) a field's domain: needs the exclusive schema lock and a workspace domain of the field's type.</summary>
        Public Sub AlterDomain(ByVal FieldName As String, ByVal Domain As IDomain) Implements IClassSchemaEdit.AlterDomain
            If Not _exclusiveLock Then Throw New COMException("AlterDomain needs an exclusive schema lock on " & _name & ".", &H80040207)
            Dim index As Integer = FindField(FieldName)
            If index < 0 Then Throw New COMException("The field was not found: " & FieldName)
            If Domain IsNot Nothing Then
                Dim known As IDomain = Ws.DomainByName(Domain.Name)
                If known Is Nothing Then Throw New COMException("The domain is not in the workspace: " & Domain.Name)
                If known.FieldType <> FieldTypeOf(Data.Columns(index)) Then Throw New COMException("The domain " & Domain.Name & " does not fit the field type of " & FieldName & ".")
            End If
            If Domain Is Nothing Then
                Data.Columns(index).ExtendedProperties.Remove("Domain")
            Else
                Data.Columns(index).ExtendedProperties("Domain") = Domain.Name
            End If
            _fields = Nothing
            Save()
        End Sub

        ''' <summary>
        ''' RegisterAsObjectClass has an empty body in this stub, so the table is not registered and
        ''' gains no OID field from it. In ArcObjects the call registers the table with the
        ''' geodatabase and adds the named OID field.
        ''' </summary>
        Public Sub RegisterAsObjectClass(ByVal OIDFieldName As String, ByVal ConfigKeyword As String) Implements IClassSchemaEdit.RegisterAsObjectClass
        End Sub
    End Class

    ''' <summary>A feature class: a table with a shape column (WKT), shape type, M-awareness and feature dataset.</summary>
    Friend Class FeatureClass
        Inherits Table
        Implements IFeatureClass, IGeoDataset

        Friend ShapeIndex As Integer
        Friend SpatialReferenceValue As ISpatialReference

        Friend Sub New(ByVal ws As Workspace, ByVal name As String, ByVal data As DataTable)
            MyBase.New(ws, name, data)
            ShapeIndex = data.Columns.Cast(Of DataColumn)().First(Function(c) FieldTypeOf(c) = esriFieldType.esriFieldTypeGeometry).Ordinal
            Dim sr As String = TryCast(data.ExtendedProperties("SpatialReference"), String)
            If sr IsNot Nothing Then SpatialReferenceValue = SpatialReferenceFrom(sr)
        End Sub

        Private Shared Function SpatialReferenceFrom(ByVal text As String) As ISpatialReference
            Dim parts As String() = text.Trim().Split(" "c)
            Dim code As Integer
            If parts.Length <> 2 OrElse Not Integer.TryParse(parts(1), code) Then Return Nothing
            If parts(0).ToUpperInvariant() = "PROJCS" Then Return New ProjectedCoordinateSystem With {.FactoryCode = code}
            Return New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(code)
        End Function

        Friend ReadOnly Property DatasetName As String
            Get
                Return If(TryCast(Data.ExtendedProperties("FeatureDataset"), String), "")
            End Get
        End Property

        Friend ReadOnly Property MAware As Boolean
            Get
                Return String.Equals(TryCast(Data.ExtendedProperties("MAware"), String), "True", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Protected Overrides Function NewRow() As Row
            Return New Feature(Me)
        End Function

        Protected Overrides Function MakeGeometryDef() As IGeometryDef
            Dim d As New GeometryDef()
            d.GeometryType_2 = ShapeType
            d.SpatialReference_2 = SpatialReferenceValue
            d.HasM = MAware
            Return d
        End Function

        Private Function MeasureIndex(ByVal suffix As String) As Integer
            Return Data.Columns.IndexOf(Data.Columns(ShapeIndex).ColumnName & suffix)
        End Function

        Friend Overrides Function IsMeasureColumn(ByVal index As Integer) As Boolean
            Return index >= 0 AndAlso (index = MeasureIndex("_Length") OrElse index = MeasureIndex("_Area"))
        End Function

        ''' <summary>The stored form of a shape: WKT, XYM exactly when the class is M-aware.</summary>
        Friend Overrides Function ColumnValue(ByVal index As Integer, ByVal value As Object) As Object
            If index <> ShapeIndex Then Return MyBase.ColumnValue(index, value)
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If TypeOf value Is String Then Return value
            Dim g As IGeometry = CType(value, IGeometry)
            Dim m As IMAware = TryCast(g, IMAware)
            If m IsNot Nothing AndAlso m.MAware <> MAware Then
                g = CType(CType(g, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry)
                CType(g, IMAware).MAware = MAware
            End If
            Return GeometryConvert.ToWkt(g)
        End Function

        Friend Overrides Function CallerValue(ByVal index As Integer, ByVal value As Object) As Object
            If index <> ShapeIndex OrElse Not TypeOf value Is String Then Return value
            Return ShapeFromWkt(CStr(value))
        End Function

        Friend Function ShapeFromWkt(ByVal wkt As String) As IGeometry
            Dim g As IGeometry = GeometryConvert.FromWkt(wkt)
            If g Is Nothing Then Return Nothing
            If TypeOf g Is IMAware Then CType(g, IMAware).MAware = MAware
            g.SpatialReference = SpatialReferenceValue
            Return g
        End Function

        ''' <summary>Keeps Shape_Length and Shape_Area up to date.</summary>
        Friend Overrides Sub BeforeWrite(ByVal values As Object())
            Dim length As Integer = MeasureIndex("_Length"), area As Integer = MeasureIndex("_Area")
            If length < 0 AndAlso area < 0 Then Return
            Dim g As NetTopologySuite.Geometries.Geometry = Nothing
            If TypeOf values(ShapeIndex) Is String Then g = GeometryConvert.ToNts(GeometryConvert.FromWkt(CStr(values(ShapeIndex))))
            If length >= 0 Then values(length) = If(g Is Nothing, CObj(DBNull.Value), g.Length)
            If area >= 0 Then values(area) = If(g Is Nothing, CObj(DBNull.Value), g.Area)
        End Sub

        ''' <summary>esriSpatialRelIntersects: the row's shape is not disjoint from the filter geometry.</summary>
        Friend Overrides Function SpatialMatches(ByVal rows As IEnumerable(Of DataRow), ByVal filter As ISpatialFilter) As IEnumerable(Of DataRow)
            Dim other As IRelationalOperator = CType(filter.Geometry, IRelationalOperator)
            ' The filter's SpatialRel is ignored, so every spatial filter is tested as an
            ' intersection. ArcObjects applies the requested relation, such as contains, within or
            ' touches.
            Return rows.Where(Function(r) TypeOf r(ShapeIndex) Is String AndAlso Not other.Disjoint(ShapeFromWkt(CStr(r(ShapeIndex))))).ToList()
        End Function

        ' ---- IFeatureClass ----

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return Data.Columns(ShapeIndex).ColumnName
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return Global.ESRI.ArcGIS.Geodatabase.Workspace.EnumValue(Data.ExtendedProperties("ShapeType"), esriGeometryType.esriGeometryPolyline)
            End Get
        End Property

        Public ReadOnly Property AreaField As IField Implements IFeatureClass.AreaField
            Get
                Dim i As Integer = MeasureIndex("_Area")
                Return If(i < 0, Nothing, Fields.Field(i))
            End Get
        End Property

        Public ReadOnly Property LengthField As IField Implements IFeatureClass.LengthField
            Get
                Dim i As Integer = MeasureIndex("_Length")
                Return If(i < 0, Nothing, Fields.Field(i))
            End Get
        End Property

        Public ReadOnly Property FeatureClassID As Integer Implements IFeatureClass.FeatureClassID
            Get
                Return ClassID
            End Get
        End Property

        Public ReadOnly Property FeatureDataset As IFeatureDataset Implements IFeatureClass.FeatureDataset
            Get
                If DatasetName = "" Then Return Nothing
                Return Ws.FindDataset(DatasetName)
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return SpatialReferenceValue
            End Get
        End Property

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return CType(CreateRow(), IFeature)
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return CType(CreateRowBuffer(), IFeatureBuffer)
        End Function

        Public Function GetFeature(ByVal ID As Integer) As IFeature Implements IFeatureClass.GetFeature
            Dim f As Row = GetRow(ID)
            If f Is Nothing Then Throw New COMException("A feature with OID " & ID & " was not found in " & Name & ".")
            Return CType(f, IFeature)
        End Function

        Public Function GetFeatures(ByVal fids As Object, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.GetFeatures
            Dim oids As New List(Of Integer)
            If fids IsNot Nothing Then
                For Each id As Object In CType(fids, IEnumerable)
                    oids.Add(CInt(id))
                Next
            End If
            Return New Cursor(Me, oids, False)
        End Function

        Private Function InsertFeatures(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return CType(Insert(useBuffering), IFeatureCursor)
        End Function

        Private Function SearchFeatures(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return CType(Search(filter, Recycling), IFeatureCursor)
        End Function

        Private Function UpdateFeatures(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            Return CType(Update(filter, Recycling), IFeatureCursor)
        End Function

        Private Function SelectFeatures(ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            Return [Select](QueryFilter, selType, selOption, selectionContainer)
        End Function

        Public Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return RowCount(QueryFilter)
        End Function
    End Class

    ''' <summary>A feature dataset: the feature classes whose FeatureDataset property names it.</summary>
    Friend Class FeatureDataset
        Implements IFeatureDataset, IGeoDataset

        Private ReadOnly _ws As Workspace
        Private ReadOnly _name As String
        Private ReadOnly _spatialReference As ISpatialReference

        Friend Sub New(ByVal ws As Workspace, ByVal name As String, Optional ByVal spatialReference As ISpatialReference = Nothing)
            _ws = ws
            _name = name
            _spatialReference = spatialReference
        End Sub

        ''' <summary>
        ''' FeatureType and ConfigKeyword are ignored in this stub. Every class is created the same
        ''' way, whatever esriFeatureType is passed, whereas ArcObjects uses it to create, for
        ''' example, annotation or dimension classes.
        ''' </summary>
        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureDataset.CreateFeatureClass
            Dim fc As FeatureClass = CType(_ws.CreateClass(Name, Fields, CLSID, EXTCLSID, ShapeFieldName, _name, True), FeatureClass)
            If fc.SpatialReferenceValue Is Nothing AndAlso SpatialReference IsNot Nothing Then
                fc.SpatialReferenceValue = SpatialReference
                fc.Data.ExtendedProperties("SpatialReference") = Table.SpatialReferenceText(SpatialReference)
                fc.Save()
            End If
            Return fc
        End Function

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return If(_ws.ClassesIn(_name).Select(Function(f) f.SpatialReferenceValue).FirstOrDefault(Function(s) s IsNot Nothing), _spatialReference)
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FullName As ESRI.ArcGIS.esriSystem.IName Implements IDataset.FullName
            Get
                Return New DatasetName(_ws, _name, esriDatasetType.esriDTFeatureDataset)
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return _ws
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return False
        End Function

        ''' <summary>
        ''' In this stub, deleting a feature dataset always throws and CanDelete reports False.
        ''' ArcObjects can delete a feature dataset, along with its contents, through
        ''' IDataset.Delete.
        ''' </summary>
        Public Sub Delete() Implements IDataset.Delete
            Throw New COMException("Deleting a feature dataset is not supported here.")
        End Sub
    End Class

End Namespace
