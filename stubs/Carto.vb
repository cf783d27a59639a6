' Stand-in for ArcObjects (ESRI.ArcGIS.Carto): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Carto

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
        esriSelectionResultAdd = 1
    End Enum

    ' Combined with Or by src/ (frmSyncEvents.vb), so the phases are single bits.
    <Flags>
    Public Enum esriViewDrawPhase
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
    End Enum

    Public Class GroupElement
        Implements IElement, IElementProperties, IGroupElement

        Private ReadOnly _elements As New List(Of IElement)

        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
        Public Property CustomProperty As Object Implements IElementProperties.CustomProperty

        Public Sub AddElement(Element As IElement) Implements IGroupElement.AddElement
            _elements.Add(Element)
        End Sub
    End Class

    Public Class GroupElementClass
        Inherits GroupElement
    End Class

    Public Interface IActiveView
        Property Extent As ESRI.ArcGIS.Geometry.IEnvelope
        ReadOnly Property ScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As ESRI.ArcGIS.Geometry.IEnvelope)
        Sub Refresh()
    End Interface

    Public Interface IElement
        Property Geometry As ESRI.ArcGIS.Geometry.IGeometry
    End Interface

    Public Interface IElementProperties
        Property Name As String
        Property CustomProperty As Object
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    <System.Runtime.InteropServices.Guid("40A9E885-5533-11d0-98BE-00805F7CED21")>
    Public Interface IFeatureLayer
        Inherits ILayer
        ReadOnly Property DisplayField As String
        ReadOnly Property FeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Property Selectable As Boolean
    End Interface

    Public Interface IFeatureLayer2
        Inherits IFeatureLayer
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ESRI.ArcGIS.Geodatabase.ISelectionSet
        Sub Add(Feature As ESRI.ArcGIS.Geodatabase.IFeature)
        Sub Clear()
        Sub SelectFeatures(Filter As ESRI.ArcGIS.Geodatabase.IQueryFilter, Method As esriSelectionResultEnum, justOne As Boolean)
        Sub SelectionChanged()
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As ESRI.ArcGIS.Display.IFillSymbol
    End Interface

    <System.Runtime.InteropServices.Guid("E156D7E5-22AF-11D3-9F99-00C04F6BC78E")>
    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(Element As IElement, zorder As Integer)
        Sub DeleteElement(Element As IElement)
        Sub UpdateElement(Element As IElement)
        Function [Next]() As IElement
        Sub Reset()
    End Interface

    Public Interface IGroupElement
        Sub AddElement(Element As IElement)
    End Interface

    Public Interface IGroupLayer
        Inherits ILayer
    End Interface

    Public Interface ILayer
        ReadOnly Property Name As String
        ReadOnly Property Valid As Boolean
    End Interface

    Public Interface ILayerFields
        Function FindField(FieldName As String) As Integer
    End Interface

    Public Interface ILineElement
        Property Symbol As ESRI.ArcGIS.Display.ILineSymbol
    End Interface

    Public Interface IMap
        ReadOnly Property FeatureSelection As ISelection
        ReadOnly Property LayerCount As Integer
        ' The UID holds the IID of a layer interface (IGeoFeatureLayer, IFeatureLayer, ...) or is Nothing.
        Function Layers(Optional uid As ESRI.ArcGIS.esriSystem.IUID = Nothing, Optional recursive As Boolean = False) As IEnumLayer
        ReadOnly Property MapUnits As ESRI.ArcGIS.esriSystem.esriUnits
        ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Sub ClearSelection()
        Sub SelectByShape(Shape As ESRI.ArcGIS.Geometry.IGeometry, env As Object, justOne As Boolean)
    End Interface

    Public Interface IMarkerElement
        Property Symbol As ESRI.ArcGIS.Display.IMarkerSymbol
    End Interface

    Public Interface ISelection
    End Interface

    Public Interface ISelectionEvents
        Sub SelectionChanged()
    End Interface

    Public Interface IStandaloneTable
        ReadOnly Property Name As String
        ReadOnly Property Table As ESRI.ArcGIS.Geodatabase.ITable
    End Interface

    Public Interface IStandaloneTableCollection
        ReadOnly Property StandaloneTableCount As Integer
        ReadOnly Property StandaloneTable(Index As Integer) As IStandaloneTable
    End Interface

    Public Interface ITableSelection
        ReadOnly Property SelectionSet As ESRI.ArcGIS.Geodatabase.ISelectionSet
        Sub AddRow(Row As ESRI.ArcGIS.Geodatabase.IRow)
        Sub Clear()
        Sub SelectionChanged()
    End Interface

    Public Class LineElement
        Implements IElement, IElementProperties, ILineElement

        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
        Public Property CustomProperty As Object Implements IElementProperties.CustomProperty
        Public Property Symbol As ESRI.ArcGIS.Display.ILineSymbol Implements ILineElement.Symbol
    End Class

    Public Class LineElementClass
        Inherits LineElement
    End Class

    Public Class MarkerElement
        Implements IElement, IElementProperties, IMarkerElement

        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
        Public Property CustomProperty As Object Implements IElementProperties.CustomProperty
        Public Property Symbol As ESRI.ArcGIS.Display.IMarkerSymbol Implements IMarkerElement.Symbol
    End Class

    Public Class MarkerElementClass
        Inherits MarkerElement
    End Class

    Public Class PolygonElement
        Implements IElement, IElementProperties, IFillShapeElement

        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
        Public Property CustomProperty As Object Implements IElementProperties.CustomProperty
        Public Property Symbol As ESRI.ArcGIS.Display.IFillSymbol Implements IFillShapeElement.Symbol
    End Class

    Public Class PolygonElementClass
        Inherits PolygonElement
    End Class

End Namespace
