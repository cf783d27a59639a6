' Provides an ArcMap tool that wraps the editor's standard sketch tool and turns mouse clicks into
' HEM event edits, chosen by the task selected in EditTask.cboEditTask. OnCreate finds the editor
' and the sketch command, and keeps that command under its ICommand, ITool and ISketchTool
' interfaces; most ITool and ISketchTool members here simply forward to it. OnClick wires the
' editor's events, so OnSketchFinished handles finished polygon sketches for the area and split
' tasks. OnMouseDown handles point, line, measure, distance and line-split clicks directly, then
' stops any edit operation still open. Deactivate and Shutdown unwire the events, and Option
' Compare Text makes every string comparison and Select Case on task names here ignore case.
Option Compare Text
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.IO
''' <summary>
''' The Guid attribute must match ClassId below, because COM registration and the editor extension
''' category both identify the class by this value.
''' </summary>
<Runtime.InteropServices.Guid("B0E8238A-8FBD-4669-9CE1-D705A26A5834"), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), Runtime.InteropServices.ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolHEMSketcher")> _
Public Class clsToolHEMSketcher
    Implements ESRI.ArcGIS.esriSystem.IExtension, ISketchTool, ICommand, ITool

#Region "COM GUIDs"
    ''' <summary>
    ''' Same GUID as the class attribute; InterfaceId and EventsId are declared alongside it but are
    ''' not used in this class.
    ''' </summary>
    Public Const ClassId As String = "B0E8238A-8FBD-4669-9CE1-D705A26A5834"
    Public Const InterfaceId As String = "F15DFBEB-DA9D-4179-B4D1-6F0563357AA6"
    Public Const EventsId As String = "36D3F85C-FD2B-401F-B026-03059A4578B0"
#End Region
    ''' <summary>
    ''' Runs when the assembly is registered for COM, adding the class to the editor extensions
    ''' component category so the editor can load it.
    ''' </summary>
    <Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditorExtensions.Register(regKey)
    End Sub
    ''' <summary>
    ''' Reverses Reg when the assembly is unregistered, removing the class from the editor
    ''' extensions category.
    ''' </summary>
    <Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditorExtensions.Unregister(regKey)
    End Sub
    ''' <summary>
    ''' Declared WithEvents so that assigning the editor here, as OnClick does, connects
    ''' OnSketchFinished, and assigning Nothing disconnects it.
    ''' </summary>
    Private WithEvents EditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' The bitmap object is kept as a field for the lifetime of the tool because the GDI handle
    ''' below is taken from it.
    ''' </summary>
    Private _pBitmap As System.Drawing.Bitmap
    Private _pIntPtr_Bitmap As IntPtr
    Private _pRouteLayer As ILayer
    Private _pFeatureClass_Route As IFeatureClass
    ''' <summary>
    ''' These three fields hold the same sketch command seen through different interfaces, all set
    ''' together in OnCreate and used for forwarding.
    ''' </summary>
    Private _pCommand_Sketch As ICommand
    Private _pTool_Sketch As ITool
    Private _pSketchTool As ISketchTool
    Private _pEditor2 As IEditor2
    Private _pFeature As IFeature

    ''' <summary>
    ''' Loads the button image from an embedded resource; on any failure the handle stays
    ''' IntPtr.Zero, so Bitmap reports 0 and the button shows no image.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            'set the icon (bitmap) for the button.  Make sure you add imgHEMSketch.bmp
            'to the project as an Embedded Resource
            Dim strBmp As String = "imgHEMSketch.bmp"
            _pBitmap = New System.Drawing.Bitmap(Me.GetType, strBmp)
            If _pBitmap IsNot Nothing Then
                ' The colour of the top-left pixel becomes transparent, so the image's background
                ' colour must be in that corner.
                _pBitmap.MakeTransparent(_pBitmap.GetPixel(0, 0))
                _pIntPtr_Bitmap = _pBitmap.GetHbitmap()
            End If
        Catch ex As Exception
            'Eat it.
        End Try
    End Sub
#Region "ICommand Implementations"
    ''' <summary>
    ''' Passes the GDI bitmap handle created in the constructor to ArcMap as a 32-bit integer.
    ''' </summary>
    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get
            Return _pIntPtr_Bitmap.ToInt32
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "HEM Event Sketch Tool"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "HEM"
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Disabled when the editor is not editing, for tasks that use no sketch, and for the
    ''' partial-area, update and split tasks until SelEventComplete is set. For example, "Split
    ''' Event" with SelEventComplete False is disabled, while "Create Point Event" is enabled
    ''' whenever editing is on. If anything throws, such as _pEditor2 being Nothing before OnCreate,
    ''' the getter falls through and returns the Boolean default, False.
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Dim sel As String
            Try
                ' UCase makes the match upper case; Option Compare Text would already ignore case
                ' in these comparisons.
                sel = UCase(EditTask.cboEditTask.SelectedItem)
                If _pEditor2.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                    Return False
                ElseIf sel = "COPY EVENT" Or sel = "DELETE EVENT" Or sel = "CREATE AREA EVENT - ENTIRE WATERBODY" Or sel = "MERGE EVENTS" Then
                    Return False
                ElseIf ((sel = "CREATE AREA EVENT - PARTIAL WATERBODY") Or (sel = "UPDATE AREA EVENT") Or (sel = "SPLIT EVENT") Or (sel = "UPDATE POINT EVENT") Or (sel = "UPDATE LINE EVENT")) And SelEventComplete = False Then
                    Return False
                End If

                Return True
            Catch ecom As COMException
            Catch ex As Exception
            Finally

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Both help getters return nothing, so ArcMap receives 0 and Nothing.
    ''' </summary>
    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Get
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Get
        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Get
            Return "HEM Event Sketch Tool"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "HEM_Event_Sketch_Tool"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "HEM Event Sketch Tool"
        End Get
    End Property

    ''' <summary>
    ''' Implements IExtension.Name; it is a separate property because ICommand.Name is already taken
    ''' by Name above.
    ''' </summary>
    Public ReadOnly Property Name2() As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
        Get
            Return "HEM_Sketch_EditEveents"
        End Get
    End Property

    ''' <summary>
    ''' Every ISketchTool member forwards to the sketch tool saved in OnCreate; used before OnCreate
    ''' it raises a NullReferenceException because _pSketchTool is still Nothing.
    ''' </summary>
    Public ReadOnly Property Anchor() As IPoint Implements ESRI.ArcGIS.Editor.ISketchTool.Anchor
        Get
            Return _pSketchTool.Anchor
        End Get
    End Property

    Public Property AngleConstraint() As Double Implements ESRI.ArcGIS.Editor.ISketchTool.AngleConstraint
        Get
            Return _pSketchTool.AngleConstraint
        End Get
        Set(ByVal Value As Double)
            _pSketchTool.AngleConstraint = Value
        End Set
    End Property

    Public Property Constraint() As ESRI.ArcGIS.Editor.esriSketchConstraint Implements ESRI.ArcGIS.Editor.ISketchTool.Constraint
        Get
            Return _pSketchTool.Constraint
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Editor.esriSketchConstraint)
            _pSketchTool.Constraint = Value
        End Set
    End Property
    Public Property DistanceConstraint() As Double Implements ESRI.ArcGIS.Editor.ISketchTool.DistanceConstraint
        Get
            Return _pSketchTool.DistanceConstraint
        End Get
        Set(ByVal Value As Double)
            _pSketchTool.DistanceConstraint = Value
        End Set
    End Property
    Public Property IsStreaming() As Boolean Implements ESRI.ArcGIS.Editor.ISketchTool.IsStreaming
        Get
            Return _pSketchTool.IsStreaming
        End Get
        Set(ByVal Value As Boolean)
            _pSketchTool.IsStreaming = Value
        End Set
    End Property

    Public ReadOnly Property Location() As IPoint Implements ESRI.ArcGIS.Editor.ISketchTool.Location
        Get
            Return _pSketchTool.Location
        End Get
    End Property

    ''' <summary>
    ''' Shows the standard Windows Forms cross cursor while the tool is active, handing ArcMap the
    ''' cursor's handle.
    ''' </summary>
    Public ReadOnly Property Cursor() As Integer Implements ESRI.ArcGIS.SystemUI.ITool.Cursor
        Get
            Dim pCurs As Windows.Forms.Cursor
            pCurs = Windows.Forms.Cursors.Cross
            Try
                Return pCurs.Handle.ToInt64
            Catch ex As Exception

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Called by the editor when a sketch is finished, but only while OnClick has wired
    ''' EditorEvents; the selected task decides what happens to the finished geometry. Errors in
    ''' processing are shown to the user through showErrorMessage.
    ''' </summary>
    Private Sub EditorEvents_OnSketchFinished() Handles EditorEvents.OnSketchFinished
        Try
            Dim sel As String
            Try
                sel = EditTask.cboEditTask.SelectedItem
                Select Case sel
                Case "Create Area Event - Partial Waterbody"
                    ' The event select tool is made current before the new area is processed, so
                    ' the user leaves the sketch tool once the partial-waterbody polygon is
                    ' finished.
                    Dim _pCurrentTool As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                    Application.CurrentTool = _pCurrentTool
                    Call ProcessNewAreaEvent(NewHEMFeat, _pEditor2)
                    ' Lets pending window messages run after processing, so the map and the tool
                    ' change can update before the handler returns.
                    System.Windows.Forms.Application.DoEvents()

                Case "Update Area Event"
                    ' Unlike the partial-waterbody case, the current tool is not changed, so the
                    ' user stays in this tool after updating an area.
                    Call ProcessNewAreaEvent(NewHEMFeat, _pEditor2)
                Case "Split Event"
                    ' Only polygon targets reach here through a sketch; line splits are done by a
                    ' click in OnMouseDown.
                    If CurrTargetShapeType = esriGeometryType.esriGeometryPolygon Then
                        If AcceptAreaSplit(_pEditor2) = False Then
                            ' A rejected split is rolled back with the editor's undo and the
                            ' temporary graphics are cleared before leaving.
                            _pEditor2.UndoOperation()
                            ClearElements()
                            Exit Sub
                        Else
                            Call UpdateSplitAreaEvents(_pEditor2)
                            ClearElements()
                        End If
                    End If

                End Select

            Catch ex As Exception
                showErrorMessage(True, ex, "HEM Error", Nothing)
            Finally

            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the ROUTE feature class, wires the editor events, then warns if the route data and
    ''' the map frame use different spatial references.
    ''' </summary>
    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

        _pFeatureClass_Route = GetFCFromTOC("ROUTE", "", Application, False)
        If SyncQCIsOn = False Then

        End If
        ' Sketch-finished events are wired before the spatial reference check, so a failed check
        ' does not stop finished sketches from being processed.
        EditorEvents = _pEditor2
        'we also want to check that the data frame's spatial reference is the same as the stream network.
        'if, for instance, the streams are in geographic and the data frame is in UTM, we can create events, they just won't appear in the right place.
        Try
            Dim pMxDoc As IMxDocument = Application.Document
            Dim pField As IField = _pFeatureClass_Route.Fields.Field(_pFeatureClass_Route.FindField(_pFeatureClass_Route.ShapeFieldName))
            ' The check compares only the FactoryCode of each spatial reference; any exception,
            ' such as ROUTE not being found, is swallowed and no warning is shown.
            If pField.GeometryDef.SpatialReference.FactoryCode <> pMxDoc.FocusMap.SpatialReference.FactoryCode Then
                MsgBox("The spatial reference for the map frame does not match the stream network dataset. " & vbCrLf & "You will be unable to correctly create events.", MsgBoxStyle.Exclamation, "HEM Error")
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Must run before any other member, because it stores the application, finds the editor and
    ''' builds the wrapped sketch command that nearly everything else forwards to.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        If hook Is Nothing Then Exit Sub

        ' Application is only replaced when the hook is an ArcMap application; otherwise any
        ' earlier value is used for the lookups below.
        If TypeOf hook Is IMxApplication Then
            Application = hook
        End If

        Dim pUID As New UID
        pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
        ' The extension found by this CLSID is held as the editor, which Enabled, OnSketchFinished
        ' and OnClick all depend on.
        _pEditor2 = Application.FindExtensionByCLSID(pUID)
        pUID.Value = "{B479F48A-199D-11D1-9646-0000F8037368}"
        ' The command found by this UID is the tool every mouse, key and sketch call is forwarded
        ' to; if it is not on the command bars, pCI is Nothing and the next line throws.
        Dim pCI As ICommandItem = Application.Document.CommandBars.Find(pUID, False, False)
        _pCommand_Sketch = pCI.Command
        ' The wrapped command is created with the same hook before it is used, so it is ready to
        ' receive forwarded tool calls.
        _pCommand_Sketch.OnCreate(hook)
        _pTool_Sketch = _pCommand_Sketch
        _pSketchTool = _pTool_Sketch
    End Sub

#End Region

    'Editor Extension Implementations
    '///////////////////////////////////
#Region "IExtension Implementations"
    Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup


    End Sub

    ''' <summary>
    ''' Drops the editor reference and disconnects the sketch-finished handler when the extension
    ''' shuts down.
    ''' </summary>
    Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
        Try
            _pEditor2 = Nothing
            EditorEvents = Nothing

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "ISketchTool Implementations"
    ''' <summary>
    ''' Forwards a point to the wrapped sketch, keeping its clone and undo options unchanged.
    ''' </summary>
    Public Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean) Implements ESRI.ArcGIS.Editor.ISketchTool.AddPoint
        _pSketchTool.AddPoint(point, Clone, allowUndo)
    End Sub
#End Region

#Region "ITool Implementations"

    ''' <summary>
    ''' Unwiring the editor events here means sketches finished while another tool is active are not
    ''' handled by this tool; returning True lets ArcMap always deactivate it.
    ''' </summary>
    Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
        EditorEvents = Nothing
        Return True
    End Function

    ''' <summary>
    ''' For most tasks this builds and shows a HEM shortcut menu and returns True so the default
    ''' menu is not shown. For the partial and update area tasks it passes the right-click to the
    ''' sketch tool so its own menu is available. If an exception occurs, its message is shown and
    ''' the Boolean default, False, is returned.
    ''' </summary>
    Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu

        Dim pCmdBar As ICommandBar
        Try
            If EditTask.cboEditTask.SelectedItem <> "Create Area Event - Partial Waterbody" And EditTask.cboEditTask.SelectedItem <> "Update Area Event" Then

                'enable a command to clear any graphics elements that might accumulate
                pCmdBar = Application.Document.CommandBars.Create("HEMShortcut", esriCmdBarType.esriCmdBarTypeShortcutMenu)
                Dim pUID As New UID
                ' The first entry is this program's command for clearing temporary graphics
                ' elements.
                pUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsClearElements"
                pCmdBar.Add(pUID)

                'to improve performance when creating events, the draw is suspended until a new event is created
                'the drawing is resumed on MouseDown, so if a zoom or pan command requires a redraw to display properly
                'and it isn't available since there are no events being created, we'll add the core zoom/pan commands
                'to the context menu
                pUID = New UID
                pUID.Value = "esriEditor.AttributionCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.ZoomToSelectedCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.ZoomInFixedCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.ZoomOutFixedCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.PageLeftCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.PageRightCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.PageUpCommand"
                pCmdBar.Add(pUID)
                pUID = New UID
                pUID.Value = "esriArcMapUI.PageDownCommand"
                pCmdBar.Add(pUID)

                ' Returns True here so the sketch tool's own context menu is not shown as well.
                pCmdBar.Popup(0, 0)
                Return True
            Else
                'allow the default context menu behavior
                _pTool_Sketch.OnContextMenu(x, y)
            End If

            ' Reached after forwarding in the area tasks, so those also report the right-click as
            ' handled.
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick
        _pTool_Sketch.OnDblClick()
    End Sub

    Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown
        _pTool_Sketch.OnKeyDown(keyCode, shift)
    End Sub

    Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp
        _pTool_Sketch.OnKeyUp(keyCode, shift)
    End Sub
    ''' <summary>
    ''' Acts only on the left button (1), branching on the selected task and on iShift, where 1 is
    ''' Shift, 2 is Ctrl and 3 is both. Most tasks read the snapped sketch location and call
    ''' PointEvents; the area tasks and polygon splits instead pass the click to the sketch tool so
    ''' the sketch is built and later handled in OnSketchFinished. The Finally block always closes
    ''' any open edit operation after a left click.
    ''' </summary>
    Sub OnMouseDown(ByVal iButton As Integer, ByVal iShift As Integer, ByVal iValue_x As Integer, ByVal iValue_y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown

        ' calls to a CreateEvent routine
        Dim sSketchLocation As String
        Try

            If iButton.Equals(1) Then

                Dim pPointEvents As New PointEvents
                Dim pSketch_Location As IPoint
                ' The sketch tool's Location is used rather than the raw screen x and y, so the
                ' event is placed at the sketch tool's current map point.
                pSketch_Location = _pSketchTool.Location

                'Take action depending on the selected editing task
                sSketchLocation = EditTask.cboEditTask.SelectedItem
                Select Case sSketchLocation
                    Case "Create Point Event"

                        pPointEvents.CreateEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 0, -1)

                    Case "Update Point Event"

                        ' ModifyEvent is called with mode 0, the same value Create Point Event
                        ' passes to CreateEvent.
                        pPointEvents.ModifyEvent(pSketch_Location.X, pSketch_Location.Y, Application, 0)
                        'if we're updating a point event, pop the select event tool up once we've finished the update
                        If Not EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
                            Dim _pCurrentTool As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                            Application.CurrentTool = _pCurrentTool
                        End If

                    Case "Create Line Event"
                        'When Create Line is selected by the user, hold down Shift if you want to create an event starting at
                        'MP 0 for the entire reach of the selected line. This overrides the default behavior of pressing shift.
                        'Press shift alone to create an event from the downstream end of the selected line to the point that you
                        'click. (The default of the extension is starting from the upstream end of the selected line.)
                        If iShift = 0 And iButton = 1 Then
                            pPointEvents.CreateEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 1, -1)
                        ElseIf iShift = 1 And iButton = 1 Then
                            pPointEvents.CreateEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 2, -1)
                        End If
                        ' This check is separate from the If above, so Shift+Ctrl (3) matches
                        ' neither earlier branch and creates a whole-reach line event after
                        ' clearing the temporary graphics.
                        If iShift = 3 And iButton = 1 Then
                            ClearElements()
                            pPointEvents.CreateWholeReachLineEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application)
                        End If

                    Case "Update Line Event"

                        ' For updates, a plain click calls ModifyEvent with mode 1 and a Shift
                        ' click calls it with mode 2, matching the modes Create Line Event passes
                        ' to CreateEvent.
                        If iShift = 0 And iButton = 1 Then
                            pPointEvents.ModifyEvent(pSketch_Location.X, pSketch_Location.Y, Application, 1)
                        ElseIf iShift = 1 And iButton = 1 Then

                            pPointEvents.ModifyEvent(pSketch_Location.X, pSketch_Location.Y, Application, 2)
                            'if we're updating a line event, pop the select event tool up once we've finished the update
                            If Candidate_EventSelect.SuccessfulEdit Then
                                'we need to remember if it was a successful edit, since the following line clears the candidate event object
                                Dim _pCurrentTool As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                                Application.CurrentTool = _pCurrentTool
                            End If

                        ElseIf iShift = 3 And iButton = 1 Then
                            ClearElements()
                            pPointEvents.CreateWholeReachLineEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application)
                            'if we're updating a line event, pop the select event tool up once we've finished the update
                            If Candidate_EventSelect.SuccessfulEdit Then
                                'we need to remember if it was a successful edit, since the following line clears the candidate event object
                                Dim _pCurrentTool As ICommandItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                                Application.CurrentTool = _pCurrentTool
                            End If

                        ElseIf iShift = 2 And iButton = 1 Then
                            Dim pOldFeature As ESRI.ArcGIS.Geometry.IGeometry
                            pOldFeature = Candidate_EventSelect.Feature.Shape
                            Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline

                            Dim origFromPoint As ESRI.ArcGIS.Geometry.IPoint
                            Dim origToPoint As ESRI.ArcGIS.Geometry.IPoint

                            pPolyline = CType(pOldFeature, IPolyline)
                            origFromPoint = pPolyline.FromPoint
                            origToPoint = pPolyline.ToPoint

                            Dim defaultStartPoint As Boolean = True
                            Dim fWithin As Boolean = False
                            Dim fromPointDistance As Double = -1
                            Dim toPointDistance As Double = -1
                            Dim closestPoint As String = ""
                            Dim pointUsed As ESRI.ArcGIS.Geometry.IGeometry

                            Try

                                Dim pointWithin As IRelationalOperator = CType(pSketch_Location, IRelationalOperator)
                                Try
                                    ' A failed Within test leaves fWithin False, so the distance
                                    ' test below decides the end instead.
                                    fWithin = pointWithin.Within(pPolyline)
                                Catch ex As Exception

                                End Try

                                'Only check the distance if the pSketch_Location is not within the line
                                If Not fWithin Then
                                    Dim pProximity As IProximityOperator = CType(pSketch_Location, IProximityOperator)
                                    fromPointDistance = pProximity.ReturnDistance(origFromPoint)
                                    toPointDistance = pProximity.ReturnDistance(origToPoint)

                                    Debug.WriteLine("toPointDistance = " & (toPointDistance).ToString())
                                    Debug.WriteLine("fromPointDistance = " & (fromPointDistance).ToString())

                                    ' The end point is used only when it is strictly nearer and
                                    ' the distance is not zero; ties and a click exactly on the
                                    ' end fall to the start. For example, to = 5 and from = 12
                                    ' gives "end", while to = 12 and from = 12 gives "start".
                                    If toPointDistance < fromPointDistance And toPointDistance > 0 Then
                                        Debug.WriteLine("drawToPoint = TRUE")
                                        defaultStartPoint = False
                                        closestPoint = "end"
                                        pointUsed = origToPoint

                                    Else
                                        Debug.WriteLine("drawToPoint = FALSE")
                                        closestPoint = "start"
                                        pointUsed = origFromPoint
                                    End If

                                End If
                            Catch ex1 As Exception
                            End Try
                            ' pointUsed is only set by the distance branch, so nothing is flashed
                            ' when the click was within the line.
                            If pointUsed IsNot Nothing Then
                                'draw the sketch_location as rops
                                Dim pSymbol As ISymbol = MakeMarkerSym(6)
                                ' With NotXOrPen, each draw inverts the pixels under the marker,
                                ' so a second draw at the same spot erases the first.
                                pSymbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
                                Dim pAV As IActiveView = GetAV()
                                Dim pMap As IMap = pAV
                                Dim pPt As IGeometry = Clone(pointUsed)
                                ' The cloned point is projected into the map's spatial reference
                                ' so the marker is drawn where the end appears on screen.
                                pPt.Project(pMap.SpatialReference)
                                Dim pDisplay As IScreenDisplay
                                ' counter starts at 1 and the loop runs while it is 1, 2 and 3,
                                ' drawing three times 100 ms apart: show, erase, show. Refresh
                                ' then redraws the view.
                                Dim counter As Long = 1L
                                Do
                                    'blink the fromPoint or toPoint marker
                                    Threading.Thread.Sleep(100)
                                    pDisplay = GetAV().ScreenDisplay
                                    pDisplay.StartDrawing(pDisplay.hDC, CShort(esriScreenCache.esriNoScreenCache))
                                    pDisplay.SetSymbol(pSymbol)
                                    pDisplay.DrawPoint(pPt)
                                    pDisplay.FinishDrawing()
                                    pDisplay = Nothing
                                    counter += 1
                                Loop Until counter > 3L

                                pAV.Refresh()

                            End If

                            ' closestPoint is still empty when the click was within the line or
                            ' the distance code threw, so the dialog is the fallback that picks
                            ' the end.
                            If String.IsNullOrEmpty(closestPoint.Trim) OrElse fWithin Then
                                'draw the dialog to ask whether to update at the starting or ending point
                                'OR if the mouseUp was within the bounds of the current feature
                                Dim setStartorEndDialog As New frmUpdateSelectEndpoint(origFromPoint, origToPoint)
                                setStartorEndDialog.DefaultStartEndPoint = defaultStartPoint
                                setStartorEndDialog.ShowDialog(New Win32Window(Application.hWnd))
                                ' The dialog's _sUpdatePoint replaces closestPoint; any value
                                ' other than "start" or "end" matches no case below and nothing is
                                ' modified.
                                closestPoint = setStartorEndDialog._sUpdatePoint
                                setStartorEndDialog.Close()
                                setStartorEndDialog.Dispose()
                            End If

                            ' The event is rebuilt with two calls, mode 1 then mode 2. With
                            ' "start", the click becomes the new start and the original to point
                            ' is kept; with "end", the original from point is kept and the click
                            ' becomes the new end.
                            Select Case closestPoint
                                Case "start"
                                    pPointEvents.ModifyEvent(pSketch_Location.X, pSketch_Location.Y, Application, 1)
                                    pPointEvents.ModifyEvent(origToPoint.X, origToPoint.Y, Application, 2)
                                Case "end"
                                    pPointEvents.ModifyEvent(origFromPoint.X, origFromPoint.Y, Application, 1)
                                    pPointEvents.ModifyEvent(pSketch_Location.X, pSketch_Location.Y, Application, 2)


                            End Select

                        End If
                    Case "Create Area Event - Entire Waterbody"


                    ' The sketch tool receives the click so its snapping works; the finished
                    ' polygon is processed in OnSketchFinished.
                    Case "Create Area Event - Partial Waterbody"
                        'use the default behavior when creating partial polygon events to allow snapping
                        _pTool_Sketch.OnMouseDown(iButton, iShift, iValue_x, iValue_y)

                    Case "Update Area Event"
                        _pTool_Sketch.OnMouseDown(iButton, iShift, iValue_x, iValue_y)
                    Case "Create Multiple Events Upstream"

                        pPointEvents.CreateEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 3, -1)

                    Case "Create Multiple Events Downstream"

                        pPointEvents.CreateEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 4, -1)

                    Case "Copy Event"

                    Case "Delete Event"

                    Case "Measure Linear Distance"
                        ' A plain click records the start in MeasureStartX and MeasureStartY,
                        ' which the next Shift click reads, so the Shift click must come second.
                        If iShift = 0 And iButton = 1 Then
                            MeasureStartX = pSketch_Location.X
                            MeasureStartY = pSketch_Location.Y
                            pPointEvents.MeasureEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 1)
                        ElseIf iShift = 1 And iButton = 1 Then
                            pPointEvents.MeasureEvent(pSketch_Location.X, pSketch_Location.Y, EditTarget.cboEditTarget.SelectedItem, Application, 2)
                            Dim measureResponse As Integer = MsgBox("Convert results to a line event?", MsgBoxStyle.YesNo, "HEM: Create Event?")
                            If measureResponse = vbYes Then
                                Dim downX As Double = MeasureStartX
                                Dim dowdY As Double = MeasureStartY
                                Dim upX As Double = pSketch_Location.X
                                Dim upY As Double = pSketch_Location.Y
                                ' The stored start and the current point go through the same two
                                ' calls, mode 1 then mode 2, that a plain click and a Shift click
                                ' make under Create Line Event.
                                pPointEvents.CreateEvent(downX, dowdY, EditTarget.cboEditTarget.SelectedItem, Application, 1, -1)
                                pPointEvents.CreateEvent(upX, upY, EditTarget.cboEditTarget.SelectedItem, Application, 2, -1)
                            End If
                        End If


                    Case "Go X Distance"
                        Dim pDistanceDialog As ESRI.ArcGIS.Framework.INumberDialog
                        pDistanceDialog = New ESRI.ArcGIS.Framework.NumberDialog
                        Dim areaDistance As Double
                        ' A plain click calls GoXDistance with mode 1 and areaDistance still at
                        ' its default, 0; only a Shift click asks for a distance.
                        If iShift = 0 And iButton = 1 Then

                            ClearElements()
                            pPointEvents.GoXDistance(pSketch_Location.X, pSketch_Location.Y, Application, 1, areaDistance)

                        ElseIf iShift = 1 And iButton = 1 Then
                            ' DoModal returns False when the dialog is cancelled, so nothing is
                            ' done for a cancelled entry.
                            If pDistanceDialog.DoModal("Enter Distance from Point", 0, 12, 0) Then
                                areaDistance = pDistanceDialog.Value

                                ' The absolute value is taken, so an entered -250 is used as 250.
                                areaDistance = Abs(areaDistance)

                                pPointEvents.GoXDistance(pSketch_Location.X, pSketch_Location.Y, Application, 2, areaDistance)

                            End If

                        End If
                    Case "Merge Events"

                    Case "Split Event"
                        ' Exit Sub still runs the Finally block, so an open edit operation is
                        ' closed even when no event is selected.
                        If Candidate_EventSelect Is Nothing Then
                            MsgBox("No event selected to split.", MsgBoxStyle.Information, "HEM: Split Event")
                            Exit Sub
                        End If
                        ' Polygon splits are sketched and finished in OnSketchFinished; polyline
                        ' splits happen at the clicked point right away.
                        If CurrTargetShapeType = esriGeometryType.esriGeometryPolygon Then
                            _pTool_Sketch.OnMouseDown(iButton, iShift, iValue_x, iValue_y)


                        ElseIf CurrTargetShapeType = esriGeometryType.esriGeometryPolyline Then
                            pPointEvents.SplitEvent(pSketch_Location.X, pSketch_Location.Y, Application, 0)
                        End If

                End Select

            End If

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            'if the button was pressed, then we have finished the process; if there's an edit operation open, close it
            If iButton.Equals(1) Then
                ' The editor is looked up again by CLSID rather than taken from _pEditor2, and an
                ' open edit operation is stopped under the task name as its label.
                Dim fApp As IApplication = GetHEMApp
                Dim eID As IUID = New UIDClass
                eID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
                Dim pExtEdit As IEditor2 = fApp.FindExtensionByCLSID(eID)
                Dim pWorkspaceEdit As IWorkspaceEdit2 = pExtEdit.EditWorkspace
                If pWorkspaceEdit.IsInEditOperation Then
                    pExtEdit.StopOperation(sSketchLocation)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mouse move, mouse up and refresh go straight to the sketch tool so it can track the cursor
    ''' and redraw the sketch for every task.
    ''' </summary>
    Public Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove
        _pTool_Sketch.OnMouseMove(button, shift, x, y)
    End Sub

    Public Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp
        _pTool_Sketch.OnMouseUp(button, shift, x, y)
    End Sub

    Public Sub Refresh(ByVal hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh
        _pTool_Sketch.Refresh(hdc)
    End Sub

    ''' <summary>
    ''' Projects pInPoint onto the polyline without extending it and returns the M value of the
    ''' nearest point on the line. The distances and side flag are ignored, and after an error the
    ''' shown message is followed by a return of 0.
    ''' </summary>
    Private Function GetMeasureAtPoint(ByVal pPolyline As ESRI.ArcGIS.Geometry.IPolyline, ByVal pInPoint As ESRI.ArcGIS.Geometry.IPoint) As Double
        Try
            Dim pOutPoint As ESRI.ArcGIS.Geometry.IPoint
            pOutPoint = New ESRI.ArcGIS.Geometry.PointClass
            Dim distalongCurve As Double
            Dim distFromCurve As Double
            Dim val As Boolean
            pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pInPoint, True, pOutPoint, distalongCurve, distFromCurve, val)
            'pOutPoint contains our projected point, distalongCurve, distFromCurve, val values not used because point is on the line
            GetMeasureAtPoint = pOutPoint.M
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Function

#End Region
End Class
