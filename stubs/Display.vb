' Stand-in for ArcObjects (ESRI.ArcGIS.Display): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Display

    Public Class CancelTracker
        Implements ESRI.ArcGIS.esriSystem.ITrackCancel

        Public Property CancelOnClick As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.CancelOnClick
        Public Property CancelOnKeyPress As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.CancelOnKeyPress

        Public Function [Continue]() As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Continue
            Return True
        End Function

        Public Sub Reset() Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Reset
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

    Public Class NewEnvelopeFeedback
        Implements INewEnvelopeFeedback

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display

        Public Sub MoveTo(Point As ESRI.ArcGIS.Geometry.IPoint) Implements IDisplayFeedback.MoveTo
        End Sub

        Public Sub Start(Point As ESRI.ArcGIS.Geometry.IPoint) Implements INewEnvelopeFeedback.Start
        End Sub

        Public Function [Stop]() As ESRI.ArcGIS.Geometry.IEnvelope Implements INewEnvelopeFeedback.Stop
            Return Nothing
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
