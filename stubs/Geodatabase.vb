' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Geodatabase

    Public Class CodedValueDomain
        Implements ICodedValueDomain, IDomain

        Private ReadOnly _codes As New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of Object, String))

        Public Property Name As String Implements IDomain.Name
        Public Property Description As String Implements IDomain.Description
        Public Property FieldType As esriFieldType Implements IDomain.FieldType
        Public Property MergePolicy As esriMergePolicyType Implements IDomain.MergePolicy
        Public Property SplitPolicy As esriSplitPolicyType Implements IDomain.SplitPolicy

        Public Sub AddCode(ByVal Value As Object, ByVal Name As String) Implements ICodedValueDomain.AddCode
            _codes.Add(New System.Collections.Generic.KeyValuePair(Of Object, String)(Value, Name))
        End Sub

        ''' <summary>The codes in the order added (the workspace writes them to GDB_Domains.xml).</summary>
        Public ReadOnly Property Codes As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of Object, String))
            Get
                Return _codes
            End Get
        End Property
    End Class

    Public Class CodedValueDomainClass
        Inherits CodedValueDomain
    End Class

    Public Class DataStatistics
        Implements IDataStatistics

        Private _cursor As ICursor
        Private _field As String
        Private _values As System.Collections.Generic.List(Of Object)

        Public Property Cursor As ICursor Implements IDataStatistics.Cursor
            Get
                Return _cursor
            End Get
            Set(ByVal value As ICursor)
                _cursor = value
                _values = Nothing
            End Set
        End Property

        Public Property Field As String Implements IDataStatistics.Field
            Get
                Return _field
            End Get
            Set(ByVal value As String)
                _field = value
                _values = Nothing
            End Set
        End Property

        ''' <summary>The distinct non-null values of Field over the rows of Cursor (read once), in ascending order.</summary>
        Private Function Values() As System.Collections.Generic.List(Of Object)
            If _values Is Nothing Then
                Dim seen As New System.Collections.Generic.SortedSet(Of Object)(System.Collections.Generic.Comparer(Of Object).Default)
                If _cursor IsNot Nothing Then
                    Dim index As Integer = _cursor.FindField(_field)
                    If index < 0 Then Throw New System.Runtime.InteropServices.COMException("The field was not found: " & _field)
                    Dim row As IRow = _cursor.NextRow()
                    While row IsNot Nothing
                        Dim v As Object = row.Value(index)
                        If v IsNot Nothing AndAlso Not IsDBNull(v) Then seen.Add(v)
                        row = _cursor.NextRow()
                    End While
                End If
                _values = seen.ToList()
            End If
            Return _values
        End Function

        Public ReadOnly Property UniqueValues As System.Collections.IEnumerator Implements IDataStatistics.UniqueValues
            Get
                Return New ValueEnumerator(Values())
            End Get
        End Property

        Public ReadOnly Property UniqueValueCount As Integer Implements IDataStatistics.UniqueValueCount
            Get
                Return Values().Count
            End Get
        End Property

        ''' <summary>Current right after Reset gives the first value (and counts as the first MoveNext), as callers read it.</summary>
        Private Class ValueEnumerator
            Implements System.Collections.IEnumerator
            Private ReadOnly _items As System.Collections.Generic.List(Of Object)
            Private _position As Integer = -1
            Public Sub New(ByVal items As System.Collections.Generic.List(Of Object))
                _items = items
            End Sub
            Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
                Get
                    If _position < 0 Then _position = 0
                    If _position >= _items.Count Then Return Nothing
                    Return _items(_position)
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                _position += 1
                Return _position < _items.Count
            End Function
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                _position = -1
            End Sub
        End Class
    End Class

    Public Class DataStatisticsClass
        Inherits DataStatistics
    End Class

    Public Class EnumNetEIDArray
        Implements IEnumNetEIDBuilder, IEnumNetEID

        Private ReadOnly _eids As New System.Collections.Generic.List(Of Integer)
        Private _position As Integer

        Public Property ElementType As esriElementType Implements IEnumNetEIDBuilder.ElementType
        Public Property Network As INetwork Implements IEnumNetEIDBuilder.Network

        Public Sub Add(ByVal EID As Integer) Implements IEnumNetEIDBuilder.Add
            _eids.Add(EID)
        End Sub

        Public Function [Next]() As Integer Implements IEnumNetEID.Next
            If _position >= _eids.Count Then Return 0
            _position += 1
            Return _eids(_position - 1)
        End Function

        Public Sub Reset() Implements IEnumNetEID.Reset
            _position = 0
        End Sub
    End Class

    Public Class EnumNetEIDArrayClass
        Inherits EnumNetEIDArray
    End Class

    Public Enum esriDatasetType
        esriDTFeatureDataset = 0
        esriDTFeatureClass = 1
        esriDTTable = 2
        esriDTRelationshipClass = 3
    End Enum

    Public Enum esriDrawStyle
        esriDSInvalid = 0
    End Enum

    Public Enum esriElementType
        esriETJunction = 0
        esriETEdge = 1
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 0
    End Enum

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeGUID = 8
        esriFieldTypeGlobalID = 9
    End Enum

    Public Enum esriMergePolicyType
        esriMPTDefaultValue = 0
    End Enum

    Public Enum esriRelCardinality
        esriRelCardinalityOneToMany = 0
    End Enum

    Public Enum esriSchemaLock
        esriSharedSchemaLock = 0
        esriExclusiveSchemaLock = 1
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 0
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 0
        esriSelectionTypeHybrid = 1
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 0
    End Enum

    Public Enum esriSplitPolicyType
        esriSPTDuplicate = 0
        esriSPTDefaultValue = 1
    End Enum

    Public Enum esriWorkspacePropertyGroupType
        esriWorkspacePropertyGroup = 0
    End Enum

    Public Enum esriWorkspaceType
        esriLocalDatabaseWorkspace = 0
        esriRemoteDatabaseWorkspace = 1
    End Enum

    Public Class Field
        Implements IField, IField2, IFieldEdit, ESRI.ArcGIS.esriSystem.IClone

        Private _name As String
        Private _aliasName As String
        Private _type As esriFieldType
        Private _length As Integer
        Private _isNullable As Boolean = True
        Friend EditableValue As Boolean = True
        Private _defaultValue As Object
        Private _domain As IDomain
        Private _geometryDef As IGeometryDef

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public WriteOnly Property Name_2 As String Implements IFieldEdit.Name_2
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property AliasName As String Implements IField.AliasName, IFieldEdit.AliasName
            Get
                If _aliasName Is Nothing Then Return _name
                Return _aliasName
            End Get
            Set(ByVal value As String)
                _aliasName = value
            End Set
        End Property

        Public Property [Type] As esriFieldType Implements IField.Type, IFieldEdit.Type
            Get
                Return _type
            End Get
            Set(ByVal value As esriFieldType)
                _type = value
            End Set
        End Property

        Public WriteOnly Property Type_2 As esriFieldType Implements IFieldEdit.Type_2
            Set(ByVal value As esriFieldType)
                _type = value
            End Set
        End Property

        Public Property Length As Integer Implements IField.Length, IFieldEdit.Length
            Get
                Return _length
            End Get
            Set(ByVal value As Integer)
                _length = value
            End Set
        End Property

        Public Property IsNullable As Boolean Implements IField.IsNullable, IFieldEdit.IsNullable
            Get
                Return _isNullable
            End Get
            Set(ByVal value As Boolean)
                _isNullable = value
            End Set
        End Property

        Public WriteOnly Property IsNullable_2 As Boolean Implements IFieldEdit.IsNullable_2
            Set(ByVal value As Boolean)
                _isNullable = value
            End Set
        End Property

        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return EditableValue
            End Get
        End Property

        Public Property DefaultValue As Object Implements IField.DefaultValue, IFieldEdit.DefaultValue
            Get
                Return _defaultValue
            End Get
            Set(ByVal value As Object)
                _defaultValue = value
            End Set
        End Property

        Public WriteOnly Property DefaultValue_2 As Object Implements IFieldEdit.DefaultValue_2
            Set(ByVal value As Object)
                _defaultValue = value
            End Set
        End Property

        Public ReadOnly Property Domain As IDomain Implements IField.Domain
            Get
                Return _domain
            End Get
        End Property

        Public WriteOnly Property Domain_2 As IDomain Implements IFieldEdit.Domain_2
            Set(ByVal value As IDomain)
                _domain = value
            End Set
        End Property

        Public ReadOnly Property GeometryDef As IGeometryDef Implements IField.GeometryDef
            Get
                Return _geometryDef
            End Get
        End Property

        Public WriteOnly Property GeometryDef_2 As IGeometryDef Implements IFieldEdit.GeometryDef_2
            Set(ByVal value As IGeometryDef)
                _geometryDef = value
            End Set
        End Property

        ''' <summary>A copy that shares nothing changeable with this field: the geometry definition is copied too (the domain stays the workspace's).</summary>
        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Dim c As Field = DirectCast(MemberwiseClone(), Field)
            Dim def As ESRI.ArcGIS.esriSystem.IClone = TryCast(_geometryDef, ESRI.ArcGIS.esriSystem.IClone)
            If def IsNot Nothing Then c._geometryDef = DirectCast(def.Clone(), IGeometryDef)
            Return c
        End Function
    End Class

    Public Class FieldClass
        Inherits Field
    End Class

    ''' <summary>
    ''' Checks field names the way the stand-in's workspaces take them: letters, digits and "_", a letter first, at most
    ''' 64 characters, no SQL reserved word, no name twice (whatever the case). FixedFields is a new collection: fields
    ''' that pass are the given objects, the others are renamed clones (their alias keeps the old name); FieldErrors is
    ''' Nothing when every name passed.
    ''' </summary>
    Public Class FieldChecker
        Implements IFieldChecker

        Friend Const MaxNameLength As Integer = 64
        Private Shared ReadOnly Reserved As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase) From {
            "ADD", "ALL", "ALTER", "AND", "AS", "ASC", "BETWEEN", "BY", "CASE", "CREATE", "DELETE", "DESC", "DISTINCT", "DROP",
            "ELSE", "END", "EXISTS", "FOR", "FROM", "GROUP", "HAVING", "IN", "INSERT", "INTO", "IS", "JOIN", "LIKE", "NOT", "NULL",
            "ON", "OR", "ORDER", "SELECT", "SET", "TABLE", "THEN", "UNION", "UPDATE", "VALUES", "WHEN", "WHERE"}

        ''' <summary>
        ''' Validate never reads this property, so names are checked against the fixed rules of this
        ''' class whatever workspace is set here; in ArcObjects the field checker judges names by
        ''' the rules of the workspace set in ValidateWorkspace.
        ''' </summary>
        Public Property ValidateWorkspace As IWorkspace Implements IFieldChecker.ValidateWorkspace

        Public Sub Validate(ByVal Fields As IFields, ByRef FieldErrors As IEnumFieldError, ByRef FixedFields As IFields) Implements IFieldChecker.Validate
            If Fields Is Nothing Then Throw New System.Runtime.InteropServices.COMException("No fields to validate.")
            Dim fixedList As New Fields()
            Dim errors As New FieldErrorList()
            Dim used As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To Fields.FieldCount - 1
                Dim f As IField = Fields.Field(i)
                If f Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Field " & i & " of the collection is missing.")
                Dim name As String = FixName(f.Name)
                Dim unique As String = name
                Dim n As Integer = 0
                While Not used.Add(unique)
                    n += 1
                    Dim suffix As String = "_" & n
                    unique = name.Substring(0, Math.Min(name.Length, MaxNameLength - suffix.Length)) & suffix
                End While
                If unique = f.Name Then
                    fixedList.AddField(f)
                Else
                    errors.Add(f.Name & " -> " & unique)
                    Dim c As Field = DirectCast(DirectCast(f, ESRI.ArcGIS.esriSystem.IClone).Clone(), Field)
                    c.AliasName = f.AliasName
                    c.Name_2 = unique
                    fixedList.AddField(c)
                End If
            Next
            FieldErrors = If(errors.Count = 0, Nothing, errors)
            FixedFields = fixedList
        End Sub

        Private Shared Function FixName(ByVal name As String) As String
            Dim sb As New System.Text.StringBuilder()
            For Each ch As Char In If(name, "")
                sb.Append(If(Char.IsLetterOrDigit(ch) AndAlso ch < ChrW(128) OrElse ch = "_"c, ch, "_"c))
            Next
            Dim fixedName As String = sb.ToString()
            If fixedName = "" OrElse Not Char.IsLetter(fixedName(0)) Then fixedName = "F" & fixedName
            If Reserved.Contains(fixedName) Then fixedName &= "_"
            If fixedName.Length > MaxNameLength Then fixedName = fixedName.Substring(0, MaxNameLength)
            Return fixedName
        End Function

        ''' <summary>The renames Validate made ("old -> new"), in field order.</summary>
        Private Class FieldErrorList
            Inherits System.Collections.Generic.List(Of String)
            Implements IEnumFieldError
        End Class
    End Class

    Public Class FieldCheckerClass
        Inherits FieldChecker
    End Class

    Public Class Fields
        Implements IFields, IFields2, IFieldsEdit

        Private ReadOnly _fields As New System.Collections.Generic.List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return _fields.Count
            End Get
        End Property

        Public WriteOnly Property FieldCount_2 As Integer Implements IFieldsEdit.FieldCount_2
            Set(ByVal value As Integer)
                While _fields.Count < value
                    _fields.Add(Nothing)
                End While
                If _fields.Count > value Then _fields.RemoveRange(value, _fields.Count - value)
            End Set
        End Property

        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return _fields(Index)
            End Get
        End Property

        Public WriteOnly Property Field_2(ByVal Index As Integer) As IField Implements IFieldsEdit.Field_2
            Set(ByVal value As IField)
                While _fields.Count <= Index
                    _fields.Add(Nothing)
                End While
                _fields(Index) = value
            End Set
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            For i As Integer = 0 To _fields.Count - 1
                If _fields(i) IsNot Nothing AndAlso String.Equals(_fields(i).Name, Name, System.StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Sub AddField(ByVal Field As IField) Implements IFieldsEdit.AddField
            _fields.Add(Field)
        End Sub
    End Class

    Public Class FieldsClass
        Inherits Fields
    End Class

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit, ESRI.ArcGIS.esriSystem.IClone

        ''' <summary>A copy with its own copy of the spatial reference.</summary>
        Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
            Dim c As GeometryDef = DirectCast(MemberwiseClone(), GeometryDef)
            Dim sr As ESRI.ArcGIS.esriSystem.IClone = TryCast(_spatialReference, ESRI.ArcGIS.esriSystem.IClone)
            If sr IsNot Nothing Then c._spatialReference = DirectCast(sr.Clone(), ESRI.ArcGIS.Geometry.ISpatialReference)
            Return c
        End Function

        Private _geometryType As ESRI.ArcGIS.Geometry.esriGeometryType
        Private _spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference

        Public WriteOnly Property GeometryType_2 As ESRI.ArcGIS.Geometry.esriGeometryType Implements IGeometryDefEdit.GeometryType_2
            Set(ByVal value As ESRI.ArcGIS.Geometry.esriGeometryType)
                _geometryType = value
            End Set
        End Property

        ''' <summary>The shape type set through GeometryType_2 (read by CreateFeatureClass).</summary>
        Public ReadOnly Property GeometryType As ESRI.ArcGIS.Geometry.esriGeometryType
            Get
                Return _geometryType
            End Get
        End Property

        ''' <summary>True for an M-aware shape field (a class created with it stores XYM).</summary>
        Public Property HasM As Boolean

        Public ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference Implements IGeometryDef.SpatialReference
            Get
                Return _spatialReference
            End Get
        End Property

        Public WriteOnly Property SpatialReference_2 As ESRI.ArcGIS.Geometry.ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
            Set(ByVal value As ESRI.ArcGIS.Geometry.ISpatialReference)
                _spatialReference = value
            End Set
        End Property
    End Class

    Public Class GeometryDefClass
        Inherits GeometryDef
    End Class

    Public Interface IClass
        ReadOnly Property Fields As IFields
        ReadOnly Property OIDFieldName As String
        ReadOnly Property CLSID As ESRI.ArcGIS.esriSystem.UID
        ReadOnly Property EXTCLSID As ESRI.ArcGIS.esriSystem.UID
        ReadOnly Property ExtensionProperties As ESRI.ArcGIS.esriSystem.IPropertySet
        Function FindField(ByVal Name As String) As Integer
        Sub AddField(ByVal Field As IField)
        Sub AddIndex(ByVal Index As IIndex)
    End Interface

    Public Interface IClassSchemaEdit
        Sub AlterDomain(ByVal FieldName As String, ByVal Domain As IDomain)
        Sub RegisterAsObjectClass(ByVal OIDFieldName As String, ByVal ConfigKeyword As String)
    End Interface

    Public Interface ICodedValueDomain
        Sub AddCode(ByVal Value As Object, ByVal Name As String)
    End Interface

    Public Interface IComplexEdgeFeature
        Function GeometryForEID(ByVal EID As Integer) As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IComplexNetworkFeature
        Function FindEdgeEID(ByVal Location As ESRI.ArcGIS.Geometry.IPoint) As Integer
    End Interface

    Public Interface IConfigurationKeyword
        ReadOnly Property Name As String
    End Interface

    Public Interface ICursor
        Function FindField(ByVal Name As String) As Integer
        Function NextRow() As IRow
        Function InsertRow(ByVal Buffer As IRowBuffer) As Object
        Sub UpdateRow(ByVal Row As IRow)
        Sub Flush()
    End Interface

    Public Interface IDatabaseCompact
        Sub Compact()
    End Interface

    Public Interface IDatabaseConnectionInfo
        ReadOnly Property ConnectedDatabase As String
        ReadOnly Property ConnectedUser As String
    End Interface

    Public Interface IDataset
        ReadOnly Property BrowseName As String
        ReadOnly Property FullName As ESRI.ArcGIS.esriSystem.IName
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
        Function CanDelete() As Boolean
        Sub Delete()
    End Interface

    Public Interface IDatasetName
        ReadOnly Property Name As String
        ReadOnly Property SubsetNames As IEnumDatasetName
    End Interface

    Public Interface IDataStatistics
        Property Cursor As ICursor
        Property Field As String
        ReadOnly Property UniqueValues As System.Collections.IEnumerator
        ReadOnly Property UniqueValueCount As Integer
    End Interface

    Public Interface IDomain
        Property Name As String
        Property Description As String
        Property FieldType As esriFieldType
        Property MergePolicy As esriMergePolicyType
        Property SplitPolicy As esriSplitPolicyType
    End Interface

    Public Interface IEdgeFeature
        ReadOnly Property FromJunctionEID As Integer
        ReadOnly Property ToJunctionEID As Integer
        ReadOnly Property GeometryForEdgeElement(ByVal SubID As Integer) As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IEnumConfigurationKeyword
        Function [Next]() As IConfigurationKeyword
    End Interface

    Public Interface IEnumDataset
    End Interface

    Public Interface IEnumDatasetName
        Function [Next]() As IDatasetName
        Sub Reset()
    End Interface

    Public Interface IEnumFeature
        Function [Next]() As IFeature
        Sub Reset()
    End Interface

    Public Interface IEnumFeatureSetup
        Property AllFields As Boolean
    End Interface

    Public Interface IEnumFieldError
    End Interface

    Public Interface IEnumNetEID
        Function [Next]() As Integer
        Sub Reset()
    End Interface

    Public Interface IEnumNetEIDBuilder
        Property ElementType As esriElementType
        Property Network As INetwork
        Sub Add(ByVal EID As Integer)
    End Interface

    Public Interface IEnumVersionInfo
        Function [Next]() As IVersionInfo
        Sub Reset()
    End Interface

    Public Interface IFeature
        Inherits IObject
        Property Shape As ESRI.ArcGIS.Geometry.IGeometry
        ReadOnly Property ShapeCopy As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IFeatureClass
        Inherits IObjectClass
        ReadOnly Property AreaField As IField
        ReadOnly Property LengthField As IField
        ReadOnly Property FeatureClassID As Integer
        ReadOnly Property FeatureDataset As IFeatureDataset
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property ShapeType As ESRI.ArcGIS.Geometry.esriGeometryType
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function GetFeature(ByVal ID As Integer) As IFeature
        Function GetFeatures(ByVal fids As Object, ByVal Recycling As Boolean) As IFeatureCursor
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function Update(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
        Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer
    End Interface

    Public Interface IFeatureClassContainer
        ReadOnly Property ClassByID(ByVal ClassID As Integer) As IFeatureClass
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        Sub DeleteFeature()
        Sub Flush()
    End Interface

    Public Interface IFeatureDataset
        Inherits IDataset
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
    End Interface

    Public Interface IFeatureDraw
        Property InvalidArea As IInvalidArea
        Sub Draw(ByVal drawPhase As ESRI.ArcGIS.esriSystem.esriDrawPhase, ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal symbol As ESRI.ArcGIS.Display.ISymbol, ByVal symbolInstalled As Boolean, ByVal Geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal drawStyle As esriDrawStyle)
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenTable(ByVal Name As String) As ITable
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
        Function OpenFeatureDataset(ByVal Name As String) As IFeatureDataset
        Function CreateTable(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal ConfigKeyword As String) As ITable
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
        ''' <summary>Stand-in addition for hosts and sample data (src/ does not call it): an empty feature dataset.</summary>
        Function CreateFeatureDataset(ByVal Name As String, ByVal SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference) As IFeatureDataset
    End Interface

    Public Interface IField
        ReadOnly Property AliasName As String
        ReadOnly Property DefaultValue As Object
        ReadOnly Property Domain As IDomain
        ReadOnly Property Editable As Boolean
        ReadOnly Property GeometryDef As IGeometryDef
        ReadOnly Property IsNullable As Boolean
        ReadOnly Property Length As Integer
        ReadOnly Property Name As String
        ReadOnly Property [Type] As esriFieldType
    End Interface

    Public Interface IField2
        Inherits IField
    End Interface

    Public Interface IFieldChecker
        Property ValidateWorkspace As IWorkspace
        Sub Validate(ByVal Fields As IFields, ByRef FieldErrors As IEnumFieldError, ByRef FixedFields As IFields)
    End Interface

    Public Interface IFieldEdit
        Inherits IField
        Shadows Property Name As String
        Shadows Property [Type] As esriFieldType
        Shadows Property IsNullable As Boolean
        Shadows Property Length As Integer
        Shadows Property AliasName As String
        Shadows Property DefaultValue As Object
        WriteOnly Property Name_2 As String
        WriteOnly Property Type_2 As esriFieldType
        WriteOnly Property IsNullable_2 As Boolean
        WriteOnly Property DefaultValue_2 As Object
        WriteOnly Property Domain_2 As IDomain
        WriteOnly Property GeometryDef_2 As IGeometryDef
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IFields2
        Inherits IFields
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(ByVal Field As IField)
        WriteOnly Property FieldCount_2 As Integer
        WriteOnly Property Field_2(ByVal Index As Integer) As IField
    End Interface

    Public Interface IForwardStar
        Sub FindAdjacent(ByVal incomingEdgeEID As Integer, ByVal atJunctionEID As Integer, ByRef adjacentEdgeCount As Integer)
        Sub QueryAdjacentEdge(ByVal Index As Integer, ByRef adjacentEdgeEID As Integer, ByRef reverseOrientation As Boolean, ByRef adjacentEdgeWeightValue As Object)
        Sub QueryAdjacentJunction(ByVal Index As Integer, ByRef adjacentJunctionEID As Integer, ByRef adjacentJunctionWeightValue As Object)
    End Interface

    Public Interface IGeodatabaseRelease2
        ReadOnly Property CurrentRelease As Boolean
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Public Interface IGeometricNetwork
        ReadOnly Property Network As INetwork
        ReadOnly Property GeometryForEdgeEID(ByVal edgeEID As Integer) As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IGeometryDef
        ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        Inherits IGeometryDef
        WriteOnly Property GeometryType_2 As ESRI.ArcGIS.Geometry.esriGeometryType
        WriteOnly Property SpatialReference_2 As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Public Interface IIndex
        ReadOnly Property Fields As IFields
        ReadOnly Property IsAscending As Boolean
        ReadOnly Property IsUnique As Boolean
        ReadOnly Property Name As String
    End Interface

    Public Interface IIndexEdit
        Inherits IIndex
        Shadows Property Name As String
        Shadows Property Fields As IFields
        Shadows Property IsUnique As Boolean
        Shadows Property IsAscending As Boolean
    End Interface

    Public Interface IInvalidArea
    End Interface

    Public Interface IMemoryRelationshipClassFactory
        Function Open(ByVal Name As String, ByVal OriginClass As IObjectClass, ByVal OriginPrimaryKey As String, ByVal DestinationClass As IObjectClass, ByVal DestinationForeignKey As String, ByVal ForwardPathLabel As String, ByVal BackwardPathLabel As String, ByVal Cardinality As esriRelCardinality) As IRelationshipClass
    End Interface

    Public Class Index
        Implements IIndex, IIndexEdit

        Public Property Name As String Implements IIndex.Name, IIndexEdit.Name
        Public Property Fields As IFields Implements IIndex.Fields, IIndexEdit.Fields
        Public Property IsUnique As Boolean Implements IIndex.IsUnique, IIndexEdit.IsUnique
        Public Property IsAscending As Boolean = True Implements IIndex.IsAscending, IIndexEdit.IsAscending
    End Class

    Public Class IndexClass
        Inherits Index
    End Class

    Public Interface INetElements
        Function IsValidElement(ByVal EID As Integer, ByVal ElementType As esriElementType) As Boolean
        Sub QueryIDs(ByVal EID As Integer, ByVal ElementType As esriElementType, ByRef UserClassID As Integer, ByRef UserID As Integer, ByRef UserSubID As Integer)
    End Interface

    Public Interface INetWeight
    End Interface

    Public Interface INetwork
        Function CreateForwardStar(ByVal IsDirected As Boolean, ByVal JunctionWeight As INetWeight, ByVal FromToEdgeWeight As INetWeight, ByVal ToFromEdgeWeight As INetWeight, ByVal JunctionFilterWeight As INetWeight) As IForwardStar
    End Interface

    Public Interface INetworkFeature
        ReadOnly Property GeometricNetwork As IGeometricNetwork
    End Interface

    Public Interface IObject
        Inherits IRow
        ReadOnly Property [Class] As IObjectClass
    End Interface

    Public Interface IObjectClass
        Inherits IClass
        ReadOnly Property AliasName As String
    End Interface

    Public Interface IObjectClassDescription
    End Interface

    Public Interface IQueryFilter
        Property SubFields As String
        Property WhereClause As String
    End Interface

    Public Interface IRelationshipClass
        Function GetObjectsRelatedToObjectSet(ByVal anObjectSet As ESRI.ArcGIS.esriSystem.ISet) As ESRI.ArcGIS.esriSystem.ISet
    End Interface

    Public Interface IRemoteDatabaseWorkspace
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID As Integer
        ReadOnly Property Table As ITable
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IRowBuffer
        ReadOnly Property Fields As IFields
        Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface ISchemaLock
        Sub ChangeSchemaLock(ByVal schemaLock As esriSchemaLock)
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor)
    End Interface

    Public Interface ISimpleEdgeFeature
        ReadOnly Property EID As Integer
    End Interface

    Public Interface ISimpleNetworkFeature
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As ESRI.ArcGIS.Geometry.IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    Public Interface ISQLSyntax
        Sub ParseTableName(ByVal FullName As String, ByRef dbName As String, ByRef ownerName As String, ByRef TableName As String)
        Function QualifyTableName(ByVal dbName As String, ByVal ownerName As String, ByVal TableName As String) As String
    End Interface

    Public Interface ITable
        Inherits IClass
        Function CreateRow() As IRow
        Function CreateRowBuffer() As IRowBuffer
        Function Insert(ByVal useBuffering As Boolean) As ICursor
        Function Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor
        Function Update(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor
        Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
        Function RowCount(ByVal QueryFilter As IQueryFilter) As Integer
        Sub DeleteSearchedRows(ByVal QueryFilter As IQueryFilter)
    End Interface

    Public Interface ITableSort
        Property Table As ITable
        Property Fields As String
        Property QueryFilter As IQueryFilter
        Property Ascending(ByVal Field As String) As Boolean
        ReadOnly Property Rows As ICursor
        Sub Sort(ByVal TrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel)
    End Interface

    Public Interface ITransactions
        Sub StartTransaction()
        Sub CommitTransaction()
        Sub AbortTransaction()
        ReadOnly Property InTransaction As Boolean
    End Interface

    Public Interface IVersionedWorkspace
        ReadOnly Property Versions As IEnumVersionInfo
        Function FindVersion(ByVal Name As String) As IWorkspace
    End Interface

    Public Interface IVersionInfo
        ReadOnly Property VersionName As String
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property [Type] As esriWorkspaceType
        Function IsDirectory() As Boolean
        ReadOnly Property DatasetNames(ByVal DatasetType As esriDatasetType) As IEnumDatasetName
    End Interface

    Public Interface IWorkspace2
        ReadOnly Property NameExists(ByVal DatasetType As esriDatasetType, ByVal Name As String) As Boolean
    End Interface

    Public Interface IWorkspaceConfiguration
        ReadOnly Property ConfigurationKeywords As IEnumConfigurationKeyword
    End Interface

    Public Interface IWorkspaceDomains
        Function AddDomain(ByVal Domain As IDomain) As Integer
        ReadOnly Property DomainByName(ByVal Name As String) As IDomain
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StopEditing(ByVal saveEdits As Boolean)
        Function IsBeingEdited() As Boolean
        Sub StartEditOperation()
        Sub StopEditOperation()
        ''' <summary>Stand-in addition for the editor host: restores the rows changed in the open operation.</summary>
        Sub AbortEditOperation()
        ''' <summary>Stand-in addition for the editor host: restores the rows changed by the last stopped operation.</summary>
        Sub UndoEditOperation()
    End Interface

    Public Interface IWorkspaceEdit2
        Inherits IWorkspaceEdit
        ReadOnly Property IsInEditOperation As Boolean
    End Interface

    Public Interface IWorkspaceFactory
        Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspaceName
        Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspace
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IWorkspaceFactory2
        Inherits IWorkspaceFactory
    End Interface

    Public Interface IWorkspaceName
        Inherits ESRI.ArcGIS.esriSystem.IName
    End Interface

    Public Interface IWorkspaceProperties
        ReadOnly Property [Property](ByVal PropertyGroup As esriWorkspacePropertyGroupType, ByVal PropertyType As Integer) As IWorkspaceProperty
    End Interface

    Public Interface IWorkspaceProperty
        ReadOnly Property IsSupported As Boolean
    End Interface

    Public Class MemoryRelationshipClassFactory
        Implements IMemoryRelationshipClassFactory

        Public Function Open(ByVal Name As String, ByVal OriginClass As IObjectClass, ByVal OriginPrimaryKey As String, ByVal DestinationClass As IObjectClass, ByVal DestinationForeignKey As String, ByVal ForwardPathLabel As String, ByVal BackwardPathLabel As String, ByVal Cardinality As esriRelCardinality) As IRelationshipClass Implements IMemoryRelationshipClassFactory.Open
            ' Name, ForwardPathLabel, BackwardPathLabel and Cardinality are dropped here, and rows
            ' are related only by equal key values; the ArcObjects memory relationship class keeps
            ' these arguments as properties of the class it returns.
            Return New MemoryRelationshipClass(CType(OriginClass, Table), OriginPrimaryKey, CType(DestinationClass, Table), DestinationForeignKey)
        End Function

        ''' <summary>A 1:M join in memory: origin rows relate to the destination rows whose key holds the same value.</summary>
        Private Class MemoryRelationshipClass
            Implements IRelationshipClass

            Private ReadOnly _origin As Table, _originKey As String, _destination As Table, _destinationKey As String

            Public Sub New(ByVal origin As Table, ByVal originKey As String, ByVal destination As Table, ByVal destinationKey As String)
                _origin = origin : _originKey = originKey : _destination = destination : _destinationKey = destinationKey
            End Sub

            ''' <summary>Origin objects give their destination rows; destination objects give their origin rows.</summary>
            Public Function GetObjectsRelatedToObjectSet(ByVal anObjectSet As ESRI.ArcGIS.esriSystem.ISet) As ESRI.ArcGIS.esriSystem.ISet Implements IRelationshipClass.GetObjectsRelatedToObjectSet
                Dim result As New ESRI.ArcGIS.esriSystem.Set()
                Dim seen As New System.Collections.Generic.HashSet(Of String)
                anObjectSet.Reset()
                Dim o As Object = anObjectSet.Next()
                While o IsNot Nothing
                    Dim row As IRow = TryCast(o, IRow)
                    If row IsNot Nothing Then
                        Dim forward As Boolean = row.Table Is _origin
                        Dim target As Table = If(forward, _destination, _origin)
                        Dim index As Integer = row.Fields.FindField(If(forward, _originKey, _destinationKey))
                        If index >= 0 Then
                            For Each oid As Integer In target.ValuesEqual(If(forward, _destinationKey, _originKey), row.Value(index))
                                If seen.Add(target.Name & ":" & oid) Then result.Add(target.GetRow(oid))
                            Next
                        End If
                    End If
                    o = anObjectSet.Next()
                End While
                result.Reset()
                Return result
            End Function
        End Class
    End Class

    Public Class MemoryRelationshipClassFactoryClass
        Inherits MemoryRelationshipClassFactory
    End Class

    Public Class ObjectClassDescription
        Implements IObjectClassDescription
    End Class

    Public Class ObjectClassDescriptionClass
        Inherits ObjectClassDescription
    End Class

    Public Class QueryFilter
        Implements IQueryFilter

        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields
        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
    End Class

    Public Class QueryFilterClass
        Inherits QueryFilter
    End Class

    Public Class SpatialFilter
        Implements ISpatialFilter

        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields
        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
    End Class

    Public Class SpatialFilterClass
        Inherits SpatialFilter
    End Class

    Public Class TableSort
        Implements ITableSort

        Private ReadOnly _ascending As New System.Collections.Generic.Dictionary(Of String, Boolean)(System.StringComparer.OrdinalIgnoreCase)

        Public Property Table As ITable Implements ITableSort.Table
        Public Property Fields As String Implements ITableSort.Fields
        Public Property QueryFilter As IQueryFilter Implements ITableSort.QueryFilter

        Public Property Ascending(ByVal Field As String) As Boolean Implements ITableSort.Ascending
            Get
                Dim value As Boolean
                If Field IsNot Nothing AndAlso _ascending.TryGetValue(Field, value) Then Return value
                Return True
            End Get
            Set(ByVal value As Boolean)
                _ascending(Field) = value
            End Set
        End Property

        Private _rows As ICursor

        ''' <summary>The sorted cursor made by the last Sort.</summary>
        Public ReadOnly Property Rows As ICursor Implements ITableSort.Rows
            Get
                Return _rows
            End Get
        End Property

        ''' <summary>Sorts the rows of Table that meet QueryFilter by the comma-separated Fields, each ascending unless set otherwise.</summary>
        Public Sub Sort(ByVal TrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel) Implements ITableSort.Sort
            ' TrackCancel is never used, so this sort cannot be cancelled and reports no progress;
            ' in ArcObjects the argument lets the caller cancel a running sort.
            Dim t As Global.ESRI.ArcGIS.Geodatabase.Table = CType(Table, Global.ESRI.ArcGIS.Geodatabase.Table)
            Dim keys As New System.Collections.Generic.List(Of String)
            Dim hasOid As Boolean = False
            For Each f As String In If(Fields, "").Split(","c)
                Dim name As String = f.Trim()
                If name = "" Then Continue For
                Dim index As Integer = t.FindField(name)
                If index < 0 Then Throw New System.Runtime.InteropServices.COMException("The sort field was not found: " & name)
                hasOid = hasOid OrElse index = t.OidIndex
                keys.Add("[" & t.Data.Columns(index).ColumnName & "]" & If(Ascending(name), " ASC", " DESC"))
            Next
            If Not hasOid Then keys.Add("[" & t.OIDFieldName & "] ASC")
            _rows = New Cursor(t, t.Query(QueryFilter, String.Join(", ", keys)), False)
        End Sub
    End Class

    Public Class TableSortClass
        Inherits TableSort
    End Class

End Namespace
