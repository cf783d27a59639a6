' Stand-in for ArcObjects (ESRI.ArcGIS.ArcMapUI): declarations written from the calls in src/; not ESRI's library.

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

End Namespace
