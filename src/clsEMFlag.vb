' Wraps one ArcGIS EdgeFlagDisplay and passes the IFlagDisplay, IEdgeFlagDisplay and IFeatureDraw
' members through to it, so geometry, symbol and position set through any of these interfaces
' change the same inner flag. The class also carries a route name, a date value that defaults to
' DBNull, and a text symbol for labels. Draw reads the M value of the flag's point geometry and
' stores it in GetPointMeas. When DrawHEMElements is True, it then draws the flag marker and
' labels it with that measure. Geometry must be a point before Draw is called, because Draw casts
' it to IPoint.
#Region "Imports"
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports stdole
#End Region

Public Class clsEMFlag
    Implements IFlagDisplay
    Implements IEdgeFlagDisplay
    Implements IFeatureDraw

#Region "Class member variables"
    ''' <summary>
    ''' Holds the measure from the most recent Draw, not the current Geometry, so it lags behind if
    ''' Geometry changes between draws.
    ''' </summary>
    Private m_pPtMeas As Double
    ''' <summary>
    ''' All three of these fields hold the same EdgeFlagDisplay created in New, each typed to the
    ''' interface whose members it forwards.
    ''' </summary>
    Private m_FlagDisplay As IFlagDisplay
    Private m_EdgeFlag As IEdgeFlagDisplay
    Private m_FeatureDraw As IFeatureDraw
    Private m_TextSymbol As ISimpleTextSymbol
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value as well as a date.
    ''' </summary>
    Private _pReachSMDate As Object
    Private m_Route As String
#End Region

#Region "New"
    Public Sub New()

        MyBase.New()

        'Set up the flagdisplay object

        Dim pTextFont As IFontDisp

        ' A single instance backs all three interfaces; the two assignments that follow only
        ' re-type the reference and do not create new flags.
        m_EdgeFlag = New EdgeFlagDisplay
        m_FlagDisplay = m_EdgeFlag
        m_FeatureDraw = m_EdgeFlag

        pTextFont = New StdFont
        pTextFont = New StdFont
        pTextFont.Name = "Arial"
        pTextFont.Size = 9

        ' The label is 9 pt Arial, left aligned, with XOffset 2 and YOffset 4, so the measure text
        ' sits up and to the right of the flag point rather than on top of the marker.
        m_TextSymbol = New TextSymbol
        m_TextSymbol.YOffset = 4
        m_TextSymbol.XOffset = 2
        m_TextSymbol.Font = pTextFont
        m_TextSymbol.Angle = 0
        m_TextSymbol.Color = MakeColor(RGB(51, 51, 254))
        m_TextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
        Me.TextSymbol = m_TextSymbol
        ' Starts as DBNull rather than Nothing, matching what the setter stores for Nothing.
        _pReachSMDate = DBNull.Value

    End Sub
#End Region

#Region "Properties"
    Public Property ReachSMDate() As Object
        Get
            Return _pReachSMDate
        End Get
        Set(ByVal Value As Object)
            ' Nothing is turned into DBNull.Value, so the getter never returns Nothing.
            If Value Is Nothing Then
                _pReachSMDate = DBNull.Value
            Else
                _pReachSMDate = Value
            End If
        End Set
    End Property

    Public Property Route() As String
        Get
            Return m_Route
        End Get
        Set(ByVal Value As String)
            m_Route = Value
        End Set
    End Property

    Public Property TextSymbol() As ISimpleTextSymbol
        Get
            Return m_TextSymbol
        End Get
        Set(ByVal Value As ISimpleTextSymbol)
            m_TextSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' Although the property can be written, Draw overwrites it with the point's M on every call.
    ''' </summary>
    Public Property GetPointMeas() As Double
        Get
            Return m_pPtMeas
        End Get
        Set(ByVal Value As Double)
            m_pPtMeas = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the interface properties below hold no state of their own; each reads and writes
    ''' the inner EdgeFlagDisplay.
    ''' </summary>
    Public Property InvalidArea() As ESRI.ArcGIS.Geodatabase.IInvalidArea Implements ESRI.ArcGIS.Geodatabase.IFeatureDraw.InvalidArea
        Get
            Return m_FeatureDraw.InvalidArea
        End Get

        Set(ByVal Value As ESRI.ArcGIS.Geodatabase.IInvalidArea)
            m_FeatureDraw.InvalidArea = Value
        End Set

    End Property

    Public Property Percentage() As Double Implements ESRI.ArcGIS.NetworkAnalysis.IEdgeFlagDisplay.Percentage
        Get
            Return m_EdgeFlag.Percentage
        End Get
        Set(ByVal value As Double)
            m_EdgeFlag.Percentage = value
        End Set
    End Property

    Public Property ClientClassID() As Integer Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.ClientClassID
        Get
            Return m_FlagDisplay.ClientClassID
        End Get
        Set(ByVal value As Integer)
            m_FlagDisplay.ClientClassID = value
        End Set
    End Property

    Public Property ClientFID() As Integer Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.ClientFID
        Get
            Return m_FlagDisplay.ClientFID
        End Get
        Set(ByVal value As Integer)
            m_FlagDisplay.ClientFID = value
        End Set
    End Property

    Public Property FeatureClassID() As Integer Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.FeatureClassID
        Get
            Return m_FlagDisplay.FeatureClassID
        End Get
        Set(ByVal value As Integer)
            m_FlagDisplay.FeatureClassID = value
        End Set
    End Property

    Public Property FID() As Integer Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.FID
        Get
            Return m_FlagDisplay.FID
        End Get
        Set(ByVal value As Integer)
            m_FlagDisplay.FID = value
        End Set
    End Property

    ''' <summary>
    ''' Draw casts this value to IPoint and reads its M, so it needs to be a point geometry.
    ''' </summary>
    Public Property Geometry() As ESRI.ArcGIS.Geometry.IGeometry Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.Geometry
        Get
            Return m_FlagDisplay.Geometry
        End Get
        Set(ByVal value As ESRI.ArcGIS.Geometry.IGeometry)
            m_FlagDisplay.Geometry = value
        End Set
    End Property

    Public Property SubID() As Integer Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.SubID
        Get
            Return m_FlagDisplay.SubID
        End Get
        Set(ByVal value As Integer)
            m_FlagDisplay.SubID = value
        End Set
    End Property

    Public Property Symbol() As ESRI.ArcGIS.Display.ISymbol Implements ESRI.ArcGIS.NetworkAnalysis.IFlagDisplay.Symbol
        Get
            Return m_FlagDisplay.Symbol
        End Get
        Set(ByVal value As ESRI.ArcGIS.Display.ISymbol)
            m_FlagDisplay.Symbol = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' The symbol and Geometry arguments are ignored; the flag's own Symbol and Geometry are used
    ''' instead. The measure is recorded even when DrawHEMElements is False and nothing is drawn.
    ''' </summary>
    Public Sub Draw(ByVal drawPhase As ESRI.ArcGIS.esriSystem.esriDrawPhase, ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal symbol As ESRI.ArcGIS.Display.ISymbol, ByVal symbolInstalled As Boolean, ByVal Geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal drawStyle As ESRI.ArcGIS.Geodatabase.esriDrawStyle) Implements ESRI.ArcGIS.Geodatabase.IFeatureDraw.Draw

        Dim pPoint As IPoint

        pPoint = CType(m_FlagDisplay.Geometry, IPoint)

        GetPointMeas = pPoint.M

        If DrawHEMElements = True Then
            ' The marker is drawn before SetSymbol because SetSymbol replaces the display's active
            ' symbol, and DrawText uses that symbol for the label.
            m_FeatureDraw.Draw(drawPhase, Display, m_FlagDisplay.Symbol, symbolInstalled, m_FlagDisplay.Geometry, drawStyle)
            Display.SetSymbol(CType(m_TextSymbol, ISymbol))
            ' The label has five decimals; for example, M = 12.3 is drawn as "12.30000".
            Display.DrawText(m_FlagDisplay.Geometry, Format(pPoint.M, "0.00000"))
        End If


    End Sub

#End Region

End Class
