Imports System.IO
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The geometric network and the Utility Network Analyst on a copy of the sample workspace (stubs/data), in an ArcMap
''' stand-in: flags and barriers on flowlines, the task chosen, TraceSolver run through the command bars, the result
''' EIDs mapped back to flowline OIDs. Sample network (OIDs, digitized = flow direction): 1 -> 2 -> 3 -> J, 4 -> 5 -> J,
''' J -> 6 -> K, 7 -> K, K -> 8.
''' </summary>
Public Class NetworkTests

    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication, IFeatureClass))
        Dim app As New ArcMapApplication()
        Try
            Dim ws = app.OpenWorkspace(SampleCopy("network_"))
            test(app, CType(ws, IFeatureWorkspace).OpenFeatureClass("NHDFlowline"))
        Finally
            app.Close()
            app.Dispose()
        End Try
    End Sub

    ''' <summary>The analyst as the code finds it: by name, and by ProgID as the same object.</summary>
    Private Shared Function Analyst(ByVal app As ArcMapApplication) As UtilityNetworkAnalysisExt
        Dim ext = TryCast(app.FindExtensionByName("Utility Network Analyst"), UtilityNetworkAnalysisExt)
        Assert.NotNull(ext)
        Assert.Same(ext, app.FindExtensionByCLSID(New ESRI.ArcGIS.esriSystem.UID With {.Value = "esriEditorExt.UtilityNetworkAnalysisExt"}))
        Return ext
    End Function

    Private Shared Function Flag(ByVal flowlines As IFeatureClass, ByVal oid As Integer, ByVal percentage As Double) As IEdgeFlagDisplay
        Return New EdgeFlagDisplay With {.FeatureClassID = flowlines.FeatureClassID, .FID = oid, .SubID = 0, .Percentage = percentage}
    End Function

    Private Shared Function OIDs(ByVal ext As UtilityNetworkAnalysisExt, ByVal eids As IEnumNetEID, ByVal type As esriElementType) As List(Of Integer)
        Dim result As New List(Of Integer)
        If eids Is Nothing Then Return Nothing
        Dim elements = CType(ext.CurrentNetwork.Network, INetElements)
        eids.Reset()
        Dim eid = eids.Next()
        Do While eid <> 0
            Dim classId, oid, subId As Integer
            elements.QueryIDs(eid, type, classId, oid, subId)
            result.Add(If(type = esriElementType.esriETEdge, oid, eid))
            eid = eids.Next()
        Loop
        Return result
    End Function

    ''' <summary>Sets the task, flags and barriers, runs TraceSolver as the code does; the result edges as OIDs.</summary>
    Private Shared Function Solve(ByVal app As ArcMapApplication, ByVal flowlines As IFeatureClass, ByVal task As String, ByVal flags As Integer(), Optional ByVal barriers As Integer() = Nothing) As List(Of Integer)
        Dim ext = Analyst(app)
        Dim tasks As ITraceTasks = ext
        tasks.CurrentTask = Enumerable.Range(0, tasks.TaskCount).Select(Function(i) tasks.Task(i)).Single(Function(t) t.Name = task)
        ext.ClearFlags()
        For Each oid In flags
            ext.AddEdgeFlag(Flag(flowlines, oid, 0.5))
        Next
        For Each oid In If(barriers, {})
            ext.AddEdgeBarrier(Flag(flowlines, oid, 0.5))
        Next
        app.CommandBars.Find(New ESRI.ArcGIS.esriSystem.UID With {.Value = "esriEditorExt.TraceSolver"}).Execute()
        Dim results = CType(tasks.CurrentTask, ITraceTaskResults)
        Return OIDs(ext, results.ResultEdges, esriElementType.esriETEdge)
    End Function

    <Fact>
    Public Sub FindPathGivesTheEdgesBetweenTheFlagsInOrderWhateverTheFlow()
        Run(Sub(app, flowlines)
                Assert.Equal({1, 2, 3, 6}, Solve(app, flowlines, "Find Path", {1, 6}))
                Assert.Equal({6, 3, 2, 1}, Solve(app, flowlines, "Find Path", {6, 1}))
                Assert.Equal({4, 5, 6, 7}, Solve(app, flowlines, "Find Path", {4, 7}))
                ' The junctions passed: the ends between the edges, not the flag edges' far ends.
                Dim tasks As ITraceTasks = Analyst(app)
                Assert.Equal(3, OIDs(Analyst(app), CType(tasks.CurrentTask, ITraceTaskResults).ResultJunctions, esriElementType.esriETJunction).Count)
                Assert.Equal({5}, Solve(app, flowlines, "Find Path", {5, 5}))
            End Sub)
    End Sub

    <Fact>
    Public Sub TracesFollowTheDigitizedDirectionAndStopAtBarriers()
        Run(Sub(app, flowlines)
                Assert.Equal({2, 3, 6, 8}, Solve(app, flowlines, "Trace Downstream", {2}))
                Assert.Equal({1, 2, 3, 4, 5, 6}, Solve(app, flowlines, "Trace Upstream", {6}).OrderBy(Function(x) x))
                Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, Solve(app, flowlines, "Trace Upstream", {8}).OrderBy(Function(x) x))
                Assert.Equal({1, 2, 3}, Solve(app, flowlines, "Trace Downstream", {1}, {6}))
                Assert.Equal({7, 8}, Solve(app, flowlines, "Trace Upstream", {8}, {6}).OrderBy(Function(x) x))
                ' Find Path around a barrier: there is no other way.
                Assert.Null(Solve(app, flowlines, "Find Path", {1, 8}, {6}))
            End Sub)
    End Sub

    <Fact>
    Public Sub PointToEIDFindsTheNearestEdgeItsPercentageAndMeasure()
        Run(Sub(app, flowlines)
                Dim net = Analyst(app).CurrentNetwork
                Assert.NotNull(net)
                Dim finder As IPointToEID = New PointToEID With {.GeometricNetwork = net, .SnapTolerance = 0.001}
                ' Flowline 6 runs (-89.508 45.008) (-89.504 45.005) (-89.5 45.003) (-89.496 45), M 100 to 0; the point lies
                ' just off the middle of its first segment (0.0025 along a length of 0.0144721).
                Dim eid As Integer, location As IPoint = Nothing, percent As Double
                finder.GetNearestEdge(New Point With {.X = -89.506 + 0.00003, .Y = 45.0065 + 0.00004}, eid, location, percent)
                Dim classId, oid, subId As Integer
                CType(net.Network, INetElements).QueryIDs(eid, esriElementType.esriETEdge, classId, oid, subId)
                Assert.Equal({flowlines.FeatureClassID, 6, 0}, {classId, oid, subId})
                Assert.Equal(0.0025 / 0.0144721, percent, 4)
                Assert.Equal(-89.506, location.X, 9)
                Assert.Equal(82.7255, location.M, 3)
                ' The flowline's own network side agrees, and 6 starts where 3 ends.
                Dim f6 = flowlines.GetFeature(6)
                Assert.Equal(eid, CType(f6, ISimpleEdgeFeature).EID)
                Assert.Equal(CType(flowlines.GetFeature(3), IEdgeFeature).ToJunctionEID, CType(f6, IEdgeFeature).FromJunctionEID)
                Assert.Same(net, CType(f6, INetworkFeature).GeometricNetwork)
                finder.GetNearestEdge(New Point With {.X = -89.3, .Y = 45.0}, eid, location, percent)
                Assert.False(CType(net.Network, INetElements).IsValidElement(eid, esriElementType.esriETEdge))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheCodesFindPathCutsTheFlagEdgesAtTheFlagsAndGivesOneReachEach()
        Run(Sub(app, flowlines)
                ' Flags halfway along flowline 2 and 0.0025 along flowline 6 (of 0.0144721); the path is 2 (half), 3, 6 (part).
                Dim ext = Analyst(app)
                ext.AddEdgeFlag(Flag(flowlines, 2, 0.5))
                ext.AddEdgeFlag(Flag(flowlines, 6, 0.0025 / 0.0144721))
                mdlShared.GetHEMApp = app
                Dim path As IPolyline
                Using answers As New ModalAnswers()
                    path = mdlShared.SolveNHDTrace(1)
                    Assert.Empty(answers.Shown)
                End Using
                Dim length = Function(oid As Integer) CType(flowlines.GetFeature(oid).Shape, ICurve).Length
                Assert.Equal(length(2) / 2 + length(3) + 0.0025, CType(path, ICurve).Length, 6)
                Dim reaches = mdlShared.GetFinalReachColl.Cast(Of clsReach)().ToDictionary(Function(r) r.ReachCode)
                Assert.Equal({"07070003000102", "07070003000103", "07070003000105"}, reaches.Keys.OrderBy(Function(k) k))
                Assert.Equal({0.0, 50.0}, {reaches("07070003000102").FMeas, Math.Round(reaches("07070003000102").TMeas, 1)})
                Assert.Equal({0.0, 100.0}, {reaches("07070003000103").FMeas, reaches("07070003000103").TMeas})
                Assert.Equal({82.73, 100.0}, {Math.Round(reaches("07070003000105").FMeas, 2), reaches("07070003000105").TMeas})
            End Sub)
    End Sub

End Class
