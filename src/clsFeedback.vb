' Draws a hollow circle on the map's screen display around a pointer position, sized by the
' document's pixel search tolerance. Start captures the display, MoveTo replaces the circle and
' StopIt removes it. DrawIt uses a NotXOrPen symbol, so drawing the same polygon twice erases it.
' That is why each change draws the old circle once before replacing it.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI

Public Class clsFeedback
    Private m_Display As IScreenDisplay
    Private m_Polygon As IPolygon
    Private m_MxDoc As IMxDocument
    Private m_PixelTol As Long
    Private m_Sym As ISymbol

    ''' <summary>
    ''' Must run before MoveTo, which reads both m_Display and m_MxDoc.
    ''' </summary>
    Public Sub Start(ByRef pMxDoc As IMxDocument)
        Dim pAV As IActiveView
        pAV = pMxDoc.FocusMap
        m_Display = pAV.ScreenDisplay
        m_MxDoc = pMxDoc
    End Sub
    ''' <summary>
    ''' Drawing the current circle again erases it, and clearing m_Polygon then makes later DrawIt
    ''' calls do nothing.
    ''' </summary>
    Public Sub StopIt()
        Call DrawIt(0)
        m_Polygon = Nothing
    End Sub
    Public Sub Refresh(ByRef hDC As Integer)
        DrawIt(hDC)
    End Sub
    Public Sub MoveTo(ByRef x As Object, ByRef y As Object)
        Dim pPoint As IPoint
        Dim pTopo As ITopologicalOperator
        Dim pProx As IProximityOperator
        Call DrawIt(0)
        pPoint = m_Display.DisplayTransformation.ToMapPoint(x, y)
        pTopo = pPoint
        ' Offsetting both axes makes the radius the diagonal, so a tolerance of 3 pixels gives
        ' about 4.24 pixels, expressed in map units.
        pProx = m_Display.DisplayTransformation.ToMapPoint( _
        x - m_MxDoc.SearchTolerancePixels, _
        y - m_MxDoc.SearchTolerancePixels)
        m_Polygon = pTopo.Buffer(pProx.ReturnDistance(pPoint))
        Call DrawIt(0)
    End Sub
    Private Sub DrawIt(Optional ByRef hDC As Integer = 0)
        If Not m_Polygon Is Nothing Then
            With m_Display
                ' Zero means no device context was supplied, so the display's own is used.
                If hDC = 0 Then
                    .StartDrawing(.hDC, esriScreenCache.esriNoScreenCache)
                Else
                    .StartDrawing(hDC, esriScreenCache.esriNoScreenCache)
                End If
                .SetSymbol(m_Sym)
                .DrawPolygon(m_Polygon)
                .FinishDrawing()
            End With
        End If
    End Sub
    Private Sub Class_Initialize_Renamed()
        Dim sSym As ISimpleFillSymbol
        Dim pLineSym As ISimpleLineSymbol
        Dim pSym As ISymbol
        sSym = New SimpleFillSymbol
        ' The null fill style leaves the interior unpainted, so only the outline shows.
        sSym.Style = esriSimpleFillStyle.esriSFSNull
        pLineSym = New SimpleLineSymbol
        pLineSym.Style = esriSimpleLineStyle.esriSLSSolid
        With pLineSym
            .Color = MakeColor(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black))
        End With
        pSym = pLineSym
        pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
        sSym.Outline = pSym
        pSym = sSym
        pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
        m_Sym = pSym
    End Sub
    Public Function MakeColor(ByRef lRGB As Integer) As IRgbColor
        Dim pColor As IRgbColor
        pColor = New RgbColor
        pColor.RGB = lRGB
        MakeColor = pColor
    End Function
    Private Sub Class_Terminate_Renamed()
        m_Display = Nothing
        m_Polygon = Nothing
        m_Sym = Nothing
        m_MxDoc = Nothing
    End Sub
End Class
