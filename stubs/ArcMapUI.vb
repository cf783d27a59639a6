' Stand-in for ArcObjects (ESRI.ArcGIS.ArcMapUI): declarations written from the calls in src/, and the document of the ArcMap stand-in; not ESRI's library.

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property ActiveView As ESRI.ArcGIS.Carto.IActiveView
        ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap
        ReadOnly Property SearchTolerance As Double
        ReadOnly Property SearchTolerancePixels As Integer
        ReadOnly Property SelectedItem As Object
        ReadOnly Property SelectedLayer As ESRI.ArcGIS.Carto.ILayer
        Sub UpdateContents()
    End Interface

    ''' <summary>The ArcMap document: its command bars and one map (the focus map, also the active view); the item
    ''' selected in the table of contents (a layer, a standalone table or the map).</summary>
    Public Class MxDocument
        Implements ESRI.ArcGIS.Framework.IDocument, IMxDocument

        Private ReadOnly _bars As ESRI.ArcGIS.Framework.ICommandBars
        Private ReadOnly _map As ESRI.ArcGIS.Carto.Map

        ''' <summary>Raised by UpdateContents: the table of contents should be shown again.</summary>
        Public Event ContentsChanged()

        Public Sub New(ByVal commandBars As ESRI.ArcGIS.Framework.ICommandBars, ByVal map As ESRI.ArcGIS.Carto.Map)
            _bars = commandBars
            _map = map
        End Sub

        Public ReadOnly Property CommandBars As ESRI.ArcGIS.Framework.ICommandBars Implements ESRI.ArcGIS.Framework.IDocument.CommandBars
            Get
                Return _bars
            End Get
        End Property

        Public ReadOnly Property Map As ESRI.ArcGIS.Carto.Map
            Get
                Return _map
            End Get
        End Property

        Public ReadOnly Property ActiveView As ESRI.ArcGIS.Carto.IActiveView Implements IMxDocument.ActiveView
            Get
                Return _map
            End Get
        End Property

        Public ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap Implements IMxDocument.FocusMap
            Get
                Return _map
            End Get
        End Property

        ''' <summary>SearchTolerancePixels in map units at the current scale.</summary>
        Public ReadOnly Property SearchTolerance As Double Implements IMxDocument.SearchTolerance
            Get
                Return _map.SearchTolerance()
            End Get
        End Property

        Public ReadOnly Property SearchTolerancePixels As Integer Implements IMxDocument.SearchTolerancePixels
            Get
                Return 3
            End Get
        End Property

        Public Property SelectedItem As Object Implements IMxDocument.SelectedItem

        Public ReadOnly Property SelectedLayer As ESRI.ArcGIS.Carto.ILayer Implements IMxDocument.SelectedLayer
            Get
                Return TryCast(SelectedItem, ESRI.ArcGIS.Carto.ILayer)
            End Get
        End Property

        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
            RaiseEvent ContentsChanged()
        End Sub
    End Class

End Namespace
