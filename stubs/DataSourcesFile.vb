' Stand-in for ArcObjects (ESRI.ArcGIS.DataSourcesFile): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return Nothing
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return Nothing
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return Nothing
        End Function
    End Class

    Public Class ShapefileWorkspaceFactoryClass
        Inherits ShapefileWorkspaceFactory
    End Class

End Namespace
