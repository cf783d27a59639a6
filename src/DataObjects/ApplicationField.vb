' Holds one configured application field: its flags (base, required, reserved, import, sync) and,
' once bound, its position and IField in a geodatabase table. The constructor sets the flags and
' matches the name against ehem_FieldName. The index starts at -1 and the field at Nothing. Both
' change only through SetField, which ApplicationTable.LoadTable calls for each configured field.
' An Index above -1 is how callers tell that the field exists in the loaded table.
Namespace DataObjects
  Public Class ApplicationField
#Region "Constructor(s)"
    Public Sub New(ByVal sName As String, ByVal bBase As Boolean, ByVal bRequired As Boolean, ByVal bReserved As Boolean, Optional ByVal bImport As Boolean = False, Optional ByVal bSync As Boolean = False)
      _sName = sName

      _bBase = bBase
      _bRequired = bRequired
      _bReserved = bReserved
      _bImport = bImport
      _bSync = bSync

      ' Dynamically attempt to assign related feature class field name (e.g. this application field name)...
      _iIndex = -1
      ' None stays the value when the name matches no member.
      _pFieldName = ehem_FieldName.None
      ' Only member names count, ignoring case; numeric values are never compared. When names
      ' match, the first member found is taken.
      If [Enum].GetValues(_pFieldName.GetType).Cast(Of [Enum])().Any(Function(pValue) pValue.ToString.Equals(_sName, StringComparison.OrdinalIgnoreCase)) = True Then
        _pFieldName = [Enum].GetValues(_pFieldName.GetType).Cast(Of [Enum])().Where(Function(pValue) pValue.ToString.Equals(_sName, StringComparison.OrdinalIgnoreCase)).ToList()(0)
      End If
    End Sub
#End Region

#Region "Private Truth Member(s)"

    Private ReadOnly _bBase As Boolean
    Private ReadOnly _bImport As Boolean
    Private ReadOnly _bRequired As Boolean
    Private ReadOnly _bReserved As Boolean
    Private ReadOnly _bSync As Boolean

    ''' <summary>
    ''' Not ReadOnly because SetField rebinds it whenever a table is loaded; -1 means unbound.
    ''' </summary>
    Private _iIndex As Integer
    Private _pField As ESRI.ArcGIS.Geodatabase.IField
    Private ReadOnly _pFieldName As ehem_FieldName
    Private ReadOnly _sName As String

#End Region

    Public ReadOnly Property Base() As Boolean
      Get
        Return _bBase
      End Get
    End Property

    Public ReadOnly Property Field() As ESRI.ArcGIS.Geodatabase.IField
      Get
        Return _pField
      End Get
    End Property

    Public ReadOnly Property FieldName() As ehem_FieldName
      Get
        Return _pFieldName
      End Get
    End Property

    Public ReadOnly Property Import() As Boolean
      Get
        Return _bImport
      End Get
    End Property

    Public ReadOnly Property Index() As Integer
      Get
        Return _iIndex
      End Get
    End Property

    Public ReadOnly Property Name() As String
      Get
        Return _sName
      End Get
    End Property

    Public ReadOnly Property Required() As Boolean
      Get
        Return _bRequired
      End Get
    End Property

    Public ReadOnly Property Reserved() As Boolean
      Get
        Return _bReserved
      End Get
    End Property

    Public ReadOnly Property Sync As Boolean
      Get
        Return _bSync
      End Get
    End Property

    ''' <summary>
    ''' Receives -1 and Nothing when the table is Nothing or lacks this field. Nothing here checks
    ''' that iIndex and pField agree.
    ''' </summary>
    Friend Sub SetField(ByVal iIndex As Integer, ByVal pField As ESRI.ArcGIS.Geodatabase.IField)
      _iIndex = iIndex
      _pField = pField
    End Sub

  End Class
End Namespace
