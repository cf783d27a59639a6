' Holds the settings of one geodatabase field; DefaultValue starts as DBNull.Value rather than
' Nothing until a caller sets it.
Imports ESRI.ArcGIS.Geodatabase

Namespace DataObjects
Public Class FieldItem
    Public Sub New()
        Me.DefaultValue = DBNull.Value
    End Sub

    Public Property Name() As String
    Public Property AliasName() As String
    Public Property AllowNull() As Boolean
    Public Property FieldType() As esriFieldType
    Public Property DefaultValue() As Object
    Public Property Length() As Integer
End Class
End Namespace
