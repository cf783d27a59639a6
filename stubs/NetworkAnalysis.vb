' Stand-in for ArcObjects (ESRI.ArcGIS.NetworkAnalysis): declarations written from the calls in src/; not ESRI's library.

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

        Public Sub Draw(ByVal drawPhase As ESRI.ArcGIS.esriSystem.esriDrawPhase, ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal symbol As ESRI.ArcGIS.Display.ISymbol, ByVal symbolInstalled As Boolean, ByVal Geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal drawStyle As ESRI.ArcGIS.Geodatabase.esriDrawStyle) Implements ESRI.ArcGIS.Geodatabase.IFeatureDraw.Draw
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

        Public Function CreateEnumEIDInfo(ByVal enumNetEID As ESRI.ArcGIS.Geodatabase.IEnumNetEID) As IEnumEIDInfo Implements IEIDHelper.CreateEnumEIDInfo
            Return Nothing
        End Function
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

        Public Sub GetNearestEdge(ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByRef edgeEID As Integer, ByRef location As ESRI.ArcGIS.Geometry.IPoint, ByRef percent As Double) Implements IPointToEID.GetNearestEdge
            edgeEID = 0
            location = Nothing
            percent = 0
        End Sub
    End Class

    Public Class PointToEIDClass
        Inherits PointToEID
    End Class

End Namespace
