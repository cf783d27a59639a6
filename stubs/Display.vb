' Stand-in for ArcObjects (ESRI.ArcGIS.Display): declarations written from the calls in src/, and the screen display, transformation and feedback of the map panel; not ESRI's library.

Namespace ESRI.ArcGIS.Display

    ''' <summary>Tells a long job whether to go on; a progress dialog's Cancel button calls Cancel.</summary>
    Public Class CancelTracker
        Implements ESRI.ArcGIS.esriSystem.ITrackCancel

        Private _cancelled As Boolean

        ''' <summary>
        ''' CancelOnClick and CancelOnKeyPress are only stored in this stub, and [Continue] never
        ''' reads them, so a click or key press never cancels a job here; only a call to Cancel
        ''' does. In ArcObjects these settings let a click or key press end the job.
        ''' </summary>
        Public Property CancelOnClick As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.CancelOnClick
        Public Property CancelOnKeyPress As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.CancelOnKeyPress

        Public Sub Cancel()
            _cancelled = True
        End Sub

        ''' <summary>
        ''' [Continue] pumps pending window messages with DoEvents and then reports the flag set by
        ''' Cancel. It checks no progress dialog itself and never resets the flag; Reset does that.
        ''' </summary>
        Public Function [Continue]() As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Continue
            System.Windows.Forms.Application.DoEvents()
            Return Not _cancelled
        End Function

        Public Sub Reset() Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Reset
            _cancelled = False
        End Sub
    End Class

    Public Class CancelTrackerClass
        Inherits CancelTracker
    End Class

    Public Enum esriRasterOpCode
        esriROPNotXOrPen = 0
    End Enum

    Public Enum esriScreenCache
        esriNoScreenCache = 0
    End Enum

    Public Enum esriSimpleFillStyle
        esriSFSNull = 0
    End Enum

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
    End Enum

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
    End Enum

    Public Enum esriTextHorizontalAlignment
        esriTHALeft = 0
    End Enum

    Public Interface IColor
        Property RGB As Integer
        Property NullColor As Boolean
    End Interface

    Public Interface IDisplay
        ReadOnly Property hDC As Integer
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        Sub StartDrawing(hDC As Integer, cacheID As Short)
        Sub FinishDrawing()
        Sub SetSymbol(sym As ISymbol)
        Sub DrawPoint(Geometry As ESRI.ArcGIS.Geometry.IGeometry)
        Sub DrawPolyline(Geometry As ESRI.ArcGIS.Geometry.IGeometry)
        Sub DrawPolygon(Geometry As ESRI.ArcGIS.Geometry.IGeometry)
        Sub DrawText(Geometry As ESRI.ArcGIS.Geometry.IGeometry, text As String)
    End Interface

    Public Interface IDisplayFeedback
        Property Display As IScreenDisplay
        Sub MoveTo(Point As ESRI.ArcGIS.Geometry.IPoint)
    End Interface

    Public Interface IDisplayTransformation
        ReadOnly Property DeviceFrame As tagRECT
        ReadOnly Property VisibleBounds As ESRI.ArcGIS.Geometry.IEnvelope
        Function FromPoints(pointDistance As Double) As Double
        Function ToMapPoint(X As Integer, Y As Integer) As ESRI.ArcGIS.Geometry.IPoint
    End Interface

    Public Interface IFillSymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface

    Public Interface ILineSymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface IMarkerSymbol
        Property Angle As Double
        Property Color As IColor
        Property Size As Double
    End Interface

    Public Interface INewEnvelopeFeedback
        Inherits IDisplayFeedback
        Sub Start(Point As ESRI.ArcGIS.Geometry.IPoint)
        Function [Stop]() As ESRI.ArcGIS.Geometry.IEnvelope
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface

    Public Interface ISimpleMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriSimpleMarkerStyle
        Property Outline As Boolean
        Property OutlineColor As IColor
        Property OutlineSize As Double
    End Interface

    Public Interface ISimpleTextSymbol
        Inherits ITextSymbol
        Property XOffset As Double
        Property YOffset As Double
    End Interface

    Public Interface ISymbol
        Property ROP2 As esriRasterOpCode
    End Interface

    Public Interface ITextSymbol
        Property Angle As Double
        Property Color As IColor
        Property Font As stdole.IFontDisp
        Property HorizontalAlignment As esriTextHorizontalAlignment
    End Interface

    ''' <summary>Rubber-band envelope: Start at a map point, MoveTo draws the box on the display, Stop returns it.</summary>
    Public Class NewEnvelopeFeedback
        Implements INewEnvelopeFeedback

        Private _start As ESRI.ArcGIS.Geometry.IPoint
        Private _last As ESRI.ArcGIS.Geometry.IPoint

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display

        Public Sub MoveTo(Point As ESRI.ArcGIS.Geometry.IPoint) Implements IDisplayFeedback.MoveTo
            _last = Point
            Dim sd = TryCast(Display, ScreenDisplay)
            If sd IsNot Nothing AndAlso _start IsNot Nothing Then sd.ShowFeedback(Current())
        End Sub

        Public Sub Start(Point As ESRI.ArcGIS.Geometry.IPoint) Implements INewEnvelopeFeedback.Start
            _start = Point
            _last = Point
        End Sub

        ''' <summary>The envelope from the start point to the last point (normalised); Nothing if never started.</summary>
        Public Function [Stop]() As ESRI.ArcGIS.Geometry.IEnvelope Implements INewEnvelopeFeedback.Stop
            If _start Is Nothing Then Return Nothing
            Dim env = Current()
            Dim sd = TryCast(Display, ScreenDisplay)
            If sd IsNot Nothing Then sd.ShowFeedback(Nothing)
            _start = Nothing
            Return env
        End Function

        Private Function Current() As ESRI.ArcGIS.Geometry.IEnvelope
            Return New ESRI.ArcGIS.Geometry.Envelope With {
                .XMin = Math.Min(_start.X, _last.X), .XMax = Math.Max(_start.X, _last.X),
                .YMin = Math.Min(_start.Y, _last.Y), .YMax = Math.Max(_start.Y, _last.Y)}
        End Function
    End Class

    Public Class NewEnvelopeFeedbackClass
        Inherits NewEnvelopeFeedback
    End Class

    ' RGB packs as Red + Green * 256 + Blue * 65536; the four properties stay consistent.
    Public Class RgbColor
        Implements IRgbColor, IColor

        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
        Public Property NullColor As Boolean Implements IColor.NullColor

        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return Red + Green * 256 + Blue * 65536
            End Get
            Set(value As Integer)
                Red = value And &HFF
                Green = (value >> 8) And &HFF
                Blue = (value >> 16) And &HFF
            End Set
        End Property
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol, IFillSymbol, ISymbol

        Public Property Color As IColor Implements IFillSymbol.Color
        Public Property Outline As ILineSymbol Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class SimpleFillSymbolClass
        Inherits SimpleFillSymbol
    End Class

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol, ILineSymbol, ISymbol

        Public Property Color As IColor Implements ILineSymbol.Color
        Public Property Width As Double Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class SimpleLineSymbolClass
        Inherits SimpleLineSymbol
    End Class

    Public Class SimpleMarkerSymbol
        Implements ISimpleMarkerSymbol, IMarkerSymbol, ISymbol

        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double Implements IMarkerSymbol.Size
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property Outline As Boolean Implements ISimpleMarkerSymbol.Outline
        Public Property OutlineColor As IColor Implements ISimpleMarkerSymbol.OutlineColor
        Public Property OutlineSize As Double Implements ISimpleMarkerSymbol.OutlineSize
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class SimpleMarkerSymbolClass
        Inherits SimpleMarkerSymbol
    End Class

    ''' <summary>Map to screen transformation of a map panel: the visible extent is fitted into the device frame (square
    ''' pixels, centred); y grows downwards on the screen.</summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Private _cx As Double = 0.5, _cy As Double = 0.5, _halfW As Double = 0.5, _halfH As Double = 0.5
        Public Property DeviceWidth As Integer = 400
        Public Property DeviceHeight As Integer = 300
        Public Const Dpi As Double = 96

        ''' <summary>Fits a map extent into the device frame (the extent wanted; the visible bounds may be wider).</summary>
        Public Sub SetExtent(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double)
            If Double.IsNaN(xMin) OrElse Double.IsNaN(yMin) OrElse xMax < xMin OrElse yMax < yMin Then Return
            _cx = (xMin + xMax) / 2 : _cy = (yMin + yMax) / 2
            _halfW = Math.Max((xMax - xMin) / 2, 0.0000001) : _halfH = Math.Max((yMax - yMin) / 2, 0.0000001)
        End Sub

        ''' <summary>Map units per pixel.</summary>
        Public ReadOnly Property Resolution As Double
            Get
                Return Math.Max(2 * _halfW / Math.Max(DeviceWidth, 1), 2 * _halfH / Math.Max(DeviceHeight, 1))
            End Get
        End Property

        Public ReadOnly Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return New tagRECT With {.left = 0, .top = 0, .right = DeviceWidth, .bottom = DeviceHeight}
            End Get
        End Property

        Public ReadOnly Property VisibleBounds As ESRI.ArcGIS.Geometry.IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Dim r As Double = Resolution
                Return New ESRI.ArcGIS.Geometry.Envelope With {
                    .XMin = _cx - r * DeviceWidth / 2, .XMax = _cx + r * DeviceWidth / 2,
                    .YMin = _cy - r * DeviceHeight / 2, .YMax = _cy + r * DeviceHeight / 2}
            End Get
        End Property

        ''' <summary>A distance in points (1/72 inch) as map units.</summary>
        Public Function FromPoints(pointDistance As Double) As Double Implements IDisplayTransformation.FromPoints
            Return pointDistance * Dpi / 72 * Resolution
        End Function

        Public Function ToMapPoint(X As Integer, Y As Integer) As ESRI.ArcGIS.Geometry.IPoint Implements IDisplayTransformation.ToMapPoint
            Dim r As Double = Resolution
            Return New ESRI.ArcGIS.Geometry.Point With {.X = _cx + (X - DeviceWidth / 2.0) * r, .Y = _cy - (Y - DeviceHeight / 2.0) * r}
        End Function

        ''' <summary>A map coordinate as a position in the device frame.</summary>
        Public Function FromMapPoint(ByVal x As Double, ByVal y As Double) As System.Drawing.PointF
            Dim r As Double = Resolution
            Return New System.Drawing.PointF(CSng(DeviceWidth / 2.0 + (x - _cx) / r), CSng(DeviceHeight / 2.0 - (y - _cy) / r))
        End Function
    End Class

    ''' <summary>The screen display of a map: StartDrawing/SetSymbol/Draw*/FinishDrawing paint straight onto the map panel
    ''' (Target), over a refresh asked for before; the panel's next repaint wipes it, as XOR feedback would be wiped.</summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay

        Private _graphics As System.Drawing.Graphics
        Private _symbol As ISymbol
        Private _feedback As ESRI.ArcGIS.Geometry.IEnvelope

        Public ReadOnly Property Transformation As New DisplayTransformation

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IDisplay.DisplayTransformation
            Get
                Return Transformation
            End Get
        End Property

        ''' <summary>The control drawn on (the host's map panel); with none, drawing goes nowhere.</summary>
        Public Property Target As System.Windows.Forms.Control

        ''' <summary>The envelope feedback being dragged; the panel draws it after its content.</summary>
        Public ReadOnly Property Feedback As ESRI.ArcGIS.Geometry.IEnvelope
            Get
                Return _feedback
            End Get
        End Property

        ''' <summary>
        ''' In this stub hDC gives the window handle of Target, or 0 when there is no created
        ''' handle, and not a device context. ArcObjects gives the device context of the display, so
        ''' code here must not pass this value to GDI calls that expect a DC.
        ''' </summary>
        Public ReadOnly Property hDC As Integer Implements IDisplay.hDC
            Get
                If Target IsNot Nothing AndAlso Target.IsHandleCreated Then Return Target.Handle.ToInt32()
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The hDC and cacheID arguments are ignored in this stub: drawing always goes to a
        ''' Graphics created on Target, and nothing is cached. ArcObjects draws into the given
        ''' device context and cache. A drawing already open is closed first, so nested StartDrawing
        ''' calls do not stack.
        ''' </summary>
        Public Sub StartDrawing(hDC As Integer, cacheID As Short) Implements IDisplay.StartDrawing
            FinishDrawing()
            If Target IsNot Nothing AndAlso Target.IsHandleCreated AndAlso Not Target.IsDisposed Then
                ' Update repaints any invalidated part of the panel before the Graphics is made,
                ' so this drawing lands on top of the fresh content rather than under it.
                Target.Update()
                _graphics = Target.CreateGraphics()
                _graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            End If
        End Sub

        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing
            If _graphics IsNot Nothing Then _graphics.Dispose()
            _graphics = Nothing
        End Sub

        Public Sub SetSymbol(sym As ISymbol) Implements IDisplay.SetSymbol
            _symbol = sym
        End Sub

        Public Sub DrawPoint(Geometry As ESRI.ArcGIS.Geometry.IGeometry) Implements IDisplay.DrawPoint
            If _graphics IsNot Nothing Then StandIn.Hosts.Painter.DrawGeometry(_graphics, Transformation, Geometry, _symbol)
        End Sub

        Public Sub DrawPolyline(Geometry As ESRI.ArcGIS.Geometry.IGeometry) Implements IDisplay.DrawPolyline
            If _graphics IsNot Nothing Then StandIn.Hosts.Painter.DrawGeometry(_graphics, Transformation, Geometry, _symbol)
        End Sub

        Public Sub DrawPolygon(Geometry As ESRI.ArcGIS.Geometry.IGeometry) Implements IDisplay.DrawPolygon
            If _graphics IsNot Nothing Then StandIn.Hosts.Painter.DrawGeometry(_graphics, Transformation, Geometry, _symbol)
        End Sub

        Public Sub DrawText(Geometry As ESRI.ArcGIS.Geometry.IGeometry, text As String) Implements IDisplay.DrawText
            If _graphics IsNot Nothing Then StandIn.Hosts.Painter.DrawText(_graphics, Transformation, Geometry, text, _symbol)
        End Sub

        ''' <summary>Shows the rubber-band envelope of an envelope feedback, or with Nothing removes it.</summary>
        Public Sub ShowFeedback(ByVal env As ESRI.ArcGIS.Geometry.IEnvelope)
            _feedback = env
            If Target IsNot Nothing AndAlso Not Target.IsDisposed Then Target.Invalidate()
        End Sub
    End Class

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Class TextSymbol
        Implements ITextSymbol, ISimpleTextSymbol, ISymbol

        Public Property Angle As Double Implements ITextSymbol.Angle
        Public Property Color As IColor Implements ITextSymbol.Color
        Public Property Font As stdole.IFontDisp Implements ITextSymbol.Font
        Public Property HorizontalAlignment As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
        Public Property XOffset As Double Implements ISimpleTextSymbol.XOffset
        Public Property YOffset As Double Implements ISimpleTextSymbol.YOffset
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class TextSymbolClass
        Inherits TextSymbol
    End Class

End Namespace
