' Stand-in for ArcObjects (ESRI.ArcGIS.Carto): declarations written from the calls in src/, and the map, layers and tables of the ArcMap stand-in; not ESRI's library.

Namespace ESRI.ArcGIS.Carto

    ''' <summary>
    ''' Only New and Add of the five ArcObjects combination methods are declared, with the same
    ''' values as there.
    ''' </summary>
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

        ''' <summary>The member elements.</summary>
        Public ReadOnly Property Elements As List(Of IElement)
            Get
                Return _elements
            End Get
        End Property

        ''' <summary>The extent of the members (empty without any); a geometry set is not kept.</summary>
        Public Property Geometry As ESRI.ArcGIS.Geometry.IGeometry Implements IElement.Geometry
            Get
                Dim env As New ESRI.ArcGIS.Geometry.Envelope()
                For Each el In _elements
                    If el.Geometry IsNot Nothing Then env.Union(el.Geometry.Envelope)
                Next
                Return env
            End Get
            Set(value As ESRI.ArcGIS.Geometry.IGeometry)
            End Set
        End Property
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

    ''' <summary>The focus map of a document: layers (index 0 on top), standalone tables, graphics elements, the feature
    ''' selection and the screen display its panel draws on. RefreshRequested asks the panel to repaint.</summary>
    Public Class Map
        Implements IMap, IActiveView, IGraphicsContainer, IStandaloneTableCollection, ISelectionEvents

        Private ReadOnly _layers As New List(Of ILayer)
        Private ReadOnly _tables As New List(Of IStandaloneTable)
        Private ReadOnly _elements As New List(Of IElement)
        Private _elementPos As Integer
        Private ReadOnly _display As New ESRI.ArcGIS.Display.ScreenDisplay

        Public Event RefreshRequested()
        Public Event ContentsChanged()
        Public Event SelectionChangedEvent()

        Public Property Name As String = "Layers"

        Public ReadOnly Property LayerList As List(Of ILayer)
            Get
                Return _layers
            End Get
        End Property

        Public ReadOnly Property TableList As List(Of IStandaloneTable)
            Get
                Return _tables
            End Get
        End Property

        Public ReadOnly Property Elements As List(Of IElement)
            Get
                Return _elements
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay As ESRI.ArcGIS.Display.ScreenDisplay
            Get
                Return _display
            End Get
        End Property

        Public Sub AddLayer(ByVal layer As ILayer)
            ' Appends, so a new layer lands at the bottom of the list, while ArcObjects' AddLayer
            ' puts a new layer at the top.
            _layers.Add(layer)
            If TypeOf layer Is FeatureLayer Then DirectCast(layer, FeatureLayer).Map = Me
            RaiseEvent ContentsChanged()
        End Sub

        Public Sub AddTable(ByVal table As IStandaloneTable)
            _tables.Add(table)
            RaiseEvent ContentsChanged()
        End Sub

        ' IMap
        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return _layers.Count
            End Get
        End Property

        ''' <summary>The layers carrying the interface whose IID (or name) the UID holds; all layers without a UID.</summary>
        Public Function Layers(Optional uid As ESRI.ArcGIS.esriSystem.IUID = Nothing, Optional recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            ' The recursive argument is ignored, so layers inside group layers are never returned,
            ' while ArcObjects enters group layers when it is True.
            Dim all As New List(Of ILayer)
            For Each l In _layers
                all.Add(l)
            Next
            If uid Is Nothing OrElse uid.Value Is Nothing Then Return New EnumLayer(all)
            Dim t As Type = StandIn.Hosts.ComRegistry.Resolve(uid.Value)
            If t Is Nothing Then Return New EnumLayer(New List(Of ILayer))
            Return New EnumLayer(all.Where(Function(l) t.IsInstanceOfType(l)).ToList())
        End Function

        Public ReadOnly Property MapUnits As ESRI.ArcGIS.esriSystem.esriUnits Implements IMap.MapUnits
            Get
                Dim sr = SpatialReference
                If TypeOf sr Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Then Return ESRI.ArcGIS.esriSystem.esriUnits.esriDecimalDegrees
                If sr Is Nothing Then
                    Dim e = FullExtent()
                    If e IsNot Nothing AndAlso e.XMin >= -180 AndAlso e.XMax <= 180 AndAlso e.YMin >= -90 AndAlso e.YMax <= 90 Then Return ESRI.ArcGIS.esriSystem.esriUnits.esriDecimalDegrees
                End If
                ' A projected coordinate system also ends here as unknown units, while ArcObjects
                ' reports the projection's linear unit, such as meters.
                Return ESRI.ArcGIS.esriSystem.esriUnits.esriUnknownUnits
            End Get
        End Property

        ''' <summary>The spatial reference of the first feature layer's class.</summary>
        Public ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference Implements IMap.SpatialReference
            Get
                For Each l In _layers.OfType(Of IFeatureLayer)()
                    Dim gds = TryCast(l.FeatureClass, ESRI.ArcGIS.Geodatabase.IGeoDataset)
                    If gds IsNot Nothing Then Return gds.SpatialReference
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The selected features of all layers (ISelection, IEnumFeature, IEnumFeatureSetup).</summary>
        Public ReadOnly Property FeatureSelection As ISelection Implements IMap.FeatureSelection
            Get
                Dim feats As New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
                For Each fl In _layers.OfType(Of FeatureLayer)()
                    feats.AddRange(fl.SelectedFeatures())
                Next
                Return New MapSelection(feats)
            End Get
        End Property

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each fl In _layers.OfType(Of FeatureLayer)()
                fl.Clear()
            Next
        End Sub

        ''' <summary>Selects, in every selectable feature layer, the features the shape intersects (a point is widened by
        ''' the search tolerance); justOne keeps the first only. The selection is replaced.</summary>
        Public Sub SelectByShape(Shape As ESRI.ArcGIS.Geometry.IGeometry, env As Object, justOne As Boolean) Implements IMap.SelectByShape
            ' The env argument is ignored, so the combination method of a selection environment
            ' has no effect and the selection is always replaced.
            If Shape Is Nothing Then Return
            Dim searchShape As ESRI.ArcGIS.Geometry.IGeometry = Shape
            If TypeOf Shape Is ESRI.ArcGIS.Geometry.IPoint Then
                Dim p = DirectCast(Shape, ESRI.ArcGIS.Geometry.IPoint)
                Dim tol As Double = SearchTolerance()
                searchShape = New ESRI.ArcGIS.Geometry.Envelope With {.XMin = p.X - tol, .XMax = p.X + tol, .YMin = p.Y - tol, .YMax = p.Y + tol}
            End If
            Dim found As Boolean = False
            For Each fl In _layers.OfType(Of FeatureLayer)()
                fl.Clear()
                If Not fl.Selectable OrElse fl.FeatureClass Is Nothing OrElse (justOne AndAlso found) Then Continue For
                Dim filter As New ESRI.ArcGIS.Geodatabase.SpatialFilter With {.Geometry = searchShape, .GeometryField = fl.FeatureClass.ShapeFieldName,
                    .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects}
                fl.SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, justOne)
                If fl.SelectedIds().Count > 0 Then found = True
            Next
            SelectionChanged()
        End Sub

        ''' <summary>SearchTolerancePixels (3) in map units.</summary>
        Public Function SearchTolerance() As Double
            Return 3 * _display.Transformation.Resolution
        End Function

        ''' <summary>The union of the layers' feature extents; Nothing when no layer has a feature.</summary>
        Public Function FullExtent() As ESRI.ArcGIS.Geometry.IEnvelope
            Dim e As New NetTopologySuite.Geometries.Envelope()
            For Each fl In _layers.OfType(Of IFeatureLayer)()
                If fl.FeatureClass Is Nothing Then Continue For
                Try
                    Dim cur = fl.FeatureClass.Search(Nothing, False)
                    Dim f = cur.NextFeature()
                    Do While f IsNot Nothing
                        Dim g = StandIn.Hosts.Painter.Nts(f.Shape)
                        If g IsNot Nothing AndAlso Not g.IsEmpty Then e.ExpandToInclude(g.EnvelopeInternal)
                        f = cur.NextFeature()
                    Loop
                Catch
                End Try
            Next
            If e.IsNull Then Return Nothing
            Return New ESRI.ArcGIS.Geometry.Envelope With {.XMin = e.MinX, .YMin = e.MinY, .XMax = e.MaxX, .YMax = e.MaxY}
        End Function

        ''' <summary>Shows the full extent of the layers, with a small margin.</summary>
        Public Sub ZoomToFullExtent()
            Dim e = FullExtent()
            If e Is Nothing Then Return
            Dim dx As Double = Math.Max(e.XMax - e.XMin, 0.001) * 0.05, dy As Double = Math.Max(e.YMax - e.YMin, 0.001) * 0.05
            _display.Transformation.SetExtent(e.XMin - dx, e.YMin - dy, e.XMax + dx, e.YMax + dy)
            Refresh()
        End Sub

        ' IActiveView
        Public Property Extent As ESRI.ArcGIS.Geometry.IEnvelope Implements IActiveView.Extent
            Get
                Return _display.Transformation.VisibleBounds
            End Get
            Set(value As ESRI.ArcGIS.Geometry.IEnvelope)
                If value Is Nothing Then Return
                _display.Transformation.SetExtent(value.XMin, value.YMin, value.XMax, value.YMax)
                ' Repaints at once, while ArcObjects sets the extent without redrawing and leaves
                ' the caller to call Refresh.
                Refresh()
            End Set
        End Property

        Private ReadOnly Property IActiveView_ScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return _display
            End Get
        End Property

        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As ESRI.ArcGIS.Geometry.IEnvelope) Implements IActiveView.PartialRefresh
            ' Ignores the phase, data and envelope and asks for a full repaint, while ArcObjects
            ' redraws only the given phase inside the given envelope.
            RaiseEvent RefreshRequested()
        End Sub

        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent RefreshRequested()
        End Sub

        ' IGraphicsContainer
        Public Sub AddElement(Element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            If Element IsNot Nothing AndAlso Not _elements.Contains(Element) Then _elements.Add(Element)
        End Sub

        Public Sub DeleteElement(Element As IElement) Implements IGraphicsContainer.DeleteElement
            Dim i As Integer = _elements.IndexOf(Element)
            If i < 0 Then Return
            _elements.RemoveAt(i)
            If i < _elementPos Then _elementPos -= 1
        End Sub

        Public Sub UpdateElement(Element As IElement) Implements IGraphicsContainer.UpdateElement
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If _elementPos >= _elements.Count Then Return Nothing
            _elementPos += 1
            Return _elements(_elementPos - 1)
        End Function

        Public Sub Reset() Implements IGraphicsContainer.Reset
            _elementPos = 0
        End Sub

        ' IStandaloneTableCollection
        Public ReadOnly Property StandaloneTableCount As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return _tables.Count
            End Get
        End Property

        Public ReadOnly Property StandaloneTable(Index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Return _tables(Index)
            End Get
        End Property

        ' ISelectionEvents: telling the map its selection changed repaints it and tells the host.
        Public Sub SelectionChanged() Implements ISelectionEvents.SelectionChanged
            RaiseEvent SelectionChangedEvent()
            RaiseEvent RefreshRequested()
        End Sub

        Friend Sub OnLayerSelectionChanged()
            SelectionChanged()
        End Sub
    End Class

    ''' <summary>A snapshot list of layers.</summary>
    Public Class EnumLayer
        Implements IEnumLayer

        Private ReadOnly _items As List(Of ILayer)
        Private _pos As Integer

        Public Sub New(ByVal items As List(Of ILayer))
            _items = items
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If _pos >= _items.Count Then Return Nothing
            _pos += 1
            Return _items(_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumLayer.Reset
            _pos = 0
        End Sub
    End Class

    ''' <summary>The map's selected features, as a feature enumeration.</summary>
    Public Class MapSelection
        Implements ISelection, ESRI.ArcGIS.Geodatabase.IEnumFeature, ESRI.ArcGIS.Geodatabase.IEnumFeatureSetup

        Private ReadOnly _items As List(Of ESRI.ArcGIS.Geodatabase.IFeature)
        Private _pos As Integer

        Public Sub New(ByVal items As List(Of ESRI.ArcGIS.Geodatabase.IFeature))
            _items = items
        End Sub

        ''' <summary>
        ''' Kept but never read: features come back as stored whatever its value, while ArcObjects
        ''' loads only some fields unless it is True.
        ''' </summary>
        Public Property AllFields As Boolean Implements ESRI.ArcGIS.Geodatabase.IEnumFeatureSetup.AllFields

        Public Function [Next]() As ESRI.ArcGIS.Geodatabase.IFeature Implements ESRI.ArcGIS.Geodatabase.IEnumFeature.Next
            If _pos >= _items.Count Then Return Nothing
            _pos += 1
            Return _items(_pos - 1)
        End Function

        Public Sub Reset() Implements ESRI.ArcGIS.Geodatabase.IEnumFeature.Reset
            _pos = 0
        End Sub
    End Class

    ''' <summary>A layer of a feature class, with its selection (the geodatabase's SelectionSet of the class).</summary>
    Public Class FeatureLayer
        Implements IGeoFeatureLayer, IFeatureLayer2, IFeatureSelection, ITableSelection, ILayerFields

        Private _class As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Private _selection As ESRI.ArcGIS.Geodatabase.SelectionSet
        Private _name As String

        Public Property Map As Map
        Public Property Visible As Boolean = True
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable

        Public Property FeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return _class
            End Get
            Set(value As ESRI.ArcGIS.Geodatabase.IFeatureClass)
                _class = value
                _selection = If(value Is Nothing, Nothing, New ESRI.ArcGIS.Geodatabase.SelectionSet(CType(value, ESRI.ArcGIS.Geodatabase.ITable)))
            End Set
        End Property

        ''' <summary>The layer name: as set, else the feature class's alias, else its dataset name.</summary>
        Public Property Name As String Implements ILayer.Name
            Get
                If Not String.IsNullOrEmpty(_name) Then Return _name
                If _class Is Nothing Then Return ""
                If Not String.IsNullOrEmpty(_class.AliasName) Then Return _class.AliasName
                Return CType(_class, ESRI.ArcGIS.Geodatabase.IDataset).Name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public ReadOnly Property Valid As Boolean Implements ILayer.Valid
            Get
                Return _class IsNot Nothing
            End Get
        End Property

        ''' <summary>The first text field, else the OID field.</summary>
        Public ReadOnly Property DisplayField As String Implements IFeatureLayer.DisplayField
            Get
                If _class Is Nothing Then Return ""
                Dim fs = _class.Fields
                For i As Integer = 0 To fs.FieldCount - 1
                    If fs.Field(i).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then Return fs.Field(i).Name
                Next
                Return _class.OIDFieldName
            End Get
        End Property

        ''' <summary>The OIDs of the selected features.</summary>
        Public Function SelectedIds() As IList(Of Integer)
            If _selection Is Nothing Then Return New List(Of Integer)
            Return _selection.IDs
        End Function

        Public Function SelectedFeatures() As List(Of ESRI.ArcGIS.Geodatabase.IFeature)
            Dim result As New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
            For Each id In SelectedIds()
                Try
                    Dim f = _class.GetFeature(id)
                    If f IsNot Nothing Then result.Add(f)
                Catch
                    _selection.Remove(id)
                End Try
            Next
            Return result
        End Function

        ' IFeatureSelection / ITableSelection
        Public ReadOnly Property SelectionSet As ESRI.ArcGIS.Geodatabase.ISelectionSet Implements IFeatureSelection.SelectionSet, ITableSelection.SelectionSet
            Get
                Return _selection
            End Get
        End Property

        Public Sub Add(Feature As ESRI.ArcGIS.Geodatabase.IFeature) Implements IFeatureSelection.Add
            If Feature IsNot Nothing AndAlso _selection IsNot Nothing Then _selection.Add(Feature.OID)
        End Sub

        Public Sub AddRow(Row As ESRI.ArcGIS.Geodatabase.IRow) Implements ITableSelection.AddRow
            If Row IsNot Nothing AndAlso _selection IsNot Nothing Then _selection.Add(Row.OID)
        End Sub

        Public Sub Clear() Implements IFeatureSelection.Clear, ITableSelection.Clear
            If _selection IsNot Nothing Then _selection.Clear()
        End Sub

        ''' <summary>Selects the features the filter finds (only the first with justOne): a new selection or added to it.</summary>
        Public Sub SelectFeatures(Filter As ESRI.ArcGIS.Geodatabase.IQueryFilter, Method As esriSelectionResultEnum, justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            If _class Is Nothing Then Return
            If Method = esriSelectionResultEnum.esriSelectionResultNew Then _selection.Clear()
            Dim cur = _class.Search(Filter, False)
            Dim f = cur.NextFeature()
            Do While f IsNot Nothing
                _selection.Add(f.OID)
                If justOne Then Exit Do
                f = cur.NextFeature()
            Loop
        End Sub

        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged, ITableSelection.SelectionChanged
            If Map IsNot Nothing Then Map.OnLayerSelectionChanged()
        End Sub

        ' ILayerFields
        Public Function FindField(FieldName As String) As Integer Implements ILayerFields.FindField
            If _class Is Nothing Then Return -1
            Return _class.FindField(FieldName)
        End Function
    End Class

    ''' <summary>A table in the map's table list, with its selection.</summary>
    Public Class StandaloneTable
        Implements IStandaloneTable, ITableSelection

        Private _table As ESRI.ArcGIS.Geodatabase.ITable
        Private _selection As ESRI.ArcGIS.Geodatabase.SelectionSet
        Private _name As String

        Public Property Table As ESRI.ArcGIS.Geodatabase.ITable Implements IStandaloneTable.Table
            Get
                Return _table
            End Get
            Set(value As ESRI.ArcGIS.Geodatabase.ITable)
                _table = value
                _selection = If(value Is Nothing, Nothing, New ESRI.ArcGIS.Geodatabase.SelectionSet(value))
            End Set
        End Property

        Public Property Name As String Implements IStandaloneTable.Name
            Get
                If Not String.IsNullOrEmpty(_name) Then Return _name
                Dim ds = TryCast(_table, ESRI.ArcGIS.Geodatabase.IDataset)
                Return If(ds IsNot Nothing, ds.Name, "")
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public ReadOnly Property SelectionSet As ESRI.ArcGIS.Geodatabase.ISelectionSet Implements ITableSelection.SelectionSet
            Get
                Return _selection
            End Get
        End Property

        Public Sub AddRow(Row As ESRI.ArcGIS.Geodatabase.IRow) Implements ITableSelection.AddRow
            If Row IsNot Nothing AndAlso _selection IsNot Nothing Then _selection.Add(Row.OID)
        End Sub

        Public Sub Clear() Implements ITableSelection.Clear
            If _selection IsNot Nothing Then _selection.Clear()
        End Sub

        ''' <summary>
        ''' Does nothing, so a table's selection change neither repaints the map nor reaches the
        ''' host, unlike FeatureLayer's, and unlike ArcObjects, which fires a selection event.
        ''' </summary>
        Public Sub SelectionChanged() Implements ITableSelection.SelectionChanged
        End Sub
    End Class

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
