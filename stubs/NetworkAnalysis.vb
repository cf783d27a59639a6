' Stand-in for ArcObjects (ESRI.ArcGIS.NetworkAnalysis): edge flags, EID helper and point-to-EID over the stand-in's geometric network (stubs/Network); not ESRI's library.

Namespace ESRI.ArcGIS.NetworkAnalysis

    Public Class EdgeFlagDisplay
        Implements IEdgeFlagDisplay, IFlagDisplay, ESRI.ArcGIS.Geodatabase.IFeatureDraw

        Public Property Percentage As Double Implements IEdgeFlagDisplay.Percentage
        Public Property ClientClassID As Integer Implements IFlagDisplay.ClientClassID
        Public Property ClientFID As Integer Implements IFlagDisplay.ClientFID
        Public Property FeatureClassID As Integer Implements IFlagDisplay.FeatureClassID
        Public Property FID As Integer Implements IFlagDisplay.FID
        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IFlagDisplay.Geometry
        Public Property SubID As Integer Implements IFlagDisplay.SubID
        Public Property Symbol As ESRI.ArcGIS.Display.ISymbol Implements IFlagDisplay.Symbol
        Public Property InvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea Implements ESRI.ArcGIS.Geodatabase.IFeatureDraw.InvalidArea

        ''' <summary>Draws the flag's point (or the geometry given) with the symbol given (or the flag's own), unless the
        ''' caller has installed a symbol already.</summary>
        Public Sub Draw(ByVal drawPhase As ESRI.ArcGIS.esriSystem.esriDrawPhase, ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal symbol As ESRI.ArcGIS.Display.ISymbol, ByVal symbolInstalled As Boolean, ByVal Geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal drawStyle As ESRI.ArcGIS.Geodatabase.esriDrawStyle) Implements ESRI.ArcGIS.Geodatabase.IFeatureDraw.Draw
            Dim g = If(Geometry, Me.Geometry)
            If Display Is Nothing OrElse g Is Nothing Then Return
            Dim sym = If(symbol, Me.Symbol)
            If Not symbolInstalled AndAlso sym IsNot Nothing Then Display.SetSymbol(sym)
            Display.DrawPoint(g)
        End Sub
    End Class

    Public Class EdgeFlagDisplayClass
        Inherits EdgeFlagDisplay
    End Class

    Public Class EIDHelper
        Implements IEIDHelper

        Public Property GeometricNetwork As ESRI.ArcGIS.Geodatabase.IGeometricNetwork Implements IEIDHelper.GeometricNetwork
        Public Property ReturnFeatures As Boolean Implements IEIDHelper.ReturnFeatures
        Public Property ReturnGeometries As Boolean Implements IEIDHelper.ReturnGeometries

        ''' <summary>The features (ReturnFeatures) and geometries (ReturnGeometries) of the EIDs, in their order; the
        ''' element type is the builder's (edges when the enumeration is no EnumNetEIDArray).</summary>
        Public Function CreateEnumEIDInfo(ByVal enumNetEID As ESRI.ArcGIS.Geodatabase.IEnumNetEID) As IEnumEIDInfo Implements IEIDHelper.CreateEnumEIDInfo
            If GeometricNetwork Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The EID helper has no geometric network.")
            Dim type = ESRI.ArcGIS.Geodatabase.esriElementType.esriETEdge
            If TypeOf enumNetEID Is ESRI.ArcGIS.Geodatabase.IEnumNetEIDBuilder Then type = CType(enumNetEID, ESRI.ArcGIS.Geodatabase.IEnumNetEIDBuilder).ElementType
            Dim elements = CType(GeometricNetwork.Network, ESRI.ArcGIS.Geodatabase.INetElements)
            Dim classes = CType(GeometricNetwork, ESRI.ArcGIS.Geodatabase.IFeatureClassContainer)
            Dim infos As New List(Of IEIDInfo)
            enumNetEID.Reset()
            Dim eid As Integer = enumNetEID.Next()
            Do While eid <> 0
                Dim classId, oid, subId As Integer
                elements.QueryIDs(eid, type, classId, oid, subId)
                Dim f As ESRI.ArcGIS.Geodatabase.IFeature = If(oid > 0, classes.ClassByID(classId).GetFeature(oid), Nothing)
                Dim info As New EIDInfo With {.EID = eid}
                If ReturnFeatures Then info.Feature = f
                If ReturnGeometries Then
                    If type = ESRI.ArcGIS.Geodatabase.esriElementType.esriETEdge Then
                        info.Geometry = GeometricNetwork.GeometryForEdgeEID(eid)
                    ElseIf f IsNot Nothing Then
                        info.Geometry = f.ShapeCopy
                    End If
                End If
                infos.Add(info)
                eid = enumNetEID.Next()
            Loop
            Return New EnumEIDInfo(infos)
        End Function
    End Class

    Friend Class EIDInfo
        Implements IEIDInfo
        Public Property EID As Integer
        Public Property Feature As ESRI.ArcGIS.Geodatabase.IFeature Implements IEIDInfo.Feature
        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry
    End Class

    Friend Class EnumEIDInfo
        Implements IEnumEIDInfo
        Private ReadOnly _items As List(Of IEIDInfo)
        Private _position As Integer

        Friend Sub New(ByVal items As List(Of IEIDInfo))
            _items = items
        End Sub

        Public Function [Next]() As IEIDInfo Implements IEnumEIDInfo.Next
            If _position >= _items.Count Then Return Nothing
            _position += 1
            Return _items(_position - 1)
        End Function

        Public Sub Reset() Implements IEnumEIDInfo.Reset
            _position = 0
        End Sub
    End Class

    Public Class EIDHelperClass
        Inherits EIDHelper
    End Class

    Public Interface IEdgeFlagDisplay
        Inherits IFlagDisplay
        Property Percentage As Double
    End Interface

    Public Interface IEIDHelper
        Property GeometricNetwork As ESRI.ArcGIS.Geodatabase.IGeometricNetwork
        Property ReturnFeatures As Boolean
        Property ReturnGeometries As Boolean
        Function CreateEnumEIDInfo(ByVal enumNetEID As ESRI.ArcGIS.Geodatabase.IEnumNetEID) As IEnumEIDInfo
    End Interface

    ''' <summary>
    ''' Unlike ArcObjects, whose IEIDInfo also exposes EID and Geometry, this interface offers only
    ''' Feature. The EID and geometry that CreateEnumEIDInfo fills in sit on the Friend EIDInfo
    ''' class, so callers outside this assembly cannot read them.
    ''' </summary>
    Public Interface IEIDInfo
        ReadOnly Property Feature As ESRI.ArcGIS.Geodatabase.IFeature
    End Interface

    Public Interface IEnumEIDInfo
        Function [Next]() As IEIDInfo
        Sub Reset()
    End Interface

    Public Interface IFlagDisplay
        Property ClientClassID As Integer
        Property ClientFID As Integer
        Property FeatureClassID As Integer
        Property FID As Integer
        Property Geometry As ESRI.ArcGIS.Geometry.IGeometry
        Property SubID As Integer
        Property Symbol As ESRI.ArcGIS.Display.ISymbol
    End Interface

    Public Interface IPointToEID
        Property GeometricNetwork As ESRI.ArcGIS.Geodatabase.IGeometricNetwork
        Property SourceMap As ESRI.ArcGIS.Carto.IMap
        Property SnapTolerance As Double
        Sub GetNearestEdge(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByRef edgeEID As Integer, ByRef location As ESRI.ArcGIS.Geometry.IPoint, ByRef percent As Double)
    End Interface

    Public Class PointToEID
        Implements IPointToEID

        Public Property GeometricNetwork As ESRI.ArcGIS.Geodatabase.IGeometricNetwork Implements IPointToEID.GeometricNetwork
        Public Property SourceMap As ESRI.ArcGIS.Carto.IMap Implements IPointToEID.SourceMap
        Public Property SnapTolerance As Double Implements IPointToEID.SnapTolerance

        ''' <summary>The edge nearest the point within SnapTolerance (map units): its EID, the nearest point on it (M
        ''' interpolated) and how far along it that point lies (0..1). EID 0, no location, when no edge is near.</summary>
        Public Sub GetNearestEdge(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByRef edgeEID As Integer, ByRef location As ESRI.ArcGIS.Geometry.IPoint, ByRef percent As Double) Implements IPointToEID.GetNearestEdge
            edgeEID = 0
            location = Nothing
            percent = 0
            Dim net = TryCast(GeometricNetwork, ESRI.ArcGIS.Geodatabase.GeometricNetwork)
            If net Is Nothing OrElse point Is Nothing OrElse point.IsEmpty Then Return
            Dim tolerance As Double = Math.Max(SnapTolerance, ESRI.ArcGIS.Geodatabase.GeometricNetwork.Tolerance)
            Dim best As Double = Double.MaxValue
            For eid As Integer = 1 To net.EdgeCount
                Dim curve = CType(net.Edge(eid).Shape, ESRI.ArcGIS.Geometry.ICurve)
                Dim p As New ESRI.ArcGIS.Geometry.Point
                Dim along, off As Double
                Dim right As Boolean
                curve.QueryPointAndDistance(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, point, True, p, along, off, right)
                If off <= tolerance AndAlso off < best Then
                    best = off
                    edgeEID = eid
                    location = p
                    percent = along
                End If
            Next
        End Sub
    End Class

    Public Class PointToEIDClass
        Inherits PointToEID
    End Class

End Namespace
