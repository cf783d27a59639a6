' Stand-in for ArcObjects (ESRI.ArcGIS.Editor): declarations written from the calls in src/, and the editor of the ArcMap stand-in; not ESRI's library.

Namespace ESRI.ArcGIS.Editor

    Public Delegate Sub IEditEvents_OnStartEditingEventHandler()
    Public Delegate Sub IEditEvents_OnStopEditingEventHandler(ByVal save As Boolean)
    Public Delegate Sub IEditEvents_OnChangeFeatureEventHandler(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
    Public Delegate Sub IEditEvents_OnCreateFeatureEventHandler(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
    Public Delegate Sub IEditEvents_OnSketchFinishedEventHandler()
    Public Delegate Sub IEditEvents_OnSaveEditsEventHandler()
    Public Delegate Sub IEditEvents_OnSketchModifiedEventHandler()
    Public Delegate Sub IEditEvents5_OnShapeConstructorChangedEventHandler()

    ''' <summary>The editor extension of the ArcMap stand-in. StartEditing/SaveEdits/StopEditing run an edit session
    ''' on the workspace of the map's layers (IWorkspaceEdit) and raise the editor's events; edit operations map to the
    ''' workspace's edit operations (IWorkspaceEdit, with AbortEditOperation/UndoEditOperation); the geodatabase
    ''' Workspace's RowChanged(row, created) event raises OnCreateFeature / OnChangeFeature during a session. An
    ''' exception from an event handler goes to the status bar of Parent and does not stop the other handlers.</summary>
    <System.Runtime.InteropServices.Guid("F8842F20-BB23-11D0-802B-0000F8037368"), System.Runtime.InteropServices.ProgId("esriEditor.Editor")>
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

        Private _state As esriEditState = esriEditState.esriStateNotEditing
        Private _workspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        Private ReadOnly _extensions As New List(Of ESRI.ArcGIS.esriSystem.IExtension)
        Private _rowSource As ESRI.ArcGIS.Geodatabase.Workspace

        Public Sub New()
            _extensions.Add(New SnappingWindow(Me))
        End Sub

        ''' <summary>The map whose layers are edited (set by the host).</summary>
        Public Property Map As ESRI.ArcGIS.Carto.IMap Implements IEditor.Map
        ''' <summary>The application (set by the host, or by Startup with an IApplication).</summary>
        Public Property Parent As ESRI.ArcGIS.Framework.IApplication Implements IEditor.Parent

        ''' <summary>The editor extensions the host loaded (each got Startup(Me)).</summary>
        Public ReadOnly Property Extensions As List(Of ESRI.ArcGIS.esriSystem.IExtension)
            Get
                Return _extensions
            End Get
        End Property

        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property EditWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace Implements IEditor.EditWorkspace
            Get
                Return _workspace
            End Get
        End Property

        Private ReadOnly Property WorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
            Get
                Return TryCast(_workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
            End Get
        End Property

        ''' <summary>The workspace of the first feature layer (or standalone table) of the map.</summary>
        Private Function WorkspaceOfLayers() As ESRI.ArcGIS.Geodatabase.IWorkspace
            For Each l In FeatureLayers()
                Dim ds = TryCast(l.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset)
                If ds IsNot Nothing AndAlso ds.Workspace IsNot Nothing Then Return ds.Workspace
            Next
            Dim tc = TryCast(Map, ESRI.ArcGIS.Carto.IStandaloneTableCollection)
            If tc IsNot Nothing Then
                For i As Integer = 0 To tc.StandaloneTableCount - 1
                    Dim ds = TryCast(tc.StandaloneTable(i).Table, ESRI.ArcGIS.Geodatabase.IDataset)
                    If ds IsNot Nothing AndAlso ds.Workspace IsNot Nothing Then Return ds.Workspace
                Next
            End If
            Return Nothing
        End Function

        Private Function FeatureLayers() As List(Of ESRI.ArcGIS.Carto.IFeatureLayer)
            Dim result As New List(Of ESRI.ArcGIS.Carto.IFeatureLayer)
            If Map Is Nothing Then Return result
            Dim en = Map.Layers(Nothing, True)
            Dim l = en.Next()
            Do While l IsNot Nothing
                If TypeOf l Is ESRI.ArcGIS.Carto.IFeatureLayer Then result.Add(DirectCast(l, ESRI.ArcGIS.Carto.IFeatureLayer))
                l = en.Next()
            Loop
            Return result
        End Function

        ''' <summary>Starts an edit session on the workspace (by default the layers' workspace) and raises OnStartEditing.</summary>
        Public Sub StartEditing(Optional ByVal workspace As ESRI.ArcGIS.Geodatabase.IWorkspace = Nothing)
            If _state = esriEditState.esriStateEditing Then Return
            Dim ws = If(workspace, WorkspaceOfLayers())
            If ws Is Nothing Then Throw New InvalidOperationException("There is no workspace to edit: the map has no layer or table.")
            _workspace = ws
            If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.StartEditing(True)
            _state = esriEditState.esriStateEditing
            HookRowChanged(True)
            _snapAgents.Clear()
            For Each l In FeatureLayers().Where(Function(x) IsEditable(x))
                _snapAgents.Add(New FeatureSnapAgent With {.Name = CType(l.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset).Name})
            Next
            If CurrentLayer Is Nothing OrElse Not IsEditable(CurrentLayer) Then CurrentLayer = FeatureLayers().FirstOrDefault(Function(x) IsEditable(x))
            Fire(OnStartEditingEvent)
        End Sub

        ''' <summary>Saves the edits and goes on editing: raises OnSaveEdits, then OnStopEditing(True).</summary>
        Public Sub SaveEdits()
            If _state <> esriEditState.esriStateEditing Then Return
            If WorkspaceEdit IsNot Nothing Then
                WorkspaceEdit.StopEditing(True)
                WorkspaceEdit.StartEditing(True)
            End If
            Fire(OnSaveEditsEvent)
            Fire(OnStopEditingEvent, True)
        End Sub

        ''' <summary>Ends the edit session, saving or discarding the edits, and raises OnStopEditing(save).</summary>
        Public Sub StopEditing(ByVal save As Boolean)
            If _state <> esriEditState.esriStateEditing Then Return
            Try
                If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.StopEditing(save)
            Finally
                HookRowChanged(False)
                _state = esriEditState.esriStateNotEditing
            End Try
            Fire(OnStopEditingEvent, save)
        End Sub

        Public Sub StartOperation() Implements IEditor.StartOperation
            If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.StartEditOperation()
        End Sub

        ''' <summary>
        ''' menuText is ignored in this stub: the operation gets no name for an undo menu, unlike
        ''' ArcObjects, where this text labels the operation on the undo and redo menus.
        ''' </summary>
        Public Sub StopOperation(ByVal menuText As String) Implements IEditor.StopOperation
            If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.StopEditOperation()
        End Sub

        ''' <summary>Throws away the edits of the open operation.</summary>
        Public Sub AbortOperation() Implements IEditor.AbortOperation
            If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.AbortEditOperation()
        End Sub

        ''' <summary>Undoes the last stopped operation.</summary>
        Public Sub UndoOperation() Implements IEditor.UndoOperation
            If WorkspaceEdit IsNot Nothing Then WorkspaceEdit.UndoEditOperation()
        End Sub

        ' Follows the geodatabase workspace's RowChanged(row, created) event while a session runs.
        Private Sub HookRowChanged(ByVal hook As Boolean)
            If _rowSource IsNot Nothing Then RemoveHandler _rowSource.RowChanged, AddressOf OnRowChanged
            _rowSource = If(hook, TryCast(_workspace, ESRI.ArcGIS.Geodatabase.Workspace), Nothing)
            If _rowSource IsNot Nothing Then AddHandler _rowSource.RowChanged, AddressOf OnRowChanged
        End Sub

        Private Sub OnRowChanged(ByVal row As ESRI.ArcGIS.Geodatabase.IRow, ByVal created As Boolean)
            If _state <> esriEditState.esriStateEditing OrElse Not TypeOf row Is ESRI.ArcGIS.Geodatabase.IObject Then Return
            If created Then
                Fire(OnCreateFeatureEvent, row)
            Else
                Fire(OnChangeFeatureEvent, row)
            End If
        End Sub

        ''' <summary>Calls every handler of an event; an exception goes to the status bar and the next handler runs.</summary>
        Private Sub Fire(ByVal handlers As [Delegate], ParamArray args As Object())
            If handlers Is Nothing Then Return
            For Each h In handlers.GetInvocationList()
                Try
                    h.DynamicInvoke(args)
                Catch ex As System.Reflection.TargetInvocationException
                    Report(If(ex.InnerException, ex))
                End Try
            Next
        End Sub

        Private Sub Report(ByVal ex As Exception)
            Dim text As String = "Editor event handler failed: " & ex.GetType().Name & ": " & ex.Message
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Try
                If Parent IsNot Nothing Then Parent.StatusBar.Message(0) = text
            Catch
            End Try
        End Sub

        ''' <summary>The selected features of the editable layers.</summary>
        Public ReadOnly Property EditSelection As ESRI.ArcGIS.Geodatabase.IEnumFeature Implements IEditor.EditSelection
            Get
                Dim feats As New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
                For Each l In FeatureLayers().OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)()
                    If IsEditable(l) Then feats.AddRange(l.SelectedFeatures())
                Next
                Return New ESRI.ArcGIS.Carto.MapSelection(feats)
            End Get
        End Property

        ''' <summary>An editor extension by its CLSID or ProgID; the editor itself for its own.</summary>
        Public Function FindExtension(ByVal extensionID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension Implements IEditor.FindExtension
            If extensionID Is Nothing Then Return Nothing
            Dim t As Type = StandIn.Hosts.ComRegistry.Resolve(extensionID.Value)
            If t Is Nothing Then Return Nothing
            If t.IsInstanceOfType(Me) Then Return Me
            Return _extensions.FirstOrDefault(Function(e) t.IsInstanceOfType(e))
        End Function

        ' IEditLayers
        Public Property CurrentLayer As ESRI.ArcGIS.Carto.IFeatureLayer Implements IEditLayers.CurrentLayer

        ''' <summary>True while editing, for a layer whose class is in the edit workspace.</summary>
        Public Function IsEditable(ByVal layer As ESRI.ArcGIS.Carto.IFeatureLayer) As Boolean Implements IEditLayers.IsEditable
            If _state <> esriEditState.esriStateEditing OrElse layer Is Nothing Then Return False
            Dim ds = TryCast(layer.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset)
            Return ds IsNot Nothing AndAlso ds.Workspace Is _workspace
        End Function

        ' ISnapEnvironment: one feature snap agent per editable layer, named after its class.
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

        Public Property SnapTolerance As Double = 10 Implements ISnapEnvironment.SnapTolerance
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
            If TypeOf initializationData Is ESRI.ArcGIS.Framework.IApplication Then Parent = DirectCast(initializationData, ESRI.ArcGIS.Framework.IApplication)
        End Sub

        Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
            For Each e In _extensions
                Try
                    e.Shutdown()
                Catch
                End Try
            Next
        End Sub
    End Class

    ''' <summary>The editor's sketch (IEditSketch3): the vertices its shape constructor adds, in parts. Its shape follows the
    ''' current edit layer (a polygon or a polyline; a point otherwise). A point sketch is finished by its one vertex.
    ''' FinishSketch raises OnSketchFinished (the handlers read Geometry) and then clears the sketch; every change raises
    ''' OnSketchModified. Setting ShapeConstructor to another constructor raises OnShapeConstructorChanged.</summary>
    Partial Public Class Editor
        Implements IEditSketch3

        Public Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler Implements IEditEvents_Event.OnSketchModified
        Public Event OnShapeConstructorChanged As IEditEvents5_OnShapeConstructorChangedEventHandler Implements IEditEvents5_Event.OnShapeConstructorChanged

        Private ReadOnly _sketchParts As New List(Of List(Of ESRI.ArcGIS.Geometry.IPoint)) From {New List(Of ESRI.ArcGIS.Geometry.IPoint)}
        Private _shapeConstructor As IShapeConstructor

        Public Property ShapeConstructor As IShapeConstructor Implements IEditSketch3.ShapeConstructor
            Get
                If _shapeConstructor Is Nothing Then _shapeConstructor = New SketchConstructor(Me)
                Return _shapeConstructor
            End Get
            Set(value As IShapeConstructor)
                If value Is _shapeConstructor Then Return
                _shapeConstructor = value
                Fire(OnShapeConstructorChangedEvent)
            End Set
        End Property

        ''' <summary>The shape of the sketch: that of the current edit layer when it is a polygon or polyline, else a point.</summary>
        Public ReadOnly Property SketchGeometryType As ESRI.ArcGIS.Geometry.esriGeometryType
            Get
                ' A layer of any other shape type, multipoint included, gives a point sketch in
                ' this stub, whereas ArcObjects sketches a multipoint for a multipoint layer.
                Dim t = If(CurrentLayer IsNot Nothing AndAlso CurrentLayer.FeatureClass IsNot Nothing, CurrentLayer.FeatureClass.ShapeType, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryNull)
                ' The cut task (EditorCutTask.vb) sketches its cutting line.
                If IsCutTask Then Return ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                If t = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon OrElse t = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then Return t
                Return ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
            End Get
        End Property

        ''' <summary>The vertices of the sketch, part by part.</summary>
        Public ReadOnly Property SketchPoints As List(Of ESRI.ArcGIS.Geometry.IPoint)
            Get
                Return _sketchParts.SelectMany(Function(p) p).ToList()
            End Get
        End Property

        ''' <summary>The sketch as a point, polyline (a path per part) or polygon (a ring per part of three vertices or more).</summary>
        Public ReadOnly Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IEditSketch.Geometry
            Get
                Dim f = ESRI.ArcGIS.Geometry.GeometryConvert.Factory
                Dim parts = _sketchParts.Select(Function(p) p.Select(Function(v) New NetTopologySuite.Geometries.Coordinate(v.X, v.Y)).ToArray()).ToList()
                Dim g As NetTopologySuite.Geometries.Geometry
                Select Case SketchGeometryType
                    Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                        g = f.CreateMultiPolygon(parts.Where(Function(c) c.Length >= 3).Select(Function(c) f.CreatePolygon(c.Concat({c(0)}).ToArray())).ToArray())
                    Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                        g = f.CreateMultiLineString(parts.Where(Function(c) c.Length >= 2).Select(Function(c) f.CreateLineString(c)).ToArray())
                    Case Else
                        Dim last = parts.LastOrDefault(Function(c) c.Length > 0)
                        g = If(last Is Nothing, f.CreatePoint(), f.CreatePoint(last(last.Length - 1)))
                End Select
                Dim result = ESRI.ArcGIS.Geometry.GeometryConvert.FromNts(g, False)
                If Map IsNot Nothing Then result.SpatialReference = Map.SpatialReference
                Return result
            End Get
        End Property

        ''' <summary>Adds a vertex to the last part; a point sketch takes it as its point and is finished.</summary>
        Public Sub AddSketchPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint)
            If SketchGeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then ClearSketch(False)
            _sketchParts(_sketchParts.Count - 1).Add(point)
            Fire(OnSketchModifiedEvent)
            If SketchGeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then FinishSketch()
        End Sub

        ''' <summary>Raises OnSketchFinished for a sketch with vertices, then clears it.</summary>
        Public Sub FinishSketch() Implements IEditSketch.FinishSketch
            If SketchPoints.Count = 0 Then Return
            If IsCutTask Then CutSelectedPolygons()
            Fire(OnSketchFinishedEvent)
            ClearSketch()
        End Sub

        ''' <summary>Ends the current part; the next vertex starts a new one.</summary>
        Public Sub FinishSketchPart() Implements IEditSketch.FinishSketchPart
            If _sketchParts(_sketchParts.Count - 1).Count = 0 Then Return
            _sketchParts.Add(New List(Of ESRI.ArcGIS.Geometry.IPoint))
            Fire(OnSketchModifiedEvent)
        End Sub

        ''' <summary>Removes every vertex (raising OnSketchModified when asked).</summary>
        Public Sub ClearSketch(Optional ByVal notify As Boolean = True)
            _sketchParts.Clear()
            _sketchParts.Add(New List(Of ESRI.ArcGIS.Geometry.IPoint))
            If notify Then Fire(OnSketchModifiedEvent)
        End Sub
    End Class

    ''' <summary>The editor's shape constructor: the mouse position in map coordinates (through the map's display
    ''' transformation) is its Location; a left mouse-up adds that point to the editor's sketch. F2 finishes the sketch, Esc
    ''' clears it. SketchModified and Refresh draw the sketch on the map display.</summary>
    Public Class SketchConstructor
        Implements IShapeConstructor

        Private ReadOnly _editor As Editor
        Private _location As ESRI.ArcGIS.Geometry.IPoint

        Public Sub New(ByVal editor As Editor)
            _editor = editor
        End Sub

        Public ReadOnly Property IsActive As Boolean

        ''' <summary>
        ''' AngleConstraint, Constraint, DistanceConstraint and IsStreaming are only stored in this
        ''' stub. AddPoint and the mouse handlers never read them, so no angle, distance or
        ''' streaming rule shapes the added vertices, unlike ArcObjects, where these settings change
        ''' how points are placed.
        ''' </summary>
        Public Property AngleConstraint As Double Implements IShapeConstructor.AngleConstraint
        Public Property Constraint As esriSketchConstraint Implements IShapeConstructor.Constraint
        Public Property DistanceConstraint As Double Implements IShapeConstructor.DistanceConstraint
        Public Property IsStreaming As Boolean Implements IShapeConstructor.IsStreaming

        ''' <summary>The last vertex of the sketch (Nothing when empty).</summary>
        Public ReadOnly Property Anchor As ESRI.ArcGIS.Geometry.IPoint Implements IShapeConstructor.Anchor
            Get
                Return _editor.SketchPoints.LastOrDefault()
            End Get
        End Property

        ''' <summary>Where the mouse was last pressed, moved or released, in map coordinates.</summary>
        Public ReadOnly Property Location As ESRI.ArcGIS.Geometry.IPoint Implements IShapeConstructor.Location
            Get
                Return _location
            End Get
        End Property

        Public Sub Activate() Implements IShapeConstructor.Activate
            _IsActive = True
        End Sub

        Public Sub Deactivate() Implements IShapeConstructor.Deactivate
            _IsActive = False
        End Sub

        ''' <summary>
        ''' allowUndo is ignored in this stub: an added vertex is never put on an undo stack, unlike
        ''' ArcObjects, where it lets the vertex be undone. With Clone, only X, Y and
        ''' SpatialReference are copied into a new Point.
        ''' </summary>
        Public Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean) Implements IShapeConstructor.AddPoint
            If point Is Nothing Then Return
            _editor.AddSketchPoint(If(Clone, New ESRI.ArcGIS.Geometry.Point With {.X = point.X, .Y = point.Y, .SpatialReference = point.SpatialReference}, point))
        End Sub

        Public Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean Implements IShapeConstructor.OnContextMenu
            Return False
        End Function

        Public Sub OnKeyDown(ByVal keyState As Integer, ByVal shift As Integer) Implements IShapeConstructor.OnKeyDown
            ' keyState is compared with System.Windows.Forms.Keys values, so F2 finishes and Esc
            ' clears the sketch. Any other key, and every key released (OnKeyUp is empty), does
            ' nothing in this stub.
            If keyState = System.Windows.Forms.Keys.F2 Then _editor.FinishSketch()
            If keyState = System.Windows.Forms.Keys.Escape Then _editor.ClearSketch()
        End Sub

        Public Sub OnKeyUp(ByVal keyState As Integer, ByVal shift As Integer) Implements IShapeConstructor.OnKeyUp
        End Sub

        Public Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements IShapeConstructor.OnMouseDown
            _location = MapPoint(X, Y)
        End Sub

        Public Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements IShapeConstructor.OnMouseMove
            _location = MapPoint(X, Y)
        End Sub

        Public Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements IShapeConstructor.OnMouseUp
            _location = MapPoint(X, Y)
            If button = 1 AndAlso _location IsNot Nothing Then AddPoint(_location, False, True)
        End Sub

        ''' <summary>
        ''' The hDC argument is ignored in this stub: the sketch is drawn through the map's
        ''' ScreenDisplay, which always paints on its own Target, rather than into the given device
        ''' context as in ArcObjects.
        ''' </summary>
        Public Sub Refresh(ByVal hDC As Integer) Implements IShapeConstructor.Refresh
            Draw()
        End Sub

        Public Sub SketchModified() Implements IShapeConstructor.SketchModified
            Draw()
        End Sub

        Private Function MapPoint(ByVal X As Integer, ByVal Y As Integer) As ESRI.ArcGIS.Geometry.IPoint
            Dim view = TryCast(_editor.Map, ESRI.ArcGIS.Carto.IActiveView)
            If view Is Nothing Then Return Nothing
            Dim p = view.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            p.SpatialReference = _editor.Map.SpatialReference
            Return p
        End Function

        ' The vertices as markers joined by a line (closed for a polygon sketch).
        Private Sub Draw()
            Dim view = TryCast(_editor.Map, ESRI.ArcGIS.Carto.IActiveView)
            Dim pts = _editor.SketchPoints
            If view Is Nothing OrElse pts.Count = 0 Then Return
            Dim d = view.ScreenDisplay
            Dim green As New ESRI.ArcGIS.Display.RgbColor With {.Green = 160}
            Dim wkt = String.Join(", ", pts.Concat(If(_editor.SketchGeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, {pts(0)}, {})).Select(Function(p) FormattableString.Invariant($"{p.X} {p.Y}")))
            d.StartDrawing(d.hDC, 0)
            If pts.Count > 1 Then
                d.SetSymbol(New ESRI.ArcGIS.Display.SimpleLineSymbol With {.Color = green, .Width = 1})
                d.DrawPolyline(ESRI.ArcGIS.Geometry.GeometryConvert.FromWkt("LINESTRING (" & wkt & ")"))
            End If
            d.SetSymbol(New ESRI.ArcGIS.Display.SimpleMarkerSymbol With {.Color = green, .Size = 4, .Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSSquare})
            For Each p In pts
                d.DrawPoint(p)
            Next
            d.FinishDrawing()
        End Sub
    End Class

    ''' <summary>The editor's snapping window: a small window listing the snap agents, their hit types and the tolerance.</summary>
    <System.Runtime.InteropServices.ProgId("esriEditor.SnappingWindow")>
    Public Class SnappingWindow
        Implements ISnappingWindow, ESRI.ArcGIS.esriSystem.IExtension

        Private ReadOnly _environment As ISnapEnvironment
        Private _form As System.Windows.Forms.Form
        Private ReadOnly _list As New System.Windows.Forms.ListBox With {.Dock = System.Windows.Forms.DockStyle.Fill, .Name = "lstAgents"}

        Public Sub New(ByVal environment As ISnapEnvironment)
            _environment = environment
        End Sub

        Public ReadOnly Property Name As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
            Get
                Return "Snapping Window"
            End Get
        End Property

        Public Sub RefreshContents() Implements ISnappingWindow.RefreshContents
            _list.Items.Clear()
            For i As Integer = 0 To _environment.SnapAgentCount - 1
                Dim agent = _environment.SnapAgent(i)
                Dim fa = TryCast(agent, IFeatureSnapAgent)
                _list.Items.Add(agent.Name & If(fa IsNot Nothing, ": " & fa.HitType.ToString(), ""))
            Next
            If _form IsNot Nothing Then _form.Text = String.Format("Snapping ({0} {1})", _environment.SnapTolerance, _environment.SnapToleranceUnits)
        End Sub

        Public Sub Show() Implements ISnappingWindow.Show
            If _form Is Nothing OrElse _form.IsDisposed Then
                _form = New System.Windows.Forms.Form With {.Width = 320, .Height = 240, .ShowInTaskbar = False}
                If _list.Parent IsNot Nothing Then _list.Parent.Controls.Remove(_list)
                _form.Controls.Add(_list)
            End If
            RefreshContents()
            _form.Show()
        End Sub

        Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup
        End Sub

        Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
            If _form IsNot Nothing Then _form.Dispose()
        End Sub
    End Class

    ''' <summary>A snap agent for the features of one class.</summary>
    Public Class FeatureSnapAgent
        Implements IFeatureSnapAgent

        Public Property Name As String Implements ISnapAgent.Name
        Public Property HitType As ESRI.ArcGIS.Geometry.esriGeometryHitPartType Implements IFeatureSnapAgent.HitType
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
        Event OnShapeConstructorChanged As IEditEvents5_OnShapeConstructorChangedEventHandler
    End Interface

    Public Interface IEditEvents_Event
        Event OnStartEditing As IEditEvents_OnStartEditingEventHandler
        Event OnStopEditing As IEditEvents_OnStopEditingEventHandler
        Event OnChangeFeature As IEditEvents_OnChangeFeatureEventHandler
        Event OnCreateFeature As IEditEvents_OnCreateFeatureEventHandler
        Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler
        Event OnSaveEdits As IEditEvents_OnSaveEditsEventHandler
        Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler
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

        ''' <summary>
        ''' Start and Finish have empty bodies in this stub, so nothing is recorded and nothing goes
        ''' on the undo stack. In ArcObjects a sketch operation started and finished this way
        ''' becomes an undoable edit, and Finish redraws the given envelope.
        ''' </summary>
        Public Sub Start(ByVal editor As IEditor) Implements ISketchOperation.Start
        End Sub

        Public Sub Finish(ByVal invalidEnv As ESRI.ArcGIS.Geometry.IEnvelope) Implements ISketchOperation.Finish
        End Sub
    End Class

    Public Class SketchOperationClass
        Inherits SketchOperation
    End Class

End Namespace
