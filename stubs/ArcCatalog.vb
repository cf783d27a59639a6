' Stand-in for ArcObjects (ESRI.ArcGIS.ArcCatalog): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.ArcCatalog

    Public Interface Application
        Inherits ESRI.ArcGIS.Framework.IApplication
    End Interface

End Namespace
