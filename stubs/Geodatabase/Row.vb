' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): rows, features, cursors, selection sets and where-clauses of the workspace runtime; not ESRI's library.
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>A row (or a row buffer, OID -1): a copy of the stored values; Store writes them back.</summary>
    Friend Class Row
        Implements IRow, IObject

        Friend ReadOnly Owner As Table
        Private _oid As Integer
        Private _values As Object()
        Friend IsNew As Boolean

        Friend Sub New(ByVal owner As Table)
            Me.Owner = owner
        End Sub

        Friend Sub Load(ByVal oid As Integer, ByVal values As Object())
            _oid = oid
            _values = values
        End Sub

        Friend ReadOnly Property RawValues As Object()
            Get
                Return _values
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return Owner.Fields
            End Get
        End Property

        ''' <summary>The value as the field's type (DBNull for none; the shape field gives an IGeometry). The OID cannot be set.</summary>
        Public Property Value(ByVal Index As Integer) As Object Implements IRowBuffer.Value
            Get
                If Index = Owner.OidIndex Then Return If(_oid < 0, CObj(DBNull.Value), _oid)
                Dim v As Object = Owner.CallerValue(Index, _values(Index))
                _values(Index) = v
                Return v
            End Get
            Set(ByVal value As Object)
                If Index = Owner.OidIndex Then Return
                If Index < 0 OrElse Index >= _values.Length Then Throw New ArgumentOutOfRangeException("Index", "There is no field " & Index & ".")
                If TypeOf value Is IGeometry OrElse TypeOf value Is String AndAlso TypeOf Owner Is FeatureClass AndAlso Index = CType(Owner, FeatureClass).ShapeIndex Then
                    _values(Index) = value
                Else
                    _values(Index) = Owner.ColumnValue(Index, value)
                End If
            End Set
        End Property

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return _oid
            End Get
        End Property

        Public ReadOnly Property Table As ITable Implements IRow.Table
            Get
                Return Owner
            End Get
        End Property

        Public ReadOnly Property [Class] As IObjectClass Implements IObject.Class
            Get
                Return Owner
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            If _oid < 0 Then Throw New COMException("A row buffer cannot be stored; insert it with a cursor.")
            Owner.StoreRow(Me, True)
        End Sub

        Public Sub Delete() Implements IRow.Delete
            Owner.DeleteRow(_oid)
        End Sub
    End Class

    ''' <summary>A feature: a row of a feature class with its shape.</summary>
    Friend Class Feature
        Inherits Row
        Implements IFeature, IFeatureBuffer

        Friend Sub New(ByVal owner As FeatureClass)
            MyBase.New(owner)
        End Sub

        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Return CType(Value(CType(Owner, FeatureClass).ShapeIndex), IGeometry)
            End Get
            Set(ByVal value As IGeometry)
                Me.Value(CType(Owner, FeatureClass).ShapeIndex) = value
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim g As IGeometry = Shape
                If g Is Nothing Then Return Nothing
                Return CType(CType(g, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry)
            End Get
        End Property
    End Class

    ''' <summary>Search, update, insert and sorted cursors; always both ICursor and IFeatureCursor.</summary>
    Friend Class Cursor
        Implements ICursor, IFeatureCursor

        Private ReadOnly _table As Table
        Private ReadOnly _oids As List(Of Integer)
        Private ReadOnly _update As Boolean
        Private _position As Integer
        Private _current As Row
        Private _buffered As Boolean
        Private _insert As Boolean
        Private _pending As Boolean

        Friend Sub New(ByVal table As Table, ByVal oids As List(Of Integer), ByVal update As Boolean)
            _table = table
            _oids = oids
            _update = update
        End Sub

        Friend Shared Function ForInsert(ByVal table As Table, ByVal buffered As Boolean) As Cursor
            Return New Cursor(table, New List(Of Integer), False) With {._buffered = buffered, ._insert = True}
        End Function

        Public Function FindField(ByVal Name As String) As Integer Implements ICursor.FindField
            Return _table.FindField(Name)
        End Function

        ''' <summary>The next row still stored (fresh values; rows deleted meanwhile are skipped), then Nothing.</summary>
        Public Function NextRow() As IRow Implements ICursor.NextRow
            While _position < _oids.Count
                _position += 1
                _current = _table.GetRow(_oids(_position - 1))
                If _current IsNot Nothing Then Return _current
            End While
            _current = Nothing
            Return Nothing
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return TryCast(NextRow(), IFeature)
        End Function

        Public Function InsertRow(ByVal Buffer As IRowBuffer) As Object Implements ICursor.InsertRow
            If Not _insert Then Throw New COMException("Rows are inserted only through an insert cursor.")
            Dim values(_table.Data.Columns.Count - 1) As Object
            Dim source As Row = TryCast(Buffer, Row)
            For i As Integer = 0 To values.Length - 1
                If i = _table.OidIndex Then Continue For
                values(i) = If(source IsNot Nothing AndAlso source.Owner Is _table, source.RawValues(i), Buffer.Value(i))
            Next
            _pending = _buffered
            Return _table.InsertValues(values, _buffered)
        End Function

        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return InsertRow(buffer)
        End Function

        Public Sub UpdateRow(ByVal Row As IRow) Implements ICursor.UpdateRow
            Dim r As Row = TryCast(Row, Row)
            If Not _update Then Throw New COMException("Rows are updated only through an update cursor.")
            If r Is Nothing OrElse r.Owner IsNot _table Then Throw New COMException("The row does not belong to this cursor's table.")
            _table.StoreRow(r, False)
        End Sub

        Public Sub DeleteFeature() Implements IFeatureCursor.DeleteFeature
            If Not _update Then Throw New COMException("Features are deleted only through an update cursor.")
            If _current Is Nothing Then Throw New COMException("The cursor has no current row.")
            _table.DeleteRow(_current.OID)
        End Sub

        Public Sub Flush() Implements ICursor.Flush, IFeatureCursor.Flush
            If Not _pending Then Return
            _pending = False
            _table.Ws.AfterChange(_table)
        End Sub
    End Class

    ''' <summary>
    ''' A set of OIDs of one table. Hosts build one with New SelectionSet(table) and fill it with Add(oid); Remove,
    ''' Clear and IDs (ascending) complete it. Search gives the rows of the set that meet the filter.
    ''' </summary>
    Public Class SelectionSet
        Implements ISelectionSet

        Private ReadOnly _table As Table
        Private ReadOnly _ids As New SortedSet(Of Integer)

        Public Sub New(ByVal table As ITable)
            _table = CType(table, Table)
        End Sub

        Public ReadOnly Property Target As ITable
            Get
                Return _table
            End Get
        End Property

        Public Sub Add(ByVal oid As Integer)
            _ids.Add(oid)
        End Sub

        Public Sub Remove(ByVal oid As Integer)
            _ids.Remove(oid)
        End Sub

        Public Sub Clear()
            _ids.Clear()
        End Sub

        Public ReadOnly Property IDs As IList(Of Integer)
            Get
                Return _ids.ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return _ids.Count
            End Get
        End Property

        Public Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor) Implements ISelectionSet.Search
            ' The Recycling argument is ignored in this stub, so the cursor works the same
            ' whichever value is passed. In ArcObjects, a recycling cursor reuses one row object
            ' for each fetch.
            Cursor = New Cursor(_table, _table.Query(QueryFilter).Where(Function(oid) _ids.Contains(oid)).ToList(), False)
        End Sub
    End Class

    ''' <summary>Where-clauses for DataView.RowFilter: field names in any case (or quoted) become [RealName].</summary>
    Friend Module WhereClause

        Private ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"AND", "OR", "NOT", "IN", "IS", "NULL", "LIKE", "TRUE", "FALSE"}

        Function Rewrite(ByVal where As String, ByVal table As DataTable) As String
            If String.IsNullOrWhiteSpace(where) Then Return ""
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < where.Length
                Dim ch As Char = where(i)
                If ch = "'"c Then
                    Dim j As Integer = i + 1
                    While j < where.Length
                        If where(j) = "'"c Then
                            If j + 1 < where.Length AndAlso where(j + 1) = "'"c Then
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        j += 1
                    End While
                    j = Math.Min(j, where.Length - 1)
                    sb.Append(where, i, j - i + 1)
                    i = j + 1
                ElseIf ch = """"c OrElse ch = "["c Then
                    Dim j As Integer = where.IndexOf(If(ch = "["c, "]"c, """"c), i + 1)
                    If j < 0 Then j = where.Length
                    sb.Append(Column(where.Substring(i + 1, Math.Max(0, j - i - 1)), table, True))
                    i = j + 1
                ElseIf Char.IsLetter(ch) OrElse ch = "_"c Then
                    Dim j As Integer = i
                    While j < where.Length AndAlso (Char.IsLetterOrDigit(where(j)) OrElse where(j) = "_"c OrElse where(j) = "."c)
                        j += 1
                    End While
                    sb.Append(Column(where.Substring(i, j - i), table, False))
                    i = j
                ElseIf Char.IsDigit(ch) Then
                    Dim j As Integer = i
                    While j < where.Length AndAlso (Char.IsLetterOrDigit(where(j)) OrElse where(j) = "."c)
                        j += 1
                    End While
                    sb.Append(where, i, j - i)
                    i = j
                Else
                    sb.Append(ch)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        ''' <summary>[RealName] for a field of the table (qualifiers dropped); other words as they are.</summary>
        Private Function Column(ByVal word As String, ByVal table As DataTable, ByVal quoted As Boolean) As String
            If Not quoted AndAlso Keywords.Contains(word) Then Return word
            Dim bare As String = word.Substring(word.LastIndexOf("."c) + 1)
            If table.Columns.Contains(bare) Then Return "[" & table.Columns(bare).ColumnName.Replace("]", "\]") & "]"
            Return If(quoted, "[" & word.Replace("]", "\]") & "]", word)
        End Function
    End Module

End Namespace
