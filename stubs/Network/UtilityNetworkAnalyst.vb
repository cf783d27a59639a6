' Stand-in for ArcObjects (ESRI.ArcGIS.EditorExt): the Utility Network Analyst extension, its trace tasks and the TraceSolver command; not ESRI's library.
'
' For a host: add one UtilityNetworkAnalysisExt to the application's extensions and start it with the application
' (Startup(app)); FindExtensionByName("Utility Network Analyst") and FindExtensionByCLSID("esriEditorExt.
' UtilityNetworkAnalysisExt", its ProgId) then find it. Its CurrentNetwork is the one set, else the first geometric
' network (stubs/Network/GeometricNetwork.vb) that a feature layer of the focus map belongs to. The command
' "esriEditorExt.TraceSolver" (CommandBars.Find creates it by ProgId) solves the current task on Click:
'   Find Path         the fewest edges joining the edge flags one after the other, flow direction ignored: the flag
'                     edges and the edges between them in order; the junctions passed, not the flag edges' far ends
'   Trace Upstream    from each flag edge against the digitized direction: the edges and junctions reached
'   Trace Downstream  the same along the digitized direction
' An edge with a barrier on it is not entered. Results are EIDs (ITraceTaskResults of any task, the last solve's;
' Nothing before a solve and after ClearResults). A solve that cannot run (no network, too few flags on it) leaves no
' results and throws a COMException, which the host's command bar reports.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.NetworkAnalysis

Namespace ESRI.ArcGIS.EditorExt

    <ProgId("esriEditorExt.UtilityNetworkAnalysisExt")>
    Public Class UtilityNetworkAnalysisExt
        Implements ESRI.ArcGIS.esriSystem.IExtension, INetworkAnalysisExt, IUtilityNetworkAnalysisExt, INetworkAnalysisExtFlags, INetworkAnalysisExtBarriers, INetworkAnalysisExtResults, ITraceTasks

        Public Const ExtensionName As String = "Utility Network Analyst"

        Private _app As ESRI.ArcGIS.Framework.IApplication
        Private _network As IGeometricNetwork
        Private ReadOnly _flags As New List(Of IEdgeFlagDisplay)
        Private ReadOnly _barriers As New List(Of IEdgeFlagDisplay)
        Private ReadOnly _tasks As New List(Of ITraceTask)
        Private _currentTask As ITraceTask
        Private _resultEdges As List(Of Integer)
        Private _resultJunctions As List(Of Integer)

        Public Sub New()
            For Each n In {"Find Path", "Trace Upstream", "Trace Downstream"}
                _tasks.Add(New TraceTask(Me, n))
            Next
            _currentTask = _tasks(0)
        End Sub

        ' ---- IExtension ----

        Public ReadOnly Property Name As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
            Get
                Return ExtensionName
            End Get
        End Property

        ''' <summary>initializationData: the application (its focus map gives the networks).</summary>
        Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup
            _app = TryCast(initializationData, ESRI.ArcGIS.Framework.IApplication)
        End Sub

        Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
            _app = Nothing
        End Sub

        ' ---- INetworkAnalysisExt ----

        ''' <summary>The networks the feature layers of the focus map belong to, in layer order.</summary>
        Private Function MapNetworks() As List(Of IGeometricNetwork)
            Dim result As New List(Of IGeometricNetwork)
            Dim doc = If(_app Is Nothing, Nothing, TryCast(_app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument))
            Dim map = If(doc Is Nothing, Nothing, doc.FocusMap)
            If map Is Nothing Then Return result
            Dim layers = map.Layers(Nothing, True)
            layers.Reset()
            Dim layer = layers.Next()
            Do While layer IsNot Nothing
                Dim fl = TryCast(layer, ESRI.ArcGIS.Carto.IFeatureLayer)
                If fl IsNot Nothing AndAlso fl.FeatureClass IsNot Nothing Then
                    Dim net As IGeometricNetwork = GeometricNetwork.ForClass(fl.FeatureClass)
                    If net IsNot Nothing AndAlso Not result.Contains(net) Then result.Add(net)
                End If
                layer = layers.Next()
            Loop
            Return result
        End Function

        Public Property CurrentNetwork As IGeometricNetwork Implements INetworkAnalysisExt.CurrentNetwork
            Get
                If _network IsNot Nothing Then Return _network
                Return MapNetworks().FirstOrDefault()
            End Get
            Set(ByVal value As IGeometricNetwork)
                _network = value
            End Set
        End Property

        Public ReadOnly Property NetworkCount As Integer Implements INetworkAnalysisExt.NetworkCount
            Get
                Return MapNetworks().Count
            End Get
        End Property

        ''' <summary>In pixels.</summary>
        Public Property SnapTolerance As Integer = 10 Implements INetworkAnalysisExt.SnapTolerance

        ' ---- flags, barriers, results ----

        Public ReadOnly Property EdgeFlagCount As Integer Implements INetworkAnalysisExtFlags.EdgeFlagCount
            Get
                Return _flags.Count
            End Get
        End Property

        Public ReadOnly Property EdgeFlag(ByVal index As Integer) As IEdgeFlagDisplay Implements INetworkAnalysisExtFlags.EdgeFlag
            Get
                Return _flags(index)
            End Get
        End Property

        Public Sub AddEdgeFlag(ByVal edgeFlag As IEdgeFlagDisplay) Implements INetworkAnalysisExtFlags.AddEdgeFlag
            If edgeFlag IsNot Nothing Then _flags.Add(edgeFlag)
        End Sub

        Public Sub ClearFlags() Implements INetworkAnalysisExtFlags.ClearFlags
            _flags.Clear()
        End Sub

        Public Sub AddEdgeBarrier(ByVal barrier As IEdgeFlagDisplay) Implements INetworkAnalysisExtBarriers.AddEdgeBarrier
            If barrier IsNot Nothing Then _barriers.Add(barrier)
        End Sub

        Public Sub ClearResults() Implements INetworkAnalysisExtResults.ClearResults
            _resultEdges = Nothing
            _resultJunctions = Nothing
        End Sub

        ' ---- ITraceTasks ----

        Public Property CurrentTask As ITraceTask Implements ITraceTasks.CurrentTask
            Get
                Return _currentTask
            End Get
            Set(ByVal value As ITraceTask)
                If value IsNot Nothing Then _currentTask = value
            End Set
        End Property

        Public ReadOnly Property TaskCount As Integer Implements ITraceTasks.TaskCount
            Get
                Return _tasks.Count
            End Get
        End Property

        Public ReadOnly Property Task(ByVal index As Integer) As ITraceTask Implements ITraceTasks.Task
            Get
                Return _tasks(index)
            End Get
        End Property

        Friend Function Results(ByVal edges As Boolean) As IEnumNetEID
            Dim list = If(edges, _resultEdges, _resultJunctions)
            If list Is Nothing Then Return Nothing
            Dim result As New EnumNetEIDArray With {.ElementType = If(edges, esriElementType.esriETEdge, esriElementType.esriETJunction)}
            Dim net = CurrentNetwork
            If net IsNot Nothing Then result.Network = net.Network
            For Each eid In list
                result.Add(eid)
            Next
            Return result
        End Function

        ' ---- solving ----

        ''' <summary>Solves the current task from the flags and barriers (what TraceSolver's OnClick does).</summary>
        Friend Sub Solve()
            ClearResults()
            Dim net = TryCast(CurrentNetwork, GeometricNetwork)
            If net Is Nothing Then Throw New COMException("There is no geometric network to trace.")
            Dim flags = _flags.Select(Function(f) net.EdgeOf(CType(f, IFlagDisplay).FeatureClassID, CType(f, IFlagDisplay).FID)).Where(Function(e) e <> 0).ToList()
            Dim barred As New HashSet(Of Integer)(_barriers.Select(Function(f) net.EdgeOf(CType(f, IFlagDisplay).FeatureClassID, CType(f, IFlagDisplay).FID)))
            Dim edges As New List(Of Integer), junctions As New List(Of Integer)
            Select Case _currentTask.Name
                Case "Find Path"
                    If flags.Count < 2 Then Throw New COMException("Find Path needs at least two edge flags on the network.")
                    For i As Integer = 0 To flags.Count - 2
                        If Not FindPath(net, flags(i), flags(i + 1), barred, edges, junctions) Then Throw New COMException("No path connects the flags.")
                    Next
                Case Else
                    If flags.Count = 0 Then Throw New COMException("There is no edge flag on the network.")
                    Dim downstream As Boolean = _currentTask.Name = "Trace Downstream"
                    For Each f In flags
                        Trace(net, f, downstream, barred, edges, junctions)
                    Next
            End Select
            _resultEdges = edges
            _resultJunctions = junctions
        End Sub

        Private Shared Sub AddOnce(ByVal list As List(Of Integer), ByVal eid As Integer)
            If Not list.Contains(eid) Then list.Add(eid)
        End Sub

        ''' <summary>Breadth first from the start edge's two ends to an end of the goal edge; False when none is reached.</summary>
        Private Shared Function FindPath(ByVal net As GeometricNetwork, ByVal startEdge As Integer, ByVal goalEdge As Integer, ByVal barred As HashSet(Of Integer), ByVal edges As List(Of Integer), ByVal junctions As List(Of Integer)) As Boolean
            AddOnce(edges, startEdge)
            If startEdge = goalEdge Then Return True
            Dim start = net.Edge(startEdge), goal = net.Edge(goalEdge)
            ' junction -> (the edge it was reached by, the junction before it; 0 for the start edge's ends)
            Dim cameBy As New Dictionary(Of Integer, Tuple(Of Integer, Integer))
            Dim queue As New Queue(Of Integer)
            For Each j In {start.FromJ, start.ToJ}
                If Not cameBy.ContainsKey(j) Then cameBy(j) = Tuple.Create(startEdge, 0) : queue.Enqueue(j)
            Next
            Do While queue.Count > 0
                Dim j As Integer = queue.Dequeue()
                If j = goal.FromJ OrElse j = goal.ToJ Then
                    Dim chainEdges As New List(Of Integer), chainJunctions As New List(Of Integer)
                    Dim k As Integer = j
                    Do While k <> 0
                        chainJunctions.Insert(0, k)
                        If cameBy(k).Item2 <> 0 Then chainEdges.Insert(0, cameBy(k).Item1)
                        k = cameBy(k).Item2
                    Loop
                    chainEdges.ForEach(Sub(e) AddOnce(edges, e))
                    AddOnce(edges, goalEdge)
                    chainJunctions.ForEach(Sub(x) AddOnce(junctions, x))
                    Return True
                End If
                For Each eid In net.Junction(j).Edges
                    If eid = startEdge OrElse eid = goalEdge OrElse barred.Contains(eid) Then Continue For
                    Dim e = net.Edge(eid)
                    Dim other As Integer = If(e.FromJ = j, e.ToJ, e.FromJ)
                    If cameBy.ContainsKey(other) Then Continue For
                    cameBy(other) = Tuple.Create(eid, j)
                    queue.Enqueue(other)
                Next
            Loop
            Return False
        End Function

        ''' <summary>From a flag edge along (downstream) or against the digitized direction: the edges and junctions reached.</summary>
        Private Shared Sub Trace(ByVal net As GeometricNetwork, ByVal flagEdge As Integer, ByVal downstream As Boolean, ByVal barred As HashSet(Of Integer), ByVal edges As List(Of Integer), ByVal junctions As List(Of Integer))
            AddOnce(edges, flagEdge)
            If barred.Contains(flagEdge) Then Return
            Dim first = net.Edge(flagEdge)
            Dim queue As New Queue(Of Integer)
            queue.Enqueue(If(downstream, first.ToJ, first.FromJ))
            Do While queue.Count > 0
                Dim j As Integer = queue.Dequeue()
                If junctions.Contains(j) Then Continue Do
                junctions.Add(j)
                For Each eid In net.Junction(j).Edges
                    Dim e = net.Edge(eid)
                    If If(downstream, e.FromJ, e.ToJ) <> j OrElse barred.Contains(eid) OrElse edges.Contains(eid) Then Continue For
                    edges.Add(eid)
                    queue.Enqueue(If(downstream, e.ToJ, e.FromJ))
                Next
            Loop
        End Sub
    End Class

    ''' <summary>A task of the analyst; its results are the analyst's last results.</summary>
    Friend Class TraceTask
        Implements ITraceTask, ITraceTaskResults

        Private ReadOnly _owner As UtilityNetworkAnalysisExt
        Private ReadOnly _name As String

        Friend Sub New(ByVal owner As UtilityNetworkAnalysisExt, ByVal name As String)
            _owner = owner
            _name = name
        End Sub

        Public ReadOnly Property Name As String Implements ITraceTask.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property ResultEdges As IEnumNetEID Implements ITraceTaskResults.ResultEdges
            Get
                Return _owner.Results(True)
            End Get
        End Property

        Public ReadOnly Property ResultJunctions As IEnumNetEID Implements ITraceTaskResults.ResultJunctions
            Get
                Return _owner.Results(False)
            End Get
        End Property
    End Class

    ''' <summary>The Solve command of the Utility Network Analyst toolbar.</summary>
    <ProgId("esriEditorExt.TraceSolver")>
    Public Class TraceSolver
        Implements ESRI.ArcGIS.SystemUI.ICommand

        Private _app As ESRI.ArcGIS.Framework.IApplication

        Private Function Analyst() As UtilityNetworkAnalysisExt
            If _app Is Nothing Then Return Nothing
            Return TryCast(_app.FindExtensionByName(UtilityNetworkAnalysisExt.ExtensionName), UtilityNetworkAnalysisExt)
        End Function

        Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
            _app = TryCast(hook, ESRI.ArcGIS.Framework.IApplication)
        End Sub

        Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
            Dim ext = Analyst()
            If ext Is Nothing Then Throw New COMException("The Utility Network Analyst extension is not loaded.")
            ext.Solve()
        End Sub

        Public ReadOnly Property Enabled As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
            Get
                Dim ext = Analyst()
                Return ext IsNot Nothing AndAlso ext.CurrentNetwork IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Bitmap As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
            Get
                Return "Solve"
            End Get
        End Property

        Public ReadOnly Property Category As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
            Get
                Return "Network Analysis"
            End Get
        End Property

        Public ReadOnly Property Checked As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property HelpContextID As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property HelpFile As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property Message As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
            Get
                Return "Solves the current trace task"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
            Get
                Return "esriEditorExt.TraceSolver"
            End Get
        End Property

        Public ReadOnly Property Tooltip As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
            Get
                Return "Solve"
            End Get
        End Property
    End Class

End Namespace
