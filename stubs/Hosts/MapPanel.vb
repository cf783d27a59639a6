' Stand-in for the map display of the ArcGIS hosts: a plain map panel and the geometry painter; not ESRI's library.
'
' MapPanel (host-neutral, used by ArcMap): shows one ESRI.ArcGIS.Carto.Map. It draws every visible feature layer (bottom
' layer first), the selected features, the map's graphics elements and an envelope feedback being dragged, and passes
' mouse and key events (screen coordinates) to the tool that CurrentTool returns, a mouse-up only to the tool that had
' its mouse-down (as mouse capture does) and none after a double-click; the wheel zooms. No renderer: one colour per
' layer.
' Painter draws an ESRI geometry with an ESRI symbol on a Graphics, through GeometryConvert.ToNts and a
' DisplayTransformation.

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports NG = NetTopologySuite.Geometries

Namespace StandIn.Hosts

    Public Class MapPanel
        Inherits UserControl

        Private Shared ReadOnly Palette As Color() = {Color.SteelBlue, Color.SeaGreen, Color.Sienna, Color.SlateBlue, Color.OliveDrab, Color.Peru, Color.CadetBlue}
        Private ReadOnly _map As ESRI.ArcGIS.Carto.Map
        Private _downTool As ITool

        ''' <summary>Gives the tool that gets the mouse and key events (Nothing: none).</summary>
        Public Property CurrentTool As Func(Of ITool)
        ''' <summary>Told the message of an exception a tool threw.</summary>
        Public Property ReportError As Action(Of String)

        Public Sub New(ByVal map As ESRI.ArcGIS.Carto.Map)
            _map = map
            DoubleBuffered = True
            BackColor = Color.White
            map.ScreenDisplay.Target = Me
            AddHandler map.RefreshRequested, Sub() If Not IsDisposed Then Invalidate()
        End Sub

        Public ReadOnly Property Map As ESRI.ArcGIS.Carto.Map
            Get
                Return _map
            End Get
        End Property

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Dim t = _map.ScreenDisplay.Transformation
            t.DeviceWidth = Math.Max(ClientSize.Width, 1)
            t.DeviceHeight = Math.Max(ClientSize.Height, 1)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim t = _map.ScreenDisplay.Transformation
            Dim selected As New List(Of NG.Geometry)
            Dim layers = _map.LayerList
            For i As Integer = layers.Count - 1 To 0 Step -1
                Dim fl = TryCast(layers(i), ESRI.ArcGIS.Carto.FeatureLayer)
                If fl Is Nothing OrElse Not fl.Visible OrElse fl.FeatureClass Is Nothing Then Continue For
                Dim c As Color = Palette(i Mod Palette.Length)
                Try
                    Dim ids As New HashSet(Of Integer)(fl.SelectedIds())
                    Dim cur = fl.FeatureClass.Search(Nothing, False)
                    Dim f = cur.NextFeature()
                    Do While f IsNot Nothing
                        Dim geom As NG.Geometry = Painter.Nts(f.Shape)
                        If geom IsNot Nothing Then
                            Painter.Draw(g, t, geom, c, Color.FromArgb(60, c), 1.5F, 6)
                            If ids.Contains(f.OID) Then selected.Add(geom)
                        End If
                        f = cur.NextFeature()
                    Loop
                Catch ex As Exception
                    g.DrawString(fl.Name & ": " & ex.Message, Font, Brushes.Red, 4, 4 + 14 * i)
                End Try
            Next
            For Each geom In selected
                Painter.Draw(g, t, geom, Color.Cyan, Color.FromArgb(80, Color.Cyan), 3, 9)
            Next
            For Each el In _map.Elements
                Try
                    Painter.DrawElement(g, t, el)
                Catch
                End Try
            Next
            Dim fb = _map.ScreenDisplay.Feedback
            If fb IsNot Nothing Then
                Dim a = t.FromMapPoint(fb.XMin, fb.YMax), b = t.FromMapPoint(fb.XMax, fb.YMin)
                Using pen As New Pen(Color.Black) With {.DashStyle = DashStyle.Dash}
                    g.DrawRectangle(pen, a.X, a.Y, Math.Max(b.X - a.X, 1), Math.Max(b.Y - a.Y, 1))
                End Using
            End If
            ' Tools get Refresh with an hDC of 0 in this stub, whereas ArcMap passes the display's
            ' device context handle to ITool.Refresh.
            ToolCall(Sub(tool) tool.Refresh(0))
        End Sub

        Private Function ActiveTool() As ITool
            Return If(CurrentTool IsNot Nothing, CurrentTool.Invoke(), Nothing)
        End Function

        Private Sub ToolCall(ByVal action As Action(Of ITool))
            Dim tool As ITool = ActiveTool()
            If tool Is Nothing Then Return
            Try
                action(tool)
            Catch ex As Exception
                If ReportError IsNot Nothing Then ReportError.Invoke(ex.GetType().Name & ": " & ex.Message)
            End Try
        End Sub

        Private Shared Function ButtonCode(ByVal b As MouseButtons) As Integer
            Return If((b And MouseButtons.Left) <> 0, 1, 0) Or If((b And MouseButtons.Right) <> 0, 2, 0) Or If((b And MouseButtons.Middle) <> 0, 4, 0)
        End Function

        Private Shared Function ShiftCode() As Integer
            Dim k = Control.ModifierKeys
            Return If((k And Keys.Shift) <> 0, 1, 0) Or If((k And Keys.Control) <> 0, 2, 0) Or If((k And Keys.Alt) <> 0, 4, 0)
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            ' As in ArcMap, the second press of a double-click is no mouse-down: the tool gets OnDblClick, and no mouse-up after it.
            If e.Clicks > 1 Then
                _downTool = Nothing
                Return
            End If
            _downTool = ActiveTool()
            If e.Button = MouseButtons.Right Then
                Dim handled As Boolean = False
                ToolCall(Sub(tool) handled = tool.OnContextMenu(e.X, e.Y))
                If handled Then Return
            End If
            ToolCall(Sub(tool) tool.OnMouseDown(ButtonCode(e.Button), ShiftCode(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim tool As ITool = ActiveTool()
            Dim bt = TryCast(tool, ESRI.ArcGIS.ADF.BaseClasses.BaseTool)
            Cursor = If(bt IsNot Nothing AndAlso bt.CursorObject IsNot Nothing, bt.CursorObject, Cursors.Default)
            ToolCall(Sub(x) x.OnMouseMove(ButtonCode(e.Button), ShiftCode(), e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _downTool IsNot ActiveTool() Then Return
            ToolCall(Sub(tool) tool.OnMouseUp(ButtonCode(e.Button), ShiftCode(), e.X, e.Y))
        End Sub

        ' The wheel zooms about the mouse position.
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim t = _map.ScreenDisplay.Transformation
            Dim p = t.ToMapPoint(e.X, e.Y), b = t.VisibleBounds
            Dim f As Double = If(e.Delta > 0, 0.8, 1.25)
            _map.Extent = New ESRI.ArcGIS.Geometry.Envelope With {.XMin = p.X - (p.X - b.XMin) * f, .XMax = p.X + (b.XMax - p.X) * f,
                                                                  .YMin = p.Y - (p.Y - b.YMin) * f, .YMax = p.Y + (b.YMax - p.Y) * f}
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            ToolCall(Sub(tool) tool.OnDblClick())
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            ToolCall(Sub(tool) tool.OnKeyDown(CInt(e.KeyCode), ShiftCode()))
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            ToolCall(Sub(tool) tool.OnKeyUp(CInt(e.KeyCode), ShiftCode()))
        End Sub
    End Class

    ''' <summary>Draws ESRI geometries (through NTS) with ESRI symbols or plain colours.</summary>
    Public NotInheritable Class Painter

        Public Shared Function Nts(ByVal g As ESRI.ArcGIS.Geometry.IGeometry) As NG.Geometry
            If g Is Nothing Then Return Nothing
            Return ESRI.ArcGIS.Geometry.GeometryConvert.ToNts(g)
        End Function

        Public Shared Function ColorOf(ByVal c As IColor, ByVal fallback As Color) As Color
            If c Is Nothing Then Return fallback
            If c.NullColor Then Return Color.Transparent
            Dim rgb As Integer = c.RGB
            Return Color.FromArgb(rgb And &HFF, (rgb >> 8) And &HFF, (rgb >> 16) And &HFF)
        End Function

        ''' <summary>Points as markers of markerSize pixels, lines with a pen of width, areas filled and outlined.</summary>
        Public Shared Sub Draw(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal geom As NG.Geometry, ByVal line As Color, ByVal fill As Color,
                               ByVal width As Single, ByVal markerSize As Single, Optional ByVal marker As esriSimpleMarkerStyle = esriSimpleMarkerStyle.esriSMSCircle)
            If geom Is Nothing OrElse geom.IsEmpty Then Return
            Using pen As New Pen(line, width), brush As New SolidBrush(fill)
                DrawNts(g, t, geom, pen, brush, markerSize, marker)
            End Using
        End Sub

        Private Shared Sub DrawNts(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal geom As NG.Geometry, ByVal pen As Pen, ByVal brush As Brush, ByVal size As Single, ByVal marker As esriSimpleMarkerStyle)
            If TypeOf geom Is NG.Point Then
                Dim p = t.FromMapPoint(geom.Coordinate.X, geom.Coordinate.Y)
                Dim r As Single = size / 2
                ' Only the square, cross and circle marker styles get their own shapes here; any
                ' other style, such as esriSMSDiamond or esriSMSX, is drawn as a circle, unlike
                ' ArcMap, which draws each style's own shape.
                Select Case marker
                    Case esriSimpleMarkerStyle.esriSMSSquare
                        g.FillRectangle(brush, p.X - r, p.Y - r, size, size)
                        g.DrawRectangle(pen, p.X - r, p.Y - r, size, size)
                    Case esriSimpleMarkerStyle.esriSMSCross
                        g.DrawLine(pen, p.X - r, p.Y, p.X + r, p.Y)
                        g.DrawLine(pen, p.X, p.Y - r, p.X, p.Y + r)
                    Case Else
                        g.FillEllipse(brush, p.X - r, p.Y - r, size, size)
                        g.DrawEllipse(pen, p.X - r, p.Y - r, size, size)
                End Select
            ElseIf TypeOf geom Is NG.LineString Then
                Dim pts = Screen(t, geom.Coordinates)
                If pts.Length >= 2 Then g.DrawLines(pen, pts)
            ElseIf TypeOf geom Is NG.Polygon Then
                Dim poly = DirectCast(geom, NG.Polygon)
                Using path As New GraphicsPath(FillMode.Alternate)
                    path.AddPolygon(Screen(t, poly.ExteriorRing.Coordinates))
                    For Each hole In poly.InteriorRings
                        path.AddPolygon(Screen(t, hole.Coordinates))
                    Next
                    g.FillPath(brush, path)
                    g.DrawPath(pen, path)
                End Using
            ElseIf TypeOf geom Is NG.GeometryCollection Then
                For i As Integer = 0 To geom.NumGeometries - 1
                    DrawNts(g, t, geom.GetGeometryN(i), pen, brush, size, marker)
                Next
            End If
        End Sub

        Private Shared Function Screen(ByVal t As DisplayTransformation, ByVal cs As NG.Coordinate()) As PointF()
            Return cs.Select(Function(c) t.FromMapPoint(c.X, c.Y)).ToArray()
        End Function

        ''' <summary>Draws a geometry with a marker, line, fill or text symbol (a plain black pen without one).</summary>
        Public Shared Sub DrawGeometry(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal symbol As Object)
            Dim geom As NG.Geometry = Nts(geometry)
            If geom Is Nothing Then Return
            Dim pts As Single = CSng(DisplayTransformation.Dpi / 72)
            If TypeOf symbol Is IMarkerSymbol Then
                Dim ms = DirectCast(symbol, IMarkerSymbol)
                Dim style = If(TypeOf symbol Is ISimpleMarkerSymbol, DirectCast(symbol, ISimpleMarkerSymbol).Style, esriSimpleMarkerStyle.esriSMSCircle)
                Dim c As Color = ColorOf(ms.Color, Color.Black)
                Draw(g, t, geom, c, c, 1, CSng(Math.Max(ms.Size, 1) * pts), style)
            ElseIf TypeOf symbol Is ILineSymbol Then
                Dim ls = DirectCast(symbol, ILineSymbol)
                ' Line symbols always draw as a solid pen in this stub: a dashed or dotted
                ' ISimpleLineSymbol style is ignored, unlike ArcMap.
                Draw(g, t, geom, ColorOf(ls.Color, Color.Black), Color.Transparent, CSng(Math.Max(ls.Width, 0.5) * pts), 6)
            ElseIf TypeOf symbol Is IFillSymbol Then
                Dim fs = DirectCast(symbol, IFillSymbol)
                Dim fill As Color = ColorOf(fs.Color, Color.Transparent)
                ' Of the simple fill styles, only esriSFSNull is honoured; a hatched style such as
                ' esriSFSCross fills solid with the symbol's colour in this stub, unlike ArcMap,
                ' which draws the hatch.
                If TypeOf symbol Is ISimpleFillSymbol AndAlso DirectCast(symbol, ISimpleFillSymbol).Style = esriSimpleFillStyle.esriSFSNull Then fill = Color.Transparent
                Dim line As Color = If(fs.Outline IsNot Nothing, ColorOf(fs.Outline.Color, Color.Black), Color.Black)
                Dim w As Single = If(fs.Outline IsNot Nothing, CSng(Math.Max(fs.Outline.Width, 0.5) * pts), 1)
                Draw(g, t, geom, line, fill, w, 6)
            Else
                Draw(g, t, geom, Color.Black, Color.Transparent, 1, 6)
            End If
        End Sub

        Public Shared Sub DrawText(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal text As String, ByVal symbol As Object)
            Dim geom As NG.Geometry = Nts(geometry)
            If geom Is Nothing OrElse geom.IsEmpty OrElse text Is Nothing Then Return
            Dim c As NG.Coordinate = If(TypeOf geom Is NG.Point, geom.Coordinate, geom.Centroid.Coordinate)
            Dim p = t.FromMapPoint(c.X, c.Y)
            Dim ts = TryCast(symbol, ITextSymbol)
            ' Only the text symbol's colour is used: the text is always 9-point generic sans
            ' serif, whereas ArcMap draws it with the symbol's own Font and Size.
            Using brush As New SolidBrush(ColorOf(If(ts IsNot Nothing, ts.Color, Nothing), Color.Black)), f As New Font(FontFamily.GenericSansSerif, 9)
                g.DrawString(text, f, brush, p)
            End Using
        End Sub

        ''' <summary>Draws a graphics element with its own symbol; a group element draws its members.</summary>
        Public Shared Sub DrawElement(ByVal g As Graphics, ByVal t As DisplayTransformation, ByVal el As ESRI.ArcGIS.Carto.IElement)
            If TypeOf el Is ESRI.ArcGIS.Carto.GroupElement Then
                For Each member In DirectCast(el, ESRI.ArcGIS.Carto.GroupElement).Elements
                    DrawElement(g, t, member)
                Next
                Return
            End If
            Dim symbol As Object = Nothing
            If TypeOf el Is ESRI.ArcGIS.Carto.ILineElement Then symbol = DirectCast(el, ESRI.ArcGIS.Carto.ILineElement).Symbol
            If TypeOf el Is ESRI.ArcGIS.Carto.IMarkerElement Then symbol = DirectCast(el, ESRI.ArcGIS.Carto.IMarkerElement).Symbol
            If TypeOf el Is ESRI.ArcGIS.Carto.IFillShapeElement Then symbol = DirectCast(el, ESRI.ArcGIS.Carto.IFillShapeElement).Symbol
            If symbol Is Nothing Then symbol = New SimpleLineSymbol With {.Color = New RgbColor With {.Red = 255}, .Width = 2}
            DrawGeometry(g, t, el.Geometry, symbol)
        End Sub
    End Class

End Namespace
