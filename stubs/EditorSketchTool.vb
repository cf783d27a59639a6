' Stand-in for ArcObjects (ESRI.ArcGIS.Editor): the editor's Sketch tool, which other tools find by its CLSID and wrap;
' not ESRI's library.

Namespace ESRI.ArcGIS.Editor

    ''' <summary>The editor's Sketch tool ({B479F48A-199D-11D1-9646-0000F8037368}). Its Location follows the mouse (in map
    ''' coordinates); a left mouse-down adds that point to the editor's sketch, a double click or F2 finishes the sketch,
    ''' Esc clears it. It works through a shape constructor of the editor found from the hook given to OnCreate.</summary>
    <System.Runtime.InteropServices.Guid("B479F48A-199D-11D1-9646-0000F8037368"), System.Runtime.InteropServices.ProgId("esriEditor.SketchTool")>
    Public Class SketchTool
        Implements ESRI.ArcGIS.SystemUI.ICommand, ESRI.ArcGIS.SystemUI.ITool, ISketchTool

        Private _editor As Editor
        Private _constructor As SketchConstructor

        Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
            Dim app = TryCast(hook, ESRI.ArcGIS.Framework.IApplication)
            If app Is Nothing Then Return
            _editor = TryCast(app.FindExtensionByCLSID(New ESRI.ArcGIS.esriSystem.UID With {.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"}), Editor)
            If _editor IsNot Nothing Then _constructor = New SketchConstructor(_editor)
        End Sub

        Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        End Sub

        ''' <summary>
        ''' Bitmap and Cursor stay 0 here, so the tool shows no icon and no cursor of its own,
        ''' unlike ArcMap's Sketch tool.
        ''' </summary>
        Public ReadOnly Property Bitmap As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Public ReadOnly Property Caption As String = "Sketch Tool" Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Public ReadOnly Property Category As String = "Editor" Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Public ReadOnly Property Checked As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Public ReadOnly Property HelpContextID As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Public ReadOnly Property HelpFile As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Public ReadOnly Property Message As String = "Creates new features" Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Public ReadOnly Property Name As String = "Editor_SketchTool" Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Public ReadOnly Property Tooltip As String = "Sketch Tool" Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip

        ''' <summary>While editing.</summary>
        Public ReadOnly Property Enabled As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
            Get
                Return _editor IsNot Nothing AndAlso _editor.EditState = esriEditState.esriStateEditing
            End Get
        End Property

        ' ---- ISketchTool ----

        Public ReadOnly Property Anchor As ESRI.ArcGIS.Geometry.IPoint Implements ISketchTool.Anchor
            Get
                Return _constructor?.Anchor
            End Get
        End Property

        ''' <summary>Where the mouse was last, in map coordinates.</summary>
        Public ReadOnly Property Location As ESRI.ArcGIS.Geometry.IPoint Implements ISketchTool.Location
            Get
                Return _constructor?.Location
            End Get
        End Property

        ''' <summary>
        ''' These four are only stored, and nothing here reads them when points are added. In ArcMap
        ''' a sketch constraint or streaming mode changes where, or how often, the next vertex is
        ''' placed.
        ''' </summary>
        Public Property AngleConstraint As Double Implements ISketchTool.AngleConstraint
        Public Property Constraint As esriSketchConstraint Implements ISketchTool.Constraint
        Public Property DistanceConstraint As Double Implements ISketchTool.DistanceConstraint
        Public Property IsStreaming As Boolean Implements ISketchTool.IsStreaming

        Public Sub AddPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal Clone As Boolean, ByVal allowUndo As Boolean) Implements ISketchTool.AddPoint
            _constructor?.AddPoint(point, Clone, allowUndo)
        End Sub

        ' ---- ITool ----

        Public ReadOnly Property Cursor As Integer Implements ESRI.ArcGIS.SystemUI.ITool.Cursor

        Public Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
            Return True
        End Function

        ''' <summary>
        ''' Always False, so a right-click brings up no menu, whereas ArcMap's Sketch tool opens its
        ''' sketch context menu.
        ''' </summary>
        Public Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu
            Return False
        End Function

        Public Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick
            _editor?.FinishSketch()
        End Sub

        Public Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown
            _constructor?.OnKeyDown(keyCode, shift)
        End Sub

        Public Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp
        End Sub

        Public Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
            If _constructor Is Nothing Then Return
            _constructor.OnMouseDown(button, shift, x, y)
            If button = 1 Then _constructor.AddPoint(_constructor.Location, False, True)
        End Sub

        Public Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove
            _constructor?.OnMouseMove(button, shift, x, y)
        End Sub

        ''' <summary>Only moves the Location: the point was added on mouse-down.</summary>
        Public Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp
            _constructor?.OnMouseMove(button, shift, x, y)
        End Sub

        Public Sub Refresh(ByVal hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh
            _constructor?.Refresh(hdc)
        End Sub
    End Class

End Namespace
