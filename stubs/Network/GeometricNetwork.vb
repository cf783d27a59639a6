' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the geometric network, its logical network, forward star and network features; not ESRI's library.
'
' WHERE A NETWORK COMES FROM
' The feature classes of one feature dataset (or of the workspace root) form a geometric network when one of them is a
' polyline class whose name ends in "Flowline": every such class gives the edges, a point class HYDRO_NET_JUNCTIONS the
' junction features. The network is built lazily from the edge classes' end points and built again whenever a row of
' its classes changes: edge ends and junction points within Tolerance of each other are one junction; an end with no
' junction feature gets an orphan junction (class ID 0, OID 0). Edges are simple edges (one EID per feature, sub ID 0);
' flow follows the digitized direction (from the first vertex to the last).
' EIDs: edges 1..n in class-name then OID order, junctions 1..m (junction features in OID order, then orphans), so the
' same rows always give the same EIDs. User class IDs are the classes' IFeatureClass.FeatureClassID.
' One network object per workspace and dataset (GeometricNetwork.ForClass), so it can be compared by reference.
' Every feature implements INetworkFeature, IEdgeFeature, ISimpleNetworkFeature and ISimpleEdgeFeature: a feature of a
' class outside any network has no GeometricNetwork and EID 0.
Imports System.Data
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Friend Class GeometricNetwork
        Implements IGeometricNetwork, INetwork, INetElements, IFeatureClassContainer

        Friend Const JunctionClassName As String = "HYDRO_NET_JUNCTIONS"
        ''' <summary>Edge ends and junction points closer than this (in map units, on X and on Y) are one junction.</summary>
        Friend Const Tolerance As Double = 0.00000001

        Friend Class EdgeInfo
            Public ClassID As Integer
            Public OID As Integer
            Public FromJ As Integer
            Public ToJ As Integer
            Public Shape As IPolyline
        End Class

        Friend Class JunctionInfo
            Public ClassID As Integer
            Public OID As Integer
            Public X As Double
            Public Y As Double
            Public ReadOnly Edges As New List(Of Integer)
        End Class

        Private Shared ReadOnly _networks As New Dictionary(Of Tuple(Of Workspace, String), GeometricNetwork)

        Private ReadOnly _ws As Workspace
        Private ReadOnly _dataset As String
        Private _classes As New List(Of FeatureClass)
        Private _watched As New List(Of DataTable)
        Private _dirty As Boolean = True
        Private ReadOnly _edges As New List(Of EdgeInfo)
        Private ReadOnly _junctions As New List(Of JunctionInfo)
        Private ReadOnly _edgeOf As New Dictionary(Of Long, Integer)
        Private ReadOnly _grid As New Dictionary(Of Tuple(Of Long, Long), List(Of Integer))

        Private Sub New(ByVal ws As Workspace, ByVal dataset As String)
            _ws = ws
            _dataset = dataset
        End Sub

        Friend Shared Function IsEdgeClass(ByVal fc As FeatureClass) As Boolean
            Return fc.ShapeType = esriGeometryType.esriGeometryPolyline AndAlso fc.Name.EndsWith("Flowline", StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Shared Function IsJunctionClass(ByVal fc As FeatureClass) As Boolean
            Return fc.ShapeType = esriGeometryType.esriGeometryPoint AndAlso String.Equals(fc.Name, JunctionClassName, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The network a feature class takes part in (the same object every time), or Nothing.</summary>
        Friend Shared Function ForClass(ByVal featureClass As IFeatureClass) As GeometricNetwork
            Dim fc As FeatureClass = TryCast(featureClass, FeatureClass)
            If fc Is Nothing OrElse Not (IsEdgeClass(fc) OrElse IsJunctionClass(fc)) Then Return Nothing
            Dim key = Tuple.Create(fc.Ws, fc.DatasetName.ToUpperInvariant())
            SyncLock _networks
                Dim net As GeometricNetwork = Nothing
                If _networks.TryGetValue(key, net) Then Return net
                If Not fc.Ws.ClassesIn(fc.DatasetName).Any(AddressOf IsEdgeClass) Then Return Nothing
                net = New GeometricNetwork(fc.Ws, fc.DatasetName)
                _networks(key) = net
                Return net
            End SyncLock
        End Function

        ' ---- building ----

        ''' <summary>Builds the network again when its classes or any of their rows changed since the last build. The
        ''' interface members, EdgeCount and EdgeOf call it; Edge and Junction (for loops) do not.</summary>
        Friend Sub EnsureCurrent()
            Dim classes = _ws.ClassesIn(_dataset).Where(Function(c) IsEdgeClass(c) OrElse IsJunctionClass(c)).ToList()
            Dim tables = classes.Select(Function(c) c.Data).ToList()
            If Not _dirty AndAlso tables.SequenceEqual(_watched) Then Return
            For Each t In _watched
                RemoveHandler t.RowChanged, AddressOf RowChanged
                RemoveHandler t.RowDeleted, AddressOf RowChanged
            Next
            For Each t In tables
                AddHandler t.RowChanged, AddressOf RowChanged
                AddHandler t.RowDeleted, AddressOf RowChanged
            Next
            _watched = tables
            _classes = classes
            _dirty = False
            Build()
        End Sub

        Private Sub RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
            If e.Action <> DataRowAction.Commit Then _dirty = True
        End Sub

        Private Shared Iterator Function Shapes(ByVal fc As FeatureClass) As IEnumerable(Of Tuple(Of Integer, IGeometry))
            Dim rows = fc.Data.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.RowState <> DataRowState.Detached AndAlso Not IsDBNull(r(fc.OidIndex)) AndAlso TypeOf r(fc.ShapeIndex) Is String)
            For Each r In rows.OrderBy(Function(x) CInt(x(fc.OidIndex))).ToList()
                Dim g As IGeometry = fc.ShapeFromWkt(CStr(r(fc.ShapeIndex)))
                If g IsNot Nothing AndAlso Not g.IsEmpty Then Yield Tuple.Create(CInt(r(fc.OidIndex)), g)
            Next
        End Function

        Private Sub Build()
            _edges.Clear()
            _junctions.Clear()
            _edgeOf.Clear()
            _grid.Clear()
            Dim jc As FeatureClass = _classes.FirstOrDefault(AddressOf IsJunctionClass)
            If jc IsNot Nothing Then
                For Each s In Shapes(jc)
                    Dim p = TryCast(s.Item2, IPoint)
                    If p IsNot Nothing AndAlso FindJunction(p.X, p.Y) = 0 Then AddJunction(jc.ClassID, s.Item1, p.X, p.Y)
                Next
            End If
            For Each fc In _classes.Where(AddressOf IsEdgeClass)
                For Each s In Shapes(fc)
                    Dim line = TryCast(s.Item2, IPolyline)
                    If line Is Nothing Then Continue For
                    Dim e As New EdgeInfo With {.ClassID = fc.ClassID, .OID = s.Item1, .Shape = line}
                    e.FromJ = JunctionAt(line.FromPoint)
                    e.ToJ = JunctionAt(line.ToPoint)
                    _edges.Add(e)
                    Dim eid As Integer = _edges.Count
                    _edgeOf(Key(e.ClassID, e.OID)) = eid
                    _junctions(e.FromJ - 1).Edges.Add(eid)
                    If e.ToJ <> e.FromJ Then _junctions(e.ToJ - 1).Edges.Add(eid)
                Next
            Next
        End Sub

        Private Shared Function Key(ByVal classId As Integer, ByVal oid As Integer) As Long
            Return (CLng(classId) << 32) Or (CLng(oid) And &HFFFFFFFFL)
        End Function

        Private Shared Function Cell(ByVal x As Double, ByVal y As Double) As Tuple(Of Long, Long)
            Return Tuple.Create(CLng(Math.Floor(x / Tolerance)), CLng(Math.Floor(y / Tolerance)))
        End Function

        Private Function FindJunction(ByVal x As Double, ByVal y As Double) As Integer
            Dim c = Cell(x, y)
            For dx As Long = -1 To 1
                For dy As Long = -1 To 1
                    Dim list As List(Of Integer) = Nothing
                    If Not _grid.TryGetValue(Tuple.Create(c.Item1 + dx, c.Item2 + dy), list) Then Continue For
                    For Each j In list
                        If Math.Abs(_junctions(j - 1).X - x) <= Tolerance AndAlso Math.Abs(_junctions(j - 1).Y - y) <= Tolerance Then Return j
                    Next
                Next
            Next
            Return 0
        End Function

        Private Function AddJunction(ByVal classId As Integer, ByVal oid As Integer, ByVal x As Double, ByVal y As Double) As Integer
            _junctions.Add(New JunctionInfo With {.ClassID = classId, .OID = oid, .X = x, .Y = y})
            Dim c = Cell(x, y)
            If Not _grid.ContainsKey(c) Then _grid(c) = New List(Of Integer)
            _grid(c).Add(_junctions.Count)
            Return _junctions.Count
        End Function

        Private Function JunctionAt(ByVal p As IPoint) As Integer
            Dim j As Integer = FindJunction(p.X, p.Y)
            Return If(j <> 0, j, AddJunction(0, 0, p.X, p.Y))
        End Function

        ' ---- for the analyst, the flags and the features ----

        Friend ReadOnly Property EdgeCount As Integer
            Get
                EnsureCurrent()
                Return _edges.Count
            End Get
        End Property

        ''' <summary>The edge an EID names (1-based); Nothing for an invalid EID.</summary>
        Friend Function Edge(ByVal eid As Integer) As EdgeInfo
            Return If(eid >= 1 AndAlso eid <= _edges.Count, _edges(eid - 1), Nothing)
        End Function

        Friend Function Junction(ByVal eid As Integer) As JunctionInfo
            Return If(eid >= 1 AndAlso eid <= _junctions.Count, _junctions(eid - 1), Nothing)
        End Function

        ''' <summary>The edge EID of a feature (class ID and OID), 0 when it is no edge of this network.</summary>
        Friend Function EdgeOf(ByVal classId As Integer, ByVal oid As Integer) As Integer
            EnsureCurrent()
            Dim eid As Integer
            Return If(_edgeOf.TryGetValue(Key(classId, oid), eid), eid, 0)
        End Function

        ' ---- IGeometricNetwork, INetwork ----

        Public ReadOnly Property Network As INetwork Implements IGeometricNetwork.Network
            Get
                Return Me
            End Get
        End Property

        ''' <summary>A copy of the edge's polyline (with its M values).</summary>
        Public ReadOnly Property GeometryForEdgeEID(ByVal edgeEID As Integer) As IGeometry Implements IGeometricNetwork.GeometryForEdgeEID
            Get
                EnsureCurrent()
                Dim e As EdgeInfo = Edge(edgeEID)
                If e Is Nothing Then Throw New COMException("There is no edge with EID " & edgeEID & ".")
                Return CType(CType(e.Shape, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry)
            End Get
        End Property

        Public Function CreateForwardStar(ByVal IsDirected As Boolean, ByVal JunctionWeight As INetWeight, ByVal FromToEdgeWeight As INetWeight, ByVal ToFromEdgeWeight As INetWeight, ByVal JunctionFilterWeight As INetWeight) As IForwardStar Implements INetwork.CreateForwardStar
            Return New ForwardStar(Me, IsDirected)
        End Function

        ' ---- INetElements ----

        Public Function IsValidElement(ByVal EID As Integer, ByVal ElementType As esriElementType) As Boolean Implements INetElements.IsValidElement
            EnsureCurrent()
            If ElementType = esriElementType.esriETEdge Then Return Edge(EID) IsNot Nothing
            Return Junction(EID) IsNot Nothing
        End Function

        Public Sub QueryIDs(ByVal EID As Integer, ByVal ElementType As esriElementType, ByRef UserClassID As Integer, ByRef UserID As Integer, ByRef UserSubID As Integer) Implements INetElements.QueryIDs
            EnsureCurrent()
            UserSubID = 0
            If ElementType = esriElementType.esriETEdge Then
                Dim e As EdgeInfo = Edge(EID)
                If e Is Nothing Then Throw New COMException("There is no edge with EID " & EID & ".")
                UserClassID = e.ClassID : UserID = e.OID
            Else
                Dim j As JunctionInfo = Junction(EID)
                If j Is Nothing Then Throw New COMException("There is no junction with EID " & EID & ".")
                UserClassID = j.ClassID : UserID = j.OID
            End If
        End Sub

        ' ---- IFeatureClassContainer ----

        Public ReadOnly Property ClassByID(ByVal ClassID As Integer) As IFeatureClass Implements IFeatureClassContainer.ClassByID
            Get
                EnsureCurrent()
                Dim fc As FeatureClass = _classes.FirstOrDefault(Function(c) c.ClassID = ClassID)
                If fc Is Nothing Then Throw New COMException("The network has no feature class with ID " & ClassID & ".")
                Return fc
            End Get
        End Property
    End Class

    ''' <summary>The edges at a junction: all of them, or (directed) those that flow away from it.</summary>
    Friend Class ForwardStar
        Implements IForwardStar

        Private ReadOnly _net As GeometricNetwork
        Private ReadOnly _directed As Boolean
        Private ReadOnly _found As New List(Of Tuple(Of Integer, Boolean, Integer))

        Friend Sub New(ByVal net As GeometricNetwork, ByVal directed As Boolean)
            _net = net
            _directed = directed
        End Sub

        ''' <summary>reverseOrientation (QueryAdjacentEdge) is True when the edge runs into the junction (the junction is
        ''' its to end); QueryAdjacentJunction gives the edge's other end.</summary>
        Public Sub FindAdjacent(ByVal incomingEdgeEID As Integer, ByVal atJunctionEID As Integer, ByRef adjacentEdgeCount As Integer) Implements IForwardStar.FindAdjacent
            _found.Clear()
            _net.EnsureCurrent()
            Dim j = _net.Junction(atJunctionEID)
            If j Is Nothing Then Throw New COMException("There is no junction with EID " & atJunctionEID & ".")
            For Each eid In j.Edges
                Dim e = _net.Edge(eid)
                Dim reverse As Boolean = e.ToJ = atJunctionEID AndAlso e.FromJ <> atJunctionEID
                If _directed AndAlso reverse Then Continue For
                _found.Add(Tuple.Create(eid, reverse, If(reverse, e.FromJ, e.ToJ)))
            Next
            adjacentEdgeCount = _found.Count
        End Sub

        Public Sub QueryAdjacentEdge(ByVal Index As Integer, ByRef adjacentEdgeEID As Integer, ByRef reverseOrientation As Boolean, ByRef adjacentEdgeWeightValue As Object) Implements IForwardStar.QueryAdjacentEdge
            adjacentEdgeEID = _found(Index).Item1
            reverseOrientation = _found(Index).Item2
            adjacentEdgeWeightValue = Nothing
        End Sub

        Public Sub QueryAdjacentJunction(ByVal Index As Integer, ByRef adjacentJunctionEID As Integer, ByRef adjacentJunctionWeightValue As Object) Implements IForwardStar.QueryAdjacentJunction
            adjacentJunctionEID = _found(Index).Item3
            adjacentJunctionWeightValue = Nothing
        End Sub
    End Class

    ' The network side of every feature (the rest of the class is in Geodatabase/Row.vb).
    Partial Friend Class Feature
        Implements INetworkFeature, IEdgeFeature, ISimpleNetworkFeature, ISimpleEdgeFeature

        Private Function NetworkEdge() As Global.ESRI.ArcGIS.Geodatabase.GeometricNetwork.EdgeInfo
            Dim net = Global.ESRI.ArcGIS.Geodatabase.GeometricNetwork.ForClass(TryCast(Owner, IFeatureClass))
            If net Is Nothing Then Return Nothing
            Return net.Edge(net.EdgeOf(Owner.ClassID, OID))
        End Function

        Public ReadOnly Property GeometricNetwork As IGeometricNetwork Implements INetworkFeature.GeometricNetwork
            Get
                Return Global.ESRI.ArcGIS.Geodatabase.GeometricNetwork.ForClass(TryCast(Owner, IFeatureClass))
            End Get
        End Property

        Public ReadOnly Property EID As Integer Implements ISimpleEdgeFeature.EID
            Get
                Dim net = Global.ESRI.ArcGIS.Geodatabase.GeometricNetwork.ForClass(TryCast(Owner, IFeatureClass))
                Return If(net Is Nothing, 0, net.EdgeOf(Owner.ClassID, OID))
            End Get
        End Property

        Public ReadOnly Property FromJunctionEID As Integer Implements IEdgeFeature.FromJunctionEID
            Get
                Dim e = NetworkEdge()
                Return If(e Is Nothing, 0, e.FromJ)
            End Get
        End Property

        Public ReadOnly Property ToJunctionEID As Integer Implements IEdgeFeature.ToJunctionEID
            Get
                Dim e = NetworkEdge()
                Return If(e Is Nothing, 0, e.ToJ)
            End Get
        End Property

        ''' <summary>The edge's polyline (a simple edge has one element: any sub ID gives the whole shape).</summary>
        Public ReadOnly Property GeometryForEdgeElement(ByVal SubID As Integer) As IGeometry Implements IEdgeFeature.GeometryForEdgeElement
            Get
                Return ShapeCopy
            End Get
        End Property
    End Class

End Namespace
