' An ArcMap editing tool that lets the user place and change HEM events by clicking or sketching,
' choosing what to do from the text of the selected edit task. OnCreate finds the editor from the
' hook, and OnClick takes the editor's current shape constructor, hooks the sketch events and
' activates it; Deactivate undoes both, so the constructor field is set only while the tool is
' active. Mouse, key, refresh and ISketchTool calls are passed to that constructor. OnMouseUp
' sends point and line work straight to PointEvents and leaves polygon tasks to build a sketch,
' which OnSketchFinished turns into a feature. Every left click ends by stopping any open edit
' operation, named after the task, and Option Compare Text makes every task-name comparison here
' ignore case.
Option Compare Text
Imports Microsoft.VisualBasic.ControlChars
Imports System.Diagnostics
Imports System.Windows.Forms.Application
Imports System.Threading
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports System.Runtime.InteropServices


''' <summary>
''' The Guid attribute repeats ClassId below, so the COM class id that registration writes into the
''' registry path is this value.
''' </summary>
<Guid("300AC81F-32C8-4908-89AD-ED05025E5AF9"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolHEMSketcher10")> Public NotInheritable Class clsToolHEMSketcher10
    Inherits BaseTool
    Implements IShapeConstructorTool, ISketchTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "300AC81F-32C8-4908-89AD-ED05025E5AF9"
    Public Const InterfaceId As String = "A2CD1B58-361C-4879-B857-56808518FA9B"
    Public Const EventsId As String = "10F712C3-F2F6-47A9-898A-A05F9B7A79AF"
#End Region

    ' The left mouse button as ITool's mouse events report it
    Private Const vbLeftButton As Integer = 1

#Region "Class Instance Declarations"
    ''' <summary>
    ''' Set once in OnCreate from the hook; OnClick, Enabled and Deactivate all rely on OnCreate
    ''' having run first.
    ''' </summary>
    Dim _pApplication As IApplication
    ''' <summary>
    ''' The editor extension; its sketch, edit state, workspace and undo or abort calls are reached
    ''' through this field.
    ''' </summary>
    Dim _pEditor3 As IEditor3
    ''' <summary>
    ''' This field and the next are the same editor object seen through two event interfaces, so the
    ''' handlers can be attached and removed separately.
    ''' </summary>
    Dim _pEditEvents_Event As IEditEvents_Event
    Dim _pEditEvents5_Event As IEditEvents5_Event
    ''' <summary>
    ''' Taken from the editor in OnClick and kept after Deactivate, so OnDblClick and
    ''' OnSketchFinished can still reach the sketch.
    ''' </summary>
    Dim _pEditSketch3 As IEditSketch3
    ''' <summary>
    ''' Set in OnClick, replaced in OnShapeConstructorChanged and cleared in Deactivate; the mouse,
    ''' key and refresh forwards treat Nothing as inactive and do nothing.
    ''' </summary>
    Dim _pShapeConstructor As IShapeConstructor  'represents the construction method in use for the current sketch tool.
    Dim _pFeatureClass_Route As IFeatureClass
#End Region

    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -   
    ''' Prevents your ArcGIS COM component from registering for 
    ''' any ArcGIS component category other than ArcMap Commands.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Runs when the assembly is registered for COM, so the tool then appears in ArcMap's
        ' Commands category.
        ArcGISCategoryRegistration(registerType)
    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -  
    ''' Ensures that your ArcGIS COM component un-registers for 
    ''' any ArcGIS component category other than ArcMap Commands.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces produce literal braces, so a GUID 300AC81F-... gives
        ' HKEY_CLASSES_ROOT\CLSID\{300AC81F-...}, the key form MxCommands expects.
        Dim sName As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        'Register the command with ArcMap's Commands category
        MxCommands.Register(sName)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration so the exact entry that was added is removed.
        Dim sName As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        'Unregister the command with ArcMap's Commands category
        MxCommands.Unregister(sName)

    End Sub

#Region "Constructor"
    Public Sub New()
        MyBase.New
        'optional - can programatically set up the command specifications.
        m_category = "HEM" 'localizable text
        m_caption = "HEM Event Sketch Tool 10"  'localizable text
        m_message = "HEM Event Sketch Tool 10"  'localizable text
        m_toolTip = "HEM Event Sketch Tool 10"  'localizable text
        m_name = "HEM_Event_Sketch_Tool_10"   'unique Name

        ' The bitmap and cursor are embedded resources looked up beside this type; the cursor
        ' resource is named after the type, for example clsToolHEMSketcher10.cur.
        Try
            'the Bitmap resource required to display the button on a toolbar. 
            Dim resourceName As String = "imgHEMSketch.bmp"
            m_bitmap = New Bitmap(Me.GetType, resourceName)
            m_cursor = New Cursor(Me.GetType, Me.GetType.Name + ".cur")
        Catch ex As Exception
            ' A missing resource is only traced, so the tool is still created, but because both
            ' loads share one Try a failed bitmap also skips the cursor.
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
#End Region

    'Overriden Class Methods

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    ''' <remarks></remarks>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The hook is cast rather than checked, so a hook that is not an IApplication leaves this
        ' field Nothing and the next line fails.
        _pApplication = TryCast(hook, IApplication)
        ' The editor is found by its ProgID; TryCast leaves the field Nothing if the extension is
        ' not an IEditor3.
        _pEditor3 = TryCast(_pApplication.FindExtensionByCLSID(New UID With {.Value = "esriEditor.Editor"}), IEditor3)

        _pEditEvents_Event = TryCast(_pEditor3, IEditEvents_Event)
        _pEditEvents5_Event = TryCast(_pEditor3, IEditEvents5_Event)

    End Sub

    ''' <summary>
    ''' Activates the tool: takes the editor's sketch and its current shape constructor, hooks the
    ''' sketch events handled below and activates the constructor.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            ' A repeated click must not hook the events twice.
            Deactivate()
            _pEditSketch3 = TryCast(_pEditor3, IEditSketch3)
            _pShapeConstructor = _pEditSketch3.ShapeConstructor
            AddHandler _pEditEvents_Event.OnSketchFinished, AddressOf OnSketchFinished
            AddHandler _pEditEvents_Event.OnSketchModified, AddressOf OnSketchModified
            AddHandler _pEditEvents5_Event.OnShapeConstructorChanged, AddressOf OnShapeConstructorChanged
            ' Activation comes after the handlers are attached, so sketch changes made by the new
            ' constructor are already heard.
            _pShapeConstructor.Activate()
        Catch ex As COMException
            ' COM errors and other errors show the same message routine, only with different
            ' titles.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Unhooks the sketch events and deactivates the shape constructor, so sketches finished under
    ''' other tools do not reach this one. The switch is never refused.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        RemoveHandler _pEditEvents_Event.OnSketchFinished, AddressOf OnSketchFinished
        RemoveHandler _pEditEvents_Event.OnSketchModified, AddressOf OnSketchModified
        RemoveHandler _pEditEvents5_Event.OnShapeConstructorChanged, AddressOf OnShapeConstructorChanged
        ' The guard is needed because OnClick calls Deactivate before any constructor has been
        ' taken.
        If _pShapeConstructor IsNot Nothing Then _pShapeConstructor.Deactivate()
        _pShapeConstructor = Nothing
        ' Returning True lets ArcMap switch to another tool every time.
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled As Boolean
        Get
            Try
                ' The item is upper-cased and compared to upper-case names; with Option Compare
                ' Text the match would ignore case anyway.
                Dim editTaskValue As String = UCase(EditTask.cboEditTask.SelectedItem)
                ' Start from the edit state: the tool is usable only while an edit session is
                ' open, then the task lists below can only turn it off.
                Enabled = Not _pEditor3.EditState = esriEditState.esriStateNotEditing
                ' These tasks are driven from elsewhere, so the tool stays off for them even while
                ' editing; for example Copy Event gives False.
                If editTaskValue = "COPY EVENT" Or
                        editTaskValue = "DELETE EVENT" Or
                        editTaskValue = "CREATE AREA EVENT - ENTIRE WATERBODY" Or
                        editTaskValue = "MERGE EVENTS" Then Enabled = False

                'For tasks that need a selected event, test if one is selected; false if not selected.
                If (editTaskValue = "CREATE AREA EVENT - PARTIAL WATERBODY" Or
                        editTaskValue = "UPDATE AREA EVENT" Or
                        editTaskValue = "SPLIT EVENT" Or
                        editTaskValue = "UPDATE POINT EVENT" Or
                        editTaskValue = "UPDATE LINE EVENT") _
                            And Not SelEventComplete Then Enabled = False


            Catch ex As COMException

            Catch ex As Exception

            Finally

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Runs the finishing step for the area tasks and polygon splits once a sketch is done. Any
    ''' error aborts the open edit operation and is shown to the user.
    ''' </summary>
    Private Sub OnSketchFinished()

        'Finish the sketch...kind of...if finish sketch isn't called. the sketch stays on screen.
        OnKeyDown(9, 1) 'TAB button

        Try
            ' The raw task text is matched below, case-insensitively under Option Compare Text.
            Dim _sTask As String = EditTask.cboEditTask.SelectedItem
            Select Case _sTask

                Case "Create Area Event - Partial Waterbody"
                    ' The target class is looked up by the EVENT group and the chosen edit target,
                    ' and a new feature is created there before its shape is known.
                    Dim fc As IFeatureClass = GetFCFromTOC("EVENT", EditTarget.cboEditTarget.SelectedItem)
                    Dim feat As IFeature
                    feat = fc.CreateFeature
                    Dim polygon As IPolygon
                    ' The sketch geometry is assigned to an IPolygon, so a sketch that is not a
                    ' polygon throws here and the Catch below aborts the operation.
                    polygon = _pEditSketch3.Geometry
                    ' The sketch is simplified before it becomes the feature shape, so the
                    ' polygon's rings are put in proper order first.
                    Simplify(polygon)
                    ' Only the shape is set here; Store is not called in this method and the
                    ' feature is handed on to ProcessNewAreaEvent.
                    feat.Shape = polygon

                    'Added 7/8/2010 to better allow for selection of an event to edit.
                    'After splitting the event must be re-selected to edit - this change will have the user
                    'start over, back in SelectEvent mode.
                    Dim HE_Select As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                    ' The tool is switched to HEM_Event_Select before processing, so after this
                    ' the user works from event selection again.
                    Application.CurrentTool = HE_Select 'set the tool back to "Event Selection"
                    ProcessNewAreaEvent(feat, _pEditor3)
                    ' Lets pending window messages run after processing, so the map and forms
                    ' catch up before the handler returns.
                    DoEvents()

                ' Same steps as the partial-waterbody case, but the class comes from
                ' UpdateAreaEventClass and the tool is not switched.
                Case "Update Area Event"
                    Dim fc As IFeatureClass = UpdateAreaEventClass
                    Dim polygon As IPolygon
                    polygon = _pEditSketch3.Geometry
                    Dim feat As IFeature
                    feat = fc.CreateFeature
                    Simplify(polygon)
                    feat.Shape = polygon
                    ProcessNewAreaEvent(feat, _pEditor3)

                ' Only polygon targets reach this case; polyline splits happen at once in
                ' OnMouseUp through SplitEvent.
                Case "Split Event"
                    If CurrTargetShapeType = esriGeometryType.esriGeometryPolygon Then
                        'messagebox to accept or reject split
                        If Not AcceptAreaSplit(_pEditor3) Then
                            ' If the split is rejected, the last edit operation is undone and the
                            ' drawn graphics are cleared, and nothing more runs.
                            _pEditor3.UndoOperation()
                            ClearElements()
                            Exit Sub
                        Else
                            'clear out and reprocess all, assuming the above line is removes all bad traces of the split events
                            UpdateSplitAreaEvents(_pEditor3)
                            ClearElements()
                        End If
                    End If

            End Select
        Catch ex As Exception
            ' TryCast gives Nothing when there is no edit workspace, and the abort runs only when
            ' an operation is open, so a failure never leaves half an edit in place.
            Dim pWorkspaceEdit As IWorkspaceEdit2 = TryCast(_pEditor3.EditWorkspace, IWorkspaceEdit2)
            If pWorkspaceEdit IsNot Nothing AndAlso pWorkspaceEdit.IsInEditOperation Then
                _pEditor3.AbortOperation()
            End If
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub OnSketchModified()
        If _pShapeConstructor Is Nothing Then Exit Sub
        ' The constructor is told about each sketch change so its own feedback and state follow
        ' the sketch.
        _pShapeConstructor.SketchModified()
    End Sub

    Private Sub OnShapeConstructorChanged()
        Try
            'Deactivate the current shape constructor and get a new one

            _pShapeConstructor.Deactivate()
            ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(_pShapeConstructor)
            _pShapeConstructor = _pEditSketch3.ShapeConstructor
            _pShapeConstructor.Activate()
        Catch ex As Exception

        End Try
    End Sub
#Region "Implement ISketchTool"
    ''' <summary>
    ''' Every ISketchTool member in this region passes straight to the current constructor, so each
    ''' needs the tool to be active, between OnClick and Deactivate.
    ''' </summary>
    Public Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean) Implements ESRI.ArcGIS.Editor.ISketchTool.AddPoint
        _pShapeConstructor.AddPoint(point, Clone, allowUndo)
    End Sub

    Public ReadOnly Property Anchor As IPoint Implements ISketchTool.Anchor
        Get
            Return _pShapeConstructor.Anchor
        End Get
    End Property

    Public Property AngleConstraint As Double Implements ISketchTool.AngleConstraint
        Get
            Return _pShapeConstructor.AngleConstraint
        End Get
        Set(ByVal value As Double)
            _pShapeConstructor.AngleConstraint = value

        End Set
    End Property

    Public Property Constraint As esriSketchConstraint Implements ISketchTool.Constraint
        Get
            Return _pShapeConstructor.Constraint
        End Get
        Set(ByVal value As esriSketchConstraint)
            _pShapeConstructor.Constraint = value
        End Set
    End Property

    Public Property DistanceConstraint As Double Implements ISketchTool.DistanceConstraint
        Get
            Return _pShapeConstructor.DistanceConstraint
        End Get
        Set(ByVal value As Double)
            _pShapeConstructor.DistanceConstraint = value
        End Set
    End Property

    Public Property IsStreaming As Boolean Implements ISketchTool.IsStreaming
        Get
            Return _pShapeConstructor.IsStreaming
        End Get
        Set(ByVal value As Boolean)
            _pShapeConstructor.IsStreaming = value
        End Set
    End Property

    Public ReadOnly Property Location As IPoint Implements ISketchTool.Location
        Get
            Return _pShapeConstructor.Location
        End Get
    End Property


#End Region

    Public Overrides Sub OnMouseDown(ByVal iButton As Integer, ByVal iShift As Integer, ByVal X As Integer, ByVal Y As Integer)
        If _pShapeConstructor IsNot Nothing Then
            ' Mouse-down only feeds the constructor; any event work waits for OnMouseUp.
            _pShapeConstructor.OnMouseDown(iButton, iShift, X, Y)
        End If
    End Sub

    Public Overrides Sub OnMouseMove(ByVal iButton As Integer, ByVal iShift As Integer, ByVal X As Integer, ByVal Y As Integer)
        If _pShapeConstructor IsNot Nothing Then _pShapeConstructor.OnMouseMove(iButton, iShift, X, Y)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal iButton As Integer, ByVal iShift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim _sTask As String
        Try

            ' Only the left button acts; other buttons fall through to Finally, which also does
            ' nothing for them.
            If iButton = vbLeftButton Then
                'the point is the location of the left mouse click. This is not a vertex of the sketch.
                Dim pPointEvents As New PointEvents
                ' The click point is taken from the constructor's current location, not computed
                ' from X and Y.
                Dim pPoint As IPoint = _pShapeConstructor.Location
                _sTask = EditTask.cboEditTask.SelectedItem

                Select Case _sTask
                    Case "Create Point Event"
                        ' The mode number passed to PointEvents picks the kind of event; 0 is used
                        ' for point events, 1 and 2 for the two ends of a line, and 3 and 4 for
                        ' the multiple-event tasks.
                        pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 0, -1)

                    Case "Update Point Event"
                        pPointEvents.ModifyEvent(pPoint.X, pPoint.Y, Application, 0)
                        ' If the task has meanwhile become Create Area Event - Partial Waterbody,
                        ' the tool is not switched; Exit Sub inside Try still runs Finally.
                        If EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then Exit Sub
                        Dim HE_Select As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                        Application.CurrentTool = HE_Select 'set the tool back to "Event Selection"

                    Case "Create Line Event"
                        ' iShift is ArcObjects' key mask (1 Shift, 2 Ctrl, 4 Alt): a plain click
                        ' sets the start with mode 1, Shift sets the end with mode 2.
                        If iShift = 0 And iButton = vbLeftButton Then
                            pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 1, -1)
                        ElseIf iShift = 1 And iButton = vbLeftButton Then
                            pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 2, -1)
                        End If
                        ' A value of 3 is Shift+Ctrl, which builds a line event over the whole
                        ' reach after clearing drawn graphics.
                        If iShift = 3 And iButton = vbLeftButton Then 'Whole Reach event
                            ClearElements()
                            pPointEvents.CreateWholeReachLineEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application)
                        End If

                    Case "Update Line Event"
                        If iShift = 0 And iButton = vbLeftButton Then
                            ' Same key scheme as Create Line Event, but ModifyEvent reshapes the
                            ' selected event instead of creating one.
                            pPointEvents.ModifyEvent(pPoint.X, pPoint.Y, Application, 1)
                        ElseIf iShift = 1 And iButton = vbLeftButton Then
                            pPointEvents.ModifyEvent(pPoint.X, pPoint.Y, Application, 2)
                            ' After an end-point change, the tool goes back to event selection
                            ' only when the edit reported success.
                            If Candidate_EventSelect.SuccessfulEdit Then
                                Dim HE_Select As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                                Application.CurrentTool = HE_Select 'set the tool back to "Event Selection"
                            End If


                        ElseIf iShift = 3 And iButton = vbLeftButton Then
                            ClearElements()
                            pPointEvents.CreateWholeReachLineEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application)
                            If Candidate_EventSelect.SuccessfulEdit Then
                                Dim HE_Select As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                                Application.CurrentTool = HE_Select 'set the tool back to "Event Selection"
                            End If


                        ElseIf iShift = 2 And iButton = vbLeftButton Then 'Point is totally outside of the event so flip the event to what endpoint is closest
                            '19-jun-2019 add flash of LeftClick point to ensure this was the change that is wanted.

                            Dim _pCandidateGeometry As IGeometry = Candidate_EventSelect.Feature.Shape
                            ' The selected event's shape is treated as a polyline; its from-point
                            ' is taken as upstream and its to-point as downstream.
                            Dim _pCandidateLine As IPolyline = _pCandidateGeometry
                            Dim _pUpstreamPoint As IPoint = _pCandidateLine.FromPoint
                            Dim _pDownstreamPoint As IPoint = _pCandidateLine.ToPoint
                            Dim _pCandidateIsUpstream As Boolean = True
                            Dim _bPointOutsideSelectedEvent As Boolean = False
                            Dim _dDistToStart As Double = -1
                            Dim _dDistToEnd As Double = -1
                            Dim pNewEndPoint As IGeometry = Nothing
                            Dim _sDirection As String = ""


                            Try
                                Dim pNewRelationalOperator As IRelationalOperator = pPoint
                                Try
                                    ' Within is True when the click lies on the selected line; if
                                    ' the test throws, the flag stays False.
                                    _bPointOutsideSelectedEvent = pNewRelationalOperator.Within(_pCandidateLine)
                                Catch ex As Exception
                                End Try

                                ' Only when Within was False is the nearer end picked here; a
                                ' point on the line leaves the direction empty so the dialog below
                                ' asks.
                                If Not _bPointOutsideSelectedEvent Then
                                    Dim _pProximityOperator As IProximityOperator = pPoint
                                    _dDistToStart = _pProximityOperator.ReturnDistance(_pUpstreamPoint)
                                    _dDistToEnd = _pProximityOperator.ReturnDistance(_pDownstreamPoint)
                                    ' The nearer end wins, and ties or a zero distance to the end
                                    ' go to the start; for example start 50 and end 20 gives end,
                                    ' while start 50 and end 0 gives start.
                                    If _dDistToEnd < _dDistToStart And _dDistToEnd > 0 Then
                                        _pCandidateIsUpstream = False
                                        _sDirection = "end"
                                        pNewEndPoint = _pDownstreamPoint
                                    Else
                                        _sDirection = "start"
                                        pNewEndPoint = _pUpstreamPoint
                                    End If
                                End If

                            Catch ex As Exception
                                Debug.Print(ex.Message)
                            End Try


                            If Not pNewEndPoint Is Nothing Then
                                Dim symFlash As ISymbol = MakeMarkerSym(6)
                                ' Not-XOR drawing toggles the pixels, so three draws leave the
                                ' marker showing, then the Refresh after the loop redraws the view
                                ' and removes it.
                                symFlash.ROP2 = esriRasterOpCode.esriROPNotXOrPen


                                Dim pAV As IActiveView = GetAV()
                                Dim pMap As IMap = pAV


                                ' The projection into the map's spatial reference is done on the
                                ' value returned by Clone, not on pNewEndPoint itself.
                                Dim pNewEndPointCopy As IGeometry = Clone(pNewEndPoint)
                                pNewEndPointCopy.Project(pMap.SpatialReference)

                                Dim i As Long
                                For i = 1 To 3
                                    ' The 100 ms pause between draws makes the flash visible.
                                    Thread.Sleep(100)
                                    Dim pScreenDisplay As IScreenDisplay = GetAV.ScreenDisplay
                                    pScreenDisplay.StartDrawing(pScreenDisplay.hDC, CType(esriScreenCache.esriNoScreenCache, Short))
                                    pScreenDisplay.SetSymbol(symFlash)
                                    pScreenDisplay.DrawPoint(pNewEndPointCopy)

                                    pScreenDisplay.FinishDrawing()
                                    pScreenDisplay = Nothing
                                Next
                                pAV.Refresh()
                            End If

                            ' The user chooses the end when no nearer end was picked or the click
                            ' lay on the line; the dialog's default follows _pCandidateIsUpstream.
                            If (_sDirection.Trim = "") Or (_bPointOutsideSelectedEvent = True) Then
                                Dim _dlg As New frmUpdateSelectEndpoint(_pUpstreamPoint, _pDownstreamPoint)
                                _dlg.DefaultStartEndPoint = _pCandidateIsUpstream
                                ' The application window handle is passed as the dialog's owner,
                                ' so the dialog stays above ArcMap while modal.
                                _dlg.ShowDialog(New Win32Window(Application.hWnd))
                                _sDirection = _dlg._sUpdatePoint
                                _dlg.Close()
                            End If


                            Select Case _sDirection
                                Case "start"
                                    ' For start, the click becomes the new start and the existing
                                    ' downstream point is set again as the end, with modes 1 then
                                    ' 2.
                                    pPointEvents.ModifyEvent(pPoint.X, pPoint.Y, Application, 1) 'iShift = 0
                                    pPointEvents.ModifyEvent(_pDownstreamPoint.X, _pDownstreamPoint.Y, Application, 2) 'iShift = 1

                                Case "end"
                                    ' For end, the existing upstream point is kept as the start
                                    ' and the click becomes the new end.
                                    pPointEvents.ModifyEvent(_pUpstreamPoint.X, _pUpstreamPoint.Y, Application, 1) 'iShift = 0
                                    pPointEvents.ModifyEvent(pPoint.X, pPoint.Y, Application, 2) 'iShift = 1
                                ' Any other answer from the dialog changes nothing.
                                Case Else

                            End Select

                        End If

                    ' Empty cases do nothing on a click; Enabled keeps the tool off for most of
                    ' them.
                    Case "Create Area Event - Entire Waterbody"

                    Case "Create Area Event - Partial Waterbody"
                        'this case is a polygon event task
                        _pShapeConstructor.OnMouseUp(iButton, iShift, X, Y)

                    Case "Update Area Event"
                        _pShapeConstructor.OnMouseUp(iButton, iShift, X, Y)

                    Case "Create Multiple Events Upstream"
                        pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 3, -1)

                    Case "Create Multiple Events Downstream"
                        pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 4, -1)

                    Case "Copy Event"

                    Case "Delete Event"

                    Case "Measure Linear Distance"
                        If iShift = 0 And iButton = vbLeftButton Then
                            ' A plain click stores the start so a later Shift click can turn the
                            ' measurement into a line event.
                            MeasureStartX = pPoint.X
                            MeasureStartY = pPoint.Y

                            pPointEvents.MeasureEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 1)
                        ElseIf iShift = 1 And iButton = vbLeftButton Then
                            ' The Shift click measures to this point; answering Yes creates a line
                            ' event from the stored start (mode 1) to this point (mode 2).
                            pPointEvents.MeasureEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, Application, 2)
                            '***Ask the user if they want to further work with this information by converting to an event:
                            Dim mb As Integer = MsgBox("Convert results to a line event?", MsgBoxStyle.YesNo, "HEM: Create Event?")
                            If mb = vbYes Then
                                '   startx,starty,endx,endy
                                Dim x1 As Double, x2 As Double, y1 As Double, y2 As Double
                                x1 = MeasureStartX
                                y1 = MeasureStartY
                                x2 = pPoint.X
                                y2 = pPoint.Y
                                pPointEvents.CreateEvent(x1, y1, EditTarget.cboEditTarget.SelectedItem, Application, 1, -1)
                                pPointEvents.CreateEvent(x2, y2, EditTarget.cboEditTarget.SelectedItem, Application, 2, -1)
                            End If
                        End If

                    Case "Go X Distance"
                        Dim dToSelectOneSide As Double
                        Dim pNBD As INumberDialog = New NumberDialog

                        If iShift = 0 And iButton = vbLeftButton Then

                            ClearElements()
                            ' A plain click calls GoXDistance with mode 1 and a distance still at
                            ' its default of 0.
                            pPointEvents.GoXDistance(pPoint.X, pPoint.Y, Application, 1, dToSelectOneSide)
                        ElseIf iShift = 1 And iButton = vbLeftButton Then
                            ' Shift opens a number dialog; the value is used only when the user
                            ' confirms it.
                            Dim bOK As Boolean = pNBD.DoModal("Enter Distance from Point", 0.0, 12, 0)

                            If bOK Then
                                dToSelectOneSide = pNBD.Value
                                ' Negative input is made positive, so -150 becomes 150.
                                dToSelectOneSide = Math.Abs(dToSelectOneSide)
                                pPointEvents.GoXDistance(pPoint.X, pPoint.Y, Application, 2, dToSelectOneSide)
                            End If

                        End If

                    Case "Merge Events"

                    Case "Split Event"
                        ' A split needs a selected event; without one the user is told and Finally
                        ' still runs.
                        If Candidate_EventSelect Is Nothing Then
                            MsgBox("No event selected to split.", MsgBoxStyle.Information, "HEM: Split Event")
                            Exit Sub
                        End If
                        If CurrTargetShapeType = esriGeometryType.esriGeometryPolygon Then
                            ' Polygon splits are drawn as a sketch through the constructor and
                            ' finished in OnSketchFinished, while polyline events are split at
                            ' once at the click.
                            _pShapeConstructor.OnMouseUp(iButton, iShift, X, Y)

                        ElseIf CurrTargetShapeType = esriGeometryType.esriGeometryPolyline Then
                            pPointEvents.SplitEvent(pPoint.X, pPoint.Y, Application, 0)
                        End If
                End Select
            End If

        Catch ex As COMException
            ' Errors are shown, but the Finally block still runs afterwards.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            'Get the Editor
            If iButton = vbLeftButton Then
                Dim pApp As IApplication = GetHEMApp()
                Dim _pUid As UID = New UIDClass
                ' The editor is looked up again by its class id instead of using _pEditor3.
                _pUid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}" 'editor uid
                Dim _pEdEd As IEditor2 = pApp.FindExtensionByCLSID(_pUid)
                Dim pWorkspaceEdit As IWorkspaceEdit2 = _pEdEd.EditWorkspace
                ' Any operation a left click left open is stopped and committed under the task
                ' name as its undo label, even after an error was shown above.
                If pWorkspaceEdit.IsInEditOperation Then
                    _pEdEd.StopOperation(_sTask)
                End If
            End If


        End Try
    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Try
            ' Outside the two polygon sketch tasks, a shortcut menu is built from command ids with
            ' clear, attributes, zoom and pan commands.
            If EditTask.cboEditTask.SelectedItem <> "Create Area Event - Partial Waterbody" And _
                EditTask.cboEditTask.SelectedItem <> "Update Area Event" Then
                ' A new shortcut bar named HEMShortcut is created on every right-click.
                Dim contextCommandBar As ICommandBar = Application.Document.CommandBars.Create("HEMShortcut", esriCmdBarType.esriCmdBarTypeShortcutMenu)
                contextCommandBar.Add(New UIDClass() With {.Value = "VELVATEC.EVVALIN.DORDEZO.clsClearElements"})
                contextCommandBar.Add(New UIDClass() With {.Value = "esriEditor.AttributionCommand"})
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.ZoomToSelectedCommand"}) 'AddZoomSelected
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.ZoomInFixedCommand"}) 'AddZoomIn
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.ZoomOutFixedCommand"}) 'AddZoomOut
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.PageLeftCommand"}) 'AddPanLeft
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.PageRightCommand"}) 'AddPanRight
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.PageUpCommand"}) 'AddPanUp
                contextCommandBar.Add(New UIDClass() With {.Value = "esriArcMapUI.PageDownCommand"}) 'AddPanDown
                contextCommandBar.Popup(0, 0)
                ' Returning True tells ArcMap the tool handled the right-click, so the default
                ' menu is not shown.
                OnContextMenu = True
            Else
                ' While sketching a polygon, the constructor supplies its own context menu and
                ' decides the result.
                OnContextMenu = _pShapeConstructor.OnContextMenu(X, Y)
                Exit Function
            End If
            OnContextMenu = True
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Function
        End Try
    End Function

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal Shift As Integer)
        ' Key handling is forwarded so the constructor's keyboard shortcuts work; OnSketchFinished
        ' also uses this path with key code 9.
        If _pShapeConstructor IsNot Nothing Then _pShapeConstructor.OnKeyDown(keyCode, Shift)
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal Shift As Integer)
        If Not _pShapeConstructor Is Nothing Then
            _pShapeConstructor.OnKeyUp(keyCode, Shift)
        End If
    End Sub

    Public Overrides Sub Refresh(ByVal hDC As Integer)
        If _pShapeConstructor IsNot Nothing Then
            ' The constructor redraws its sketch feedback on the given device context.
            _pShapeConstructor.Refresh(hDC)
        End If
    End Sub

    Public Overrides ReadOnly Property Cursor As Integer
        Get
            ' The getter always returns the standard cross cursor's handle, whatever was loaded in
            ' the constructor.
            Dim _cCursor As Cursor = Windows.Forms.Cursors.Cross
            Try
                Return _cCursor.Handle.ToInt64
            Catch ex As Exception

            End Try
        End Get
    End Property

    Public Overrides Sub OnDblClick()
        'Shift+DoubleClick (Finish part)
        If Control.ModifierKeys = Keys.Shift Then
            Dim pSketchOperation As ISketchOperation
            pSketchOperation = New SketchOperation
            pSketchOperation.MenuString = "Finish Sketch Part"
            pSketchOperation.Start(_pEditor3)
            _pEditSketch3.FinishSketchPart()
            pSketchOperation.Finish(Nothing)
        Else
            'finish the sketch in the normal way
            _pEditSketch3.FinishSketch()
        End If
    End Sub

    ''' <summary>
    ''' With the error flag set to True, any call to this function fails to compile.
    ''' </summary>
    <Obsolete("Deprecated", True)>
    Private Function GetMeasureAtPoint(ByVal pPolyline As IPolyline, ByVal pInPoint As IPoint) As Double
        Try
            Dim pPoint As IPoint
            Dim pDist As Double
            Dim pOffset As Double
            Dim pStartSide As Boolean
            pPoint = New PointClass
            ' Finds the point on the line nearest the input without extending the line's ends, and
            ' returns that point's M value; after an error the message is shown and the result is
            ' 0.
            pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pInPoint, True, pPoint, pDist, pOffset, pStartSide)

            GetMeasureAtPoint = pPoint.M
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            'do nothing
        End Try
    End Function

End Class
