' Stores feature classes under string keys, using DictionaryBase's inner Hashtable behind typed
' Add, item, Remove, Contains and RemoveAll members. String keys are compared case-sensitively.
' None of the overridden hooks blocks or changes an insert, remove or set.
Imports ESRI.ArcGIS.Geodatabase
Public Class clsEventFCDictionary
    Inherits DictionaryBase

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Reading a missing key returns Nothing. The setter adds a missing key or replaces the value
    ''' of an existing one.
    ''' </summary>
    Public Default Property item(ByVal key As String) As IFeatureClass
        Get
            Return CType(Dictionary(key), IFeatureClass)
        End Get
        Set(ByVal Value As IFeatureClass)
            Dictionary(key) = Value
        End Set
    End Property

    Public ReadOnly Property Keys() As ICollection
        Get
            Return (Me.Dictionary.Keys)
        End Get
    End Property
    Public ReadOnly Property Values() As ICollection
        Get
            Return (Me.Dictionary.Values)
        End Get
    End Property

    Public Sub Add(ByVal key As String, ByVal value As IFeatureClass)
        ' Unlike the item setter, Add throws an ArgumentException if the key is already present.
        Dictionary.Add(key, value)
    End Sub
    ''' <summary>
    ''' Runs before each insertion. It only checks the key's type and keeps nothing, so every
    ''' insertion goes ahead; any exception is shown in a message box.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal key As Object, ByVal value As Object)

        Try
            Dim sKey As String
            If TypeOf key Is String Then
                sKey = CType(key, String)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ' Other utility methods that operate on the primary collection 
    Public Overloads Function Contains(ByVal key As String) As Boolean
        Return (Dictionary.Contains(key))
    End Function

    Public Sub Remove(ByVal key As String)
        Dictionary.Remove(key)
    End Sub

    Public Sub RemoveAll()
        Dictionary.Clear()
    End Sub

    Protected Overrides Sub OnRemove(ByVal key As Object, ByVal value As Object)

    End Sub

    Protected Overrides Sub OnSet(ByVal key As Object, ByVal oldValue As Object, ByVal newValue As Object)

    End Sub

    Protected Overrides Sub OnValidate(ByVal key As Object, ByVal value As Object)

    End Sub
End Class
