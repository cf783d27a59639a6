Imports System.Runtime.InteropServices
Imports System.Xml
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry

Namespace DataObjects
  ''' <summary>
  ''' The list itself holds the current, possibly filtered, fields. BackupFields holds the full set
  ''' from the XML configuration plus any extra fields found in a loaded table.
  ''' </summary>
  <ComVisible(False)> _
  Public Class ApplicationTable
    Inherits List(Of ApplicationField)

    Private _sTableName As String
    Private _pList_ApplicationFields_Backup As List(Of ApplicationField)

    Public Sub New()
      If String.IsNullOrEmpty(ResourceXml) = True Then
        ' Reads the embedded resource named ROOTASSEMBLYNAME.CONFIGXML and keeps its text so
        ' filtered copies can reuse it.
        ResourceXml = New System.IO.StreamReader(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(mdlSharedNew.ROOTASSEMBLYNAME & "." & mdlSharedNew.CONFIGXML)).ReadToEnd()
      End If

      ' Backup array from loaded XML configuration
      _pList_ApplicationFields_Backup = New List(Of ApplicationField)
      Initialize()

      Table = Nothing
    End Sub


    Public Sub New(ByVal pTable As ESRI.ArcGIS.Geodatabase.ITable)
      Me.New()
      Table = pTable
      ' Binds each configured field to its index in this table and adds the table's unconfigured
      ' fields.
      LoadTable(pTable)
    End Sub

    ''' <summary>
    ''' Used only by the filter properties. It parses no XML and leaves the backup list unset, so
    ''' the caller must assign it straight away.
    ''' </summary>
    Private Sub New(ByVal sResourceXml As String, ByVal pTable As ESRI.ArcGIS.Geodatabase.ITable)
      ResourceXml = sResourceXml
      Table = pTable
    End Sub

    Private Sub Initialize()
      Try
        Dim pDoc As New System.Xml.XmlDocument()
        pDoc.LoadXml(ResourceXml)

        ' Get new reference to xml node representing the table...
        Dim ListOfTables As System.Xml.XmlNodeList = pDoc.GetElementsByTagName("ApplicationTable")
        ' No ApplicationTable element gives an empty list and an empty backup, not an error.
        If ListOfTables Is Nothing OrElse ListOfTables.Count.Equals(0) Then
          Exit Sub
        End If

        ' Get the fields within this table node...
        Dim ListOfFields = From pValue As XmlNode In ListOfTables(0).ChildNodes Where CType(pValue, XmlNode).Attributes("Name") IsNot Nothing AndAlso String.IsNullOrEmpty(CType(pValue, XmlNode).Attributes("Name").Value.Trim) = False
        For Each pNode In ListOfFields
          Dim sName As String = pNode.Attributes("Name").Value
          Dim bBase As Boolean
          ' A missing or unparsable flag counts as False. For example, base="yes" or base="1"
          ' gives False, while "True" in any case gives True.
          If pNode.Attributes("base") Is Nothing OrElse Boolean.TryParse(pNode.Attributes("base").Value, bBase) = False Then
            bBase = False
          End If

          Dim bRequired As Boolean
          If pNode.Attributes("required") Is Nothing OrElse Boolean.TryParse(pNode.Attributes("required").Value, bRequired) = False Then
            bRequired = False
          End If

          Dim bReserved As Boolean
          If pNode.Attributes("reserved") Is Nothing OrElse Boolean.TryParse(pNode.Attributes("reserved").Value, bReserved) = False Then
            bReserved = False
          End If

          Dim bImport As Boolean
          If pNode.Attributes("import") Is Nothing OrElse Boolean.TryParse(pNode.Attributes("import").Value, bImport) = False Then
            bImport = False
          End If

          Dim bSync As Boolean
          If pNode.Attributes("sync") Is Nothing OrElse Boolean.TryParse(pNode.Attributes("sync").Value, bSync) = False Then
            bSync = False
          End If
          Me.Add(New ApplicationField(sName, bBase, bRequired, bReserved, bImport, bSync))
        Next

        ' Backup the newly created list...
        BackupFields.Clear()
        ' The backup holds the same ApplicationField objects as the list, so rebinding a field
        ' through the backup also updates the visible entry.
        BackupFields.AddRange(Me)


      Catch ex As Exception
        ' Every failure, including malformed XML, surfaces as ApplicationException with the cause
        ' as InnerException.
        Throw New ApplicationException("unable to load application table parameters from embedded application xml config...", ex)

      End Try
    End Sub

    Private Property ResourceXml() As String

    Private Property Table() As ESRI.ArcGIS.Geodatabase.ITable

    Private ReadOnly Property BackupFields() As List(Of ApplicationField)
      Get
        Return _pList_ApplicationFields_Backup
      End Get
    End Property

#Region "Field(s) Filtering Members"
    Public ReadOnly Property ByBase() As ApplicationTable
      Get
        ' Each filter builds a new table from the current contents, so filters chain:
        ' ByImport.ByBase matches ByImportAndBase.
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        ' The clone shares the backup list by reference, so extra fields that LoadTable adds
        ' through one instance appear in every related instance.
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Base = True)

        Return oClone
      End Get
    End Property

    Public ReadOnly Property ByFeatureClassFields() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        ' An index above -1 means the field was found in the bound table.
        oClone.AddRange(From pValue In Me Where pValue.Index > -1)

        Return oClone
      End Get
    End Property


    Public ReadOnly Property ByFeatureClassEditableFields() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        ' AndAlso checks Index first, so Field is read only for bound entries. Geometry, GlobalID
        ' and OID fields are dropped, as are fields marked not editable.
        oClone.AddRange(From pValue In Me Where pValue.Index > -1 AndAlso pValue.Field.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry AndAlso pValue.Field.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID AndAlso pValue.Field.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID AndAlso pValue.Field.Editable = True)

        Return oClone
      End Get
    End Property


    Public ReadOnly Property ByImport() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Import = True)

        Return oClone
      End Get
    End Property

    Public ReadOnly Property ByImportAndBase() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Import = True AndAlso pValue.Base = True)

        Return oClone
      End Get
    End Property


    Public ReadOnly Property ByRequired() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Required = True)

        Return oClone
      End Get
    End Property


    Public ReadOnly Property ByReserved() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Reserved = True)

        Return oClone
      End Get
    End Property


    Public ReadOnly Property BySync() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Sync = True)

        Return oClone
      End Get
    End Property

    Public ReadOnly Property BySyncAndBase() As ApplicationTable
      Get
        Dim oClone As New ApplicationTable(ResourceXml, Table)
        oClone._pList_ApplicationFields_Backup = BackupFields
        oClone.AddRange(From pValue In Me Where pValue.Sync = True AndAlso pValue.Base = True)

        Return oClone
      End Get
    End Property
#End Region

#Region "Field(d) Properties"
    Default Public ReadOnly Property EsriField(ByVal pFieldName As ehem_FieldName) As ESRI.ArcGIS.Geodatabase.IField
      Get
        ' first see if we find a field with exact match, exceptions are expected and are '
        ' caught and handled locally here...
        Dim pFld As ApplicationField
        Try
          ' The enum member's name is matched without regard to case. No match, or any exception
          ' during the search, returns Nothing.
          pFld = Find(Function(pValue As ApplicationField) pValue.Name.Equals(pFieldName.ToString, StringComparison.OrdinalIgnoreCase))
        Catch
          pFld = Nothing
        End Try

        If pFld Is Nothing Then
          Return Nothing
        Else
          Return pFld.Field
        End If

      End Get
    End Property


    Default Public ReadOnly Property EsriField(ByVal sFieldName As String) As ESRI.ArcGIS.Geodatabase.IField
      Get
        ' first see if we find a field with exact match, exceptions are expected and are '
        ' caught and handled locally here...
        Dim pFld As ApplicationField
        Try
          pFld = Find(Function(pValue As ApplicationField) pValue.Name.Equals(sFieldName, StringComparison.OrdinalIgnoreCase))
        Catch
          pFld = Nothing
        End Try

        If pFld Is Nothing Then
          Return Nothing
        Else
          Return pFld.Field
        End If

      End Get
    End Property

    Public ReadOnly Property Field(ByVal pFieldName As ehem_FieldName) As ApplicationField
      Get
        ' first see if we find a field with exact match, exceptions are expected and are '
        ' caught and handled locally here...
        Try
          Return Find(Function(pValue As ApplicationField) pValue.Name.Equals(pFieldName.ToString, StringComparison.OrdinalIgnoreCase))
        Catch
          Return Nothing
        End Try
      End Get
    End Property


    Public ReadOnly Property Field(ByVal sFieldName As String) As ApplicationField
      Get
        ' first see if we find a field with exact match, exceptions are expected and are '
        ' caught and handled locally here...
        Try
          Return Find(Function(pValue As ApplicationField) pValue.Name.Equals(sFieldName, StringComparison.OrdinalIgnoreCase))
        Catch
          Return Nothing
        End Try
      End Get
    End Property


    Public ReadOnly Property FieldIndex(ByVal sFieldName As String) As Integer
      Get
        Try
          ' An unknown name makes Find return Nothing, and reading Index then throws, so the
          ' result is -1. This is the same value an unbound field gives.
          Return Find(Function(x As ApplicationField) x.Name.Equals(sFieldName, StringComparison.OrdinalIgnoreCase)).Index
        Catch
          Return -1
        End Try
      End Get
    End Property


    Public ReadOnly Property FieldIndex(ByVal pFieldName As ehem_FieldName) As Integer
      Get
        Try
          Return Find(Function(x As ApplicationField) pFieldName.ToString.Equals(x.Name, StringComparison.OrdinalIgnoreCase)).Index
        Catch
          Return -1
        End Try
      End Get
    End Property

    Public ReadOnly Property FieldIndexByAlias(ByVal sFieldAlias As String) As Integer
      Get
        Try
          ' Entries whose Field is Nothing are skipped. No match returns -1.
          Return Find(Function(pValue As ApplicationField) pValue.Field IsNot Nothing AndAlso pValue.Field.AliasName.Equals(sFieldAlias, StringComparison.OrdinalIgnoreCase)).Index
        Catch
          Return -1
        End Try
      End Get
    End Property
#End Region

    Public ReadOnly Property TableName() As String
      Get
        Return _sTableName
      End Get
    End Property

    Public Sub LoadTable(ByVal pTable As ESRI.ArcGIS.Geodatabase.ITable)
      If pTable Is Nothing Then
        _sTableName = String.Empty
      Else
        ' The table must also implement IDataset, or this cast throws.
        _sTableName = CType(pTable, ESRI.ArcGIS.Geodatabase.IDataset).Name
      End If

      ' Synch with loaded table...
      For Each pField In BackupFields
        If pTable Is Nothing Then
          ' With no table, every backup field is reset to index -1 with no IField.
          pField.SetField(-1, Nothing)
        Else
          Dim iIndexField As Integer = pTable.FindField(pField.Name)
          ' A configured field that is absent from this table is reset to index -1 with no
          ' IField.
          If iIndexField > -1 Then
            pField.SetField(iIndexField, pTable.Fields.Field(iIndexField))
          Else
            pField.SetField(-1, Nothing)
          End If
        End If
      Next

      If pTable Is Nothing Then Exit Sub

      ' Unobtrusively scan input table to determine if table extended with application specific fields (e.g. just carry these extended field(s) into the filter as is) ...
      Dim bExtendedFieldsFound As Boolean = False
      ' Any table field not named in the configuration is appended to the backup with every flag
      ' False.
      For iIndexField As Integer = 0 To pTable.Fields.FieldCount - 1
        Dim pFieldItem = New With {.Value = pTable.Fields.Field(iIndexField)}
        Dim pFound As ApplicationField
        Try
          pFound = BackupFields.Find(Function(pValue As ApplicationField) pValue.Name.Equals(pFieldItem.Value.Name, StringComparison.OrdinalIgnoreCase))
        Catch
          pFound = Nothing
        End Try

        If pFound Is Nothing Then
          ' This field is an extended property (e.g. not found in our config settings)...
          pFound = New ApplicationField(pFieldItem.Value.Name, False, False, False, False, False)
          pFound.SetField(iIndexField, pFieldItem.Value)         ' Carry into the future but DO NOT USE this field in any edit task flag as read only so sync or other tasks are not allowed to mess with it...
          BackupFields.Add(pFound)
          bExtendedFieldsFound = True
        End If
      Next iIndexField

      ' Make sure the list is up to date (e.g. the current state in sync with the backup list)...
      If bExtendedFieldsFound Then
        ' Without new fields the current filter is kept. The updated bindings already show through
        ' the shared field objects.
        ResetFieldFilter()
      End If

    End Sub

    Public Sub RemoveByName(ByVal sFieldName As String)
      ' Remove from fields displayed
      RemoveAll(Function(x As ApplicationField) x.Name.ToUpper().Equals(sFieldName.ToUpper()))
    End Sub

    Public Sub ResetFieldFilter()
      ' Reset filtered values to original values (e.g. with NO defined filter)...
      Me.Clear()
      ' Restores the same objects in backup order: configured fields first, then extra table
      ' fields.
      AddRange(BackupFields)
    End Sub

  End Class
End Namespace
