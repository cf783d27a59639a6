' Stand-in for ArcObjects (ESRI.ArcGIS.EditorExt): declarations written from the calls in src/; not ESRI's library.
' The classes (UtilityNetworkAnalysisExt, TraceSolver) are in stubs/Network/UtilityNetworkAnalyst.vb.

Namespace ESRI.ArcGIS.EditorExt

    Public Interface INetworkAnalysisExt
        Property CurrentNetwork As ESRI.ArcGIS.Geodatabase.IGeometricNetwork
        ReadOnly Property NetworkCount As Integer
        Property SnapTolerance As Integer
    End Interface

    Public Interface INetworkAnalysisExtBarriers
        Sub AddEdgeBarrier(ByVal barrier As ESRI.ArcGIS.NetworkAnalysis.IEdgeFlagDisplay)
    End Interface

    Public Interface INetworkAnalysisExtFlags
        ReadOnly Property EdgeFlagCount As Integer
        ReadOnly Property EdgeFlag(ByVal index As Integer) As ESRI.ArcGIS.NetworkAnalysis.IEdgeFlagDisplay
        Sub AddEdgeFlag(ByVal edgeFlag As ESRI.ArcGIS.NetworkAnalysis.IEdgeFlagDisplay)
        Sub ClearFlags()
    End Interface

    Public Interface INetworkAnalysisExtResults
        Sub ClearResults()
    End Interface

    ''' <summary>
    ''' Only Name is declared here, while the ArcObjects trace task interface also has OnCreate,
    ''' EnableSolve and OnTraceExecution.
    ''' </summary>
    Public Interface ITraceTask
        ReadOnly Property Name As String
    End Interface

    Public Interface ITraceTaskResults
        ReadOnly Property ResultEdges As ESRI.ArcGIS.Geodatabase.IEnumNetEID
        ReadOnly Property ResultJunctions As ESRI.ArcGIS.Geodatabase.IEnumNetEID
    End Interface

    Public Interface ITraceTasks
        Property CurrentTask As ITraceTask
        ReadOnly Property TaskCount As Integer
        ReadOnly Property Task(ByVal index As Integer) As ITraceTask
    End Interface

    Public Interface IUtilityNetworkAnalysisExt
    End Interface

End Namespace
