' Holds descriptive records for geodatabase objects and a string-keyed collection of them. Each
' clsHEMObjects carries names, two type strings, a workspace and table and feature class
' references as plain settable properties with no validation. clsHEMObjectsDict wraps
' DictionaryBase's hashtable and casts values back to clsHEMObjects on read.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Public Class clsHEMObjects

    Private m_Name As String
    Private m_QualifiedName As String
    Private m_Workspace As IWorkspace
    Private m_ObjectType As String
    Private m_EventOrNHD As String
    Private m_Table As ITable
    Private m_Featureclass As IFeatureClass

    Public Property Name() As String
        Get
            Name = m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property QualifiedName() As String
        Get
            QualifiedName = m_QualifiedName
        End Get
        Set(ByVal Value As String)
            m_QualifiedName = Value
        End Set
    End Property

    Public Property Workspace() As IWorkspace
        Get
            Workspace = m_Workspace
        End Get
        Set(ByVal Value As IWorkspace)
            m_Workspace = Value
        End Set
    End Property

    Public Property ObjectType() As String
        Get
            ObjectType = m_ObjectType
        End Get
        Set(ByVal Value As String)
            m_ObjectType = Value
        End Set
    End Property

    Public Property EventOrNHD() As String
        Get
            EventOrNHD = m_EventOrNHD
        End Get
        Set(ByVal Value As String)
            m_EventOrNHD = Value
        End Set
    End Property

    Public Property Table() As ITable
        Get
            Table = m_Table
        End Get
        Set(ByVal Value As ITable)
            m_Table = Value
        End Set
    End Property

    Public Property Featureclass() As IFeatureClass
        Get
            Featureclass = m_Featureclass
        End Get
        Set(ByVal Value As IFeatureClass)
            m_Featureclass = Value
        End Set
    End Property

End Class

''' <summary>
''' Keys compare with the hashtable's default case-sensitive string equality, so names that differ
''' only in case are separate entries.
''' </summary>
Public Class clsHEMObjectsDict
    Inherits System.Collections.DictionaryBase
    Default Public Property item(ByVal key As String) As clsHEMObjects
        Get
            ' A missing key yields Nothing rather than an error, so test Contains or check the
            ' result before use.
            item = CType(Dictionary.Item(key), clsHEMObjects)
        End Get
        Set(ByVal Value As clsHEMObjects)
            ' Setting adds the key if it is absent or replaces the stored object if it is present.
            Dictionary.Item(key) = Value
        End Set
    End Property

    ''' <summary>
    ''' Keys and Values come straight from the hashtable, so their order is not the order of
    ''' insertion.
    ''' </summary>
    ReadOnly Property Keys() As System.Collections.ICollection
        Get
            Keys = Dictionary.Keys
        End Get
    End Property

    ReadOnly Property Values() As System.Collections.ICollection
        Get
            Values = Dictionary.Values
        End Get
    End Property

    Sub Add(ByVal key As String, ByVal value As clsHEMObjects)
        ' Unlike the item setter, Add throws if the key is already present.
        Dictionary.Add(key, value)
    End Sub

    Function Contains(ByVal key As String) As Boolean
        Contains = Dictionary.Contains(key)
    End Function

    Sub Remove(ByVal key As String)
        ' Removing a key that is not present does nothing.
        Dictionary.Remove(key)
    End Sub

    Sub RemoveAll()
        ' Empties the whole collection in one step, unlike Remove, which drops a single key.
        Dictionary.Clear()
    End Sub

    Protected Overrides Sub OnInsert(ByVal key As Object, ByVal value As Object)
        Try
            If Not TypeOf key Is String Then
            End If
        Catch Excep As Exception
            MsgBox(Excep.Message)
        End Try
    End Sub

    Protected Overrides Sub OnRemove(ByVal key As Object, ByVal value As Object)
    End Sub

    Protected Overrides Sub OnSet(ByVal key As Object, ByVal oldValue As Object, ByVal newValue As Object)
    End Sub

    Protected Overrides Sub OnValidate(ByVal key As Object, ByVal value As Object)
    End Sub

End Class
