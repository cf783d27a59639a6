' Stand-in for ArcObjects (ESRI.ArcGIS.CatalogUI): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.CatalogUI

    Public Class GxDialog
        Implements IGxDialog

        Public Property AllowMultiSelect As Boolean Implements IGxDialog.AllowMultiSelect
        Public Property Name As String Implements IGxDialog.Name
        Public Property ObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter Implements IGxDialog.ObjectFilter
        Public Property Title As String Implements IGxDialog.Title

        Public Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As ESRI.ArcGIS.Catalog.IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            Selection = Nothing
            Return False
        End Function
    End Class

    Public Class GxDialogClass
        Inherits GxDialog
    End Class

    Public Interface IGxApplication
        ReadOnly Property SelectedObject As ESRI.ArcGIS.Catalog.IGxObject
        ReadOnly Property Selection As ESRI.ArcGIS.Catalog.IGxSelection
    End Interface

    Public Interface IGxDialog
        Property AllowMultiSelect As Boolean
        Property Name As String
        Property ObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter
        Property Title As String
        Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As ESRI.ArcGIS.Catalog.IEnumGxObject) As Boolean
    End Interface

    Public Interface ISpatialReferenceDialog
        Function DoModalCreate(ByVal allowProjected As Boolean, ByVal allowGeographic As Boolean, ByVal allowUnknown As Boolean, ByVal hWnd As Integer) As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Public Class SpatialReferenceDialog
        Implements ISpatialReferenceDialog

        Public Function DoModalCreate(ByVal allowProjected As Boolean, ByVal allowGeographic As Boolean, ByVal allowUnknown As Boolean, ByVal hWnd As Integer) As ESRI.ArcGIS.Geometry.ISpatialReference Implements ISpatialReferenceDialog.DoModalCreate
            Return Nothing
        End Function
    End Class

    Public Class SpatialReferenceDialogClass
        Inherits SpatialReferenceDialog
    End Class

End Namespace
