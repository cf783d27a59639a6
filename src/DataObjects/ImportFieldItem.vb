Namespace DataObjects

  ''' <summary>
  ''' Both indices start at -1, meaning no index has been assigned. FieldName starts as Nothing and
  ''' ReservedField_Old as False.
  ''' </summary>
  Public Class ImportFieldItem
    ''' <summary>
    ''' Stores four independent values for one import field (an old index, a new index, a name and a
    ''' flag) as plain read/write properties, with no validation or link between them.
    ''' </summary>
    Private _iIndex_Field_Old As Integer = -1
    Private _iIndex_Field_New As Integer = -1
    Private _sFieldName As String = Nothing
    Private _bReservedField_Old As Boolean = False

    ''' <summary>
    ''' Any integer is accepted, so setting -1 here returns the index to its unassigned state.
    ''' </summary>
    Public Property Index_Field_Old() As Integer
      Get
        Return _iIndex_Field_Old
      End Get
      Set(ByVal value As Integer)
        _iIndex_Field_Old = value
      End Set
    End Property

    ''' <summary>
    ''' No check ties this to Index_Field_Old; the two may differ or both stay -1.
    ''' </summary>
    Public Property Index_Field_New() As Integer
      Get
        Return _iIndex_Field_New
      End Get
      Set(ByVal value As Integer)
        _iIndex_Field_New = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as given; Nothing or an empty name is not rejected.
    ''' </summary>
    Public Property FieldName() As String
      Get
        Return _sFieldName
      End Get
      Set(ByVal value As String)
        _sFieldName = value
      End Set
    End Property

    Public Property ReservedField_Old() As Boolean
      Get
        Return _bReservedField_Old
      End Get
      Set(ByVal value As Boolean)
        _bReservedField_Old = value
      End Set
    End Property
  End Class
End Namespace
