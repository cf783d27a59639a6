' Stand-in for ArcObjects (ESRI.ArcGIS.Catalog): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Catalog

    Public Delegate Sub IGxSelectionEvents_OnSelectionChangedEventHandler(ByVal Selection As IGxSelection, ByRef initiator As Object)

    Public Class GxFilterRoute
        Implements IGxObjectFilter
    End Class

    Public Class GxFilterRouteClass
        Inherits GxFilterRoute
    End Class

    Public Class GxSelection
        Implements IGxSelection, IGxSelectionEvents_Event

        Public Event OnSelectionChanged As IGxSelectionEvents_OnSelectionChangedEventHandler Implements IGxSelectionEvents_Event.OnSelectionChanged
    End Class

    Public Class GxSelectionClass
        Inherits GxSelection
    End Class

    Public Interface IEnumGxObject
        Function [Next]() As IGxObject
    End Interface

    Public Interface IGxDatabase
        ReadOnly Property Workspace As ESRI.ArcGIS.Geodatabase.IWorkspace
    End Interface

    Public Interface IGxDataset
        ReadOnly Property Dataset As ESRI.ArcGIS.Geodatabase.IDataset
    End Interface

    Public Interface IGxObject
    End Interface

    Public Interface IGxObjectFilter
    End Interface

    Public Interface IGxSelection
    End Interface

    Public Interface IGxSelectionEvents_Event
        Event OnSelectionChanged As IGxSelectionEvents_OnSelectionChangedEventHandler
    End Interface

End Namespace
