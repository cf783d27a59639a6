' Stand-in for ArcObjects (ESRI.ArcGIS.Editor): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Editor

    Public Delegate Sub IEditEvents_OnStartEditingEventHandler()
    Public Delegate Sub IEditEvents_OnStopEditingEventHandler(ByVal save As Boolean)
    Public Delegate Sub IEditEvents_OnChangeFeatureEventHandler(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
    Public Delegate Sub IEditEvents_OnCreateFeatureEventHandler(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
    Public Delegate Sub IEditEvents_OnSketchFinishedEventHandler()
    Public Delegate Sub IEditEvents_OnSaveEditsEventHandler()

    ''' <summary>The editor extension object: the editing interfaces plus its events.</summary>
    Public Class Editor
        Implements IEditor3, IEditLayers, ISnapEnvironment, IEditProperties4,
            ESRI.ArcGIS.esriSystem.IExtension, IEditEvents_Event, IEditEvents5_Event

        ' IEditEvents_Event
        Public Event OnStartEditing As IEditEvents_OnStartEditingEventHandler Implements IEditEvents_Event.OnStartEditing
        Public Event OnStopEditing As IEditEvents_OnStopEditingEventHandler Implements IEditEvents_Event.OnStopEditing
        Public Event OnChangeFeature As IEditEvents_OnChangeFeatureEventHandler Implements IEditEvents_Event.OnChangeFeature
        Public Event OnCreateFeature As IEditEvents_OnCreateFeatureEventHandler Implements IEditEvents_Event.OnCreateFeature
        Public Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler Implements IEditEvents_Event.OnSketchFinished
        Public Event OnSaveEdits As IEditEvents_OnSaveEditsEventHandler Implements IEditEvents_Event.OnSaveEdits

        ' IEditor
        Public Property EditState As esriEditState = esriEditState.esriStateNotEditing Implements IEditor.EditState
        Public Property EditWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace Implements IEditor.EditWorkspace
        Public Property Map As ESRI.ArcGIS.Carto.IMap Implements IEditor.Map
        Public Property Parent As ESRI.ArcGIS.Framework.IApplication Implements IEditor.Parent
        Public Property EditSelection As ESRI.ArcGIS.Geodatabase.IEnumFeature Implements IEditor.EditSelection

        Public Function FindExtension(ByVal extensionID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension Implements IEditor.FindExtension
            Return Nothing
        End Function

        Public Sub StartOperation() Implements IEditor.StartOperation
        End Sub

        Public Sub StopOperation(ByVal menuText As String) Implements IEditor.StopOperation
        End Sub

        Public Sub AbortOperation() Implements IEditor.AbortOperation
        End Sub

        Public Sub UndoOperation() Implements IEditor.UndoOperation
        End Sub

        ' IEditLayers
        Public Property CurrentLayer As ESRI.ArcGIS.Carto.IFeatureLayer Implements IEditLayers.CurrentLayer

        Public Function IsEditable(ByVal layer As ESRI.ArcGIS.Carto.IFeatureLayer) As Boolean Implements IEditLayers.IsEditable
            Return False
        End Function

        ' ISnapEnvironment
        Private ReadOnly _snapAgents As New List(Of ISnapAgent)

        Public ReadOnly Property SnapAgentCount As Integer Implements ISnapEnvironment.SnapAgentCount
            Get
                Return _snapAgents.Count
            End Get
        End Property

        Public ReadOnly Property SnapAgent(ByVal index As Integer) As ISnapAgent Implements ISnapEnvironment.SnapAgent
            Get
                Return _snapAgents(index)
            End Get
        End Property

        Public Property SnapTolerance As Double Implements ISnapEnvironment.SnapTolerance
        Public Property SnapToleranceUnits As esriSnapToleranceUnits Implements ISnapEnvironment.SnapToleranceUnits

        ' IEditProperties4
        Public Property ClassicSnapping As Boolean Implements IEditProperties4.ClassicSnapping

        ' IExtension
        Public ReadOnly Property Name As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
            Get
                Return "Editor"
            End Get
        End Property

        Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup
        End Sub

        Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
        End Sub
    End Class

    Public Class EditorClass
        Inherits Editor
    End Class

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
    End Enum

    Public Enum esriSketchConstraint
        esriConstraintNone = 0
    End Enum

    Public Enum esriSnapToleranceUnits
        esriSnapTolerancePixels = 0
    End Enum

    Public Interface IEditEvents5_Event
    End Interface

    Public Interface IEditEvents_Event
        Event OnStartEditing As IEditEvents_OnStartEditingEventHandler
        Event OnStopEditing As IEditEvents_OnStopEditingEventHandler
        Event OnChangeFeature As IEditEvents_OnChangeFeatureEventHandler
        Event OnCreateFeature As IEditEvents_OnCreateFeatureEventHandler
        Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler
        Event OnSaveEdits As IEditEvents_OnSaveEditsEventHandler
    End Interface

    Public Interface IEditLayers
        ReadOnly Property CurrentLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Function IsEditable(ByVal layer As ESRI.ArcGIS.Carto.IFeatureLayer) As Boolean
    End Interface

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        ReadOnly Property EditWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        ReadOnly Property Map As ESRI.ArcGIS.Carto.IMap
        ReadOnly Property Parent As ESRI.ArcGIS.Framework.IApplication
        ReadOnly Property EditSelection As ESRI.ArcGIS.Geodatabase.IEnumFeature
        Function FindExtension(ByVal extensionID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension
        Sub StartOperation()
        Sub StopOperation(ByVal menuText As String)
        Sub AbortOperation()
        Sub UndoOperation()
    End Interface

    Public Interface IEditor2
        Inherits IEditor
    End Interface

    Public Interface IEditor3
        Inherits IEditor2
    End Interface

    Public Interface IEditProperties4
        Property ClassicSnapping As Boolean
    End Interface

    Public Interface IEditSketch
        ReadOnly Property Geometry As ESRI.ArcGIS.Geometry.IGeometry
        Sub FinishSketch()
        Sub FinishSketchPart()
    End Interface

    Public Interface IEditSketch3
        Inherits IEditSketch
        ReadOnly Property ShapeConstructor As IShapeConstructor
    End Interface

    Public Interface IFeatureSnapAgent
        Inherits ISnapAgent
        Property HitType As ESRI.ArcGIS.Geometry.esriGeometryHitPartType
    End Interface

    Public Interface IShapeConstructor
        ReadOnly Property Anchor As ESRI.ArcGIS.Geometry.IPoint
        Property AngleConstraint As Double
        Property Constraint As esriSketchConstraint
        Property DistanceConstraint As Double
        Property IsStreaming As Boolean
        ReadOnly Property Location As ESRI.ArcGIS.Geometry.IPoint
        Sub Activate()
        Sub Deactivate()
        Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean)
        Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Sub OnKeyDown(ByVal keyState As Integer, ByVal shift As Integer)
        Sub OnKeyUp(ByVal keyState As Integer, ByVal shift As Integer)
        Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub Refresh(ByVal hDC As Integer)
        Sub SketchModified()
    End Interface

    Public Interface IShapeConstructorTool
    End Interface

    Public Interface ISketchOperation
        Property MenuString As String
        Sub Start(ByVal editor As IEditor)
        Sub Finish(ByVal invalidEnv As ESRI.ArcGIS.Geometry.IEnvelope)
    End Interface

    Public Interface ISketchTool
        ReadOnly Property Anchor As ESRI.ArcGIS.Geometry.IPoint
        Property AngleConstraint As Double
        Property Constraint As esriSketchConstraint
        Property DistanceConstraint As Double
        Property IsStreaming As Boolean
        ReadOnly Property Location As ESRI.ArcGIS.Geometry.IPoint
        Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean)
    End Interface

    Public Interface ISnapAgent
        ReadOnly Property Name As String
    End Interface

    Public Interface ISnapEnvironment
        ReadOnly Property SnapAgentCount As Integer
        ReadOnly Property SnapAgent(ByVal index As Integer) As ISnapAgent
        Property SnapTolerance As Double
        Property SnapToleranceUnits As esriSnapToleranceUnits
    End Interface

    Public Interface ISnappingWindow
        Sub RefreshContents()
        Sub Show()
    End Interface

    Public Class SketchOperation
        Implements ISketchOperation

        Public Property MenuString As String Implements ISketchOperation.MenuString

        Public Sub Start(ByVal editor As IEditor) Implements ISketchOperation.Start
        End Sub

        Public Sub Finish(ByVal invalidEnv As ESRI.ArcGIS.Geometry.IEnvelope) Implements ISketchOperation.Finish
        End Sub
    End Class

    Public Class SketchOperationClass
        Inherits SketchOperation
    End Class

End Namespace
